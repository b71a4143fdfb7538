Imports AddinExpress.MSO

Partial Public Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend WithEvents cmdResetMail As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator15 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdResetMail_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator19 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents cmdResetContext As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdAddAsPdfPagesAndAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdAddAsPdfPagesAndAttachments_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdAddAsPdfPagesAndAttachments_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardAsPDFWithOriginalAttachments As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardAsPDFWithOriginalAttachments_I As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmdForwardAsPDFWithOriginalAttachments_C As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents kb15 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator16 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents AdxRibbonMenuSeparator17 As AddinExpress.MSO.ADXRibbonMenuSeparator
End Class
