Imports AddinExpress.MSO

Partial Public Class DEOAddinModule
    Inherits ADXAddinModule

#Region " Ribbon Components "

    Friend WithEvents cmdCombineAttachmentsIntoOnePDF_EA As ADXRibbonButton
    Friend WithEvents cmdCombineAllIntoOnePDF_EA As ADXRibbonButton
    Friend WithEvents cmbDefaultWatermark As ADXRibbonDropDown
    Friend WithEvents cmbDefaultSecurity As ADXRibbonDropDown
    Friend WithEvents cmbDefaultBates As ADXRibbonDropDown
    Friend WithEvents cmdSupportSubscription As ADXRibbonButton
    Friend WithEvents cmdSaveAsPDFPortfolio As ADXRibbonButton
    Friend WithEvents sepExport3 As ADXRibbonMenuSeparator
    Friend WithEvents sepForward2 As ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardAsPDFPortfolio As ADXRibbonButton
    Friend WithEvents cmdAppendToPDF As ADXRibbonMenu
    Friend WithEvents cmdAddAsAttachmentPdfFile As ADXRibbonButton
    Friend WithEvents cmdAddAsAttachmentMsgFile As ADXRibbonButton
    Friend WithEvents cmdAddAsOriginalAttachments As ADXRibbonButton
    Friend WithEvents cmdForwardCombineSelectedItemsIntoOnePDF As ADXRibbonButton
    Friend WithEvents cmdSaveAsPDFPortfolio_C As ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator8 As ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardAsPDFPortfolio_C As ADXRibbonButton
    Friend WithEvents cmdAppendToPDF_C As ADXRibbonMenu
    Friend WithEvents cmdAddAsAttachmentPdfFile_C As ADXRibbonButton
    Friend WithEvents cmdAddAsAttachmentMsgFile_C As ADXRibbonButton
    Friend WithEvents cmdAddAsOriginalAttachments_C As ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator10 As ADXRibbonMenuSeparator
    Friend WithEvents cmdSaveAsPDFPortfolio_I As ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator11 As ADXRibbonMenuSeparator
    Friend WithEvents cmdForwardAsPDFPortfolio_I As ADXRibbonButton
    Friend WithEvents cmdAppendToPDF_I As ADXRibbonMenu
    Friend WithEvents cmdAddAsAttachmentPdfFile_I As ADXRibbonButton
    Friend WithEvents cmdAddAsAttachmentMsgFile_I As ADXRibbonButton
    Friend WithEvents cmdAddAsOriginalAttachments_I As ADXRibbonButton
    Friend WithEvents cmdSaveAsPDFPortfolio_E As ADXRibbonButton
    Friend WithEvents AdxRibbonMenu6 As ADXRibbonMenu
    Friend WithEvents kb3 As ADXRibbonButton
    Friend WithEvents kb4 As ADXRibbonButton
    Friend WithEvents kb5 As ADXRibbonButton
    Friend WithEvents kb2 As ADXRibbonButton

#End Region

End Class
