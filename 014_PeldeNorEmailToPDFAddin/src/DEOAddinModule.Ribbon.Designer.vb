Partial Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DEOAddinModule))
        Me.ilRibbons16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ilRibbons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.objExplorerRibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.objExplorerRibbonTabGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.cmdSaveAsPDF = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.dnExportPopupMenu = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonMenuSeparator16 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdSaveAsPDFPortfolio = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsPdfOriginalAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsSeparatePDFs = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepExport1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepExport2 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAllIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAllIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepExport3 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineEmailsIntoPdfPortfolio = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDF = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.dnForwardPopupMenu = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonMenuSeparator17 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardAsPDFPortfolio = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDFWithOriginalAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsSeparatePDFs = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepForward1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepForward2 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAllIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAllIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sepForward3 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdRibbonMailSep1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmdAppendToPDF = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdAddAsPdfPages = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsPdfPagesAndAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentPdfFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentMsgFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsOriginalAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonSeparator1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmdEmbedPDF = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdStickyPDFRibbon_Individual = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdStickyPDFRibbon_MergedAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdStickyPDFRibbon_MergedEmailAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator14 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdResetMail = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdRibbonMailSep2 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmdSettings = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAutomaticExport = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdRibbonMailSep3 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmbDefaultWatermark = New AddinExpress.MSO.ADXRibbonDropDown(Me.components)
        Me.cmbDefaultSecurity = New AddinExpress.MSO.ADXRibbonDropDown(Me.components)
        Me.cmbDefaultBates = New AddinExpress.MSO.ADXRibbonDropDown(Me.components)
        Me.dnHelpPopup = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdHelpPDF = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenu6 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.kb15 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb13 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb14 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb3 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb4 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb5 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb6 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb7 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb8 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb9 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb10 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb11 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.kb12 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator2 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdPurchaseNowRibbon = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdVideoTourRibbon = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdProductPageRibbon = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator4 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCheckNewVersion = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdRegisterRibbon = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSupportSubscription = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAboutRibbon = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.adxOutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
        Me.DEORibbonInspectorTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.DEORibbonInspectorTabGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.cmdSaveAsPDF_I = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu4 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdSaveAsPDFPortfolio_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsSeparatePDFs_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsPdfOriginalAttachments_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_IA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator10 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAllIntoOnePDF_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAllIntoOnePDF_IA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDF_I = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu5 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdForwardAsPDFPortfolio_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsSeparatePDFs_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDFWithOriginalAttachments_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator11 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator7 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAllIntoOnePDF_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAllIntoOnePDF_IA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdRibbonInspectorSep1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmdAppendToPDF_I = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdAddAsPdfPages_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsPdfPagesAndAttachments_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentPdfFile_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentMsgFile_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsOriginalAttachments_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonSeparator2 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.cmdStickyPDFRibbonMenuI = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdEmbedInspectorPDF_Individual = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedInspectorPDF_MergedAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator15 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdResetMail_I = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.objExplorerAttachmentsContext = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.objExplorerAttachmentsGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.dnExportPopupAttachments1 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdSaveAsPDFPortfolio_E = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsSeparatePDFs_E = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsPdfOriginalAttachments_E = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator6 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_E = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_EA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator5 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAllIntoOnePDF_E = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAllIntoOnePDF_EA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonSeparator3 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.dnEmbedPDFAttachments1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdEmbedAttachmentsPDF_Individual = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedAttachmentsPDF_MergedAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.objExplorerContext = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
        Me.AdxContextSep0 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdSaveAsPDF_C = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdSaveAsPDFPortfolio_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsPdfOriginalAttachments_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsSeparatePDFs_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxContextSep1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxContextSep4 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAllIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAllIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator12 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineEmailsIntoPdfPortfolio_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDF_C = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdForwardAsPDFPortfolio_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsPDFWithOriginalAttachments_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardAsSeparatePDFs_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator8 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator3 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineAllIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineAllIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator9 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxContextSep2 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdAppendToPDF_C = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdAddAsPdfPages_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsPdfPagesAndAttachments_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentPdfFile_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsAttachmentMsgFile_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdAddAsOriginalAttachments_C = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxContextSep3 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdEmbedPDFContext = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdEmbedContextPDF_Individual = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedContextPDF_MergedAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdEmbedContextPDF_MergedEmailAttachments = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator19 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdResetContext = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxContextSep44 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.objFolderContext = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
        Me.AdxRibbonMenuSeparator13 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdSaveAsPDF_F = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.cmdSaveAsPDFPortfolio_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsPdfOriginalAttachments_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdSaveAsSeparatePDFs_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sep_folder_1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineAttachmentsIntoOnePDF_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineAllIntoOnePDF_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sep_folder_2 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDF_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmdCombineSelectedItemsIntoOnePDF_FA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sep_folder_3 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.cmdCombineEmailsIntoPdfPortfolio_F = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        '
        'ilRibbons16
        '
        Me.ilRibbons16.ImageStream = CType(resources.GetObject("ilRibbons16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilRibbons16.TransparentColor = System.Drawing.Color.Transparent
        Me.ilRibbons16.Images.SetKeyName(0, "SinglePDF")
        Me.ilRibbons16.Images.SetKeyName(1, "MultiplePDFs")
        Me.ilRibbons16.Images.SetKeyName(2, "PDFSaveToFile")
        Me.ilRibbons16.Images.SetKeyName(3, "PDFInsert")
        Me.ilRibbons16.Images.SetKeyName(4, "AppendToPDF")
        Me.ilRibbons16.Images.SetKeyName(5, "ForwardPDF")
        Me.ilRibbons16.Images.SetKeyName(6, "MSG_icon.png")
        Me.ilRibbons16.Images.SetKeyName(7, "AttachmentsAdd.png")
        Me.ilRibbons16.Images.SetKeyName(8, "pdf_portfolio_16.png")
        Me.ilRibbons16.Images.SetKeyName(9, "how")
        Me.ilRibbons16.Images.SetKeyName(10, "book")
        Me.ilRibbons16.Images.SetKeyName(11, "help")
        '
        'ilRibbons32
        '
        Me.ilRibbons32.ImageStream = CType(resources.GetObject("ilRibbons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilRibbons32.TransparentColor = System.Drawing.Color.Transparent
        Me.ilRibbons32.Images.SetKeyName(0, "PDF32x32")
        Me.ilRibbons32.Images.SetKeyName(1, "ForwardPDF32x32")
        Me.ilRibbons32.Images.SetKeyName(2, "AppendPDF32x32")
        Me.ilRibbons32.Images.SetKeyName(3, "EmbedPDF32x32")
        Me.ilRibbons32.Images.SetKeyName(4, "PDFAuto32x32")
        Me.ilRibbons32.Images.SetKeyName(5, "As_PDF_Portfolio")
        Me.ilRibbons32.Images.SetKeyName(6, "As_Separate_PDFs")
        Me.ilRibbons32.Images.SetKeyName(7, "Combine_Attachments_Into_One_PDF")
        Me.ilRibbons32.Images.SetKeyName(8, "Combine_Email_Attachments_Into_One_PDF")
        Me.ilRibbons32.Images.SetKeyName(9, "Combine_Selected_Emails_Into_One_PDF")
        Me.ilRibbons32.Images.SetKeyName(10, "AppendAsPages.png")
        Me.ilRibbons32.Images.SetKeyName(11, "AppendAsPDFPortfolio.png")
        Me.ilRibbons32.Images.SetKeyName(12, "AppendAsMSGfile.png")
        Me.ilRibbons32.Images.SetKeyName(13, "AppendAsOriginalAttachments.png")
        Me.ilRibbons32.Images.SetKeyName(14, "CombineSelectedEmailsIntoPortfolio.png")
        Me.ilRibbons32.Images.SetKeyName(15, "AsPdfOriginalAttachments.png")
        Me.ilRibbons32.Images.SetKeyName(16, "AppendEmailAsPdfPageAttachm.png")
        '
        'objExplorerRibbonTab
        '
        Me.objExplorerRibbonTab.Controls.Add(Me.objExplorerRibbonTabGroup)
        Me.objExplorerRibbonTab.Id = "adxRibbonTab_cc745a4a79cb49c0b42673ed4575fbe5"
        Me.objExplorerRibbonTab.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'objExplorerRibbonTabGroup
        '
        Me.objExplorerRibbonTabGroup.Caption = "PeldeNor Email to PDF"
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdSaveAsPDF)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdForwardAsPDF)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdRibbonMailSep1)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdAppendToPDF)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.AdxRibbonSeparator1)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdEmbedPDF)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdRibbonMailSep2)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdSettings)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdAutomaticExport)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmdRibbonMailSep3)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmbDefaultWatermark)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmbDefaultSecurity)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.cmbDefaultBates)
        Me.objExplorerRibbonTabGroup.Controls.Add(Me.dnHelpPopup)
        Me.objExplorerRibbonTabGroup.Id = "adxRibbonGroup_c82db20967e24786aab34a315ab06341"
        Me.objExplorerRibbonTabGroup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.objExplorerRibbonTabGroup.InsertBeforeIdMso = "GroupMailNew"
        Me.objExplorerRibbonTabGroup.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDF
        '
        Me.cmdSaveAsPDF.Caption = "Save As PDF"
        Me.cmdSaveAsPDF.Controls.Add(Me.dnExportPopupMenu)
        Me.cmdSaveAsPDF.Id = "adxRibbonSplitButton_e7f49a74e20e41dcbbc3888da676424f"
        Me.cmdSaveAsPDF.Image = 0
        Me.cmdSaveAsPDF.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDF.ScreenTip = "Save as PDF"
        Me.cmdSaveAsPDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        Me.cmdSaveAsPDF.SuperTip = "Save as PDF"
        '
        'dnExportPopupMenu
        '
        Me.dnExportPopupMenu.Caption = "AdxRibbonMenu1"
        Me.dnExportPopupMenu.Controls.Add(Me.AdxRibbonMenuSeparator16)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdSaveAsPDFPortfolio)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdSaveAsPdfOriginalAttachments)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdSaveAsSeparatePDFs)
        Me.dnExportPopupMenu.Controls.Add(Me.sepExport1)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDFA)
        Me.dnExportPopupMenu.Controls.Add(Me.sepExport2)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineAllIntoOnePDF)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineAllIntoOnePDFA)
        Me.dnExportPopupMenu.Controls.Add(Me.sepExport3)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDF)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDFA)
        Me.dnExportPopupMenu.Controls.Add(Me.cmdCombineEmailsIntoPdfPortfolio)
        Me.dnExportPopupMenu.Id = "adxRibbonMenu_519c7bb8f2f24e95adb6a53cf71ad9cc"
        Me.dnExportPopupMenu.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.dnExportPopupMenu.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.dnExportPopupMenu.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator16
        '
        Me.AdxRibbonMenuSeparator16.Caption = "Each Email to Each PDF"
        Me.AdxRibbonMenuSeparator16.Id = "adxRibbonMenuSeparator_109272344e714e86a03dea2048bf5c44"
        Me.AdxRibbonMenuSeparator16.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDFPortfolio
        '
        Me.cmdSaveAsPDFPortfolio.Caption = "Save Email as PDF with Original Attachments Inside (Portfolio)"
        Me.cmdSaveAsPDFPortfolio.Id = "adxRibbonButton_b53a4163df56405a93818e898c5434e0"
        Me.cmdSaveAsPDFPortfolio.Image = 5
        Me.cmdSaveAsPDFPortfolio.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDFPortfolio.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDFPortfolio.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDFPortfolio.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPdfOriginalAttachments
        '
        Me.cmdSaveAsPdfOriginalAttachments.Caption = "Save Email as PDF with Original Attachments Outside"
        Me.cmdSaveAsPdfOriginalAttachments.Id = "adxRibbonButton_d66ceed2abea4729b9dc94806730650b"
        Me.cmdSaveAsPdfOriginalAttachments.Image = 15
        Me.cmdSaveAsPdfOriginalAttachments.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPdfOriginalAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPdfOriginalAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsSeparatePDFs
        '
        Me.cmdSaveAsSeparatePDFs.Caption = "Save Email as PDF with Attachments as separate PDFs"
        Me.cmdSaveAsSeparatePDFs.Id = "adxRibbonButton_6cd785cb87324b2b9d72886cb895760a"
        Me.cmdSaveAsSeparatePDFs.Image = 6
        Me.cmdSaveAsSeparatePDFs.ImageList = Me.ilRibbons32
        Me.cmdSaveAsSeparatePDFs.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsSeparatePDFs.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsSeparatePDFs.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepExport1
        '
        Me.sepExport1.Id = "adxRibbonMenuSeparator_7a25c75fe180448aa0fd7f1bc67179a4"
        Me.sepExport1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAttachmentsIntoOnePDF
        '
        Me.cmdCombineAttachmentsIntoOnePDF.Caption = "Save Email as PDF and combine Attachments to another PDF"
        Me.cmdCombineAttachmentsIntoOnePDF.Id = "adxRibbonButton_d35160039fd848d7b01e5b200175f6a8"
        Me.cmdCombineAttachmentsIntoOnePDF.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAttachmentsIntoOnePDFA
        '
        Me.cmdCombineAttachmentsIntoOnePDFA.Caption = "Save Email as PDF and combine Attachments to another PDF (Advanced...)"
        Me.cmdCombineAttachmentsIntoOnePDFA.Id = "adxRibbonButton_dfbe411421ab45ccb3d4b8ccbd8d6b1d"
        Me.cmdCombineAttachmentsIntoOnePDFA.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepExport2
        '
        Me.sepExport2.Id = "adxRibbonMenuSeparator_bd84aee891cf4962ab5ed5517168e77b"
        Me.sepExport2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAllIntoOnePDF
        '
        Me.cmdCombineAllIntoOnePDF.Caption = "Combine Email and Attachments to One PDF"
        Me.cmdCombineAllIntoOnePDF.Id = "adxRibbonButton_d086f80f91084990b5c1f47becd3fadf"
        Me.cmdCombineAllIntoOnePDF.Image = 8
        Me.cmdCombineAllIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAllIntoOnePDFA
        '
        Me.cmdCombineAllIntoOnePDFA.Caption = "Combine Email and Attachments to One PDF (Advanced...)"
        Me.cmdCombineAllIntoOnePDFA.Id = "adxRibbonButton_b6c880eabc0b41cebeb2d07f913f7b15"
        Me.cmdCombineAllIntoOnePDFA.Image = 8
        Me.cmdCombineAllIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepExport3
        '
        Me.sepExport3.Caption = "Multiple Emails to One PDF"
        Me.sepExport3.Id = "adxRibbonMenuSeparator_41194111b6bd4ffb8a8c0a7b639008bf"
        Me.sepExport3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineSelectedItemsIntoOnePDF
        '
        Me.cmdCombineSelectedItemsIntoOnePDF.Caption = "Combine selected Emails to One PDF"
        Me.cmdCombineSelectedItemsIntoOnePDF.Id = "adxRibbonButton_25beccd40dfc408aa4da345472c1e23f"
        Me.cmdCombineSelectedItemsIntoOnePDF.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineSelectedItemsIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineSelectedItemsIntoOnePDFA
        '
        Me.cmdCombineSelectedItemsIntoOnePDFA.Caption = "Combine selected Emails to One PDF (Advanced...)"
        Me.cmdCombineSelectedItemsIntoOnePDFA.Id = "adxRibbonButton_7b3d7b46f8074908b58f913fb57d0a64"
        Me.cmdCombineSelectedItemsIntoOnePDFA.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineSelectedItemsIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineEmailsIntoPdfPortfolio
        '
        Me.cmdCombineEmailsIntoPdfPortfolio.Caption = "Combine selected Emails to One PDF (Portfolio)"
        Me.cmdCombineEmailsIntoPdfPortfolio.Id = "adxRibbonButton_faa69dc4f0664cda9fd6d3b72a0cb429"
        Me.cmdCombineEmailsIntoPdfPortfolio.Image = 14
        Me.cmdCombineEmailsIntoPdfPortfolio.ImageList = Me.ilRibbons32
        Me.cmdCombineEmailsIntoPdfPortfolio.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineEmailsIntoPdfPortfolio.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsPDF
        '
        Me.cmdForwardAsPDF.Caption = "Forward As PDF"
        Me.cmdForwardAsPDF.Controls.Add(Me.dnForwardPopupMenu)
        Me.cmdForwardAsPDF.Id = "adxRibbonSplitButton_9b5574f691174978903e8189e68aed7e"
        Me.cmdForwardAsPDF.Image = 1
        Me.cmdForwardAsPDF.ImageList = Me.ilRibbons32
        Me.cmdForwardAsPDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsPDF.ScreenTip = "Forward as PDF"
        Me.cmdForwardAsPDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        Me.cmdForwardAsPDF.SuperTip = "Forward as PDF"
        '
        'dnForwardPopupMenu
        '
        Me.dnForwardPopupMenu.Caption = "AdxRibbonMenu2"
        Me.dnForwardPopupMenu.Controls.Add(Me.AdxRibbonMenuSeparator17)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardAsPDFPortfolio)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardAsPDFWithOriginalAttachments)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardAsSeparatePDFs)
        Me.dnForwardPopupMenu.Controls.Add(Me.sepForward1)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDF)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDFA)
        Me.dnForwardPopupMenu.Controls.Add(Me.sepForward2)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineAllIntoOnePDF)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineAllIntoOnePDFA)
        Me.dnForwardPopupMenu.Controls.Add(Me.sepForward3)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoOnePDF)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoOnePDFA)
        Me.dnForwardPopupMenu.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio)
        Me.dnForwardPopupMenu.Id = "adxRibbonMenu_ae78cb8c50024a02a25cdf650c9cf367"
        Me.dnForwardPopupMenu.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.dnForwardPopupMenu.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.dnForwardPopupMenu.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator17
        '
        Me.AdxRibbonMenuSeparator17.Caption = "Each Email to Each PDF"
        Me.AdxRibbonMenuSeparator17.Id = "adxRibbonMenuSeparator_63db1bb424de4be0b346ffd797e44ac2"
        Me.AdxRibbonMenuSeparator17.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsPDFPortfolio
        '
        Me.cmdForwardAsPDFPortfolio.Caption = "Forward Email as PDF with Original Attachments Inside (Portfolio)"
        Me.cmdForwardAsPDFPortfolio.Id = "adxRibbonButton_9690ca645d6c43f388419348b801dc52"
        Me.cmdForwardAsPDFPortfolio.Image = 5
        Me.cmdForwardAsPDFPortfolio.ImageList = Me.ilRibbons32
        Me.cmdForwardAsPDFPortfolio.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFPortfolio.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsPDFPortfolio.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardAsPDFWithOriginalAttachments
        '
        Me.cmdForwardAsPDFWithOriginalAttachments.Caption = "Forward Email as PDF with Original Attachments Outside"
        Me.cmdForwardAsPDFWithOriginalAttachments.Id = "adxRibbonButton_d80170ae043a4d30ab3fc71fb6b69df0"
        Me.cmdForwardAsPDFWithOriginalAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFWithOriginalAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsSeparatePDFs
        '
        Me.cmdForwardAsSeparatePDFs.Caption = "Forward Email as PDF with Original Attachments to separate PDFs"
        Me.cmdForwardAsSeparatePDFs.Id = "adxRibbonButton_7e6d4b5e480b4ad3a18f5e70c28c460c"
        Me.cmdForwardAsSeparatePDFs.Image = 6
        Me.cmdForwardAsSeparatePDFs.ImageList = Me.ilRibbons32
        Me.cmdForwardAsSeparatePDFs.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsSeparatePDFs.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsSeparatePDFs.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepForward1
        '
        Me.sepForward1.Id = "adxRibbonMenuSeparator_5fce8718b72e4bf891eec129d2f2a75f"
        Me.sepForward1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAttachmentsIntoOnePDF
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDF.Caption = "Forward Email as PDF and Combine Attachments to another PDF"
        Me.cmdForwardCombineAttachmentsIntoOnePDF.Id = "adxRibbonButton_ead618eb33d940b39d5469a61e7f6439"
        Me.cmdForwardCombineAttachmentsIntoOnePDF.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAttachmentsIntoOnePDFA
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.Caption = "Forward Email as PDF and Combine Attachments to another PDF (Advanced...)"
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.Id = "adxRibbonButton_1bff866f1fec4e56b64cbd01fb29f7b0"
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepForward2
        '
        Me.sepForward2.Id = "adxRibbonMenuSeparator_7b0415b08f6c41058b6a7ff02a4b8af5"
        Me.sepForward2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAllIntoOnePDF
        '
        Me.cmdForwardCombineAllIntoOnePDF.Caption = "Combine Email and Attachments to One PDF"
        Me.cmdForwardCombineAllIntoOnePDF.Id = "adxRibbonButton_9f2a343cda91429d9a1b2566cd170a75"
        Me.cmdForwardCombineAllIntoOnePDF.Image = 8
        Me.cmdForwardCombineAllIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAllIntoOnePDFA
        '
        Me.cmdForwardCombineAllIntoOnePDFA.Caption = "Combine Email and Attachments to One PDF (Advanced...)"
        Me.cmdForwardCombineAllIntoOnePDFA.Id = "adxRibbonButton_55fc88f1ac244b14aa62b6056e1d1f7d"
        Me.cmdForwardCombineAllIntoOnePDFA.Image = 8
        Me.cmdForwardCombineAllIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sepForward3
        '
        Me.sepForward3.Caption = "Multiple Emails to One PDF"
        Me.sepForward3.Id = "adxRibbonMenuSeparator_e496eb1752b440a2bd22625684a72807"
        Me.sepForward3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineSelectedItemsIntoOnePDF
        '
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.Caption = "Combine selected Emails to One PDF"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.Id = "adxRibbonButton_dc795bba80ee43a2a52a5760347980a8"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.Image = 9
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineSelectedItemsIntoOnePDFA
        '
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.Caption = "Combine selected Emails to One PDF (Advanced...)"
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.Id = "adxRibbonButton_d14e6539a15344fb8d128541d0bb3c95"
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.Image = 9
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineSelectedItemsIntoOnePDFA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineSelectedItemsIntoPdfPortfolio
        '
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.Caption = "Combine selected Emails to a PDF Portfolio"
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.Id = "adxRibbonButton_344127700bb948fd8927e45526dfb53f"
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.Image = 14
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdRibbonMailSep1
        '
        Me.cmdRibbonMailSep1.Id = "adxRibbonSeparator_5db4ba93c9134b52b04a4d0446cb6dfb"
        Me.cmdRibbonMailSep1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdAppendToPDF
        '
        Me.cmdAppendToPDF.Caption = "Append to PDF file"
        Me.cmdAppendToPDF.Controls.Add(Me.cmdAddAsPdfPages)
        Me.cmdAppendToPDF.Controls.Add(Me.cmdAddAsPdfPagesAndAttachments)
        Me.cmdAppendToPDF.Controls.Add(Me.cmdAddAsAttachmentPdfFile)
        Me.cmdAppendToPDF.Controls.Add(Me.cmdAddAsAttachmentMsgFile)
        Me.cmdAppendToPDF.Controls.Add(Me.cmdAddAsOriginalAttachments)
        Me.cmdAppendToPDF.Id = "adxRibbonMenu_be34df74a8ab4a9e99f9f51a5b7256b8"
        Me.cmdAppendToPDF.Image = 2
        Me.cmdAppendToPDF.ImageList = Me.ilRibbons32
        Me.cmdAppendToPDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAppendToPDF.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdAppendToPDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAppendToPDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsPdfPages
        '
        Me.cmdAddAsPdfPages.Caption = "As PDF Pages"
        Me.cmdAddAsPdfPages.Id = "adxRibbonButton_a8db7d94e49c44159186a4c7484421ae"
        Me.cmdAddAsPdfPages.Image = 10
        Me.cmdAddAsPdfPages.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPages.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPages.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPages.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsPdfPagesAndAttachments
        '
        Me.cmdAddAsPdfPagesAndAttachments.Caption = "As PDF Pages and Embedded Attachments"
        Me.cmdAddAsPdfPagesAndAttachments.Id = "adxRibbonButton_ce28e074930d46bdb4d9bc0a6a058b1c"
        Me.cmdAddAsPdfPagesAndAttachments.Image = 16
        Me.cmdAddAsPdfPagesAndAttachments.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPagesAndAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPagesAndAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPagesAndAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentPdfFile
        '
        Me.cmdAddAsAttachmentPdfFile.Caption = "As an Attachment (PDF Portfolio file)"
        Me.cmdAddAsAttachmentPdfFile.Id = "adxRibbonButton_3f500e291a54477d9ec8e5259d19382f"
        Me.cmdAddAsAttachmentPdfFile.Image = 11
        Me.cmdAddAsAttachmentPdfFile.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentPdfFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentPdfFile.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentPdfFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentMsgFile
        '
        Me.cmdAddAsAttachmentMsgFile.Caption = "As an Attachment (MSG Email file)"
        Me.cmdAddAsAttachmentMsgFile.Id = "adxRibbonButton_5acf0dd4cdbf438ab2d3b5f6096adb61"
        Me.cmdAddAsAttachmentMsgFile.Image = 12
        Me.cmdAddAsAttachmentMsgFile.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentMsgFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentMsgFile.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentMsgFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsOriginalAttachments
        '
        Me.cmdAddAsOriginalAttachments.Caption = "As Original Attachments"
        Me.cmdAddAsOriginalAttachments.Id = "adxRibbonButton_f56eb2e9af8f434e8f6c6a3b3caed489"
        Me.cmdAddAsOriginalAttachments.Image = 13
        Me.cmdAddAsOriginalAttachments.ImageList = Me.ilRibbons32
        Me.cmdAddAsOriginalAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsOriginalAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsOriginalAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonSeparator1
        '
        Me.AdxRibbonSeparator1.Id = "adxRibbonSeparator_eef8ed4cfff343dda8d1dfce83fd3a17"
        Me.AdxRibbonSeparator1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdEmbedPDF
        '
        Me.cmdEmbedPDF.Caption = "Embed as PDF"
        Me.cmdEmbedPDF.Controls.Add(Me.cmdStickyPDFRibbon_Individual)
        Me.cmdEmbedPDF.Controls.Add(Me.cmdStickyPDFRibbon_MergedAttachments)
        Me.cmdEmbedPDF.Controls.Add(Me.cmdStickyPDFRibbon_MergedEmailAttachments)
        Me.cmdEmbedPDF.Controls.Add(Me.AdxRibbonMenuSeparator14)
        Me.cmdEmbedPDF.Controls.Add(Me.cmdResetMail)
        Me.cmdEmbedPDF.Id = "adxRibbonMenu_74851ed09cdb451a8f658bf752bd8c11"
        Me.cmdEmbedPDF.Image = 3
        Me.cmdEmbedPDF.ImageList = Me.ilRibbons32
        Me.cmdEmbedPDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedPDF.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdEmbedPDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedPDF.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdStickyPDFRibbon_Individual
        '
        Me.cmdStickyPDFRibbon_Individual.Caption = "Convert Attachments to Individual PDFs"
        Me.cmdStickyPDFRibbon_Individual.Id = "adxRibbonButton_976feffb0ea04bd2ac1c813df3ed5735"
        Me.cmdStickyPDFRibbon_Individual.Image = 6
        Me.cmdStickyPDFRibbon_Individual.ImageList = Me.ilRibbons32
        Me.cmdStickyPDFRibbon_Individual.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdStickyPDFRibbon_Individual.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdStickyPDFRibbon_Individual.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdStickyPDFRibbon_MergedAttachments
        '
        Me.cmdStickyPDFRibbon_MergedAttachments.Caption = "Combine Attachments into One PDF"
        Me.cmdStickyPDFRibbon_MergedAttachments.Id = "adxRibbonButton_ba8cd082af8e4b129b5ea83e93a44e0c"
        Me.cmdStickyPDFRibbon_MergedAttachments.Image = 7
        Me.cmdStickyPDFRibbon_MergedAttachments.ImageList = Me.ilRibbons32
        Me.cmdStickyPDFRibbon_MergedAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdStickyPDFRibbon_MergedAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdStickyPDFRibbon_MergedAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdStickyPDFRibbon_MergedEmailAttachments
        '
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.Caption = "Combine Attachments and Email into One PDF"
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.Id = "adxRibbonButton_0cb559c1dceb48c3902038ab4204908a"
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.Image = 8
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.ImageList = Me.ilRibbons32
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdStickyPDFRibbon_MergedEmailAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator14
        '
        Me.AdxRibbonMenuSeparator14.Id = "adxRibbonMenuSeparator_4553bb46802749b7a1c7db64870e2a91"
        Me.AdxRibbonMenuSeparator14.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdResetMail
        '
        Me.cmdResetMail.Caption = "Reset"
        Me.cmdResetMail.Id = "adxRibbonButton_a801b184bb9b4dd9917198c5a8b71b93"
        Me.cmdResetMail.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdResetMail.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdResetMail.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdRibbonMailSep2
        '
        Me.cmdRibbonMailSep2.Id = "adxRibbonSeparator_ff3a61963a424fe99ad05823e4b99403"
        Me.cmdRibbonMailSep2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSettings
        '
        Me.cmdSettings.Caption = "Output Settings"
        Me.cmdSettings.Id = "adxRibbonButton_357ba0bbf8e54befb1fdf14604594973"
        Me.cmdSettings.ImageMso = "ComAddInsDialog"
        Me.cmdSettings.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSettings.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSettings.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAutomaticExport
        '
        Me.cmdAutomaticExport.Caption = "Automatic PDF Export"
        Me.cmdAutomaticExport.Id = "adxRibbonButton_008be83ea93d40bf9d2e023ef587c408"
        Me.cmdAutomaticExport.Image = 4
        Me.cmdAutomaticExport.ImageList = Me.ilRibbons32
        Me.cmdAutomaticExport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAutomaticExport.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAutomaticExport.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdRibbonMailSep3
        '
        Me.cmdRibbonMailSep3.Id = "adxRibbonSeparator_37b1d1fac1ac4e81ac1e7c513063b3ee"
        Me.cmdRibbonMailSep3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmbDefaultWatermark
        '
        Me.cmbDefaultWatermark.Caption = "Watermark"
        Me.cmbDefaultWatermark.Id = "adxRibbonComboBox_e52551a5e5924731a96b378c0d86f32a"
        Me.cmbDefaultWatermark.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbDefaultWatermark.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmbDefaultWatermark.SizeString = "wwwwwwwwwwwwwww"
        '
        'cmbDefaultSecurity
        '
        Me.cmbDefaultSecurity.Caption = "Security"
        Me.cmbDefaultSecurity.Id = "adxRibbonComboBox_5566d7967525400bbcaf126c66807271"
        Me.cmbDefaultSecurity.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbDefaultSecurity.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmbDefaultSecurity.SizeString = "wwwwwwwwwwwwwww"
        '
        'cmbDefaultBates
        '
        Me.cmbDefaultBates.Caption = "Bates Number"
        Me.cmbDefaultBates.Id = "adxRibbonComboBox_8317f00a450e46e293c08a60f3942675"
        Me.cmbDefaultBates.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbDefaultBates.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmbDefaultBates.SizeString = "wwwwwwwwwwwwwww"
        '
        'dnHelpPopup
        '
        Me.dnHelpPopup.Caption = "Help"
        Me.dnHelpPopup.Controls.Add(Me.cmdHelpPDF)
        Me.dnHelpPopup.Controls.Add(Me.AdxRibbonMenu6)
        Me.dnHelpPopup.Controls.Add(Me.AdxRibbonMenuSeparator2)
        Me.dnHelpPopup.Controls.Add(Me.cmdPurchaseNowRibbon)
        Me.dnHelpPopup.Controls.Add(Me.cmdVideoTourRibbon)
        Me.dnHelpPopup.Controls.Add(Me.cmdProductPageRibbon)
        Me.dnHelpPopup.Controls.Add(Me.AdxRibbonMenuSeparator4)
        Me.dnHelpPopup.Controls.Add(Me.cmdCheckNewVersion)
        Me.dnHelpPopup.Controls.Add(Me.cmdRegisterRibbon)
        Me.dnHelpPopup.Controls.Add(Me.cmdSupportSubscription)
        Me.dnHelpPopup.Controls.Add(Me.cmdAboutRibbon)
        Me.dnHelpPopup.Id = "adxRibbonMenu_45472478dcbb45e0b17471702aa666ee"
        Me.dnHelpPopup.ImageMso = "Help"
        Me.dnHelpPopup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.dnHelpPopup.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.dnHelpPopup.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdHelpPDF
        '
        Me.cmdHelpPDF.Caption = "Help Topics"
        Me.cmdHelpPDF.Id = "adxRibbonButton_e94459ad98b84204aeca014ab0f48cfb"
        Me.cmdHelpPDF.Image = 11
        Me.cmdHelpPDF.ImageList = Me.ilRibbons16
        Me.cmdHelpPDF.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdHelpPDF.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenu6
        '
        Me.AdxRibbonMenu6.Caption = "How to PDF"
        Me.AdxRibbonMenu6.Controls.Add(Me.kb15)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb1)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb2)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb13)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb14)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb3)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb4)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb5)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb6)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb7)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb8)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb9)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb10)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb11)
        Me.AdxRibbonMenu6.Controls.Add(Me.kb12)
        Me.AdxRibbonMenu6.Id = "adxRibbonMenu_31257f7dba1e4e0681035a28f8cdd1ec"
        Me.AdxRibbonMenu6.Image = 10
        Me.AdxRibbonMenu6.ImageList = Me.ilRibbons16
        Me.AdxRibbonMenu6.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu6.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb15
        '
        Me.kb15.Caption = "Combine an email and attachments to one PDF file"
        Me.kb15.Id = "adxRibbonButton_f6ce211089e44dff8b22fa80e4b03a12"
        Me.kb15.Image = 9
        Me.kb15.ImageList = Me.ilRibbons16
        Me.kb15.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb15.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb1
        '
        Me.kb1.Caption = "What is a PDF Portfolio?"
        Me.kb1.Id = "adxRibbonButton_a77807e050ce423eb1704712230b0805"
        Me.kb1.Image = 9
        Me.kb1.ImageList = Me.ilRibbons16
        Me.kb1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb2
        '
        Me.kb2.Caption = "Create a PDF portfolio from your email and attachments"
        Me.kb2.Id = "adxRibbonButton_b7edd0797da8475f913d6405a3f2f0bb"
        Me.kb2.Image = 9
        Me.kb2.ImageList = Me.ilRibbons16
        Me.kb2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb13
        '
        Me.kb13.Caption = "Create a PDF portfolio from multiple emails"
        Me.kb13.Id = "adxRibbonButton_451878a5922e4b99835ff5747b414210"
        Me.kb13.Image = 9
        Me.kb13.ImageList = Me.ilRibbons16
        Me.kb13.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb13.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb14
        '
        Me.kb14.Caption = "Convert an Outlook folder to PDF"
        Me.kb14.Id = "adxRibbonButton_8d4d2ca21661463ba5c9c7e3d0c26e18"
        Me.kb14.Image = 9
        Me.kb14.ImageList = Me.ilRibbons16
        Me.kb14.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb14.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb3
        '
        Me.kb3.Caption = "Combine multiple emails into one PDF with attachments"
        Me.kb3.Id = "adxRibbonButton_94577add817544eb960513ab8a6b1a49"
        Me.kb3.Image = 9
        Me.kb3.ImageList = Me.ilRibbons16
        Me.kb3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb4
        '
        Me.kb4.Caption = "Convert and save attachments to PDF files"
        Me.kb4.Id = "adxRibbonButton_eb00eb0efab54a3daa66d24d10099dbf"
        Me.kb4.Image = 9
        Me.kb4.ImageList = Me.ilRibbons16
        Me.kb4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb4.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb5
        '
        Me.kb5.Caption = "Types of attachments supported for conversion to PDF"
        Me.kb5.Id = "adxRibbonButton_8aa00f1174064030bbf26d5588aab77b"
        Me.kb5.Image = 9
        Me.kb5.ImageList = Me.ilRibbons16
        Me.kb5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb5.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb6
        '
        Me.kb6.Caption = "Append emails and attachments to an existing PDF file"
        Me.kb6.Id = "adxRibbonButton_dad9267fada542fe854c0b076042c208"
        Me.kb6.Image = 9
        Me.kb6.ImageList = Me.ilRibbons16
        Me.kb6.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb6.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb7
        '
        Me.kb7.Caption = "Automate the export of PDFs from incoming emails"
        Me.kb7.Id = "adxRibbonButton_fa7129b9ff2d43849c998439f1e6d05b"
        Me.kb7.Image = 9
        Me.kb7.ImageList = Me.ilRibbons16
        Me.kb7.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb7.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb8
        '
        Me.kb8.Caption = "Create a PDF document that requires a password to open"
        Me.kb8.Id = "adxRibbonButton_884186b60eb64c4aa9a5d34824be5baa"
        Me.kb8.Image = 9
        Me.kb8.ImageList = Me.ilRibbons16
        Me.kb8.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb8.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb9
        '
        Me.kb9.Caption = "Add my name or logo as watermark in my PDF documents"
        Me.kb9.Id = "adxRibbonButton_750a4871054545aeb12c0deb68e42378"
        Me.kb9.Image = 9
        Me.kb9.ImageList = Me.ilRibbons16
        Me.kb9.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb9.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb10
        '
        Me.kb10.Caption = "Control the quality and size of the outputted PDF file"
        Me.kb10.Id = "adxRibbonButton_db1d8d8cfa6942d7a1d8d99f3df6f508"
        Me.kb10.Image = 9
        Me.kb10.ImageList = Me.ilRibbons16
        Me.kb10.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb10.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb11
        '
        Me.kb11.Caption = "Reorder the sequence of attachments when combining with email into One PDF"
        Me.kb11.Id = "adxRibbonButton_60867cebab8d4341aaa996785bbb68fb"
        Me.kb11.Image = 9
        Me.kb11.ImageList = Me.ilRibbons16
        Me.kb11.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb11.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'kb12
        '
        Me.kb12.Caption = "Reorder the sequence of the selected emails when combining into One PDF"
        Me.kb12.Id = "adxRibbonButton_d9a47c669a9745b78cf959e1b4e1683d"
        Me.kb12.Image = 9
        Me.kb12.ImageList = Me.ilRibbons16
        Me.kb12.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.kb12.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator2
        '
        Me.AdxRibbonMenuSeparator2.Id = "adxRibbonMenuSeparator_07a053b81c524c489365fae58c4d4cb2"
        Me.AdxRibbonMenuSeparator2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdPurchaseNowRibbon
        '
        Me.cmdPurchaseNowRibbon.Caption = "Purchase Now"
        Me.cmdPurchaseNowRibbon.Id = "adxRibbonButton_8a2407d31f944508864c867220478edb"
        Me.cmdPurchaseNowRibbon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdPurchaseNowRibbon.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdVideoTourRibbon
        '
        Me.cmdVideoTourRibbon.Caption = "Video Tour"
        Me.cmdVideoTourRibbon.Id = "adxRibbonButton_f3bb618477ed4253a88527b197395526"
        Me.cmdVideoTourRibbon.ImageMso = "MovieFromFileInsert"
        Me.cmdVideoTourRibbon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdVideoTourRibbon.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdProductPageRibbon
        '
        Me.cmdProductPageRibbon.Caption = "Visit Home page"
        Me.cmdProductPageRibbon.Id = "adxRibbonButton_a35a4c31d9da4f9dab8ac1bfc566804e"
        Me.cmdProductPageRibbon.ImageMso = "HyperlinkInsert"
        Me.cmdProductPageRibbon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdProductPageRibbon.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator4
        '
        Me.AdxRibbonMenuSeparator4.Id = "adxRibbonMenuSeparator_1a31c760f68741519eab0c75defd8ca1"
        Me.AdxRibbonMenuSeparator4.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCheckNewVersion
        '
        Me.cmdCheckNewVersion.Caption = "Check for New Version"
        Me.cmdCheckNewVersion.Id = "adxRibbonButton_76a2d67e47c6421c9a5f019a899f5d6f"
        Me.cmdCheckNewVersion.ImageMso = "HyperlinkInsert"
        Me.cmdCheckNewVersion.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCheckNewVersion.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCheckNewVersion.Visible = False
        '
        'cmdRegisterRibbon
        '
        Me.cmdRegisterRibbon.Caption = "License Information"
        Me.cmdRegisterRibbon.Id = "adxRibbonButton_16adf09e1fa24e18bbf9acad2dbd6900"
        Me.cmdRegisterRibbon.ImageMso = "NeedPassword"
        Me.cmdRegisterRibbon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdRegisterRibbon.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSupportSubscription
        '
        Me.cmdSupportSubscription.Caption = "Check validity of Support Subscription"
        Me.cmdSupportSubscription.Id = "adxRibbonButton_f8e60808158e4677a2ff6bd243f5ada8"
        Me.cmdSupportSubscription.ImageMso = "HyperlinkInsert"
        Me.cmdSupportSubscription.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSupportSubscription.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdAboutRibbon
        '
        Me.cmdAboutRibbon.Caption = "About Email to PDF"
        Me.cmdAboutRibbon.Id = "adxRibbonButton_45cbadc9b89845c483d15047fb309abd"
        Me.cmdAboutRibbon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAboutRibbon.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'DEORibbonInspectorTab
        '
        Me.DEORibbonInspectorTab.Controls.Add(Me.DEORibbonInspectorTabGroup)
        Me.DEORibbonInspectorTab.Id = "adxRibbonTab_cc745a4a79cb49c0b42673ed4575fbe5_I"
        Me.DEORibbonInspectorTab.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'DEORibbonInspectorTabGroup
        '
        Me.DEORibbonInspectorTabGroup.Caption = "PeldeNor Email to PDF"
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.cmdSaveAsPDF_I)
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.cmdForwardAsPDF_I)
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.cmdRibbonInspectorSep1)
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.cmdAppendToPDF_I)
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.AdxRibbonSeparator2)
        Me.DEORibbonInspectorTabGroup.Controls.Add(Me.cmdStickyPDFRibbonMenuI)
        Me.DEORibbonInspectorTabGroup.Id = "adxRibbonGroup_c82db20967e24786aab34a315ab06341_I"
        Me.DEORibbonInspectorTabGroup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.DEORibbonInspectorTabGroup.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDF_I
        '
        Me.cmdSaveAsPDF_I.Caption = "Save as PDF"
        Me.cmdSaveAsPDF_I.Controls.Add(Me.AdxRibbonMenu4)
        Me.cmdSaveAsPDF_I.Id = "adxRibbonSplitButton_e7f49a74e20e41dcbbc3888da676424f_I"
        Me.cmdSaveAsPDF_I.Image = 0
        Me.cmdSaveAsPDF_I.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDF_I.ScreenTip = "Save as PDF"
        Me.cmdSaveAsPDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        Me.cmdSaveAsPDF_I.SuperTip = "Save as PDF"
        '
        'AdxRibbonMenu4
        '
        Me.AdxRibbonMenu4.Caption = "AdxRibbonMenu1"
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdSaveAsPDFPortfolio_I)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdSaveAsSeparatePDFs_I)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdSaveAsPdfOriginalAttachments_I)
        Me.AdxRibbonMenu4.Controls.Add(Me.AdxRibbonMenuSeparator1)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_I)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_IA)
        Me.AdxRibbonMenu4.Controls.Add(Me.AdxRibbonMenuSeparator10)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdCombineAllIntoOnePDF_I)
        Me.AdxRibbonMenu4.Controls.Add(Me.cmdCombineAllIntoOnePDF_IA)
        Me.AdxRibbonMenu4.Id = "adxRibbonMenu_519c7bb8f2f24e95adb6a53cf71ad9cc_I"
        Me.AdxRibbonMenu4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu4.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.AdxRibbonMenu4.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDFPortfolio_I
        '
        Me.cmdSaveAsPDFPortfolio_I.Caption = "Save as PDF Portfolio"
        Me.cmdSaveAsPDFPortfolio_I.Id = "adxRibbonButton_eeeccfe046794c0499e4fcf57dce4678"
        Me.cmdSaveAsPDFPortfolio_I.Image = 5
        Me.cmdSaveAsPDFPortfolio_I.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDFPortfolio_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDFPortfolio_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDFPortfolio_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsSeparatePDFs_I
        '
        Me.cmdSaveAsSeparatePDFs_I.Caption = "Save As Separate PDFs"
        Me.cmdSaveAsSeparatePDFs_I.Id = "adxRibbonButton_0171c8c3911246b2b42843a191c9d0a2_I"
        Me.cmdSaveAsSeparatePDFs_I.Image = 6
        Me.cmdSaveAsSeparatePDFs_I.ImageList = Me.ilRibbons32
        Me.cmdSaveAsSeparatePDFs_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsSeparatePDFs_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsSeparatePDFs_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPdfOriginalAttachments_I
        '
        Me.cmdSaveAsPdfOriginalAttachments_I.Caption = "Save as PDF with Original Attachments"
        Me.cmdSaveAsPdfOriginalAttachments_I.Id = "adxRibbonButton_55d1df3f73e3441cbb8e630ef726ff25"
        Me.cmdSaveAsPdfOriginalAttachments_I.Image = 15
        Me.cmdSaveAsPdfOriginalAttachments_I.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPdfOriginalAttachments_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPdfOriginalAttachments_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator1
        '
        Me.AdxRibbonMenuSeparator1.Id = "adxRibbonMenuSeparator_3861ae9548f54e4c8b339e0af3be8a44"
        Me.AdxRibbonMenuSeparator1.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAttachmentsIntoOnePDF_I
        '
        Me.cmdCombineAttachmentsIntoOnePDF_I.Caption = "Combine Attachments into One PDF"
        Me.cmdCombineAttachmentsIntoOnePDF_I.Id = "adxRibbonButton_2a6b3934bc564d8c8d9275ba5a71461c_I"
        Me.cmdCombineAttachmentsIntoOnePDF_I.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_I.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAttachmentsIntoOnePDF_IA
        '
        Me.cmdCombineAttachmentsIntoOnePDF_IA.Caption = "Combine Attachments into One PDF (Advanced...)"
        Me.cmdCombineAttachmentsIntoOnePDF_IA.Id = "adxRibbonButton_5c05dae60ec9458bbbbebb8d1146aba1"
        Me.cmdCombineAttachmentsIntoOnePDF_IA.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_IA.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_IA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_IA.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_IA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator10
        '
        Me.AdxRibbonMenuSeparator10.Id = "adxRibbonMenuSeparator_d75392981eba4a05932140a7da2f1c3b"
        Me.AdxRibbonMenuSeparator10.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAllIntoOnePDF_I
        '
        Me.cmdCombineAllIntoOnePDF_I.Caption = "Combine All into One PDF"
        Me.cmdCombineAllIntoOnePDF_I.Id = "adxRibbonButton_5b2fa21998ef4092b65c25adcbfdd6b8_I"
        Me.cmdCombineAllIntoOnePDF_I.Image = 8
        Me.cmdCombineAllIntoOnePDF_I.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAllIntoOnePDF_IA
        '
        Me.cmdCombineAllIntoOnePDF_IA.Caption = "Combine All into One PDF (Advanced...)"
        Me.cmdCombineAllIntoOnePDF_IA.Id = "adxRibbonButton_dfd6a5673b494a8993c324bbf29917a2"
        Me.cmdCombineAllIntoOnePDF_IA.Image = 8
        Me.cmdCombineAllIntoOnePDF_IA.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_IA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_IA.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_IA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardAsPDF_I
        '
        Me.cmdForwardAsPDF_I.Caption = "Forward As PDF"
        Me.cmdForwardAsPDF_I.Controls.Add(Me.AdxRibbonMenu5)
        Me.cmdForwardAsPDF_I.Id = "adxRibbonSplitButton_9b5574f691174978903e8189e68aed7e_I"
        Me.cmdForwardAsPDF_I.Image = 1
        Me.cmdForwardAsPDF_I.ImageList = Me.ilRibbons32
        Me.cmdForwardAsPDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsPDF_I.ScreenTip = "Forward as PDF"
        Me.cmdForwardAsPDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        Me.cmdForwardAsPDF_I.SuperTip = "Forward as PDF"
        '
        'AdxRibbonMenu5
        '
        Me.AdxRibbonMenu5.Caption = "AdxRibbonMenu2"
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardAsPDFPortfolio_I)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardAsSeparatePDFs_I)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardAsPDFWithOriginalAttachments_I)
        Me.AdxRibbonMenu5.Controls.Add(Me.AdxRibbonMenuSeparator11)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDF_I)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDF_IA)
        Me.AdxRibbonMenu5.Controls.Add(Me.AdxRibbonMenuSeparator7)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardCombineAllIntoOnePDF_I)
        Me.AdxRibbonMenu5.Controls.Add(Me.cmdForwardCombineAllIntoOnePDF_IA)
        Me.AdxRibbonMenu5.Id = "adxRibbonMenu_ae78cb8c50024a02a25cdf650c9cf367_I"
        Me.AdxRibbonMenu5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu5.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.AdxRibbonMenu5.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsPDFPortfolio_I
        '
        Me.cmdForwardAsPDFPortfolio_I.Caption = "Forward as PDF Portfolio"
        Me.cmdForwardAsPDFPortfolio_I.Id = "adxRibbonButton_a465b471db8c47c28b2a622b3abc8a95"
        Me.cmdForwardAsPDFPortfolio_I.Image = 5
        Me.cmdForwardAsPDFPortfolio_I.ImageList = Me.ilRibbons32
        Me.cmdForwardAsPDFPortfolio_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFPortfolio_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsPDFPortfolio_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardAsSeparatePDFs_I
        '
        Me.cmdForwardAsSeparatePDFs_I.Caption = "Forward as Separate PDFs"
        Me.cmdForwardAsSeparatePDFs_I.Id = "adxRibbonButton_5e1b9313e5b84618b2fc4b79abeb1e13_I"
        Me.cmdForwardAsSeparatePDFs_I.Image = 6
        Me.cmdForwardAsSeparatePDFs_I.ImageList = Me.ilRibbons32
        Me.cmdForwardAsSeparatePDFs_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsSeparatePDFs_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsSeparatePDFs_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardAsPDFWithOriginalAttachments_I
        '
        Me.cmdForwardAsPDFWithOriginalAttachments_I.Caption = "Forward as PDF with Original Attachments"
        Me.cmdForwardAsPDFWithOriginalAttachments_I.Id = "adxRibbonButton_93484eafe1d441f4a4bb03b2a0c67764"
        Me.cmdForwardAsPDFWithOriginalAttachments_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFWithOriginalAttachments_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator11
        '
        Me.AdxRibbonMenuSeparator11.Id = "adxRibbonMenuSeparator_5320495f60714191839f206f7aaa215d"
        Me.AdxRibbonMenuSeparator11.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAttachmentsIntoOnePDF_I
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.Caption = "Combine Attachments into One PDF"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.Id = "adxRibbonButton_b81b6b85a70040829ac7106bba64175c_I"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAttachmentsIntoOnePDF_IA
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.Caption = "Combine Attachments into One PDF (Advanced...)"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.Id = "adxRibbonButton_7a732fc733904a358adfa354bf9f5654"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_IA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator7
        '
        Me.AdxRibbonMenuSeparator7.Id = "adxRibbonMenuSeparator_7d5e163b75544ce8803e84598e5a0d25"
        Me.AdxRibbonMenuSeparator7.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAllIntoOnePDF_I
        '
        Me.cmdForwardCombineAllIntoOnePDF_I.Caption = "Combine All into One PDF"
        Me.cmdForwardCombineAllIntoOnePDF_I.Id = "adxRibbonButton_40d091229d864fd0b70e01adee3bb672_I"
        Me.cmdForwardCombineAllIntoOnePDF_I.Image = 8
        Me.cmdForwardCombineAllIntoOnePDF_I.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAllIntoOnePDF_IA
        '
        Me.cmdForwardCombineAllIntoOnePDF_IA.Caption = "Combine All into One PDF (Advanced...)"
        Me.cmdForwardCombineAllIntoOnePDF_IA.Id = "adxRibbonButton_020bc0e4703d4ec3961919be3e771eec"
        Me.cmdForwardCombineAllIntoOnePDF_IA.Image = 8
        Me.cmdForwardCombineAllIntoOnePDF_IA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDF_IA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDF_IA.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDF_IA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdRibbonInspectorSep1
        '
        Me.cmdRibbonInspectorSep1.Id = "adxRibbonSeparator_5db4ba93c9134b52b04a4d0446cb6dfb_I"
        Me.cmdRibbonInspectorSep1.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdAppendToPDF_I
        '
        Me.cmdAppendToPDF_I.Caption = "Append to Existing PDF"
        Me.cmdAppendToPDF_I.Controls.Add(Me.cmdAddAsPdfPages_I)
        Me.cmdAppendToPDF_I.Controls.Add(Me.cmdAddAsPdfPagesAndAttachments_I)
        Me.cmdAppendToPDF_I.Controls.Add(Me.cmdAddAsAttachmentPdfFile_I)
        Me.cmdAppendToPDF_I.Controls.Add(Me.cmdAddAsAttachmentMsgFile_I)
        Me.cmdAppendToPDF_I.Controls.Add(Me.cmdAddAsOriginalAttachments_I)
        Me.cmdAppendToPDF_I.Id = "adxRibbonMenu_438a09b7886a40ae92409448771b844b"
        Me.cmdAppendToPDF_I.Image = 2
        Me.cmdAppendToPDF_I.ImageList = Me.ilRibbons32
        Me.cmdAppendToPDF_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAppendToPDF_I.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdAppendToPDF_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAppendToPDF_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsPdfPages_I
        '
        Me.cmdAddAsPdfPages_I.Caption = "As PDF Pages"
        Me.cmdAddAsPdfPages_I.Id = "adxRibbonButton_717adff5f9274da19dcb6b07809275cd_I"
        Me.cmdAddAsPdfPages_I.Image = 10
        Me.cmdAddAsPdfPages_I.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPages_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPages_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPages_I.ScreenTip = "Add this Outlook item to an existing PDF document"
        Me.cmdAddAsPdfPages_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsPdfPagesAndAttachments_I
        '
        Me.cmdAddAsPdfPagesAndAttachments_I.Caption = "As PDF Pages and Embedded Attachments"
        Me.cmdAddAsPdfPagesAndAttachments_I.Id = "adxRibbonButton_1cc1e8591098457287a5ac535d2e34aa"
        Me.cmdAddAsPdfPagesAndAttachments_I.Image = 16
        Me.cmdAddAsPdfPagesAndAttachments_I.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPagesAndAttachments_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPagesAndAttachments_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPagesAndAttachments_I.ScreenTip = "Add this Outlook item to an existing PDF document as pages and attachments"
        Me.cmdAddAsPdfPagesAndAttachments_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentPdfFile_I
        '
        Me.cmdAddAsAttachmentPdfFile_I.Caption = "As Attachment (PDF Portfolio file)"
        Me.cmdAddAsAttachmentPdfFile_I.Id = "adxRibbonButton_4cecb7632ee24f70a15be58a6bb2da93"
        Me.cmdAddAsAttachmentPdfFile_I.Image = 11
        Me.cmdAddAsAttachmentPdfFile_I.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentPdfFile_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentPdfFile_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentPdfFile_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentMsgFile_I
        '
        Me.cmdAddAsAttachmentMsgFile_I.Caption = "As Attachment (MSG file)"
        Me.cmdAddAsAttachmentMsgFile_I.Id = "adxRibbonButton_ac8b4e03c0fd47c9b4f4b547c9f8a130"
        Me.cmdAddAsAttachmentMsgFile_I.Image = 12
        Me.cmdAddAsAttachmentMsgFile_I.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentMsgFile_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentMsgFile_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentMsgFile_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsOriginalAttachments_I
        '
        Me.cmdAddAsOriginalAttachments_I.Caption = "As Original Attachments"
        Me.cmdAddAsOriginalAttachments_I.Id = "adxRibbonButton_9384b12cc9454b2b889e1c575fe12824"
        Me.cmdAddAsOriginalAttachments_I.Image = 13
        Me.cmdAddAsOriginalAttachments_I.ImageList = Me.ilRibbons32
        Me.cmdAddAsOriginalAttachments_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsOriginalAttachments_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsOriginalAttachments_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonSeparator2
        '
        Me.AdxRibbonSeparator2.Id = "adxRibbonSeparator_c983baf5e61d4dea8af68310282e2f8a"
        Me.AdxRibbonSeparator2.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdStickyPDFRibbonMenuI
        '
        Me.cmdStickyPDFRibbonMenuI.Caption = "Embed as PDF"
        Me.cmdStickyPDFRibbonMenuI.Controls.Add(Me.cmdEmbedInspectorPDF_Individual)
        Me.cmdStickyPDFRibbonMenuI.Controls.Add(Me.cmdEmbedInspectorPDF_MergedAttachments)
        Me.cmdStickyPDFRibbonMenuI.Controls.Add(Me.cmdEmbedInspectorPDF_MergedEmailAttachments)
        Me.cmdStickyPDFRibbonMenuI.Controls.Add(Me.AdxRibbonMenuSeparator15)
        Me.cmdStickyPDFRibbonMenuI.Controls.Add(Me.cmdResetMail_I)
        Me.cmdStickyPDFRibbonMenuI.Id = "adxRibbonMenu_630ac81765c14345a5894b05491826b2"
        Me.cmdStickyPDFRibbonMenuI.Image = 3
        Me.cmdStickyPDFRibbonMenuI.ImageList = Me.ilRibbons32
        Me.cmdStickyPDFRibbonMenuI.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdStickyPDFRibbonMenuI.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdStickyPDFRibbonMenuI.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdStickyPDFRibbonMenuI.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedInspectorPDF_Individual
        '
        Me.cmdEmbedInspectorPDF_Individual.Caption = "Convert Attachments to Individual PDFs"
        Me.cmdEmbedInspectorPDF_Individual.Id = "adxRibbonButton_b8efa9fb50e5457a94b35c10c12265a7"
        Me.cmdEmbedInspectorPDF_Individual.Image = 6
        Me.cmdEmbedInspectorPDF_Individual.ImageList = Me.ilRibbons32
        Me.cmdEmbedInspectorPDF_Individual.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedInspectorPDF_Individual.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedInspectorPDF_Individual.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedInspectorPDF_MergedAttachments
        '
        Me.cmdEmbedInspectorPDF_MergedAttachments.Caption = "Combine Attachments into One PDF"
        Me.cmdEmbedInspectorPDF_MergedAttachments.Id = "adxRibbonButton_a44075b494154cce820c09c6cd7a16af"
        Me.cmdEmbedInspectorPDF_MergedAttachments.Image = 7
        Me.cmdEmbedInspectorPDF_MergedAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedInspectorPDF_MergedAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedInspectorPDF_MergedAttachments.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedInspectorPDF_MergedAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedInspectorPDF_MergedEmailAttachments
        '
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.Caption = "Combine Attachments and Email into One PDF"
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.Id = "adxRibbonButton_464e8e6bfe98433f821bbddd20400227"
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.Image = 8
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedInspectorPDF_MergedEmailAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator15
        '
        Me.AdxRibbonMenuSeparator15.Id = "adxRibbonMenuSeparator_7963d36d9cf2427c9575fcbb085ddfe8"
        Me.AdxRibbonMenuSeparator15.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdResetMail_I
        '
        Me.cmdResetMail_I.Caption = "Reset"
        Me.cmdResetMail_I.Id = "adxRibbonButton_97ee234423154e249cafbeb1efcf6c9d"
        Me.cmdResetMail_I.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdResetMail_I.Ribbons = CType(32913L, AddinExpress.MSO.ADXRibbons)
        Me.cmdResetMail_I.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'objExplorerAttachmentsContext
        '
        Me.objExplorerAttachmentsContext.Context = "OutlookItem.TabSetAttachments"
        Me.objExplorerAttachmentsContext.Controls.Add(Me.objExplorerAttachmentsGroup)
        Me.objExplorerAttachmentsContext.Id = "adxRibbonTab_920bd8350ecd4be88099400cfeb4ba04"
        Me.objExplorerAttachmentsContext.IdMso = "TabAttachments"
        Me.objExplorerAttachmentsContext.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'objExplorerAttachmentsGroup
        '
        Me.objExplorerAttachmentsGroup.Caption = "PeldeNor Email to PDF"
        Me.objExplorerAttachmentsGroup.Controls.Add(Me.dnExportPopupAttachments1)
        Me.objExplorerAttachmentsGroup.Controls.Add(Me.AdxRibbonSeparator3)
        Me.objExplorerAttachmentsGroup.Controls.Add(Me.dnEmbedPDFAttachments1)
        Me.objExplorerAttachmentsGroup.Id = "adxRibbonGroup_eaae59310c944de4abdec3cf2128890c"
        Me.objExplorerAttachmentsGroup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.objExplorerAttachmentsGroup.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'dnExportPopupAttachments1
        '
        Me.dnExportPopupAttachments1.Caption = "Save As PDF"
        Me.dnExportPopupAttachments1.Controls.Add(Me.AdxRibbonMenu1)
        Me.dnExportPopupAttachments1.Id = "adxRibbonSplitButton_8ddbf9793dee4e8db9f2784479937f64"
        Me.dnExportPopupAttachments1.Image = 0
        Me.dnExportPopupAttachments1.ImageList = Me.ilRibbons32
        Me.dnExportPopupAttachments1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.dnExportPopupAttachments1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.dnExportPopupAttachments1.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenu1
        '
        Me.AdxRibbonMenu1.Caption = "AdxRibbonMenu1"
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdSaveAsPDFPortfolio_E)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdSaveAsSeparatePDFs_E)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdSaveAsPdfOriginalAttachments_E)
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonMenuSeparator6)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_E)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_EA)
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonMenuSeparator5)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdCombineAllIntoOnePDF_E)
        Me.AdxRibbonMenu1.Controls.Add(Me.cmdCombineAllIntoOnePDF_EA)
        Me.AdxRibbonMenu1.Id = "adxRibbonMenu_6ee03e9e87a9483f85884c0ab684f05f"
        Me.AdxRibbonMenu1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu1.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.AdxRibbonMenu1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDFPortfolio_E
        '
        Me.cmdSaveAsPDFPortfolio_E.Caption = "Save as PDF Portfolio"
        Me.cmdSaveAsPDFPortfolio_E.Id = "adxRibbonButton_5ee4f77965584c26b73020fa199a13a3"
        Me.cmdSaveAsPDFPortfolio_E.Image = 5
        Me.cmdSaveAsPDFPortfolio_E.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDFPortfolio_E.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDFPortfolio_E.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDFPortfolio_E.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsSeparatePDFs_E
        '
        Me.cmdSaveAsSeparatePDFs_E.Caption = "Save as Separate PDFs"
        Me.cmdSaveAsSeparatePDFs_E.Id = "adxRibbonButton_44af030cbf384479a945ce47e7df3870"
        Me.cmdSaveAsSeparatePDFs_E.Image = 6
        Me.cmdSaveAsSeparatePDFs_E.ImageList = Me.ilRibbons32
        Me.cmdSaveAsSeparatePDFs_E.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsSeparatePDFs_E.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsSeparatePDFs_E.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPdfOriginalAttachments_E
        '
        Me.cmdSaveAsPdfOriginalAttachments_E.Caption = "Save as PDF with Original Attachments"
        Me.cmdSaveAsPdfOriginalAttachments_E.Id = "adxRibbonButton_3899b03302a7495c9c12bdb366d3f4bc"
        Me.cmdSaveAsPdfOriginalAttachments_E.Image = 15
        Me.cmdSaveAsPdfOriginalAttachments_E.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPdfOriginalAttachments_E.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPdfOriginalAttachments_E.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator6
        '
        Me.AdxRibbonMenuSeparator6.Id = "adxRibbonMenuSeparator_22614f4e51e94020b9e2e419a9f7146a"
        Me.AdxRibbonMenuSeparator6.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAttachmentsIntoOnePDF_E
        '
        Me.cmdCombineAttachmentsIntoOnePDF_E.Caption = "Combine Attachments into One PDF"
        Me.cmdCombineAttachmentsIntoOnePDF_E.Id = "adxRibbonButton_ea9bbecdefd84fb8be429190091449d9"
        Me.cmdCombineAttachmentsIntoOnePDF_E.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_E.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_E.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_E.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_E.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAttachmentsIntoOnePDF_EA
        '
        Me.cmdCombineAttachmentsIntoOnePDF_EA.Caption = "Combine Attachments into One PDF (Advanced...)"
        Me.cmdCombineAttachmentsIntoOnePDF_EA.Id = "adxRibbonButton_01a4ff20066a421db0ced61319c6afdd"
        Me.cmdCombineAttachmentsIntoOnePDF_EA.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_EA.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_EA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_EA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_EA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator5
        '
        Me.AdxRibbonMenuSeparator5.Id = "adxRibbonMenuSeparator_b934667850fd4f7c899cba3dcc874dd9"
        Me.AdxRibbonMenuSeparator5.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAllIntoOnePDF_E
        '
        Me.cmdCombineAllIntoOnePDF_E.Caption = "Combine All into One PDF"
        Me.cmdCombineAllIntoOnePDF_E.Id = "adxRibbonButton_55c45b77f3654a289f7ef40fb8a4db03"
        Me.cmdCombineAllIntoOnePDF_E.Image = 8
        Me.cmdCombineAllIntoOnePDF_E.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_E.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_E.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_E.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAllIntoOnePDF_EA
        '
        Me.cmdCombineAllIntoOnePDF_EA.Caption = "Combine All into One PDF (Advanced...)"
        Me.cmdCombineAllIntoOnePDF_EA.Id = "adxRibbonButton_8ee69ee388684b8eacd265a1c86a0757"
        Me.cmdCombineAllIntoOnePDF_EA.Image = 8
        Me.cmdCombineAllIntoOnePDF_EA.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_EA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_EA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_EA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonSeparator3
        '
        Me.AdxRibbonSeparator3.Id = "adxRibbonSeparator_46533af05b474a40b89256e61b27b7c8"
        Me.AdxRibbonSeparator3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'dnEmbedPDFAttachments1
        '
        Me.dnEmbedPDFAttachments1.Caption = "Embed as PDF"
        Me.dnEmbedPDFAttachments1.Controls.Add(Me.cmdEmbedAttachmentsPDF_Individual)
        Me.dnEmbedPDFAttachments1.Controls.Add(Me.cmdEmbedAttachmentsPDF_MergedAttachments)
        Me.dnEmbedPDFAttachments1.Controls.Add(Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments)
        Me.dnEmbedPDFAttachments1.Id = "adxRibbonMenu_3114d0af8b14457ba87e9305646ab3e7"
        Me.dnEmbedPDFAttachments1.Image = 3
        Me.dnEmbedPDFAttachments1.ImageList = Me.ilRibbons32
        Me.dnEmbedPDFAttachments1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.dnEmbedPDFAttachments1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.dnEmbedPDFAttachments1.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedAttachmentsPDF_Individual
        '
        Me.cmdEmbedAttachmentsPDF_Individual.Caption = "Convert Attachments to Individual PDFs"
        Me.cmdEmbedAttachmentsPDF_Individual.Id = "adxRibbonButton_d77fd08d450047c8a5df7285da91ceea"
        Me.cmdEmbedAttachmentsPDF_Individual.Image = 6
        Me.cmdEmbedAttachmentsPDF_Individual.ImageList = Me.ilRibbons32
        Me.cmdEmbedAttachmentsPDF_Individual.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedAttachmentsPDF_Individual.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedAttachmentsPDF_Individual.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedAttachmentsPDF_MergedAttachments
        '
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.Caption = "Combine Attachments into One PDF"
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.Id = "adxRibbonButton_b393145181714c12828f6d552032d2c5"
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.Image = 7
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedAttachmentsPDF_MergedAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedAttachmentsPDF_MergedEmailAttachments
        '
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.Caption = "Combine Attachments and Email into One PDF"
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.Id = "adxRibbonButton_3bcc2ac9fc57487b9600dc9d68a1fee6"
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.Image = 8
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedAttachmentsPDF_MergedEmailAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'objExplorerContext
        '
        Me.objExplorerContext.ContextMenuNames.AddRange(New String() {"Outlook.Explorer.ContextMenuCalendarItem", "Outlook.Explorer.ContextMenuMailItem", "Outlook.Explorer.ContextMenuTaskItem", "Outlook.Explorer.ContextMenuMultipleItems", "Outlook.Explorer.ContextMenuTaskItem"})
        Me.objExplorerContext.Controls.Add(Me.AdxContextSep0)
        Me.objExplorerContext.Controls.Add(Me.cmdSaveAsPDF_C)
        Me.objExplorerContext.Controls.Add(Me.cmdForwardAsPDF_C)
        Me.objExplorerContext.Controls.Add(Me.AdxContextSep2)
        Me.objExplorerContext.Controls.Add(Me.cmdAppendToPDF_C)
        Me.objExplorerContext.Controls.Add(Me.AdxContextSep3)
        Me.objExplorerContext.Controls.Add(Me.cmdEmbedPDFContext)
        Me.objExplorerContext.Controls.Add(Me.AdxContextSep44)
        Me.objExplorerContext.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxContextSep0
        '
        Me.AdxContextSep0.Id = "adxRibbonMenuSeparator_e886ceb741b74eed90b701e5f8e112b9"
        Me.AdxContextSep0.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDF_C
        '
        Me.cmdSaveAsPDF_C.Caption = "Save As PDF"
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdSaveAsPDFPortfolio_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdSaveAsPdfOriginalAttachments_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdSaveAsSeparatePDFs_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.AdxContextSep1)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_CA)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.AdxContextSep4)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineAllIntoOnePDF_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineAllIntoOnePDF_CA)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.AdxRibbonMenuSeparator12)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDF_C)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDF_CA)
        Me.cmdSaveAsPDF_C.Controls.Add(Me.cmdCombineEmailsIntoPdfPortfolio_C)
        Me.cmdSaveAsPDF_C.Id = "adxRibbonMenu_33cbf2bfa2cf4b5aa4259a986412eb4b"
        Me.cmdSaveAsPDF_C.Image = 2
        Me.cmdSaveAsPDF_C.ImageList = Me.ilRibbons16
        Me.cmdSaveAsPDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDF_C.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdSaveAsPDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPDFPortfolio_C
        '
        Me.cmdSaveAsPDFPortfolio_C.Caption = "Save As PDF Portfolio"
        Me.cmdSaveAsPDFPortfolio_C.Id = "adxRibbonButton_d195ad021577474c95d4245600c2eafd"
        Me.cmdSaveAsPDFPortfolio_C.Image = 5
        Me.cmdSaveAsPDFPortfolio_C.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDFPortfolio_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDFPortfolio_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDFPortfolio_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPdfOriginalAttachments_C
        '
        Me.cmdSaveAsPdfOriginalAttachments_C.Caption = "Save as PDF with Original Attachments"
        Me.cmdSaveAsPdfOriginalAttachments_C.Id = "adxRibbonButton_f7bbe26d554349b0a443d3adc935c9c0"
        Me.cmdSaveAsPdfOriginalAttachments_C.Image = 15
        Me.cmdSaveAsPdfOriginalAttachments_C.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPdfOriginalAttachments_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPdfOriginalAttachments_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsSeparatePDFs_C
        '
        Me.cmdSaveAsSeparatePDFs_C.Caption = "Save as Separate PDFs"
        Me.cmdSaveAsSeparatePDFs_C.Id = "adxRibbonButton_5b462855b3b14770adb2c92d78c105b4"
        Me.cmdSaveAsSeparatePDFs_C.Image = 6
        Me.cmdSaveAsSeparatePDFs_C.ImageList = Me.ilRibbons32
        Me.cmdSaveAsSeparatePDFs_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsSeparatePDFs_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsSeparatePDFs_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxContextSep1
        '
        Me.AdxContextSep1.Id = "adxRibbonMenuSeparator_61abd44cb27b432d8965fdd8942dcb14"
        Me.AdxContextSep1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAttachmentsIntoOnePDF_C
        '
        Me.cmdCombineAttachmentsIntoOnePDF_C.Caption = "Combine Attachments into One PDF"
        Me.cmdCombineAttachmentsIntoOnePDF_C.Id = "adxRibbonButton_e5c765ef8c63483a96c9795750579230"
        Me.cmdCombineAttachmentsIntoOnePDF_C.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAttachmentsIntoOnePDF_CA
        '
        Me.cmdCombineAttachmentsIntoOnePDF_CA.Caption = "Combine Attachments into One PDF (Advanced...)"
        Me.cmdCombineAttachmentsIntoOnePDF_CA.Id = "adxRibbonButton_d0b14f0a5b254295bd7ccde5bd030a92"
        Me.cmdCombineAttachmentsIntoOnePDF_CA.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxContextSep4
        '
        Me.AdxContextSep4.Id = "adxRibbonMenuSeparator_6b8d612864bf4989931c55f003522582"
        Me.AdxContextSep4.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAllIntoOnePDF_C
        '
        Me.cmdCombineAllIntoOnePDF_C.Caption = "Combine Email and Attachments into One PDF"
        Me.cmdCombineAllIntoOnePDF_C.Id = "adxRibbonButton_d876af6ee3d14a899141f1899780a24f"
        Me.cmdCombineAllIntoOnePDF_C.Image = 8
        Me.cmdCombineAllIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAllIntoOnePDF_CA
        '
        Me.cmdCombineAllIntoOnePDF_CA.Caption = "Combine Email and Attachments into One PDF (Advanced...)"
        Me.cmdCombineAllIntoOnePDF_CA.Id = "adxRibbonButton_b46e3dca9bbe46cda21e117742524be7"
        Me.cmdCombineAllIntoOnePDF_CA.Image = 8
        Me.cmdCombineAllIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator12
        '
        Me.AdxRibbonMenuSeparator12.Id = "adxRibbonMenuSeparator_0d886ad4d41a4a1ab0e4aa672323447c"
        Me.AdxRibbonMenuSeparator12.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineSelectedItemsIntoOnePDF_C
        '
        Me.cmdCombineSelectedItemsIntoOnePDF_C.Caption = "Combine selected Items into One PDF"
        Me.cmdCombineSelectedItemsIntoOnePDF_C.Id = "adxRibbonButton_9c5189d10d5f428daac48aab0fa6360c"
        Me.cmdCombineSelectedItemsIntoOnePDF_C.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineSelectedItemsIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineSelectedItemsIntoOnePDF_CA
        '
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.Caption = "Combine selected Items into One PDF (Advanced...)"
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.Id = "adxRibbonButton_ed77566b16ad4ea8baa986646dac5ff1"
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineSelectedItemsIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineEmailsIntoPdfPortfolio_C
        '
        Me.cmdCombineEmailsIntoPdfPortfolio_C.Caption = "Combine selected Emails into Pdf Portfolio"
        Me.cmdCombineEmailsIntoPdfPortfolio_C.Id = "adxRibbonButton_5a4185418d41406a9ea27132c310e9b4"
        Me.cmdCombineEmailsIntoPdfPortfolio_C.Image = 14
        Me.cmdCombineEmailsIntoPdfPortfolio_C.ImageList = Me.ilRibbons32
        Me.cmdCombineEmailsIntoPdfPortfolio_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineEmailsIntoPdfPortfolio_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsPDF_C
        '
        Me.cmdForwardAsPDF_C.Caption = "Forward As PDF"
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardAsPDFPortfolio_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardAsPDFWithOriginalAttachments_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardAsSeparatePDFs_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.AdxRibbonMenuSeparator8)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDF_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineAttachmentsIntoOnePDF_CA)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.AdxRibbonMenuSeparator3)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineAllIntoOnePDF_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineAllIntoOnePDF_CA)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.AdxRibbonMenuSeparator9)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoOnePDF_C)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA)
        Me.cmdForwardAsPDF_C.Controls.Add(Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C)
        Me.cmdForwardAsPDF_C.Id = "adxRibbonMenu_9c966c1f98104598b92f72c65e3899fd"
        Me.cmdForwardAsPDF_C.Image = 5
        Me.cmdForwardAsPDF_C.ImageList = Me.ilRibbons16
        Me.cmdForwardAsPDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDF_C.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdForwardAsPDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsPDFPortfolio_C
        '
        Me.cmdForwardAsPDFPortfolio_C.Caption = "Forward as PDF Portfolio"
        Me.cmdForwardAsPDFPortfolio_C.Id = "adxRibbonButton_b0ab8b7be5ab4db591a7361489d1ad71"
        Me.cmdForwardAsPDFPortfolio_C.Image = 5
        Me.cmdForwardAsPDFPortfolio_C.ImageList = Me.ilRibbons32
        Me.cmdForwardAsPDFPortfolio_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFPortfolio_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsPDFPortfolio_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardAsPDFWithOriginalAttachments_C
        '
        Me.cmdForwardAsPDFWithOriginalAttachments_C.Caption = "Forward as PDF with Original Attachments"
        Me.cmdForwardAsPDFWithOriginalAttachments_C.Id = "adxRibbonButton_1fedbbac861e45bfbbfe639a670a4077"
        Me.cmdForwardAsPDFWithOriginalAttachments_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsPDFWithOriginalAttachments_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardAsSeparatePDFs_C
        '
        Me.cmdForwardAsSeparatePDFs_C.Caption = "Forward as Separate PDFs"
        Me.cmdForwardAsSeparatePDFs_C.Id = "adxRibbonButton_cf934a4905104bc8a0d98727fd4ca9d6"
        Me.cmdForwardAsSeparatePDFs_C.Image = 6
        Me.cmdForwardAsSeparatePDFs_C.ImageList = Me.ilRibbons32
        Me.cmdForwardAsSeparatePDFs_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardAsSeparatePDFs_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardAsSeparatePDFs_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator8
        '
        Me.AdxRibbonMenuSeparator8.Id = "adxRibbonMenuSeparator_7709eaba13b24c8790880bb35138a72b"
        Me.AdxRibbonMenuSeparator8.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAttachmentsIntoOnePDF_C
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.Caption = "Combine Attachments into One PDF"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.Id = "adxRibbonButton_b67f6679ad78466eb37d12ab4cd65c0b"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAttachmentsIntoOnePDF_CA
        '
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.Caption = "Combine Attachments into One PDF (Advanced...)"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.Id = "adxRibbonButton_c32b46cb99104544831daa2e2ecd16b2"
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.Image = 7
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAttachmentsIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator3
        '
        Me.AdxRibbonMenuSeparator3.Id = "adxRibbonMenuSeparator_57afb57e651149a7a625d48c15368d00"
        Me.AdxRibbonMenuSeparator3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineAllIntoOnePDF_C
        '
        Me.cmdForwardCombineAllIntoOnePDF_C.Caption = "Combine All into One PDF"
        Me.cmdForwardCombineAllIntoOnePDF_C.Id = "adxRibbonButton_699c0bfcad0b4be58b835617aad8734a"
        Me.cmdForwardCombineAllIntoOnePDF_C.Image = 8
        Me.cmdForwardCombineAllIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineAllIntoOnePDF_CA
        '
        Me.cmdForwardCombineAllIntoOnePDF_CA.Caption = "Combine All into One PDF (Advanced...)"
        Me.cmdForwardCombineAllIntoOnePDF_CA.Id = "adxRibbonButton_61308abdde214fc8b3406ba4c0b83583"
        Me.cmdForwardCombineAllIntoOnePDF_CA.Image = 8
        Me.cmdForwardCombineAllIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineAllIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineAllIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineAllIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator9
        '
        Me.AdxRibbonMenuSeparator9.Id = "adxRibbonMenuSeparator_3d03a266d9354fe9b98ed0d3c3436375"
        Me.AdxRibbonMenuSeparator9.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdForwardCombineSelectedItemsIntoOnePDF_C
        '
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.Caption = "Combine selected Items into One PDF"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.Id = "adxRibbonButton_16faed6fb99b4de4a8efd9440ed2810c"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.Image = 9
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineSelectedItemsIntoOnePDF_CA
        '
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.Caption = "Combine selected Items into One PDF (Advanced...)"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.Id = "adxRibbonButton_b7062bb62f17447e9bf8b2db473e04b0"
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.Image = 9
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdForwardCombineSelectedItemsIntoOnePDF_CA.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdForwardCombineSelectedItemsIntoPdfPortfolio_C
        '
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Caption = "Combine selected Items into Pdf Portfolio"
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Id = "adxRibbonButton_6614add3e59146a7a7426df585e98831"
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Image = 14
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.ImageList = Me.ilRibbons32
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxContextSep2
        '
        Me.AdxContextSep2.Id = "adxRibbonMenuSeparator_5c1f4225259340d29369508fa0cc6ec3"
        Me.AdxContextSep2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdAppendToPDF_C
        '
        Me.cmdAppendToPDF_C.Caption = "Append to Existing PDF"
        Me.cmdAppendToPDF_C.Controls.Add(Me.cmdAddAsPdfPages_C)
        Me.cmdAppendToPDF_C.Controls.Add(Me.cmdAddAsPdfPagesAndAttachments_C)
        Me.cmdAppendToPDF_C.Controls.Add(Me.cmdAddAsAttachmentPdfFile_C)
        Me.cmdAppendToPDF_C.Controls.Add(Me.cmdAddAsAttachmentMsgFile_C)
        Me.cmdAppendToPDF_C.Controls.Add(Me.cmdAddAsOriginalAttachments_C)
        Me.cmdAppendToPDF_C.Id = "adxRibbonMenu_7125edd1534f4eaf853b6dc8239cdb62"
        Me.cmdAppendToPDF_C.Image = 4
        Me.cmdAppendToPDF_C.ImageList = Me.ilRibbons16
        Me.cmdAppendToPDF_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAppendToPDF_C.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdAppendToPDF_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdAddAsPdfPages_C
        '
        Me.cmdAddAsPdfPages_C.Caption = "As PDF Pages"
        Me.cmdAddAsPdfPages_C.Id = "adxRibbonButton_165e5c2d990d46268b55eaacf33a782a"
        Me.cmdAddAsPdfPages_C.Image = 10
        Me.cmdAddAsPdfPages_C.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPages_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPages_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPages_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsPdfPagesAndAttachments_C
        '
        Me.cmdAddAsPdfPagesAndAttachments_C.Caption = "As PDF Pages and Embedded Attachments"
        Me.cmdAddAsPdfPagesAndAttachments_C.Id = "adxRibbonButton_67562a8ff2b54225a76df09244547f43"
        Me.cmdAddAsPdfPagesAndAttachments_C.Image = 16
        Me.cmdAddAsPdfPagesAndAttachments_C.ImageList = Me.ilRibbons32
        Me.cmdAddAsPdfPagesAndAttachments_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsPdfPagesAndAttachments_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsPdfPagesAndAttachments_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentPdfFile_C
        '
        Me.cmdAddAsAttachmentPdfFile_C.Caption = "As an Attachment (PDF Portfolio file)"
        Me.cmdAddAsAttachmentPdfFile_C.Id = "adxRibbonButton_133365fd1263483eaab7877766a2110f"
        Me.cmdAddAsAttachmentPdfFile_C.Image = 11
        Me.cmdAddAsAttachmentPdfFile_C.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentPdfFile_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentPdfFile_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentPdfFile_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsAttachmentMsgFile_C
        '
        Me.cmdAddAsAttachmentMsgFile_C.Caption = "As an Attachment (MSG Email file)"
        Me.cmdAddAsAttachmentMsgFile_C.Id = "adxRibbonButton_5a5556c86d67402e8fb3ed8e3d43c18d"
        Me.cmdAddAsAttachmentMsgFile_C.Image = 12
        Me.cmdAddAsAttachmentMsgFile_C.ImageList = Me.ilRibbons32
        Me.cmdAddAsAttachmentMsgFile_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsAttachmentMsgFile_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsAttachmentMsgFile_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdAddAsOriginalAttachments_C
        '
        Me.cmdAddAsOriginalAttachments_C.Caption = "As Original Attachments"
        Me.cmdAddAsOriginalAttachments_C.Id = "adxRibbonButton_2d0a226128c94a97b3976212b45303c4"
        Me.cmdAddAsOriginalAttachments_C.Image = 13
        Me.cmdAddAsOriginalAttachments_C.ImageList = Me.ilRibbons32
        Me.cmdAddAsOriginalAttachments_C.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdAddAsOriginalAttachments_C.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdAddAsOriginalAttachments_C.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxContextSep3
        '
        Me.AdxContextSep3.Id = "adxRibbonMenuSeparator_07361312c27446ef8ce8af1903b1f21b"
        Me.AdxContextSep3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdEmbedPDFContext
        '
        Me.cmdEmbedPDFContext.Caption = "Embed as PDF"
        Me.cmdEmbedPDFContext.Controls.Add(Me.cmdEmbedContextPDF_Individual)
        Me.cmdEmbedPDFContext.Controls.Add(Me.cmdEmbedContextPDF_MergedAttachments)
        Me.cmdEmbedPDFContext.Controls.Add(Me.cmdEmbedContextPDF_MergedEmailAttachments)
        Me.cmdEmbedPDFContext.Controls.Add(Me.AdxRibbonMenuSeparator19)
        Me.cmdEmbedPDFContext.Controls.Add(Me.cmdResetContext)
        Me.cmdEmbedPDFContext.Id = "adxRibbonMenu_b5715ee886f845f8a173e918c4f0d3a1"
        Me.cmdEmbedPDFContext.Image = 3
        Me.cmdEmbedPDFContext.ImageList = Me.ilRibbons16
        Me.cmdEmbedPDFContext.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedPDFContext.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdEmbedPDFContext.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdEmbedContextPDF_Individual
        '
        Me.cmdEmbedContextPDF_Individual.Caption = "Convert Attachments to Individual PDFs"
        Me.cmdEmbedContextPDF_Individual.Id = "adxRibbonButton_a6ed4ab4ac9140679b54f4bcab6f860b"
        Me.cmdEmbedContextPDF_Individual.Image = 6
        Me.cmdEmbedContextPDF_Individual.ImageList = Me.ilRibbons32
        Me.cmdEmbedContextPDF_Individual.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedContextPDF_Individual.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedContextPDF_Individual.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedContextPDF_MergedAttachments
        '
        Me.cmdEmbedContextPDF_MergedAttachments.Caption = "Combine Attachments into One PDF"
        Me.cmdEmbedContextPDF_MergedAttachments.Id = "adxRibbonButton_d10e89ebd38348a6ad13a2fe6c9232e7"
        Me.cmdEmbedContextPDF_MergedAttachments.Image = 7
        Me.cmdEmbedContextPDF_MergedAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedContextPDF_MergedAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedContextPDF_MergedAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedContextPDF_MergedAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdEmbedContextPDF_MergedEmailAttachments
        '
        Me.cmdEmbedContextPDF_MergedEmailAttachments.Caption = "Combine Attachments and Email into One PDF"
        Me.cmdEmbedContextPDF_MergedEmailAttachments.Id = "adxRibbonButton_8329b1a8ced945fe99dfc707fa303340"
        Me.cmdEmbedContextPDF_MergedEmailAttachments.Image = 8
        Me.cmdEmbedContextPDF_MergedEmailAttachments.ImageList = Me.ilRibbons32
        Me.cmdEmbedContextPDF_MergedEmailAttachments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdEmbedContextPDF_MergedEmailAttachments.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdEmbedContextPDF_MergedEmailAttachments.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenuSeparator19
        '
        Me.AdxRibbonMenuSeparator19.Id = "adxRibbonMenuSeparator_84cb7cff825c4a08bb38cd258ab974ae"
        Me.AdxRibbonMenuSeparator19.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdResetContext
        '
        Me.cmdResetContext.Caption = "Reset"
        Me.cmdResetContext.Id = "adxRibbonButton_2f9bdca197334572b3f7ca5c7378c4cb"
        Me.cmdResetContext.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdResetContext.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdResetContext.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxContextSep44
        '
        Me.AdxContextSep44.Id = "adxRibbonMenuSeparator_334d12df05bf47fcac39df711276ab41"
        Me.AdxContextSep44.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'objFolderContext
        '
        Me.objFolderContext.ContextMenuNames.AddRange(New String() {"Outlook.Explorer.ContextMenuFolder"})
        Me.objFolderContext.Controls.Add(Me.AdxRibbonMenuSeparator13)
        Me.objFolderContext.Controls.Add(Me.cmdSaveAsPDF_F)
        Me.objFolderContext.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator13
        '
        Me.AdxRibbonMenuSeparator13.Caption = "sep_folder_0"
        Me.AdxRibbonMenuSeparator13.Id = "adxRibbonMenuSeparator_996623d003164740907d258682a4e2e8"
        Me.AdxRibbonMenuSeparator13.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDF_F
        '
        Me.cmdSaveAsPDF_F.Caption = "Save as PDF"
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdSaveAsPDFPortfolio_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdSaveAsPdfOriginalAttachments_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdSaveAsSeparatePDFs_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.sep_folder_1)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdCombineAttachmentsIntoOnePDF_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdCombineAllIntoOnePDF_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.sep_folder_2)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDF_F)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdCombineSelectedItemsIntoOnePDF_FA)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.sep_folder_3)
        Me.cmdSaveAsPDF_F.Controls.Add(Me.cmdCombineEmailsIntoPdfPortfolio_F)
        Me.cmdSaveAsPDF_F.Id = "adxRibbonMenu_371ea3f338964e12ab2f47664d49542e"
        Me.cmdSaveAsPDF_F.Image = 1
        Me.cmdSaveAsPDF_F.ImageList = Me.ilRibbons16
        Me.cmdSaveAsPDF_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDF_F.ItemSize = AddinExpress.MSO.ADXRibbonXItemSize.adxRibbonXItemSizeLarge
        Me.cmdSaveAsPDF_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsPDFPortfolio_F
        '
        Me.cmdSaveAsPDFPortfolio_F.Caption = "Save as PDF with Original Attachments Inside (Portfolio)"
        Me.cmdSaveAsPDFPortfolio_F.Id = "adxRibbonButton_4780705c4a2c4cb29d7f36a276306a9b"
        Me.cmdSaveAsPDFPortfolio_F.Image = 5
        Me.cmdSaveAsPDFPortfolio_F.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPDFPortfolio_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPDFPortfolio_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsPDFPortfolio_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdSaveAsPdfOriginalAttachments_F
        '
        Me.cmdSaveAsPdfOriginalAttachments_F.Caption = "Save as PDF with Original Attachments Outside"
        Me.cmdSaveAsPdfOriginalAttachments_F.Id = "adxRibbonButton_f0614cb42c274f54883d8169fd1fdb9e"
        Me.cmdSaveAsPdfOriginalAttachments_F.Image = 15
        Me.cmdSaveAsPdfOriginalAttachments_F.ImageList = Me.ilRibbons32
        Me.cmdSaveAsPdfOriginalAttachments_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsPdfOriginalAttachments_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdSaveAsSeparatePDFs_F
        '
        Me.cmdSaveAsSeparatePDFs_F.Caption = "Save as PDF with Original Attachments to Separate PDF Files"
        Me.cmdSaveAsSeparatePDFs_F.Id = "adxRibbonButton_9aaddee5b4f24035b345c6cd76e9e919"
        Me.cmdSaveAsSeparatePDFs_F.Image = 6
        Me.cmdSaveAsSeparatePDFs_F.ImageList = Me.ilRibbons32
        Me.cmdSaveAsSeparatePDFs_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdSaveAsSeparatePDFs_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdSaveAsSeparatePDFs_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sep_folder_1
        '
        Me.sep_folder_1.Id = "adxRibbonMenuSeparator_05287a04cff04e53a4f17fd6fd5ffd11"
        Me.sep_folder_1.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineAttachmentsIntoOnePDF_F
        '
        Me.cmdCombineAttachmentsIntoOnePDF_F.Caption = "Combine Attachments into One Pdf"
        Me.cmdCombineAttachmentsIntoOnePDF_F.Id = "adxRibbonButton_d6af38099b634abf8a31c3c191a91bee"
        Me.cmdCombineAttachmentsIntoOnePDF_F.Image = 7
        Me.cmdCombineAttachmentsIntoOnePDF_F.ImageList = Me.ilRibbons32
        Me.cmdCombineAttachmentsIntoOnePDF_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAttachmentsIntoOnePDF_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAttachmentsIntoOnePDF_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineAllIntoOnePDF_F
        '
        Me.cmdCombineAllIntoOnePDF_F.Caption = "Combine Email and Attachments into One Pdf"
        Me.cmdCombineAllIntoOnePDF_F.Id = "adxRibbonButton_91aed7fde4be4dc9a77cf045338d8e77"
        Me.cmdCombineAllIntoOnePDF_F.Image = 8
        Me.cmdCombineAllIntoOnePDF_F.ImageList = Me.ilRibbons32
        Me.cmdCombineAllIntoOnePDF_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineAllIntoOnePDF_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineAllIntoOnePDF_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'sep_folder_2
        '
        Me.sep_folder_2.Id = "adxRibbonMenuSeparator_3dccc510f85f4d009e50b4e0127d5467"
        Me.sep_folder_2.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineSelectedItemsIntoOnePDF_F
        '
        Me.cmdCombineSelectedItemsIntoOnePDF_F.Caption = "Combine All Items into One PDF"
        Me.cmdCombineSelectedItemsIntoOnePDF_F.Id = "adxRibbonButton_183934f78de448babc58b846760f1cb1"
        Me.cmdCombineSelectedItemsIntoOnePDF_F.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDF_F.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDF_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDF_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineSelectedItemsIntoOnePDF_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'cmdCombineSelectedItemsIntoOnePDF_FA
        '
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.Caption = "Combine All Items into One PDF (Advanced...)"
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.Id = "adxRibbonButton_772342de63a44b2ebc2235996c2c5d13"
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.Image = 9
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.ImageList = Me.ilRibbons32
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineSelectedItemsIntoOnePDF_FA.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'sep_folder_3
        '
        Me.sep_folder_3.Id = "adxRibbonMenuSeparator_e167f1c9916343a89ee239936aca1049"
        Me.sep_folder_3.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        '
        'cmdCombineEmailsIntoPdfPortfolio_F
        '
        Me.cmdCombineEmailsIntoPdfPortfolio_F.Caption = "Combine All Items into a PDF Portfolio"
        Me.cmdCombineEmailsIntoPdfPortfolio_F.Id = "adxRibbonButton_b71888e14af8425fb1edcba61854c606"
        Me.cmdCombineEmailsIntoPdfPortfolio_F.Image = 14
        Me.cmdCombineEmailsIntoPdfPortfolio_F.ImageList = Me.ilRibbons32
        Me.cmdCombineEmailsIntoPdfPortfolio_F.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmdCombineEmailsIntoPdfPortfolio_F.Ribbons = CType(16777216L, AddinExpress.MSO.ADXRibbons)
        Me.cmdCombineEmailsIntoPdfPortfolio_F.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'DEOAddinModule
        '
        Me.AddinName = "PeldeNor Email to PDF Add-in"
        Me.Description = "Save Emails and Attachments to PDFs in Microsoft Outlook"
        Me.DisplayAlerts = False
        Me.SupportedApps = CType(AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook, AddinExpress.MSO.ADXOfficeHostApp)

    End Sub

End Class
