Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Output", "pdf")
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Page Setup", "page")
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF from Zip, Tiff, Msg, Eml, Mbox", "convert")
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Shell Integration", "menu")
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Watermark", "watermark")
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Security", "security")
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Page Bates Numbering", "bates")
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF File Identifier", "bates")
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Automation", "automation")
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Digital Signature", "signature")
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Compression", "compression")
        Dim ListViewItem12 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("PDF Overwrite Policy", "overwrite")
        Dim ListViewItem13 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Merging additional PDFs", "merge")
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.OptionAppendNewFile = New System.Windows.Forms.RadioButton()
        Me.OptionAppendExisting = New System.Windows.Forms.RadioButton()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.optMsgPortfolio = New System.Windows.Forms.RadioButton()
        Me.optMsgNone = New System.Windows.Forms.RadioButton()
        Me.optMsgOnePDF = New System.Windows.Forms.RadioButton()
        Me.optMsgOwnPDFs = New System.Windows.Forms.RadioButton()
        Me.optZipPortfolio = New System.Windows.Forms.RadioButton()
        Me.optZipOnePDF = New System.Windows.Forms.RadioButton()
        Me.optZipOwnPDFs = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbEmailPortfolioName = New System.Windows.Forms.TextBox()
        Me.optEmailPortfolio = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbEmailOnePDFName = New System.Windows.Forms.TextBox()
        Me.optEmailOnePDF = New System.Windows.Forms.RadioButton()
        Me.optEmailOwnPDFs = New System.Windows.Forms.RadioButton()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.il17 = New System.Windows.Forms.ImageList(Me.components)
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabPdfOutput = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.chkRetainExistingBookmarksInCombinedPdf = New System.Windows.Forms.CheckBox()
        Me.chkFlattenFormFields = New System.Windows.Forms.CheckBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.chkAddBookmark = New System.Windows.Forms.CheckBox()
        Me.chkInsertFolderTitleInPDF = New System.Windows.Forms.CheckBox()
        Me.chkDiscardMessageHeaders = New System.Windows.Forms.CheckBox()
        Me.chkAddPagesCountInBookmark = New System.Windows.Forms.CheckBox()
        Me.chkEmbedUnsupportedFilesInOriginalFormat = New System.Windows.Forms.CheckBox()
        Me.chkIncludeSubFolders = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboPDFA = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cboPDFNamingScheme = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblDateFormatToUse = New System.Windows.Forms.Label()
        Me.cboDateFormat = New System.Windows.Forms.ComboBox()
        Me.gbExcel = New System.Windows.Forms.GroupBox()
        Me.chkExcelCenterVertically = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkExcelCenterHorizontally = New System.Windows.Forms.CheckBox()
        Me.chkExcelPrintHeadings = New System.Windows.Forms.CheckBox()
        Me.chkExcelPrintGridlines = New System.Windows.Forms.CheckBox()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.optEncryptedPdfPromptPassword = New System.Windows.Forms.RadioButton()
        Me.optEncryptedPdfEmbedAsAttachments = New System.Windows.Forms.RadioButton()
        Me.optEncryptedPdfIgnore = New System.Windows.Forms.RadioButton()
        Me.tabPageSetup = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkOverwritePageSetup = New System.Windows.Forms.CheckBox()
        Me.optOrientationPortrait = New System.Windows.Forms.RadioButton()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblPaperSize = New System.Windows.Forms.Label()
        Me.optOrientationLandscape = New System.Windows.Forms.RadioButton()
        Me.cboPaperSize = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optFileNameTop = New System.Windows.Forms.RadioButton()
        Me.optFileNameBottom = New System.Windows.Forms.RadioButton()
        Me.chkPrintFileNameInHeader = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkAddTitleCaption = New System.Windows.Forms.CheckBox()
        Me.tbTitleCaption = New System.Windows.Forms.TextBox()
        Me.optTitleCaptionHeader = New System.Windows.Forms.RadioButton()
        Me.optTitleCaptionFooter = New System.Windows.Forms.RadioButton()
        Me.gbPageNumber = New System.Windows.Forms.GroupBox()
        Me.optBottomRight = New System.Windows.Forms.RadioButton()
        Me.optBottomLeft = New System.Windows.Forms.RadioButton()
        Me.optTopLeft = New System.Windows.Forms.RadioButton()
        Me.chkAddPageNumber = New System.Windows.Forms.CheckBox()
        Me.optTopRight = New System.Windows.Forms.RadioButton()
        Me.optBottomCenter = New System.Windows.Forms.RadioButton()
        Me.optTopCenter = New System.Windows.Forms.RadioButton()
        Me.tabZip = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.optMboxMergeAllWithoutAttachments = New System.Windows.Forms.RadioButton()
        Me.optMboxMergeAllWithAttachmentsEmbedded = New System.Windows.Forms.RadioButton()
        Me.optMboxMergeAllWithAttachments = New System.Windows.Forms.RadioButton()
        Me.optMboxEmbedAttachments = New System.Windows.Forms.RadioButton()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.optMboxIgnoreAttachments = New System.Windows.Forms.RadioButton()
        Me.optMboxOwnPdf = New System.Windows.Forms.RadioButton()
        Me.optMboxOnePdf = New System.Windows.Forms.RadioButton()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.optTiFFOnePDF = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optTiFFOwnPDFs = New System.Windows.Forms.RadioButton()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.tabShell = New System.Windows.Forms.TabPage()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.chkWin11ClassicMenu = New System.Windows.Forms.CheckBox()
        Me.panelConvertToPDFAndEmail = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.chkZipFileToPDFOpenFolder = New System.Windows.Forms.CheckBox()
        Me.chkShowContextMenuQuickPDF = New System.Windows.Forms.CheckBox()
        Me.chkShowContextMenuEmailPDF = New System.Windows.Forms.CheckBox()
        Me.chkShowContextMenuAppendPDF = New System.Windows.Forms.CheckBox()
        Me.chkZipFileToPDFSubfolder = New System.Windows.Forms.CheckBox()
        Me.tabWatermark = New System.Windows.Forms.TabPage()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.lbTemplatesWatermark = New System.Windows.Forms.ListBox()
        Me.cbEditWatermark = New System.Windows.Forms.Button()
        Me.cbNewWatermark = New System.Windows.Forms.Button()
        Me.cbRemoveWatermark = New System.Windows.Forms.Button()
        Me.cboTemplatesWatermark = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.chkWatermarkAutoPdf = New System.Windows.Forms.CheckBox()
        Me.chkWatermarkPdfAppended = New System.Windows.Forms.CheckBox()
        Me.chkWatermarkPdfEmailed = New System.Windows.Forms.CheckBox()
        Me.chkWatermarkPdfFileSystem = New System.Windows.Forms.CheckBox()
        Me.tabSecurity = New System.Windows.Forms.TabPage()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lbTemplatesSecurity = New System.Windows.Forms.ListBox()
        Me.cbEditSecurity = New System.Windows.Forms.Button()
        Me.cbNewSecurity = New System.Windows.Forms.Button()
        Me.cbRemoveSecurity = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cboTemplatesSecurity = New System.Windows.Forms.ComboBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.GroupBox25 = New System.Windows.Forms.GroupBox()
        Me.optEncryptAll = New System.Windows.Forms.CheckBox()
        Me.optEncryptContent = New System.Windows.Forms.CheckBox()
        Me.optEncryptMetadata = New System.Windows.Forms.CheckBox()
        Me.optEncryptEmbeddedFiles = New System.Windows.Forms.CheckBox()
        Me.lblEncryptionAlgorithm = New System.Windows.Forms.Label()
        Me.GroupBox24 = New System.Windows.Forms.GroupBox()
        Me.optRC4_128 = New System.Windows.Forms.RadioButton()
        Me.optAES_128 = New System.Windows.Forms.RadioButton()
        Me.optRC4_40 = New System.Windows.Forms.RadioButton()
        Me.optAES_256 = New System.Windows.Forms.RadioButton()
        Me.chkAdvancedEncryptionSettings = New System.Windows.Forms.CheckBox()
        Me.chkSecurityAutoPdf = New System.Windows.Forms.CheckBox()
        Me.chkSecurityPdfAppended = New System.Windows.Forms.CheckBox()
        Me.chkSecurityPdfEmailed = New System.Windows.Forms.CheckBox()
        Me.chkSecurityPdfFileSystem = New System.Windows.Forms.CheckBox()
        Me.tabBates = New System.Windows.Forms.TabPage()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.lbTemplatesBates = New System.Windows.Forms.ListBox()
        Me.cbEditBates = New System.Windows.Forms.Button()
        Me.cbNewBates = New System.Windows.Forms.Button()
        Me.cbDeleteBates = New System.Windows.Forms.Button()
        Me.cboTemplatesBates = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkBatesAutoPdf = New System.Windows.Forms.CheckBox()
        Me.chkBatesPdfAppended = New System.Windows.Forms.CheckBox()
        Me.chkBatesPdfEmailed = New System.Windows.Forms.CheckBox()
        Me.chkBatesPdfFileSystem = New System.Windows.Forms.CheckBox()
        Me.tpUniqueIdentifier = New System.Windows.Forms.TabPage()
        Me.gbIdentifier = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.gpCounter = New System.Windows.Forms.GroupBox()
        Me.tbCounter = New System.Windows.Forms.TextBox()
        Me.cbResetCounter = New System.Windows.Forms.Button()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.optAllPages = New System.Windows.Forms.RadioButton()
        Me.optFirstPage = New System.Windows.Forms.RadioButton()
        Me.tbDigits = New System.Windows.Forms.TextBox()
        Me.chkUniqueIdentifier = New System.Windows.Forms.CheckBox()
        Me.lblDigits = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.GroupBox27 = New System.Windows.Forms.GroupBox()
        Me.optIdentifierBottomRight = New System.Windows.Forms.RadioButton()
        Me.optIdentifierBottomCenter = New System.Windows.Forms.RadioButton()
        Me.optIdentifierTopLeft = New System.Windows.Forms.RadioButton()
        Me.optIdentifierTopRight = New System.Windows.Forms.RadioButton()
        Me.optIdentifierBottomLeft = New System.Windows.Forms.RadioButton()
        Me.optIdentifierTopCenter = New System.Windows.Forms.RadioButton()
        Me.cboFonts = New System.Windows.Forms.ComboBox()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.cboSize = New System.Windows.Forms.ComboBox()
        Me.tbSuffix = New System.Windows.Forms.TextBox()
        Me.lblSuffix = New System.Windows.Forms.Label()
        Me.tbPrefix = New System.Windows.Forms.TextBox()
        Me.lblPrefix = New System.Windows.Forms.Label()
        Me.lblPlacement = New System.Windows.Forms.Label()
        Me.tbStart = New System.Windows.Forms.TextBox()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.tabAutomation = New System.Windows.Forms.TabPage()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.lblUpgradeRequired = New System.Windows.Forms.Label()
        Me.chkEnableAutomation = New System.Windows.Forms.CheckBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lvFolders = New System.Windows.Forms.ListView()
        Me.colFolder = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colExtensions = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colOutputFolder = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.lblUpgradeNow = New System.Windows.Forms.LinkLabel()
        Me.tabDigitalSignature = New System.Windows.Forms.TabPage()
        Me.GroupBox21 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblSignatureLogoSize = New System.Windows.Forms.Label()
        Me.cmdDeleteCRTfile = New System.Windows.Forms.Button()
        Me.cbDeleteImageFile = New System.Windows.Forms.Button()
        Me.chkImprintDateToSignature = New System.Windows.Forms.CheckBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.tbLocation = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.tbReason = New System.Windows.Forms.TextBox()
        Me.tbSignatureImagePath = New System.Windows.Forms.TextBox()
        Me.cbChooseImageFile = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmdChooseCRTfile = New System.Windows.Forms.Button()
        Me.tbCRTFile = New System.Windows.Forms.TextBox()
        Me.logoSignature = New System.Windows.Forms.PictureBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cbDeleteSignatureFile = New System.Windows.Forms.Button()
        Me.chkAddSignature = New System.Windows.Forms.CheckBox()
        Me.chkSignatureAutoPdf = New System.Windows.Forms.CheckBox()
        Me.chkSignaturePdfAppended = New System.Windows.Forms.CheckBox()
        Me.chkSignaturePdfEmailed = New System.Windows.Forms.CheckBox()
        Me.chkSignaturePdfFileSystem = New System.Windows.Forms.CheckBox()
        Me.lblSignaturePassword = New System.Windows.Forms.Label()
        Me.tbSignaturePassword = New System.Windows.Forms.TextBox()
        Me.lblChoosePFX = New System.Windows.Forms.Label()
        Me.cbChooseSignatureFile = New System.Windows.Forms.Button()
        Me.tbSignaturePath = New System.Windows.Forms.TextBox()
        Me.tabCompression = New System.Windows.Forms.TabPage()
        Me.GroupBox22 = New System.Windows.Forms.GroupBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.chkEnableImageDpi = New System.Windows.Forms.CheckBox()
        Me.cboImageDPI = New System.Windows.Forms.ComboBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.tabOverwrite = New System.Windows.Forms.TabPage()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.optRenameExistingFileAsBak = New System.Windows.Forms.RadioButton()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.optKeepExistingPdf = New System.Windows.Forms.RadioButton()
        Me.optOverwritePdf = New System.Windows.Forms.RadioButton()
        Me.gbAppendExistingPDF = New System.Windows.Forms.GroupBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tabMergingPdfs = New System.Windows.Forms.TabPage()
        Me.chkEmbedPdfsEOF = New System.Windows.Forms.CheckBox()
        Me.chkEmbedPdfsBOF = New System.Windows.Forms.CheckBox()
        Me.lbEOF = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lbBOF = New System.Windows.Forms.ListView()
        Me.colFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cbUpEof = New System.Windows.Forms.Button()
        Me.cbRemoveEof = New System.Windows.Forms.Button()
        Me.cbDownEof = New System.Windows.Forms.Button()
        Me.cbUpBof = New System.Windows.Forms.Button()
        Me.cbRemoveBof = New System.Windows.Forms.Button()
        Me.cmdAddEof = New System.Windows.Forms.Button()
        Me.cbDownBof = New System.Windows.Forms.Button()
        Me.cmdAddBof = New System.Windows.Forms.Button()
        Me.lblLearnAttachmentTypes = New System.Windows.Forms.LinkLabel()
        Me.cmdLicense = New System.Windows.Forms.Button()
        Me.lblPurchase = New System.Windows.Forms.LinkLabel()
        Me.lblFAQs = New System.Windows.Forms.LinkLabel()
        Me.lblHelp = New System.Windows.Forms.LinkLabel()
        Me.lblHomePage = New System.Windows.Forms.LinkLabel()
        Me.chkNewUpdate = New System.Windows.Forms.LinkLabel()
        Me.lvMains = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chkIncludeCC = New System.Windows.Forms.CheckBox()
        Me.chkIncludeBCC = New System.Windows.Forms.CheckBox()
        Me.tabMain.SuspendLayout()
        Me.tabPdfOutput.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbExcel.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.tabPageSetup.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbPageNumber.SuspendLayout()
        Me.tabZip.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.tabShell.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.panelConvertToPDFAndEmail.SuspendLayout()
        Me.tabWatermark.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.tabSecurity.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.GroupBox25.SuspendLayout()
        Me.GroupBox24.SuspendLayout()
        Me.tabBates.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.tpUniqueIdentifier.SuspendLayout()
        Me.gbIdentifier.SuspendLayout()
        Me.gpCounter.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox27.SuspendLayout()
        Me.tabAutomation.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.tabDigitalSignature.SuspendLayout()
        Me.GroupBox21.SuspendLayout()
        CType(Me.logoSignature, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCompression.SuspendLayout()
        Me.GroupBox22.SuspendLayout()
        Me.tabOverwrite.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.gbAppendExistingPDF.SuspendLayout()
        Me.tabMergingPdfs.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdSave
        '
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.Location = New System.Drawing.Point(703, 482)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(109, 28)
        Me.cmdSave.TabIndex = 10
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'OptionAppendNewFile
        '
        Me.OptionAppendNewFile.AutoSize = True
        Me.OptionAppendNewFile.Location = New System.Drawing.Point(20, 54)
        Me.OptionAppendNewFile.Name = "OptionAppendNewFile"
        Me.OptionAppendNewFile.Size = New System.Drawing.Size(105, 17)
        Me.OptionAppendNewFile.TabIndex = 2
        Me.OptionAppendNewFile.TabStop = True
        Me.OptionAppendNewFile.Text = "Output a new file"
        Me.OptionAppendNewFile.UseVisualStyleBackColor = True
        '
        'OptionAppendExisting
        '
        Me.OptionAppendExisting.AutoSize = True
        Me.OptionAppendExisting.Location = New System.Drawing.Point(20, 31)
        Me.OptionAppendExisting.Name = "OptionAppendExisting"
        Me.OptionAppendExisting.Size = New System.Drawing.Size(149, 17)
        Me.OptionAppendExisting.TabIndex = 1
        Me.OptionAppendExisting.TabStop = True
        Me.OptionAppendExisting.Text = "Output to the existing PDF"
        Me.OptionAppendExisting.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(818, 482)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(109, 28)
        Me.cmdExit.TabIndex = 11
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'optMsgPortfolio
        '
        Me.optMsgPortfolio.AutoSize = True
        Me.optMsgPortfolio.Location = New System.Drawing.Point(18, 70)
        Me.optMsgPortfolio.Name = "optMsgPortfolio"
        Me.optMsgPortfolio.Size = New System.Drawing.Size(164, 17)
        Me.optMsgPortfolio.TabIndex = 2
        Me.optMsgPortfolio.TabStop = True
        Me.optMsgPortfolio.Text = "Embed Attachments into PDF"
        Me.optMsgPortfolio.UseVisualStyleBackColor = True
        '
        'optMsgNone
        '
        Me.optMsgNone.AutoSize = True
        Me.optMsgNone.Location = New System.Drawing.Point(18, 93)
        Me.optMsgNone.Name = "optMsgNone"
        Me.optMsgNone.Size = New System.Drawing.Size(117, 17)
        Me.optMsgNone.TabIndex = 3
        Me.optMsgNone.TabStop = True
        Me.optMsgNone.Text = "Ignore Attachments"
        Me.optMsgNone.UseVisualStyleBackColor = True
        '
        'optMsgOnePDF
        '
        Me.optMsgOnePDF.AutoSize = True
        Me.optMsgOnePDF.Location = New System.Drawing.Point(18, 47)
        Me.optMsgOnePDF.Name = "optMsgOnePDF"
        Me.optMsgOnePDF.Size = New System.Drawing.Size(249, 17)
        Me.optMsgOnePDF.TabIndex = 1
        Me.optMsgOnePDF.TabStop = True
        Me.optMsgOnePDF.Text = "Merge Email and Attachments into One PDF file"
        Me.optMsgOnePDF.UseVisualStyleBackColor = True
        '
        'optMsgOwnPDFs
        '
        Me.optMsgOwnPDFs.AutoSize = True
        Me.optMsgOwnPDFs.Location = New System.Drawing.Point(18, 24)
        Me.optMsgOwnPDFs.Name = "optMsgOwnPDFs"
        Me.optMsgOwnPDFs.Size = New System.Drawing.Size(206, 17)
        Me.optMsgOwnPDFs.TabIndex = 0
        Me.optMsgOwnPDFs.TabStop = True
        Me.optMsgOwnPDFs.Text = "Convert Attachments to Own PDF files"
        Me.optMsgOwnPDFs.UseVisualStyleBackColor = True
        '
        'optZipPortfolio
        '
        Me.optZipPortfolio.AutoSize = True
        Me.optZipPortfolio.Location = New System.Drawing.Point(18, 70)
        Me.optZipPortfolio.Name = "optZipPortfolio"
        Me.optZipPortfolio.Size = New System.Drawing.Size(126, 17)
        Me.optZipPortfolio.TabIndex = 2
        Me.optZipPortfolio.TabStop = True
        Me.optZipPortfolio.Text = "Embed Files into PDF"
        Me.optZipPortfolio.UseVisualStyleBackColor = True
        '
        'optZipOnePDF
        '
        Me.optZipOnePDF.AutoSize = True
        Me.optZipOnePDF.Location = New System.Drawing.Point(18, 47)
        Me.optZipOnePDF.Name = "optZipOnePDF"
        Me.optZipOnePDF.Size = New System.Drawing.Size(152, 17)
        Me.optZipOnePDF.TabIndex = 1
        Me.optZipOnePDF.TabStop = True
        Me.optZipOnePDF.Text = "Merge All into One PDF file"
        Me.optZipOnePDF.UseVisualStyleBackColor = True
        '
        'optZipOwnPDFs
        '
        Me.optZipOwnPDFs.AutoSize = True
        Me.optZipOwnPDFs.Location = New System.Drawing.Point(18, 24)
        Me.optZipOwnPDFs.Name = "optZipOwnPDFs"
        Me.optZipOwnPDFs.Size = New System.Drawing.Size(168, 17)
        Me.optZipOwnPDFs.TabIndex = 0
        Me.optZipOwnPDFs.TabStop = True
        Me.optZipOwnPDFs.Text = "Convert Files to Own PDF files"
        Me.optZipOwnPDFs.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(40, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "PDF Portfolio Name"
        '
        'tbEmailPortfolioName
        '
        Me.tbEmailPortfolioName.Location = New System.Drawing.Point(150, 117)
        Me.tbEmailPortfolioName.Name = "tbEmailPortfolioName"
        Me.tbEmailPortfolioName.Size = New System.Drawing.Size(219, 20)
        Me.tbEmailPortfolioName.TabIndex = 6
        '
        'optEmailPortfolio
        '
        Me.optEmailPortfolio.AutoSize = True
        Me.optEmailPortfolio.Location = New System.Drawing.Point(23, 94)
        Me.optEmailPortfolio.Name = "optEmailPortfolio"
        Me.optEmailPortfolio.Size = New System.Drawing.Size(165, 17)
        Me.optEmailPortfolio.TabIndex = 4
        Me.optEmailPortfolio.TabStop = True
        Me.optEmailPortfolio.Text = "Embed all into a PDF Portfolio"
        Me.optEmailPortfolio.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Merge PDF Name"
        '
        'tbEmailOnePDFName
        '
        Me.tbEmailOnePDFName.Location = New System.Drawing.Point(150, 65)
        Me.tbEmailOnePDFName.Name = "tbEmailOnePDFName"
        Me.tbEmailOnePDFName.Size = New System.Drawing.Size(219, 20)
        Me.tbEmailOnePDFName.TabIndex = 3
        '
        'optEmailOnePDF
        '
        Me.optEmailOnePDF.AutoSize = True
        Me.optEmailOnePDF.Location = New System.Drawing.Point(23, 42)
        Me.optEmailOnePDF.Name = "optEmailOnePDF"
        Me.optEmailOnePDF.Size = New System.Drawing.Size(136, 17)
        Me.optEmailOnePDF.TabIndex = 1
        Me.optEmailOnePDF.TabStop = True
        Me.optEmailOnePDF.Text = "Merge All into One PDF"
        Me.optEmailOnePDF.UseVisualStyleBackColor = True
        '
        'optEmailOwnPDFs
        '
        Me.optEmailOwnPDFs.AutoSize = True
        Me.optEmailOwnPDFs.Location = New System.Drawing.Point(23, 19)
        Me.optEmailOwnPDFs.Name = "optEmailOwnPDFs"
        Me.optEmailOwnPDFs.Size = New System.Drawing.Size(152, 17)
        Me.optEmailOwnPDFs.TabIndex = 0
        Me.optEmailOwnPDFs.TabStop = True
        Me.optEmailOwnPDFs.Text = "Convert Files to Own PDFs"
        Me.optEmailOwnPDFs.UseVisualStyleBackColor = True
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'il17
        '
        Me.il17.ImageStream = CType(resources.GetObject("il17.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il17.TransparentColor = System.Drawing.Color.Transparent
        Me.il17.Images.SetKeyName(0, "save")
        Me.il17.Images.SetKeyName(1, "new")
        Me.il17.Images.SetKeyName(2, "delete")
        Me.il17.Images.SetKeyName(3, "image")
        Me.il17.Images.SetKeyName(4, "edit")
        Me.il17.Images.SetKeyName(5, "folder_add")
        Me.il17.Images.SetKeyName(6, "folder_delete")
        Me.il17.Images.SetKeyName(7, "folder-edit")
        Me.il17.Images.SetKeyName(8, "folder")
        '
        'tabMain
        '
        Me.tabMain.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tabMain.Controls.Add(Me.tabPdfOutput)
        Me.tabMain.Controls.Add(Me.tabPageSetup)
        Me.tabMain.Controls.Add(Me.tabZip)
        Me.tabMain.Controls.Add(Me.tabShell)
        Me.tabMain.Controls.Add(Me.tabWatermark)
        Me.tabMain.Controls.Add(Me.tabSecurity)
        Me.tabMain.Controls.Add(Me.tabBates)
        Me.tabMain.Controls.Add(Me.tpUniqueIdentifier)
        Me.tabMain.Controls.Add(Me.tabAutomation)
        Me.tabMain.Controls.Add(Me.tabDigitalSignature)
        Me.tabMain.Controls.Add(Me.tabCompression)
        Me.tabMain.Controls.Add(Me.tabOverwrite)
        Me.tabMain.Controls.Add(Me.tabMergingPdfs)
        Me.tabMain.ItemSize = New System.Drawing.Size(19, 1)
        Me.tabMain.ImageList = Me.il16
        Me.tabMain.Location = New System.Drawing.Point(234, 2)
        Me.tabMain.Multiline = True
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(707, 459)
        Me.tabMain.TabIndex = 1
        '
        'tabPdfOutput
        '
        Me.tabPdfOutput.BackColor = System.Drawing.Color.Transparent
        Me.tabPdfOutput.Controls.Add(Me.GroupBox7)
        Me.tabPdfOutput.Controls.Add(Me.GroupBox6)
        Me.tabPdfOutput.Controls.Add(Me.GroupBox4)
        Me.tabPdfOutput.Controls.Add(Me.gbExcel)
        Me.tabPdfOutput.Controls.Add(Me.GroupBox19)
        Me.tabPdfOutput.ImageKey = "pdf"
        Me.tabPdfOutput.Location = New System.Drawing.Point(7, 4)
        Me.tabPdfOutput.Name = "tabPdfOutput"
        Me.tabPdfOutput.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPdfOutput.Size = New System.Drawing.Size(696, 451)
        Me.tabPdfOutput.TabIndex = 6
        Me.tabPdfOutput.Text = "Pdf Output"
        Me.tabPdfOutput.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.chkIncludeBCC)
        Me.GroupBox7.Controls.Add(Me.chkIncludeCC)
        Me.GroupBox7.Controls.Add(Me.chkRetainExistingBookmarksInCombinedPdf)
        Me.GroupBox7.Controls.Add(Me.chkFlattenFormFields)
        Me.GroupBox7.Controls.Add(Me.Label26)
        Me.GroupBox7.Controls.Add(Me.chkAddBookmark)
        Me.GroupBox7.Controls.Add(Me.chkInsertFolderTitleInPDF)
        Me.GroupBox7.Controls.Add(Me.chkDiscardMessageHeaders)
        Me.GroupBox7.Controls.Add(Me.chkAddPagesCountInBookmark)
        Me.GroupBox7.Controls.Add(Me.chkEmbedUnsupportedFilesInOriginalFormat)
        Me.GroupBox7.Controls.Add(Me.chkIncludeSubFolders)
        Me.GroupBox7.Location = New System.Drawing.Point(326, 152)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(360, 291)
        Me.GroupBox7.TabIndex = 19
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "When merging encrypted PDF files into one PDF"
        '
        'chkRetainExistingBookmarksInCombinedPdf
        '
        Me.chkRetainExistingBookmarksInCombinedPdf.AutoSize = True
        Me.chkRetainExistingBookmarksInCombinedPdf.Location = New System.Drawing.Point(15, 190)
        Me.chkRetainExistingBookmarksInCombinedPdf.Name = "chkRetainExistingBookmarksInCombinedPdf"
        Me.chkRetainExistingBookmarksInCombinedPdf.Size = New System.Drawing.Size(268, 17)
        Me.chkRetainExistingBookmarksInCombinedPdf.TabIndex = 16
        Me.chkRetainExistingBookmarksInCombinedPdf.Text = "Retain existing bookmarks in the combined PDF file"
        Me.chkRetainExistingBookmarksInCombinedPdf.UseVisualStyleBackColor = True
        '
        'chkFlattenFormFields
        '
        Me.chkFlattenFormFields.AutoSize = True
        Me.chkFlattenFormFields.Location = New System.Drawing.Point(15, 167)
        Me.chkFlattenFormFields.Name = "chkFlattenFormFields"
        Me.chkFlattenFormFields.Size = New System.Drawing.Size(298, 17)
        Me.chkFlattenFormFields.TabIndex = 15
        Me.chkFlattenFormFields.Text = "Flatten PDF interactive form fields when merging PDF files"
        Me.chkFlattenFormFields.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(0, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(360, 17)
        Me.Label26.TabIndex = 3
        Me.Label26.Text = "PDF Content"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAddBookmark
        '
        Me.chkAddBookmark.AutoSize = True
        Me.chkAddBookmark.Location = New System.Drawing.Point(15, 28)
        Me.chkAddBookmark.Name = "chkAddBookmark"
        Me.chkAddBookmark.Size = New System.Drawing.Size(101, 17)
        Me.chkAddBookmark.TabIndex = 2
        Me.chkAddBookmark.Text = "Add Bookmarks"
        Me.chkAddBookmark.UseVisualStyleBackColor = True
        '
        'chkInsertFolderTitleInPDF
        '
        Me.chkInsertFolderTitleInPDF.AutoSize = True
        Me.chkInsertFolderTitleInPDF.Location = New System.Drawing.Point(15, 75)
        Me.chkInsertFolderTitleInPDF.Name = "chkInsertFolderTitleInPDF"
        Me.chkInsertFolderTitleInPDF.Size = New System.Drawing.Size(177, 17)
        Me.chkInsertFolderTitleInPDF.TabIndex = 6
        Me.chkInsertFolderTitleInPDF.Text = "Insert title page for folder in PDF"
        Me.chkInsertFolderTitleInPDF.UseVisualStyleBackColor = True
        '
        'chkDiscardMessageHeaders
        '
        Me.chkDiscardMessageHeaders.AutoSize = True
        Me.chkDiscardMessageHeaders.Location = New System.Drawing.Point(15, 98)
        Me.chkDiscardMessageHeaders.Name = "chkDiscardMessageHeaders"
        Me.chkDiscardMessageHeaders.Size = New System.Drawing.Size(211, 17)
        Me.chkDiscardMessageHeaders.TabIndex = 7
        Me.chkDiscardMessageHeaders.Text = "Discard Email message headers in PDF"
        Me.chkDiscardMessageHeaders.UseVisualStyleBackColor = True
        '
        'chkAddPagesCountInBookmark
        '
        Me.chkAddPagesCountInBookmark.AutoSize = True
        Me.chkAddPagesCountInBookmark.Location = New System.Drawing.Point(15, 51)
        Me.chkAddPagesCountInBookmark.Name = "chkAddPagesCountInBookmark"
        Me.chkAddPagesCountInBookmark.Size = New System.Drawing.Size(231, 17)
        Me.chkAddPagesCountInBookmark.TabIndex = 14
        Me.chkAddPagesCountInBookmark.Text = "Add Pages Count in bookmark entry in PDF"
        Me.chkAddPagesCountInBookmark.UseVisualStyleBackColor = True
        '
        'chkEmbedUnsupportedFilesInOriginalFormat
        '
        Me.chkEmbedUnsupportedFilesInOriginalFormat.AutoSize = True
        Me.chkEmbedUnsupportedFilesInOriginalFormat.Location = New System.Drawing.Point(15, 121)
        Me.chkEmbedUnsupportedFilesInOriginalFormat.Name = "chkEmbedUnsupportedFilesInOriginalFormat"
        Me.chkEmbedUnsupportedFilesInOriginalFormat.Size = New System.Drawing.Size(282, 17)
        Me.chkEmbedUnsupportedFilesInOriginalFormat.TabIndex = 10
        Me.chkEmbedUnsupportedFilesInOriginalFormat.Text = "Embed Unsupported files in their original format to PDF"
        Me.chkEmbedUnsupportedFilesInOriginalFormat.UseVisualStyleBackColor = True
        '
        'chkIncludeSubFolders
        '
        Me.chkIncludeSubFolders.AutoSize = True
        Me.chkIncludeSubFolders.Location = New System.Drawing.Point(15, 144)
        Me.chkIncludeSubFolders.Name = "chkIncludeSubFolders"
        Me.chkIncludeSubFolders.Size = New System.Drawing.Size(264, 17)
        Me.chkIncludeSubFolders.TabIndex = 12
        Me.chkIncludeSubFolders.Text = "When converting folder to PDF, include subfolders"
        Me.chkIncludeSubFolders.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label24)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.cboPDFA)
        Me.GroupBox6.Controls.Add(Me.Label16)
        Me.GroupBox6.Location = New System.Drawing.Point(11, 152)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(303, 144)
        Me.GroupBox6.TabIndex = 18
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(0, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(303, 17)
        Me.Label24.TabIndex = 3
        Me.Label24.Text = "PDF/A Conformance Level"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(135, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "PDF/A Conformance Level"
        '
        'cboPDFA
        '
        Me.cboPDFA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPDFA.FormattingEnabled = True
        Me.cboPDFA.Location = New System.Drawing.Point(11, 51)
        Me.cboPDFA.Name = "cboPDFA"
        Me.cboPDFA.Size = New System.Drawing.Size(268, 21)
        Me.cboPDFA.TabIndex = 4
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.Green
        Me.Label16.Location = New System.Drawing.Point(10, 78)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(269, 40)
        Me.Label16.TabIndex = 8
        Me.Label16.Text = "NOTE: Applicable only to individual converted PDF. Not applicable to PDF file obta" &
    "ined from merging multiple files"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.cboPDFNamingScheme)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.lblDateFormatToUse)
        Me.GroupBox4.Controls.Add(Me.cboDateFormat)
        Me.GroupBox4.Location = New System.Drawing.Point(11, 9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(303, 137)
        Me.GroupBox4.TabIndex = 16
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(303, 17)
        Me.Label19.TabIndex = 3
        Me.Label19.Text = "PDF File Naming Scheme"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboPDFNamingScheme
        '
        Me.cboPDFNamingScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPDFNamingScheme.FormattingEnabled = True
        Me.cboPDFNamingScheme.Location = New System.Drawing.Point(13, 43)
        Me.cboPDFNamingScheme.Name = "cboPDFNamingScheme"
        Me.cboPDFNamingScheme.Size = New System.Drawing.Size(266, 21)
        Me.cboPDFNamingScheme.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(266, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "PDF File Naming Scheme"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDateFormatToUse
        '
        Me.lblDateFormatToUse.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateFormatToUse.Location = New System.Drawing.Point(13, 74)
        Me.lblDateFormatToUse.Name = "lblDateFormatToUse"
        Me.lblDateFormatToUse.Size = New System.Drawing.Size(266, 13)
        Me.lblDateFormatToUse.TabIndex = 3
        Me.lblDateFormatToUse.Text = "Date Format to use in TimeStamp"
        Me.lblDateFormatToUse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboDateFormat
        '
        Me.cboDateFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDateFormat.FormattingEnabled = True
        Me.cboDateFormat.Location = New System.Drawing.Point(13, 94)
        Me.cboDateFormat.Name = "cboDateFormat"
        Me.cboDateFormat.Size = New System.Drawing.Size(266, 21)
        Me.cboDateFormat.TabIndex = 5
        '
        'gbExcel
        '
        Me.gbExcel.Controls.Add(Me.chkExcelCenterVertically)
        Me.gbExcel.Controls.Add(Me.Label17)
        Me.gbExcel.Controls.Add(Me.chkExcelCenterHorizontally)
        Me.gbExcel.Controls.Add(Me.chkExcelPrintHeadings)
        Me.gbExcel.Controls.Add(Me.chkExcelPrintGridlines)
        Me.gbExcel.Location = New System.Drawing.Point(11, 302)
        Me.gbExcel.Name = "gbExcel"
        Me.gbExcel.Size = New System.Drawing.Size(303, 141)
        Me.gbExcel.TabIndex = 15
        Me.gbExcel.TabStop = False
        Me.gbExcel.Text = "Page Setup"
        '
        'chkExcelCenterVertically
        '
        Me.chkExcelCenterVertically.AutoSize = True
        Me.chkExcelCenterVertically.Location = New System.Drawing.Point(13, 99)
        Me.chkExcelCenterVertically.Name = "chkExcelCenterVertically"
        Me.chkExcelCenterVertically.Size = New System.Drawing.Size(102, 17)
        Me.chkExcelCenterVertically.TabIndex = 10
        Me.chkExcelCenterVertically.Text = "Center Vertically"
        Me.chkExcelCenterVertically.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(0, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(303, 17)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "SpreadSheet Settings"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkExcelCenterHorizontally
        '
        Me.chkExcelCenterHorizontally.AutoSize = True
        Me.chkExcelCenterHorizontally.Location = New System.Drawing.Point(13, 76)
        Me.chkExcelCenterHorizontally.Name = "chkExcelCenterHorizontally"
        Me.chkExcelCenterHorizontally.Size = New System.Drawing.Size(114, 17)
        Me.chkExcelCenterHorizontally.TabIndex = 9
        Me.chkExcelCenterHorizontally.Text = "Center Horizontally"
        Me.chkExcelCenterHorizontally.UseVisualStyleBackColor = True
        '
        'chkExcelPrintHeadings
        '
        Me.chkExcelPrintHeadings.AutoSize = True
        Me.chkExcelPrintHeadings.Location = New System.Drawing.Point(13, 30)
        Me.chkExcelPrintHeadings.Name = "chkExcelPrintHeadings"
        Me.chkExcelPrintHeadings.Size = New System.Drawing.Size(95, 17)
        Me.chkExcelPrintHeadings.TabIndex = 7
        Me.chkExcelPrintHeadings.Text = "Print Headings"
        Me.chkExcelPrintHeadings.UseVisualStyleBackColor = True
        '
        'chkExcelPrintGridlines
        '
        Me.chkExcelPrintGridlines.AutoSize = True
        Me.chkExcelPrintGridlines.Location = New System.Drawing.Point(13, 53)
        Me.chkExcelPrintGridlines.Name = "chkExcelPrintGridlines"
        Me.chkExcelPrintGridlines.Size = New System.Drawing.Size(90, 17)
        Me.chkExcelPrintGridlines.TabIndex = 8
        Me.chkExcelPrintGridlines.Text = "Print Gridlines"
        Me.chkExcelPrintGridlines.UseVisualStyleBackColor = True
        '
        'GroupBox19
        '
        Me.GroupBox19.Controls.Add(Me.Label40)
        Me.GroupBox19.Controls.Add(Me.optEncryptedPdfPromptPassword)
        Me.GroupBox19.Controls.Add(Me.optEncryptedPdfEmbedAsAttachments)
        Me.GroupBox19.Controls.Add(Me.optEncryptedPdfIgnore)
        Me.GroupBox19.Location = New System.Drawing.Point(326, 9)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(360, 137)
        Me.GroupBox19.TabIndex = 13
        Me.GroupBox19.TabStop = False
        Me.GroupBox19.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label40.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(360, 17)
        Me.Label40.TabIndex = 3
        Me.Label40.Text = "When merging encrypted PDF files into one PDF"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optEncryptedPdfPromptPassword
        '
        Me.optEncryptedPdfPromptPassword.AutoSize = True
        Me.optEncryptedPdfPromptPassword.Location = New System.Drawing.Point(15, 25)
        Me.optEncryptedPdfPromptPassword.Name = "optEncryptedPdfPromptPassword"
        Me.optEncryptedPdfPromptPassword.Size = New System.Drawing.Size(238, 17)
        Me.optEncryptedPdfPromptPassword.TabIndex = 0
        Me.optEncryptedPdfPromptPassword.TabStop = True
        Me.optEncryptedPdfPromptPassword.Text = "Prompt for password to merge as PDF pages "
        Me.optEncryptedPdfPromptPassword.UseVisualStyleBackColor = True
        '
        'optEncryptedPdfEmbedAsAttachments
        '
        Me.optEncryptedPdfEmbedAsAttachments.AutoSize = True
        Me.optEncryptedPdfEmbedAsAttachments.Location = New System.Drawing.Point(15, 48)
        Me.optEncryptedPdfEmbedAsAttachments.Name = "optEncryptedPdfEmbedAsAttachments"
        Me.optEncryptedPdfEmbedAsAttachments.Size = New System.Drawing.Size(191, 17)
        Me.optEncryptedPdfEmbedAsAttachments.TabIndex = 1
        Me.optEncryptedPdfEmbedAsAttachments.TabStop = True
        Me.optEncryptedPdfEmbedAsAttachments.Text = "Embed as original files into the PDF"
        Me.optEncryptedPdfEmbedAsAttachments.UseVisualStyleBackColor = True
        '
        'optEncryptedPdfIgnore
        '
        Me.optEncryptedPdfIgnore.AutoSize = True
        Me.optEncryptedPdfIgnore.Location = New System.Drawing.Point(15, 71)
        Me.optEncryptedPdfIgnore.Name = "optEncryptedPdfIgnore"
        Me.optEncryptedPdfIgnore.Size = New System.Drawing.Size(201, 17)
        Me.optEncryptedPdfIgnore.TabIndex = 2
        Me.optEncryptedPdfIgnore.TabStop = True
        Me.optEncryptedPdfIgnore.Text = "Ignore and don't include into the PDF"
        Me.optEncryptedPdfIgnore.UseVisualStyleBackColor = True
        '
        'tabPageSetup
        '
        Me.tabPageSetup.BackColor = System.Drawing.Color.Transparent
        Me.tabPageSetup.Controls.Add(Me.GroupBox1)
        Me.tabPageSetup.Controls.Add(Me.GroupBox2)
        Me.tabPageSetup.Controls.Add(Me.GroupBox3)
        Me.tabPageSetup.Controls.Add(Me.gbPageNumber)
        Me.tabPageSetup.ImageKey = "page"
        Me.tabPageSetup.Location = New System.Drawing.Point(7, 4)
        Me.tabPageSetup.Name = "tabPageSetup"
        Me.tabPageSetup.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageSetup.Size = New System.Drawing.Size(696, 451)
        Me.tabPageSetup.TabIndex = 5
        Me.tabPageSetup.Text = "Page Setup"
        Me.tabPageSetup.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.chkOverwritePageSetup)
        Me.GroupBox1.Controls.Add(Me.optOrientationPortrait)
        Me.GroupBox1.Controls.Add(Me.PictureBox3)
        Me.GroupBox1.Controls.Add(Me.lblPaperSize)
        Me.GroupBox1.Controls.Add(Me.optOrientationLandscape)
        Me.GroupBox1.Controls.Add(Me.cboPaperSize)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(680, 137)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Orientation"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(21, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 111
        Me.Label8.Text = "Orientation"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.Green
        Me.Label15.Location = New System.Drawing.Point(99, 92)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(548, 41)
        Me.Label15.TabIndex = 110
        Me.Label15.Text = resources.GetString("Label15.Text")
        '
        'chkOverwritePageSetup
        '
        Me.chkOverwritePageSetup.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkOverwritePageSetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOverwritePageSetup.Location = New System.Drawing.Point(0, 0)
        Me.chkOverwritePageSetup.Name = "chkOverwritePageSetup"
        Me.chkOverwritePageSetup.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.chkOverwritePageSetup.Size = New System.Drawing.Size(680, 17)
        Me.chkOverwritePageSetup.TabIndex = 109
        Me.chkOverwritePageSetup.Text = "Overwrite Page Setup in PDF Output "
        Me.chkOverwritePageSetup.UseVisualStyleBackColor = False
        '
        'optOrientationPortrait
        '
        Me.optOrientationPortrait.AutoSize = True
        Me.optOrientationPortrait.Location = New System.Drawing.Point(99, 60)
        Me.optOrientationPortrait.Name = "optOrientationPortrait"
        Me.optOrientationPortrait.Size = New System.Drawing.Size(58, 17)
        Me.optOrientationPortrait.TabIndex = 0
        Me.optOrientationPortrait.TabStop = True
        Me.optOrientationPortrait.Text = "Portrait"
        Me.optOrientationPortrait.UseVisualStyleBackColor = True
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(378, 36)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 108
        Me.PictureBox3.TabStop = False
        '
        'lblPaperSize
        '
        Me.lblPaperSize.AutoSize = True
        Me.lblPaperSize.Location = New System.Drawing.Point(21, 36)
        Me.lblPaperSize.Name = "lblPaperSize"
        Me.lblPaperSize.Size = New System.Drawing.Size(58, 13)
        Me.lblPaperSize.TabIndex = 0
        Me.lblPaperSize.Text = "Paper Size"
        '
        'optOrientationLandscape
        '
        Me.optOrientationLandscape.AutoSize = True
        Me.optOrientationLandscape.Location = New System.Drawing.Point(209, 60)
        Me.optOrientationLandscape.Name = "optOrientationLandscape"
        Me.optOrientationLandscape.Size = New System.Drawing.Size(78, 17)
        Me.optOrientationLandscape.TabIndex = 1
        Me.optOrientationLandscape.TabStop = True
        Me.optOrientationLandscape.Text = "Landscape"
        Me.optOrientationLandscape.UseVisualStyleBackColor = True
        '
        'cboPaperSize
        '
        Me.cboPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSize.FormattingEnabled = True
        Me.cboPaperSize.Location = New System.Drawing.Point(99, 33)
        Me.cboPaperSize.Name = "cboPaperSize"
        Me.cboPaperSize.Size = New System.Drawing.Size(269, 21)
        Me.cboPaperSize.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.optFileNameTop)
        Me.GroupBox2.Controls.Add(Me.optFileNameBottom)
        Me.GroupBox2.Controls.Add(Me.chkPrintFileNameInHeader)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 364)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(678, 76)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        '
        'optFileNameTop
        '
        Me.optFileNameTop.AutoSize = True
        Me.optFileNameTop.Location = New System.Drawing.Point(18, 32)
        Me.optFileNameTop.Name = "optFileNameTop"
        Me.optFileNameTop.Size = New System.Drawing.Size(44, 17)
        Me.optFileNameTop.TabIndex = 0
        Me.optFileNameTop.TabStop = True
        Me.optFileNameTop.Text = "Top"
        Me.optFileNameTop.UseVisualStyleBackColor = True
        '
        'optFileNameBottom
        '
        Me.optFileNameBottom.AutoSize = True
        Me.optFileNameBottom.Location = New System.Drawing.Point(141, 32)
        Me.optFileNameBottom.Name = "optFileNameBottom"
        Me.optFileNameBottom.Size = New System.Drawing.Size(58, 17)
        Me.optFileNameBottom.TabIndex = 1
        Me.optFileNameBottom.TabStop = True
        Me.optFileNameBottom.Text = "Bottom"
        Me.optFileNameBottom.UseVisualStyleBackColor = True
        '
        'chkPrintFileNameInHeader
        '
        Me.chkPrintFileNameInHeader.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkPrintFileNameInHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintFileNameInHeader.Location = New System.Drawing.Point(0, 0)
        Me.chkPrintFileNameInHeader.Name = "chkPrintFileNameInHeader"
        Me.chkPrintFileNameInHeader.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.chkPrintFileNameInHeader.Size = New System.Drawing.Size(678, 17)
        Me.chkPrintFileNameInHeader.TabIndex = 4
        Me.chkPrintFileNameInHeader.Text = "Print File Name in Header"
        Me.chkPrintFileNameInHeader.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkAddTitleCaption)
        Me.GroupBox3.Controls.Add(Me.tbTitleCaption)
        Me.GroupBox3.Controls.Add(Me.optTitleCaptionHeader)
        Me.GroupBox3.Controls.Add(Me.optTitleCaptionFooter)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 258)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(680, 96)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        '
        'chkAddTitleCaption
        '
        Me.chkAddTitleCaption.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkAddTitleCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddTitleCaption.Location = New System.Drawing.Point(0, 0)
        Me.chkAddTitleCaption.Name = "chkAddTitleCaption"
        Me.chkAddTitleCaption.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.chkAddTitleCaption.Size = New System.Drawing.Size(682, 17)
        Me.chkAddTitleCaption.TabIndex = 4
        Me.chkAddTitleCaption.Text = "Add Footer Caption"
        Me.chkAddTitleCaption.UseVisualStyleBackColor = False
        '
        'tbTitleCaption
        '
        Me.tbTitleCaption.Location = New System.Drawing.Point(8, 26)
        Me.tbTitleCaption.Name = "tbTitleCaption"
        Me.tbTitleCaption.Size = New System.Drawing.Size(360, 20)
        Me.tbTitleCaption.TabIndex = 3
        '
        'optTitleCaptionHeader
        '
        Me.optTitleCaptionHeader.AutoSize = True
        Me.optTitleCaptionHeader.Location = New System.Drawing.Point(20, 52)
        Me.optTitleCaptionHeader.Name = "optTitleCaptionHeader"
        Me.optTitleCaptionHeader.Size = New System.Drawing.Size(44, 17)
        Me.optTitleCaptionHeader.TabIndex = 0
        Me.optTitleCaptionHeader.TabStop = True
        Me.optTitleCaptionHeader.Text = "Top"
        Me.optTitleCaptionHeader.UseVisualStyleBackColor = True
        '
        'optTitleCaptionFooter
        '
        Me.optTitleCaptionFooter.AutoSize = True
        Me.optTitleCaptionFooter.Location = New System.Drawing.Point(143, 52)
        Me.optTitleCaptionFooter.Name = "optTitleCaptionFooter"
        Me.optTitleCaptionFooter.Size = New System.Drawing.Size(58, 17)
        Me.optTitleCaptionFooter.TabIndex = 1
        Me.optTitleCaptionFooter.TabStop = True
        Me.optTitleCaptionFooter.Text = "Bottom"
        Me.optTitleCaptionFooter.UseVisualStyleBackColor = True
        '
        'gbPageNumber
        '
        Me.gbPageNumber.Controls.Add(Me.optBottomRight)
        Me.gbPageNumber.Controls.Add(Me.optBottomLeft)
        Me.gbPageNumber.Controls.Add(Me.optTopLeft)
        Me.gbPageNumber.Controls.Add(Me.chkAddPageNumber)
        Me.gbPageNumber.Controls.Add(Me.optTopRight)
        Me.gbPageNumber.Controls.Add(Me.optBottomCenter)
        Me.gbPageNumber.Controls.Add(Me.optTopCenter)
        Me.gbPageNumber.Location = New System.Drawing.Point(8, 152)
        Me.gbPageNumber.Name = "gbPageNumber"
        Me.gbPageNumber.Size = New System.Drawing.Size(680, 97)
        Me.gbPageNumber.TabIndex = 1
        Me.gbPageNumber.TabStop = False
        '
        'optBottomRight
        '
        Me.optBottomRight.AutoSize = True
        Me.optBottomRight.Location = New System.Drawing.Point(271, 56)
        Me.optBottomRight.Name = "optBottomRight"
        Me.optBottomRight.Size = New System.Drawing.Size(86, 17)
        Me.optBottomRight.TabIndex = 7
        Me.optBottomRight.TabStop = True
        Me.optBottomRight.Text = "Bottom Right"
        Me.optBottomRight.UseVisualStyleBackColor = True
        '
        'optBottomLeft
        '
        Me.optBottomLeft.AutoSize = True
        Me.optBottomLeft.Location = New System.Drawing.Point(21, 56)
        Me.optBottomLeft.Name = "optBottomLeft"
        Me.optBottomLeft.Size = New System.Drawing.Size(79, 17)
        Me.optBottomLeft.TabIndex = 5
        Me.optBottomLeft.TabStop = True
        Me.optBottomLeft.Text = "Bottom Left"
        Me.optBottomLeft.UseVisualStyleBackColor = True
        '
        'optTopLeft
        '
        Me.optTopLeft.AutoSize = True
        Me.optTopLeft.Location = New System.Drawing.Point(21, 33)
        Me.optTopLeft.Name = "optTopLeft"
        Me.optTopLeft.Size = New System.Drawing.Size(65, 17)
        Me.optTopLeft.TabIndex = 1
        Me.optTopLeft.TabStop = True
        Me.optTopLeft.Text = "Top Left"
        Me.optTopLeft.UseVisualStyleBackColor = True
        '
        'chkAddPageNumber
        '
        Me.chkAddPageNumber.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkAddPageNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddPageNumber.Location = New System.Drawing.Point(1, 0)
        Me.chkAddPageNumber.Name = "chkAddPageNumber"
        Me.chkAddPageNumber.Padding = New System.Windows.Forms.Padding(4, 0, 0, 0)
        Me.chkAddPageNumber.Size = New System.Drawing.Size(681, 17)
        Me.chkAddPageNumber.TabIndex = 0
        Me.chkAddPageNumber.Text = "Add Page Number"
        Me.chkAddPageNumber.UseVisualStyleBackColor = False
        '
        'optTopRight
        '
        Me.optTopRight.AutoSize = True
        Me.optTopRight.Location = New System.Drawing.Point(270, 33)
        Me.optTopRight.Name = "optTopRight"
        Me.optTopRight.Size = New System.Drawing.Size(72, 17)
        Me.optTopRight.TabIndex = 3
        Me.optTopRight.TabStop = True
        Me.optTopRight.Text = "Top Right"
        Me.optTopRight.UseVisualStyleBackColor = True
        '
        'optBottomCenter
        '
        Me.optBottomCenter.AutoSize = True
        Me.optBottomCenter.Location = New System.Drawing.Point(142, 56)
        Me.optBottomCenter.Name = "optBottomCenter"
        Me.optBottomCenter.Size = New System.Drawing.Size(92, 17)
        Me.optBottomCenter.TabIndex = 6
        Me.optBottomCenter.TabStop = True
        Me.optBottomCenter.Text = "Bottom Center"
        Me.optBottomCenter.UseVisualStyleBackColor = True
        '
        'optTopCenter
        '
        Me.optTopCenter.AutoSize = True
        Me.optTopCenter.Location = New System.Drawing.Point(142, 33)
        Me.optTopCenter.Name = "optTopCenter"
        Me.optTopCenter.Size = New System.Drawing.Size(78, 17)
        Me.optTopCenter.TabIndex = 2
        Me.optTopCenter.TabStop = True
        Me.optTopCenter.Text = "Top Center"
        Me.optTopCenter.UseVisualStyleBackColor = True
        '
        'tabZip
        '
        Me.tabZip.BackColor = System.Drawing.Color.Transparent
        Me.tabZip.Controls.Add(Me.GroupBox5)
        Me.tabZip.Controls.Add(Me.GroupBox10)
        Me.tabZip.Controls.Add(Me.GroupBox9)
        Me.tabZip.Controls.Add(Me.GroupBox8)
        Me.tabZip.Location = New System.Drawing.Point(7, 4)
        Me.tabZip.Name = "tabZip"
        Me.tabZip.Padding = New System.Windows.Forms.Padding(3)
        Me.tabZip.Size = New System.Drawing.Size(696, 451)
        Me.tabZip.TabIndex = 0
        Me.tabZip.Text = "Zip, Msg, Eml to Pdf"
        Me.tabZip.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.optMboxMergeAllWithoutAttachments)
        Me.GroupBox5.Controls.Add(Me.optMboxMergeAllWithAttachmentsEmbedded)
        Me.GroupBox5.Controls.Add(Me.optMboxMergeAllWithAttachments)
        Me.GroupBox5.Controls.Add(Me.optMboxEmbedAttachments)
        Me.GroupBox5.Controls.Add(Me.Label20)
        Me.GroupBox5.Controls.Add(Me.optMboxIgnoreAttachments)
        Me.GroupBox5.Controls.Add(Me.optMboxOwnPdf)
        Me.GroupBox5.Controls.Add(Me.optMboxOnePdf)
        Me.GroupBox5.Location = New System.Drawing.Point(10, 240)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(409, 200)
        Me.GroupBox5.TabIndex = 21
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "When merging encrypted PDF files into one PDF"
        '
        'optMboxMergeAllWithoutAttachments
        '
        Me.optMboxMergeAllWithoutAttachments.AutoSize = True
        Me.optMboxMergeAllWithoutAttachments.Location = New System.Drawing.Point(18, 162)
        Me.optMboxMergeAllWithoutAttachments.Name = "optMboxMergeAllWithoutAttachments"
        Me.optMboxMergeAllWithoutAttachments.Size = New System.Drawing.Size(284, 17)
        Me.optMboxMergeAllWithoutAttachments.TabIndex = 6
        Me.optMboxMergeAllWithoutAttachments.TabStop = True
        Me.optMboxMergeAllWithoutAttachments.Text = "Merge All Emails into One PDF file with no Attachments"
        Me.optMboxMergeAllWithoutAttachments.UseVisualStyleBackColor = True
        '
        'optMboxMergeAllWithAttachmentsEmbedded
        '
        Me.optMboxMergeAllWithAttachmentsEmbedded.AutoSize = True
        Me.optMboxMergeAllWithAttachmentsEmbedded.Location = New System.Drawing.Point(18, 139)
        Me.optMboxMergeAllWithAttachmentsEmbedded.Name = "optMboxMergeAllWithAttachmentsEmbedded"
        Me.optMboxMergeAllWithAttachmentsEmbedded.Size = New System.Drawing.Size(352, 17)
        Me.optMboxMergeAllWithAttachmentsEmbedded.TabIndex = 5
        Me.optMboxMergeAllWithAttachmentsEmbedded.TabStop = True
        Me.optMboxMergeAllWithAttachmentsEmbedded.Text = "Merge All Emails into One PDF file with Attachments embedded inside"
        Me.optMboxMergeAllWithAttachmentsEmbedded.UseVisualStyleBackColor = True
        '
        'optMboxMergeAllWithAttachments
        '
        Me.optMboxMergeAllWithAttachments.AutoSize = True
        Me.optMboxMergeAllWithAttachments.Location = New System.Drawing.Point(18, 116)
        Me.optMboxMergeAllWithAttachments.Name = "optMboxMergeAllWithAttachments"
        Me.optMboxMergeAllWithAttachments.Size = New System.Drawing.Size(298, 17)
        Me.optMboxMergeAllWithAttachments.TabIndex = 4
        Me.optMboxMergeAllWithAttachments.TabStop = True
        Me.optMboxMergeAllWithAttachments.Text = "Merge All Emails into One PDF file along with Attachments"
        Me.optMboxMergeAllWithAttachments.UseVisualStyleBackColor = True
        '
        'optMboxEmbedAttachments
        '
        Me.optMboxEmbedAttachments.AutoSize = True
        Me.optMboxEmbedAttachments.Location = New System.Drawing.Point(18, 70)
        Me.optMboxEmbedAttachments.Name = "optMboxEmbedAttachments"
        Me.optMboxEmbedAttachments.Size = New System.Drawing.Size(164, 17)
        Me.optMboxEmbedAttachments.TabIndex = 2
        Me.optMboxEmbedAttachments.TabStop = True
        Me.optMboxEmbedAttachments.Text = "Embed Attachments into PDF"
        Me.optMboxEmbedAttachments.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(409, 17)
        Me.Label20.TabIndex = 3
        Me.Label20.Text = "When converting MBOX file to PDF"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMboxIgnoreAttachments
        '
        Me.optMboxIgnoreAttachments.AutoSize = True
        Me.optMboxIgnoreAttachments.Location = New System.Drawing.Point(18, 93)
        Me.optMboxIgnoreAttachments.Name = "optMboxIgnoreAttachments"
        Me.optMboxIgnoreAttachments.Size = New System.Drawing.Size(117, 17)
        Me.optMboxIgnoreAttachments.TabIndex = 3
        Me.optMboxIgnoreAttachments.TabStop = True
        Me.optMboxIgnoreAttachments.Text = "Ignore Attachments"
        Me.optMboxIgnoreAttachments.UseVisualStyleBackColor = True
        '
        'optMboxOwnPdf
        '
        Me.optMboxOwnPdf.AutoSize = True
        Me.optMboxOwnPdf.Location = New System.Drawing.Point(18, 24)
        Me.optMboxOwnPdf.Name = "optMboxOwnPdf"
        Me.optMboxOwnPdf.Size = New System.Drawing.Size(206, 17)
        Me.optMboxOwnPdf.TabIndex = 0
        Me.optMboxOwnPdf.TabStop = True
        Me.optMboxOwnPdf.Text = "Convert Attachments to Own PDF files"
        Me.optMboxOwnPdf.UseVisualStyleBackColor = True
        '
        'optMboxOnePdf
        '
        Me.optMboxOnePdf.AutoSize = True
        Me.optMboxOnePdf.Location = New System.Drawing.Point(18, 47)
        Me.optMboxOnePdf.Name = "optMboxOnePdf"
        Me.optMboxOnePdf.Size = New System.Drawing.Size(249, 17)
        Me.optMboxOnePdf.TabIndex = 1
        Me.optMboxOnePdf.TabStop = True
        Me.optMboxOnePdf.Text = "Merge Email and Attachments into One PDF file"
        Me.optMboxOnePdf.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.optTiFFOnePDF)
        Me.GroupBox10.Controls.Add(Me.Label1)
        Me.GroupBox10.Controls.Add(Me.optTiFFOwnPDFs)
        Me.GroupBox10.Location = New System.Drawing.Point(429, 6)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(261, 100)
        Me.GroupBox10.TabIndex = 20
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "When merging encrypted PDF files into one PDF"
        '
        'optTiFFOnePDF
        '
        Me.optTiFFOnePDF.AutoSize = True
        Me.optTiFFOnePDF.Location = New System.Drawing.Point(19, 47)
        Me.optTiFFOnePDF.Name = "optTiFFOnePDF"
        Me.optTiFFOnePDF.Size = New System.Drawing.Size(185, 17)
        Me.optTiFFOnePDF.TabIndex = 1
        Me.optTiFFOnePDF.TabStop = True
        Me.optTiFFOnePDF.Text = "Merge All Pages into One PDF file"
        Me.optTiFFOnePDF.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(261, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "When converting multipage TIFF to PDF"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optTiFFOwnPDFs
        '
        Me.optTiFFOwnPDFs.AutoSize = True
        Me.optTiFFOwnPDFs.Location = New System.Drawing.Point(19, 24)
        Me.optTiFFOwnPDFs.Name = "optTiFFOwnPDFs"
        Me.optTiFFOwnPDFs.Size = New System.Drawing.Size(198, 17)
        Me.optTiFFOwnPDFs.TabIndex = 0
        Me.optTiFFOwnPDFs.TabStop = True
        Me.optTiFFOwnPDFs.Text = "Convert each page to Own PDF files"
        Me.optTiFFOwnPDFs.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.optMsgPortfolio)
        Me.GroupBox9.Controls.Add(Me.Label2)
        Me.GroupBox9.Controls.Add(Me.optMsgNone)
        Me.GroupBox9.Controls.Add(Me.optMsgOwnPDFs)
        Me.GroupBox9.Controls.Add(Me.optMsgOnePDF)
        Me.GroupBox9.Location = New System.Drawing.Point(10, 112)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(409, 120)
        Me.GroupBox9.TabIndex = 19
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(409, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "When converting MSG or EML file to PDF"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.optZipPortfolio)
        Me.GroupBox8.Controls.Add(Me.Label27)
        Me.GroupBox8.Controls.Add(Me.optZipOnePDF)
        Me.GroupBox8.Controls.Add(Me.optZipOwnPDFs)
        Me.GroupBox8.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(409, 100)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label27
        '
        Me.Label27.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label27.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(0, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(409, 17)
        Me.Label27.TabIndex = 3
        Me.Label27.Text = "When converting Compressed ZIP file to PDF"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabShell
        '
        Me.tabShell.BackColor = System.Drawing.Color.Transparent
        Me.tabShell.Controls.Add(Me.GroupBox11)
        Me.tabShell.Location = New System.Drawing.Point(7, 4)
        Me.tabShell.Name = "tabShell"
        Me.tabShell.Padding = New System.Windows.Forms.Padding(3)
        Me.tabShell.Size = New System.Drawing.Size(696, 451)
        Me.tabShell.TabIndex = 2
        Me.tabShell.Text = "Shell Integration"
        Me.tabShell.UseVisualStyleBackColor = True
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.chkWin11ClassicMenu)
        Me.GroupBox11.Controls.Add(Me.panelConvertToPDFAndEmail)
        Me.GroupBox11.Controls.Add(Me.Label25)
        Me.GroupBox11.Controls.Add(Me.chkZipFileToPDFOpenFolder)
        Me.GroupBox11.Controls.Add(Me.chkShowContextMenuQuickPDF)
        Me.GroupBox11.Controls.Add(Me.chkShowContextMenuEmailPDF)
        Me.GroupBox11.Controls.Add(Me.chkShowContextMenuAppendPDF)
        Me.GroupBox11.Controls.Add(Me.chkZipFileToPDFSubfolder)
        Me.GroupBox11.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(680, 436)
        Me.GroupBox11.TabIndex = 18
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "When merging encrypted PDF files into one PDF"
        '
        'chkWin11ClassicMenu
        '
        Me.chkWin11ClassicMenu.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkWin11ClassicMenu.Location = New System.Drawing.Point(13, 353)
        Me.chkWin11ClassicMenu.Name = "chkWin11ClassicMenu"
        Me.chkWin11ClassicMenu.Size = New System.Drawing.Size(519, 18)
        Me.chkWin11ClassicMenu.TabIndex = 19
        Me.chkWin11ClassicMenu.Text = "In Windows 11, use classic context menu to show PDF Converter menus"
        Me.chkWin11ClassicMenu.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkWin11ClassicMenu.UseVisualStyleBackColor = True
        '
        'panelConvertToPDFAndEmail
        '
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.Label5)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.tbEmailPortfolioName)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.optEmailOwnPDFs)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.optEmailPortfolio)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.optEmailOnePDF)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.Label3)
        Me.panelConvertToPDFAndEmail.Controls.Add(Me.tbEmailOnePDFName)
        Me.panelConvertToPDFAndEmail.Location = New System.Drawing.Point(37, 170)
        Me.panelConvertToPDFAndEmail.Name = "panelConvertToPDFAndEmail"
        Me.panelConvertToPDFAndEmail.Size = New System.Drawing.Size(396, 154)
        Me.panelConvertToPDFAndEmail.TabIndex = 18
        Me.panelConvertToPDFAndEmail.TabStop = False
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(0, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(681, 17)
        Me.Label25.TabIndex = 3
        Me.Label25.Text = "Context Menu Options"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkZipFileToPDFOpenFolder
        '
        Me.chkZipFileToPDFOpenFolder.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkZipFileToPDFOpenFolder.Location = New System.Drawing.Point(62, 79)
        Me.chkZipFileToPDFOpenFolder.Name = "chkZipFileToPDFOpenFolder"
        Me.chkZipFileToPDFOpenFolder.Size = New System.Drawing.Size(470, 18)
        Me.chkZipFileToPDFOpenFolder.TabIndex = 3
        Me.chkZipFileToPDFOpenFolder.Text = "Open Folder after PDF generation"
        Me.chkZipFileToPDFOpenFolder.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkZipFileToPDFOpenFolder.UseVisualStyleBackColor = True
        '
        'chkShowContextMenuQuickPDF
        '
        Me.chkShowContextMenuQuickPDF.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuQuickPDF.Location = New System.Drawing.Point(13, 31)
        Me.chkShowContextMenuQuickPDF.Name = "chkShowContextMenuQuickPDF"
        Me.chkShowContextMenuQuickPDF.Size = New System.Drawing.Size(519, 18)
        Me.chkShowContextMenuQuickPDF.TabIndex = 1
        Me.chkShowContextMenuQuickPDF.Text = "Enable 'Instant FileName.pdf'"
        Me.chkShowContextMenuQuickPDF.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuQuickPDF.UseVisualStyleBackColor = True
        '
        'chkShowContextMenuEmailPDF
        '
        Me.chkShowContextMenuEmailPDF.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuEmailPDF.Location = New System.Drawing.Point(13, 146)
        Me.chkShowContextMenuEmailPDF.Name = "chkShowContextMenuEmailPDF"
        Me.chkShowContextMenuEmailPDF.Size = New System.Drawing.Size(519, 18)
        Me.chkShowContextMenuEmailPDF.TabIndex = 5
        Me.chkShowContextMenuEmailPDF.Text = "Enable 'Email As PDF'"
        Me.chkShowContextMenuEmailPDF.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuEmailPDF.UseVisualStyleBackColor = True
        '
        'chkShowContextMenuAppendPDF
        '
        Me.chkShowContextMenuAppendPDF.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuAppendPDF.Location = New System.Drawing.Point(13, 122)
        Me.chkShowContextMenuAppendPDF.Name = "chkShowContextMenuAppendPDF"
        Me.chkShowContextMenuAppendPDF.Size = New System.Drawing.Size(504, 18)
        Me.chkShowContextMenuAppendPDF.TabIndex = 4
        Me.chkShowContextMenuAppendPDF.Text = "Enable 'Append to PDF'"
        Me.chkShowContextMenuAppendPDF.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkShowContextMenuAppendPDF.UseVisualStyleBackColor = True
        '
        'chkZipFileToPDFSubfolder
        '
        Me.chkZipFileToPDFSubfolder.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkZipFileToPDFSubfolder.Location = New System.Drawing.Point(37, 55)
        Me.chkZipFileToPDFSubfolder.Name = "chkZipFileToPDFSubfolder"
        Me.chkZipFileToPDFSubfolder.Size = New System.Drawing.Size(495, 18)
        Me.chkZipFileToPDFSubfolder.TabIndex = 2
        Me.chkZipFileToPDFSubfolder.Text = "If Zip file, place generated PDFs to Subfolder bearing the same name"
        Me.chkZipFileToPDFSubfolder.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkZipFileToPDFSubfolder.UseVisualStyleBackColor = True
        '
        'tabWatermark
        '
        Me.tabWatermark.BackColor = System.Drawing.Color.Transparent
        Me.tabWatermark.Controls.Add(Me.GroupBox12)
        Me.tabWatermark.Controls.Add(Me.Label47)
        Me.tabWatermark.Controls.Add(Me.chkWatermarkAutoPdf)
        Me.tabWatermark.Controls.Add(Me.chkWatermarkPdfAppended)
        Me.tabWatermark.Controls.Add(Me.chkWatermarkPdfEmailed)
        Me.tabWatermark.Controls.Add(Me.chkWatermarkPdfFileSystem)
        Me.tabWatermark.ImageKey = "watermark"
        Me.tabWatermark.Location = New System.Drawing.Point(7, 4)
        Me.tabWatermark.Name = "tabWatermark"
        Me.tabWatermark.Padding = New System.Windows.Forms.Padding(3)
        Me.tabWatermark.Size = New System.Drawing.Size(696, 451)
        Me.tabWatermark.TabIndex = 3
        Me.tabWatermark.Text = "Watermark"
        Me.tabWatermark.UseVisualStyleBackColor = True
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Label21)
        Me.GroupBox12.Controls.Add(Me.lbTemplatesWatermark)
        Me.GroupBox12.Controls.Add(Me.cbEditWatermark)
        Me.GroupBox12.Controls.Add(Me.cbNewWatermark)
        Me.GroupBox12.Controls.Add(Me.cbRemoveWatermark)
        Me.GroupBox12.Controls.Add(Me.cboTemplatesWatermark)
        Me.GroupBox12.Controls.Add(Me.Label14)
        Me.GroupBox12.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(580, 224)
        Me.GroupBox12.TabIndex = 79
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(0, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(580, 17)
        Me.Label21.TabIndex = 3
        Me.Label21.Text = "Available profiles"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTemplatesWatermark
        '
        Me.lbTemplatesWatermark.FormattingEnabled = True
        Me.lbTemplatesWatermark.Location = New System.Drawing.Point(7, 24)
        Me.lbTemplatesWatermark.Name = "lbTemplatesWatermark"
        Me.lbTemplatesWatermark.Size = New System.Drawing.Size(440, 160)
        Me.lbTemplatesWatermark.TabIndex = 1
        '
        'cbEditWatermark
        '
        Me.cbEditWatermark.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbEditWatermark.ImageKey = "edit"
        Me.cbEditWatermark.ImageList = Me.il17
        Me.cbEditWatermark.Location = New System.Drawing.Point(463, 24)
        Me.cbEditWatermark.Name = "cbEditWatermark"
        Me.cbEditWatermark.Size = New System.Drawing.Size(96, 24)
        Me.cbEditWatermark.TabIndex = 2
        Me.cbEditWatermark.Text = "Edit"
        Me.cbEditWatermark.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbEditWatermark.UseVisualStyleBackColor = True
        '
        'cbNewWatermark
        '
        Me.cbNewWatermark.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbNewWatermark.ImageKey = "new"
        Me.cbNewWatermark.ImageList = Me.il17
        Me.cbNewWatermark.Location = New System.Drawing.Point(463, 54)
        Me.cbNewWatermark.Name = "cbNewWatermark"
        Me.cbNewWatermark.Size = New System.Drawing.Size(96, 24)
        Me.cbNewWatermark.TabIndex = 3
        Me.cbNewWatermark.Text = "New"
        Me.cbNewWatermark.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbNewWatermark.UseVisualStyleBackColor = True
        '
        'cbRemoveWatermark
        '
        Me.cbRemoveWatermark.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRemoveWatermark.ImageKey = "delete"
        Me.cbRemoveWatermark.ImageList = Me.il17
        Me.cbRemoveWatermark.Location = New System.Drawing.Point(463, 93)
        Me.cbRemoveWatermark.Name = "cbRemoveWatermark"
        Me.cbRemoveWatermark.Size = New System.Drawing.Size(96, 24)
        Me.cbRemoveWatermark.TabIndex = 4
        Me.cbRemoveWatermark.Text = "Delete"
        Me.cbRemoveWatermark.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemoveWatermark.UseVisualStyleBackColor = True
        '
        'cboTemplatesWatermark
        '
        Me.cboTemplatesWatermark.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemplatesWatermark.FormattingEnabled = True
        Me.cboTemplatesWatermark.Location = New System.Drawing.Point(191, 190)
        Me.cboTemplatesWatermark.Name = "cboTemplatesWatermark"
        Me.cboTemplatesWatermark.Size = New System.Drawing.Size(256, 21)
        Me.cboTemplatesWatermark.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 193)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(176, 13)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "Default Watermark"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label47.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(9, 254)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(580, 17)
        Me.Label47.TabIndex = 78
        Me.Label47.Text = "Check the PDF output types that will have this feature"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkWatermarkAutoPdf
        '
        Me.chkWatermarkAutoPdf.AutoSize = True
        Me.chkWatermarkAutoPdf.Location = New System.Drawing.Point(270, 306)
        Me.chkWatermarkAutoPdf.Name = "chkWatermarkAutoPdf"
        Me.chkWatermarkAutoPdf.Size = New System.Drawing.Size(153, 17)
        Me.chkWatermarkAutoPdf.TabIndex = 10
        Me.chkWatermarkAutoPdf.Text = "Apply to Auto Created PDF"
        Me.chkWatermarkAutoPdf.UseVisualStyleBackColor = True
        '
        'chkWatermarkPdfAppended
        '
        Me.chkWatermarkPdfAppended.AutoSize = True
        Me.chkWatermarkPdfAppended.Location = New System.Drawing.Point(270, 283)
        Me.chkWatermarkPdfAppended.Name = "chkWatermarkPdfAppended"
        Me.chkWatermarkPdfAppended.Size = New System.Drawing.Size(140, 17)
        Me.chkWatermarkPdfAppended.TabIndex = 9
        Me.chkWatermarkPdfAppended.Text = "Apply to Appended PDF"
        Me.chkWatermarkPdfAppended.UseVisualStyleBackColor = True
        '
        'chkWatermarkPdfEmailed
        '
        Me.chkWatermarkPdfEmailed.AutoSize = True
        Me.chkWatermarkPdfEmailed.Location = New System.Drawing.Point(19, 306)
        Me.chkWatermarkPdfEmailed.Name = "chkWatermarkPdfEmailed"
        Me.chkWatermarkPdfEmailed.Size = New System.Drawing.Size(198, 17)
        Me.chkWatermarkPdfEmailed.TabIndex = 8
        Me.chkWatermarkPdfEmailed.Text = "Apply to PDF attached to New Email"
        Me.chkWatermarkPdfEmailed.UseVisualStyleBackColor = True
        '
        'chkWatermarkPdfFileSystem
        '
        Me.chkWatermarkPdfFileSystem.AutoSize = True
        Me.chkWatermarkPdfFileSystem.Location = New System.Drawing.Point(19, 283)
        Me.chkWatermarkPdfFileSystem.Name = "chkWatermarkPdfFileSystem"
        Me.chkWatermarkPdfFileSystem.Size = New System.Drawing.Size(172, 17)
        Me.chkWatermarkPdfFileSystem.TabIndex = 7
        Me.chkWatermarkPdfFileSystem.Text = "Apply to Newly Converted PDF"
        Me.chkWatermarkPdfFileSystem.UseVisualStyleBackColor = True
        '
        'tabSecurity
        '
        Me.tabSecurity.BackColor = System.Drawing.Color.Transparent
        Me.tabSecurity.Controls.Add(Me.GroupBox13)
        Me.tabSecurity.Controls.Add(Me.Label52)
        Me.tabSecurity.Controls.Add(Me.GroupBox25)
        Me.tabSecurity.Controls.Add(Me.chkSecurityAutoPdf)
        Me.tabSecurity.Controls.Add(Me.chkSecurityPdfAppended)
        Me.tabSecurity.Controls.Add(Me.chkSecurityPdfEmailed)
        Me.tabSecurity.Controls.Add(Me.chkSecurityPdfFileSystem)
        Me.tabSecurity.ImageKey = "security"
        Me.tabSecurity.Location = New System.Drawing.Point(7, 4)
        Me.tabSecurity.Name = "tabSecurity"
        Me.tabSecurity.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSecurity.Size = New System.Drawing.Size(696, 451)
        Me.tabSecurity.TabIndex = 4
        Me.tabSecurity.Text = "Security"
        Me.tabSecurity.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Label22)
        Me.GroupBox13.Controls.Add(Me.lbTemplatesSecurity)
        Me.GroupBox13.Controls.Add(Me.cbEditSecurity)
        Me.GroupBox13.Controls.Add(Me.cbNewSecurity)
        Me.GroupBox13.Controls.Add(Me.cbRemoveSecurity)
        Me.GroupBox13.Controls.Add(Me.Label13)
        Me.GroupBox13.Controls.Add(Me.cboTemplatesSecurity)
        Me.GroupBox13.Location = New System.Drawing.Point(13, 9)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(596, 207)
        Me.GroupBox13.TabIndex = 79
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(0, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(596, 17)
        Me.Label22.TabIndex = 3
        Me.Label22.Text = "Available profiles"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTemplatesSecurity
        '
        Me.lbTemplatesSecurity.FormattingEnabled = True
        Me.lbTemplatesSecurity.Location = New System.Drawing.Point(9, 25)
        Me.lbTemplatesSecurity.Name = "lbTemplatesSecurity"
        Me.lbTemplatesSecurity.Size = New System.Drawing.Size(464, 147)
        Me.lbTemplatesSecurity.TabIndex = 1
        '
        'cbEditSecurity
        '
        Me.cbEditSecurity.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbEditSecurity.ImageKey = "edit"
        Me.cbEditSecurity.ImageList = Me.il17
        Me.cbEditSecurity.Location = New System.Drawing.Point(484, 25)
        Me.cbEditSecurity.Name = "cbEditSecurity"
        Me.cbEditSecurity.Size = New System.Drawing.Size(96, 24)
        Me.cbEditSecurity.TabIndex = 2
        Me.cbEditSecurity.Text = "Edit"
        Me.cbEditSecurity.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbEditSecurity.UseVisualStyleBackColor = True
        '
        'cbNewSecurity
        '
        Me.cbNewSecurity.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbNewSecurity.ImageKey = "new"
        Me.cbNewSecurity.ImageList = Me.il17
        Me.cbNewSecurity.Location = New System.Drawing.Point(484, 55)
        Me.cbNewSecurity.Name = "cbNewSecurity"
        Me.cbNewSecurity.Size = New System.Drawing.Size(96, 24)
        Me.cbNewSecurity.TabIndex = 3
        Me.cbNewSecurity.Text = "New"
        Me.cbNewSecurity.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbNewSecurity.UseVisualStyleBackColor = True
        '
        'cbRemoveSecurity
        '
        Me.cbRemoveSecurity.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRemoveSecurity.ImageKey = "delete"
        Me.cbRemoveSecurity.ImageList = Me.il17
        Me.cbRemoveSecurity.Location = New System.Drawing.Point(484, 85)
        Me.cbRemoveSecurity.Name = "cbRemoveSecurity"
        Me.cbRemoveSecurity.Size = New System.Drawing.Size(96, 24)
        Me.cbRemoveSecurity.TabIndex = 4
        Me.cbRemoveSecurity.Text = "Delete"
        Me.cbRemoveSecurity.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemoveSecurity.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(16, 180)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(133, 13)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Default Security"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboTemplatesSecurity
        '
        Me.cboTemplatesSecurity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemplatesSecurity.FormattingEnabled = True
        Me.cboTemplatesSecurity.Location = New System.Drawing.Point(204, 180)
        Me.cboTemplatesSecurity.Name = "cboTemplatesSecurity"
        Me.cboTemplatesSecurity.Size = New System.Drawing.Size(269, 21)
        Me.cboTemplatesSecurity.TabIndex = 6
        '
        'Label52
        '
        Me.Label52.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label52.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(12, 364)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(597, 17)
        Me.Label52.TabIndex = 78
        Me.Label52.Text = "Check the PDF output types that will have this feature"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox25
        '
        Me.GroupBox25.Controls.Add(Me.optEncryptAll)
        Me.GroupBox25.Controls.Add(Me.optEncryptContent)
        Me.GroupBox25.Controls.Add(Me.optEncryptMetadata)
        Me.GroupBox25.Controls.Add(Me.optEncryptEmbeddedFiles)
        Me.GroupBox25.Controls.Add(Me.lblEncryptionAlgorithm)
        Me.GroupBox25.Controls.Add(Me.GroupBox24)
        Me.GroupBox25.Controls.Add(Me.chkAdvancedEncryptionSettings)
        Me.GroupBox25.Location = New System.Drawing.Point(13, 228)
        Me.GroupBox25.Name = "GroupBox25"
        Me.GroupBox25.Size = New System.Drawing.Size(596, 124)
        Me.GroupBox25.TabIndex = 13
        Me.GroupBox25.TabStop = False
        '
        'optEncryptAll
        '
        Me.optEncryptAll.AutoSize = True
        Me.optEncryptAll.Location = New System.Drawing.Point(319, 94)
        Me.optEncryptAll.Name = "optEncryptAll"
        Me.optEncryptAll.Size = New System.Drawing.Size(76, 17)
        Me.optEncryptAll.TabIndex = 14
        Me.optEncryptAll.Text = "Encrypt All"
        Me.optEncryptAll.UseVisualStyleBackColor = True
        '
        'optEncryptContent
        '
        Me.optEncryptContent.AutoSize = True
        Me.optEncryptContent.Location = New System.Drawing.Point(84, 71)
        Me.optEncryptContent.Name = "optEncryptContent"
        Me.optEncryptContent.Size = New System.Drawing.Size(102, 17)
        Me.optEncryptContent.TabIndex = 11
        Me.optEncryptContent.Text = "Encrypt Content"
        Me.optEncryptContent.UseVisualStyleBackColor = True
        '
        'optEncryptMetadata
        '
        Me.optEncryptMetadata.AutoSize = True
        Me.optEncryptMetadata.Location = New System.Drawing.Point(319, 71)
        Me.optEncryptMetadata.Name = "optEncryptMetadata"
        Me.optEncryptMetadata.Size = New System.Drawing.Size(110, 17)
        Me.optEncryptMetadata.TabIndex = 13
        Me.optEncryptMetadata.Text = "Encrypt Metadata"
        Me.optEncryptMetadata.UseVisualStyleBackColor = True
        '
        'optEncryptEmbeddedFiles
        '
        Me.optEncryptEmbeddedFiles.AutoSize = True
        Me.optEncryptEmbeddedFiles.Location = New System.Drawing.Point(84, 94)
        Me.optEncryptEmbeddedFiles.Name = "optEncryptEmbeddedFiles"
        Me.optEncryptEmbeddedFiles.Size = New System.Drawing.Size(140, 17)
        Me.optEncryptEmbeddedFiles.TabIndex = 12
        Me.optEncryptEmbeddedFiles.Text = "Encrypt Embedded Files"
        Me.optEncryptEmbeddedFiles.UseVisualStyleBackColor = True
        '
        'lblEncryptionAlgorithm
        '
        Me.lblEncryptionAlgorithm.AutoSize = True
        Me.lblEncryptionAlgorithm.Location = New System.Drawing.Point(8, 38)
        Me.lblEncryptionAlgorithm.Name = "lblEncryptionAlgorithm"
        Me.lblEncryptionAlgorithm.Size = New System.Drawing.Size(50, 13)
        Me.lblEncryptionAlgorithm.TabIndex = 1
        Me.lblEncryptionAlgorithm.Text = "Algorithm"
        '
        'GroupBox24
        '
        Me.GroupBox24.Controls.Add(Me.optRC4_128)
        Me.GroupBox24.Controls.Add(Me.optAES_128)
        Me.GroupBox24.Controls.Add(Me.optRC4_40)
        Me.GroupBox24.Controls.Add(Me.optAES_256)
        Me.GroupBox24.Location = New System.Drawing.Point(78, 20)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New System.Drawing.Size(508, 45)
        Me.GroupBox24.TabIndex = 2
        Me.GroupBox24.TabStop = False
        '
        'optRC4_128
        '
        Me.optRC4_128.AutoSize = True
        Me.optRC4_128.Location = New System.Drawing.Point(132, 16)
        Me.optRC4_128.Name = "optRC4_128"
        Me.optRC4_128.Size = New System.Drawing.Size(92, 17)
        Me.optRC4_128.TabIndex = 2
        Me.optRC4_128.TabStop = True
        Me.optRC4_128.Text = "RC4 - 128 bits"
        Me.optRC4_128.UseVisualStyleBackColor = True
        '
        'optAES_128
        '
        Me.optAES_128.AutoSize = True
        Me.optAES_128.Location = New System.Drawing.Point(265, 16)
        Me.optAES_128.Name = "optAES_128"
        Me.optAES_128.Size = New System.Drawing.Size(92, 17)
        Me.optAES_128.TabIndex = 3
        Me.optAES_128.TabStop = True
        Me.optAES_128.Text = "AES - 128 bits"
        Me.optAES_128.UseVisualStyleBackColor = True
        '
        'optRC4_40
        '
        Me.optRC4_40.AutoSize = True
        Me.optRC4_40.Location = New System.Drawing.Point(6, 16)
        Me.optRC4_40.Name = "optRC4_40"
        Me.optRC4_40.Size = New System.Drawing.Size(86, 17)
        Me.optRC4_40.TabIndex = 0
        Me.optRC4_40.TabStop = True
        Me.optRC4_40.Text = "RC4 - 40 bits"
        Me.optRC4_40.UseVisualStyleBackColor = True
        '
        'optAES_256
        '
        Me.optAES_256.AutoSize = True
        Me.optAES_256.Location = New System.Drawing.Point(390, 16)
        Me.optAES_256.Name = "optAES_256"
        Me.optAES_256.Size = New System.Drawing.Size(92, 17)
        Me.optAES_256.TabIndex = 1
        Me.optAES_256.TabStop = True
        Me.optAES_256.Text = "AES - 256 bits"
        Me.optAES_256.UseVisualStyleBackColor = True
        '
        'chkAdvancedEncryptionSettings
        '
        Me.chkAdvancedEncryptionSettings.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkAdvancedEncryptionSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAdvancedEncryptionSettings.Location = New System.Drawing.Point(0, 0)
        Me.chkAdvancedEncryptionSettings.Name = "chkAdvancedEncryptionSettings"
        Me.chkAdvancedEncryptionSettings.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.chkAdvancedEncryptionSettings.Size = New System.Drawing.Size(600, 18)
        Me.chkAdvancedEncryptionSettings.TabIndex = 0
        Me.chkAdvancedEncryptionSettings.Text = "Apply Advanced Encryption Settings"
        Me.chkAdvancedEncryptionSettings.UseVisualStyleBackColor = False
        '
        'chkSecurityAutoPdf
        '
        Me.chkSecurityAutoPdf.AutoSize = True
        Me.chkSecurityAutoPdf.Location = New System.Drawing.Point(333, 417)
        Me.chkSecurityAutoPdf.Name = "chkSecurityAutoPdf"
        Me.chkSecurityAutoPdf.Size = New System.Drawing.Size(153, 17)
        Me.chkSecurityAutoPdf.TabIndex = 10
        Me.chkSecurityAutoPdf.Text = "Apply to Auto Created PDF"
        Me.chkSecurityAutoPdf.UseVisualStyleBackColor = True
        '
        'chkSecurityPdfAppended
        '
        Me.chkSecurityPdfAppended.AutoSize = True
        Me.chkSecurityPdfAppended.Location = New System.Drawing.Point(333, 394)
        Me.chkSecurityPdfAppended.Name = "chkSecurityPdfAppended"
        Me.chkSecurityPdfAppended.Size = New System.Drawing.Size(140, 17)
        Me.chkSecurityPdfAppended.TabIndex = 9
        Me.chkSecurityPdfAppended.Text = "Apply to Appended PDF"
        Me.chkSecurityPdfAppended.UseVisualStyleBackColor = True
        '
        'chkSecurityPdfEmailed
        '
        Me.chkSecurityPdfEmailed.AutoSize = True
        Me.chkSecurityPdfEmailed.Location = New System.Drawing.Point(23, 417)
        Me.chkSecurityPdfEmailed.Name = "chkSecurityPdfEmailed"
        Me.chkSecurityPdfEmailed.Size = New System.Drawing.Size(198, 17)
        Me.chkSecurityPdfEmailed.TabIndex = 8
        Me.chkSecurityPdfEmailed.Text = "Apply to PDF attached to New Email"
        Me.chkSecurityPdfEmailed.UseVisualStyleBackColor = True
        '
        'chkSecurityPdfFileSystem
        '
        Me.chkSecurityPdfFileSystem.AutoSize = True
        Me.chkSecurityPdfFileSystem.Location = New System.Drawing.Point(23, 394)
        Me.chkSecurityPdfFileSystem.Name = "chkSecurityPdfFileSystem"
        Me.chkSecurityPdfFileSystem.Size = New System.Drawing.Size(172, 17)
        Me.chkSecurityPdfFileSystem.TabIndex = 7
        Me.chkSecurityPdfFileSystem.Text = "Apply to Newly Converted PDF"
        Me.chkSecurityPdfFileSystem.UseVisualStyleBackColor = True
        '
        'tabBates
        '
        Me.tabBates.Controls.Add(Me.GroupBox14)
        Me.tabBates.Controls.Add(Me.Label12)
        Me.tabBates.Controls.Add(Me.chkBatesAutoPdf)
        Me.tabBates.Controls.Add(Me.chkBatesPdfAppended)
        Me.tabBates.Controls.Add(Me.chkBatesPdfEmailed)
        Me.tabBates.Controls.Add(Me.chkBatesPdfFileSystem)
        Me.tabBates.Location = New System.Drawing.Point(7, 4)
        Me.tabBates.Name = "tabBates"
        Me.tabBates.Size = New System.Drawing.Size(696, 451)
        Me.tabBates.TabIndex = 8
        Me.tabBates.Text = "Bates Numbering"
        Me.tabBates.UseVisualStyleBackColor = True
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.Label23)
        Me.GroupBox14.Controls.Add(Me.lbTemplatesBates)
        Me.GroupBox14.Controls.Add(Me.cbEditBates)
        Me.GroupBox14.Controls.Add(Me.cbNewBates)
        Me.GroupBox14.Controls.Add(Me.cbDeleteBates)
        Me.GroupBox14.Controls.Add(Me.cboTemplatesBates)
        Me.GroupBox14.Controls.Add(Me.Label9)
        Me.GroupBox14.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(600, 228)
        Me.GroupBox14.TabIndex = 79
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "When merging encrypted PDF files into one PDF"
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(0, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(600, 17)
        Me.Label23.TabIndex = 3
        Me.Label23.Text = "Available profiles"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbTemplatesBates
        '
        Me.lbTemplatesBates.FormattingEnabled = True
        Me.lbTemplatesBates.Location = New System.Drawing.Point(9, 25)
        Me.lbTemplatesBates.Name = "lbTemplatesBates"
        Me.lbTemplatesBates.Size = New System.Drawing.Size(470, 160)
        Me.lbTemplatesBates.TabIndex = 1
        '
        'cbEditBates
        '
        Me.cbEditBates.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbEditBates.ImageKey = "edit"
        Me.cbEditBates.ImageList = Me.il17
        Me.cbEditBates.Location = New System.Drawing.Point(494, 25)
        Me.cbEditBates.Name = "cbEditBates"
        Me.cbEditBates.Size = New System.Drawing.Size(96, 24)
        Me.cbEditBates.TabIndex = 2
        Me.cbEditBates.Text = "Edit"
        Me.cbEditBates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbEditBates.UseVisualStyleBackColor = True
        '
        'cbNewBates
        '
        Me.cbNewBates.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbNewBates.ImageKey = "new"
        Me.cbNewBates.ImageList = Me.il17
        Me.cbNewBates.Location = New System.Drawing.Point(494, 55)
        Me.cbNewBates.Name = "cbNewBates"
        Me.cbNewBates.Size = New System.Drawing.Size(96, 24)
        Me.cbNewBates.TabIndex = 3
        Me.cbNewBates.Text = "New"
        Me.cbNewBates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbNewBates.UseVisualStyleBackColor = True
        '
        'cbDeleteBates
        '
        Me.cbDeleteBates.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDeleteBates.ImageKey = "delete"
        Me.cbDeleteBates.ImageList = Me.il17
        Me.cbDeleteBates.Location = New System.Drawing.Point(494, 85)
        Me.cbDeleteBates.Name = "cbDeleteBates"
        Me.cbDeleteBates.Size = New System.Drawing.Size(96, 24)
        Me.cbDeleteBates.TabIndex = 4
        Me.cbDeleteBates.Text = "Delete"
        Me.cbDeleteBates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDeleteBates.UseVisualStyleBackColor = True
        '
        'cboTemplatesBates
        '
        Me.cboTemplatesBates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemplatesBates.FormattingEnabled = True
        Me.cboTemplatesBates.Location = New System.Drawing.Point(248, 191)
        Me.cboTemplatesBates.Name = "cboTemplatesBates"
        Me.cboTemplatesBates.Size = New System.Drawing.Size(231, 21)
        Me.cboTemplatesBates.TabIndex = 6
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 194)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(181, 13)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "Default Bates Numbering"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 252)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(596, 17)
        Me.Label12.TabIndex = 78
        Me.Label12.Text = "Check the PDF output types that will have this feature"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBatesAutoPdf
        '
        Me.chkBatesAutoPdf.AutoSize = True
        Me.chkBatesAutoPdf.Location = New System.Drawing.Point(291, 305)
        Me.chkBatesAutoPdf.Name = "chkBatesAutoPdf"
        Me.chkBatesAutoPdf.Size = New System.Drawing.Size(153, 17)
        Me.chkBatesAutoPdf.TabIndex = 10
        Me.chkBatesAutoPdf.Text = "Apply to Auto Created PDF"
        Me.chkBatesAutoPdf.UseVisualStyleBackColor = True
        '
        'chkBatesPdfAppended
        '
        Me.chkBatesPdfAppended.AutoSize = True
        Me.chkBatesPdfAppended.Location = New System.Drawing.Point(291, 282)
        Me.chkBatesPdfAppended.Name = "chkBatesPdfAppended"
        Me.chkBatesPdfAppended.Size = New System.Drawing.Size(140, 17)
        Me.chkBatesPdfAppended.TabIndex = 9
        Me.chkBatesPdfAppended.Text = "Apply to Appended PDF"
        Me.chkBatesPdfAppended.UseVisualStyleBackColor = True
        '
        'chkBatesPdfEmailed
        '
        Me.chkBatesPdfEmailed.AutoSize = True
        Me.chkBatesPdfEmailed.Location = New System.Drawing.Point(33, 305)
        Me.chkBatesPdfEmailed.Name = "chkBatesPdfEmailed"
        Me.chkBatesPdfEmailed.Size = New System.Drawing.Size(198, 17)
        Me.chkBatesPdfEmailed.TabIndex = 8
        Me.chkBatesPdfEmailed.Text = "Apply to PDF attached to New Email"
        Me.chkBatesPdfEmailed.UseVisualStyleBackColor = True
        '
        'chkBatesPdfFileSystem
        '
        Me.chkBatesPdfFileSystem.AutoSize = True
        Me.chkBatesPdfFileSystem.Location = New System.Drawing.Point(33, 282)
        Me.chkBatesPdfFileSystem.Name = "chkBatesPdfFileSystem"
        Me.chkBatesPdfFileSystem.Size = New System.Drawing.Size(172, 17)
        Me.chkBatesPdfFileSystem.TabIndex = 7
        Me.chkBatesPdfFileSystem.Text = "Apply to Newly Converted PDF"
        Me.chkBatesPdfFileSystem.UseVisualStyleBackColor = True
        '
        'tpUniqueIdentifier
        '
        Me.tpUniqueIdentifier.Controls.Add(Me.gbIdentifier)
        Me.tpUniqueIdentifier.Location = New System.Drawing.Point(7, 4)
        Me.tpUniqueIdentifier.Name = "tpUniqueIdentifier"
        Me.tpUniqueIdentifier.Size = New System.Drawing.Size(696, 451)
        Me.tpUniqueIdentifier.TabIndex = 13
        Me.tpUniqueIdentifier.Text = "PDF File Identifier"
        Me.tpUniqueIdentifier.UseVisualStyleBackColor = True
        '
        'gbIdentifier
        '
        Me.gbIdentifier.Controls.Add(Me.TextBox1)
        Me.gbIdentifier.Controls.Add(Me.Label28)
        Me.gbIdentifier.Controls.Add(Me.Label37)
        Me.gbIdentifier.Controls.Add(Me.gpCounter)
        Me.gbIdentifier.Controls.Add(Me.GroupBox16)
        Me.gbIdentifier.Controls.Add(Me.tbDigits)
        Me.gbIdentifier.Controls.Add(Me.chkUniqueIdentifier)
        Me.gbIdentifier.Controls.Add(Me.lblDigits)
        Me.gbIdentifier.Controls.Add(Me.lblWarning)
        Me.gbIdentifier.Controls.Add(Me.GroupBox27)
        Me.gbIdentifier.Controls.Add(Me.cboFonts)
        Me.gbIdentifier.Controls.Add(Me.lblFont)
        Me.gbIdentifier.Controls.Add(Me.cboSize)
        Me.gbIdentifier.Controls.Add(Me.tbSuffix)
        Me.gbIdentifier.Controls.Add(Me.lblSuffix)
        Me.gbIdentifier.Controls.Add(Me.tbPrefix)
        Me.gbIdentifier.Controls.Add(Me.lblPrefix)
        Me.gbIdentifier.Controls.Add(Me.lblPlacement)
        Me.gbIdentifier.Controls.Add(Me.tbStart)
        Me.gbIdentifier.Controls.Add(Me.lblStart)
        Me.gbIdentifier.Location = New System.Drawing.Point(9, 9)
        Me.gbIdentifier.Name = "gbIdentifier"
        Me.gbIdentifier.Size = New System.Drawing.Size(680, 436)
        Me.gbIdentifier.TabIndex = 1
        Me.gbIdentifier.TabStop = False
        Me.gbIdentifier.Text = "Unique Identifier"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(356, 135)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(233, 104)
        Me.TextBox1.TabIndex = 36
        Me.TextBox1.Text = "%NOW% for Current date and time" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%USER% for User Name " &
    "of the System" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%COMPUTER% for Computer Name" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%IP% for IP Ad" &
    "dress of the System"
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.Green
        Me.Label28.Location = New System.Drawing.Point(141, 138)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(207, 49)
        Me.Label28.TabIndex = 35
        Me.Label28.Text = "Add PlaceHolder variables (one between %) in Prefix and Suffix to stamp it on the" &
    " Identifier string"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label37
        '
        Me.Label37.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label37.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(0, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(680, 17)
        Me.Label37.TabIndex = 34
        Me.Label37.Text = "Unique Identifier Number for new PDF file output"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gpCounter
        '
        Me.gpCounter.Controls.Add(Me.tbCounter)
        Me.gpCounter.Controls.Add(Me.cbResetCounter)
        Me.gpCounter.Location = New System.Drawing.Point(354, 76)
        Me.gpCounter.Name = "gpCounter"
        Me.gpCounter.Size = New System.Drawing.Size(233, 50)
        Me.gpCounter.TabIndex = 23
        Me.gpCounter.TabStop = False
        Me.gpCounter.Text = "Current Counter"
        '
        'tbCounter
        '
        Me.tbCounter.BackColor = System.Drawing.SystemColors.Info
        Me.tbCounter.Location = New System.Drawing.Point(10, 19)
        Me.tbCounter.Name = "tbCounter"
        Me.tbCounter.ReadOnly = True
        Me.tbCounter.Size = New System.Drawing.Size(159, 20)
        Me.tbCounter.TabIndex = 0
        '
        'cbResetCounter
        '
        Me.cbResetCounter.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbResetCounter.ImageKey = "PDFsavePDF"
        Me.cbResetCounter.Location = New System.Drawing.Point(175, 14)
        Me.cbResetCounter.Name = "cbResetCounter"
        Me.cbResetCounter.Size = New System.Drawing.Size(52, 28)
        Me.cbResetCounter.TabIndex = 1
        Me.cbResetCounter.Text = "Reset"
        Me.cbResetCounter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbResetCounter.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.optAllPages)
        Me.GroupBox16.Controls.Add(Me.optFirstPage)
        Me.GroupBox16.Location = New System.Drawing.Point(142, 361)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(447, 54)
        Me.GroupBox16.TabIndex = 14
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Print Identifier in"
        '
        'optAllPages
        '
        Me.optAllPages.AutoSize = True
        Me.optAllPages.Location = New System.Drawing.Point(134, 20)
        Me.optAllPages.Name = "optAllPages"
        Me.optAllPages.Size = New System.Drawing.Size(69, 17)
        Me.optAllPages.TabIndex = 16
        Me.optAllPages.TabStop = True
        Me.optAllPages.Text = "All Pages"
        Me.optAllPages.UseVisualStyleBackColor = True
        '
        'optFirstPage
        '
        Me.optFirstPage.AutoSize = True
        Me.optFirstPage.Location = New System.Drawing.Point(21, 20)
        Me.optFirstPage.Name = "optFirstPage"
        Me.optFirstPage.Size = New System.Drawing.Size(72, 17)
        Me.optFirstPage.TabIndex = 15
        Me.optFirstPage.TabStop = True
        Me.optFirstPage.Text = "First Page"
        Me.optFirstPage.UseVisualStyleBackColor = True
        '
        'tbDigits
        '
        Me.tbDigits.Location = New System.Drawing.Point(141, 79)
        Me.tbDigits.Name = "tbDigits"
        Me.tbDigits.Size = New System.Drawing.Size(205, 20)
        Me.tbDigits.TabIndex = 20
        '
        'chkUniqueIdentifier
        '
        Me.chkUniqueIdentifier.AutoSize = True
        Me.chkUniqueIdentifier.Location = New System.Drawing.Point(22, 31)
        Me.chkUniqueIdentifier.Name = "chkUniqueIdentifier"
        Me.chkUniqueIdentifier.Size = New System.Drawing.Size(319, 17)
        Me.chkUniqueIdentifier.TabIndex = 12
        Me.chkUniqueIdentifier.Text = "Embed the following Unique Identifier to each PDF file created"
        Me.chkUniqueIdentifier.UseVisualStyleBackColor = True
        '
        'lblDigits
        '
        Me.lblDigits.AutoSize = True
        Me.lblDigits.Location = New System.Drawing.Point(47, 79)
        Me.lblDigits.Name = "lblDigits"
        Me.lblDigits.Size = New System.Drawing.Size(85, 13)
        Me.lblDigits.TabIndex = 19
        Me.lblDigits.Text = "Number of Digits"
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Green
        Me.lblWarning.Location = New System.Drawing.Point(141, 63)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(391, 13)
        Me.lblWarning.TabIndex = 18
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox27
        '
        Me.GroupBox27.Controls.Add(Me.optIdentifierBottomRight)
        Me.GroupBox27.Controls.Add(Me.optIdentifierBottomCenter)
        Me.GroupBox27.Controls.Add(Me.optIdentifierTopLeft)
        Me.GroupBox27.Controls.Add(Me.optIdentifierTopRight)
        Me.GroupBox27.Controls.Add(Me.optIdentifierBottomLeft)
        Me.GroupBox27.Controls.Add(Me.optIdentifierTopCenter)
        Me.GroupBox27.Location = New System.Drawing.Point(143, 270)
        Me.GroupBox27.Name = "GroupBox27"
        Me.GroupBox27.Size = New System.Drawing.Size(446, 85)
        Me.GroupBox27.TabIndex = 33
        Me.GroupBox27.TabStop = False
        Me.GroupBox27.Text = "Location in Page"
        '
        'optIdentifierBottomRight
        '
        Me.optIdentifierBottomRight.AutoSize = True
        Me.optIdentifierBottomRight.Location = New System.Drawing.Point(269, 51)
        Me.optIdentifierBottomRight.Name = "optIdentifierBottomRight"
        Me.optIdentifierBottomRight.Size = New System.Drawing.Size(86, 17)
        Me.optIdentifierBottomRight.TabIndex = 7
        Me.optIdentifierBottomRight.TabStop = True
        Me.optIdentifierBottomRight.Text = "Bottom Right"
        Me.optIdentifierBottomRight.UseVisualStyleBackColor = True
        '
        'optIdentifierBottomCenter
        '
        Me.optIdentifierBottomCenter.AutoSize = True
        Me.optIdentifierBottomCenter.Location = New System.Drawing.Point(132, 51)
        Me.optIdentifierBottomCenter.Name = "optIdentifierBottomCenter"
        Me.optIdentifierBottomCenter.Size = New System.Drawing.Size(92, 17)
        Me.optIdentifierBottomCenter.TabIndex = 6
        Me.optIdentifierBottomCenter.TabStop = True
        Me.optIdentifierBottomCenter.Text = "Bottom Center"
        Me.optIdentifierBottomCenter.UseVisualStyleBackColor = True
        '
        'optIdentifierTopLeft
        '
        Me.optIdentifierTopLeft.AutoSize = True
        Me.optIdentifierTopLeft.Location = New System.Drawing.Point(20, 19)
        Me.optIdentifierTopLeft.Name = "optIdentifierTopLeft"
        Me.optIdentifierTopLeft.Size = New System.Drawing.Size(65, 17)
        Me.optIdentifierTopLeft.TabIndex = 0
        Me.optIdentifierTopLeft.TabStop = True
        Me.optIdentifierTopLeft.Text = "Top Left"
        Me.optIdentifierTopLeft.UseVisualStyleBackColor = True
        '
        'optIdentifierTopRight
        '
        Me.optIdentifierTopRight.AutoSize = True
        Me.optIdentifierTopRight.Location = New System.Drawing.Point(270, 19)
        Me.optIdentifierTopRight.Name = "optIdentifierTopRight"
        Me.optIdentifierTopRight.Size = New System.Drawing.Size(72, 17)
        Me.optIdentifierTopRight.TabIndex = 2
        Me.optIdentifierTopRight.TabStop = True
        Me.optIdentifierTopRight.Text = "Top Right"
        Me.optIdentifierTopRight.UseVisualStyleBackColor = True
        '
        'optIdentifierBottomLeft
        '
        Me.optIdentifierBottomLeft.AutoSize = True
        Me.optIdentifierBottomLeft.Location = New System.Drawing.Point(19, 51)
        Me.optIdentifierBottomLeft.Name = "optIdentifierBottomLeft"
        Me.optIdentifierBottomLeft.Size = New System.Drawing.Size(79, 17)
        Me.optIdentifierBottomLeft.TabIndex = 5
        Me.optIdentifierBottomLeft.TabStop = True
        Me.optIdentifierBottomLeft.Text = "Bottom Left"
        Me.optIdentifierBottomLeft.UseVisualStyleBackColor = True
        '
        'optIdentifierTopCenter
        '
        Me.optIdentifierTopCenter.AutoSize = True
        Me.optIdentifierTopCenter.Location = New System.Drawing.Point(133, 19)
        Me.optIdentifierTopCenter.Name = "optIdentifierTopCenter"
        Me.optIdentifierTopCenter.Size = New System.Drawing.Size(78, 17)
        Me.optIdentifierTopCenter.TabIndex = 1
        Me.optIdentifierTopCenter.TabStop = True
        Me.optIdentifierTopCenter.Text = "Top Center"
        Me.optIdentifierTopCenter.UseVisualStyleBackColor = True
        '
        'cboFonts
        '
        Me.cboFonts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFonts.FormattingEnabled = True
        Me.cboFonts.Location = New System.Drawing.Point(143, 243)
        Me.cboFonts.Name = "cboFonts"
        Me.cboFonts.Size = New System.Drawing.Size(205, 21)
        Me.cboFonts.TabIndex = 29
        '
        'lblFont
        '
        Me.lblFont.Location = New System.Drawing.Point(49, 246)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(85, 13)
        Me.lblFont.TabIndex = 28
        Me.lblFont.Text = "Font"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSize
        '
        Me.cboSize.BackColor = System.Drawing.SystemColors.Window
        Me.cboSize.FormattingEnabled = True
        Me.cboSize.Location = New System.Drawing.Point(354, 243)
        Me.cboSize.MaxLength = 3
        Me.cboSize.Name = "cboSize"
        Me.cboSize.Size = New System.Drawing.Size(68, 21)
        Me.cboSize.TabIndex = 30
        '
        'tbSuffix
        '
        Me.tbSuffix.Location = New System.Drawing.Point(143, 216)
        Me.tbSuffix.Name = "tbSuffix"
        Me.tbSuffix.Size = New System.Drawing.Size(205, 20)
        Me.tbSuffix.TabIndex = 27
        '
        'lblSuffix
        '
        Me.lblSuffix.AutoSize = True
        Me.lblSuffix.Location = New System.Drawing.Point(49, 216)
        Me.lblSuffix.Name = "lblSuffix"
        Me.lblSuffix.Size = New System.Drawing.Size(33, 13)
        Me.lblSuffix.TabIndex = 26
        Me.lblSuffix.Text = "Suffix"
        '
        'tbPrefix
        '
        Me.tbPrefix.Location = New System.Drawing.Point(143, 190)
        Me.tbPrefix.Name = "tbPrefix"
        Me.tbPrefix.Size = New System.Drawing.Size(205, 20)
        Me.tbPrefix.TabIndex = 25
        '
        'lblPrefix
        '
        Me.lblPrefix.AutoSize = True
        Me.lblPrefix.Location = New System.Drawing.Point(49, 190)
        Me.lblPrefix.Name = "lblPrefix"
        Me.lblPrefix.Size = New System.Drawing.Size(33, 13)
        Me.lblPrefix.TabIndex = 24
        Me.lblPrefix.Text = "Prefix"
        '
        'lblPlacement
        '
        Me.lblPlacement.AutoSize = True
        Me.lblPlacement.Location = New System.Drawing.Point(49, 270)
        Me.lblPlacement.Name = "lblPlacement"
        Me.lblPlacement.Size = New System.Drawing.Size(57, 13)
        Me.lblPlacement.TabIndex = 32
        Me.lblPlacement.Text = "Placement"
        '
        'tbStart
        '
        Me.tbStart.Location = New System.Drawing.Point(141, 105)
        Me.tbStart.Name = "tbStart"
        Me.tbStart.Size = New System.Drawing.Size(205, 20)
        Me.tbStart.TabIndex = 22
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.Location = New System.Drawing.Point(47, 105)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(41, 13)
        Me.lblStart.TabIndex = 21
        Me.lblStart.Text = "Start at"
        '
        'tabAutomation
        '
        Me.tabAutomation.BackColor = System.Drawing.Color.Transparent
        Me.tabAutomation.Controls.Add(Me.GroupBox15)
        Me.tabAutomation.Controls.Add(Me.lblUpgradeNow)
        Me.tabAutomation.ImageKey = "automation"
        Me.tabAutomation.Location = New System.Drawing.Point(7, 4)
        Me.tabAutomation.Name = "tabAutomation"
        Me.tabAutomation.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAutomation.Size = New System.Drawing.Size(696, 451)
        Me.tabAutomation.TabIndex = 7
        Me.tabAutomation.Text = "Auto PDF"
        Me.tabAutomation.UseVisualStyleBackColor = True
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.lblUpgradeRequired)
        Me.GroupBox15.Controls.Add(Me.chkEnableAutomation)
        Me.GroupBox15.Controls.Add(Me.cmdAdd)
        Me.GroupBox15.Controls.Add(Me.lvFolders)
        Me.GroupBox15.Controls.Add(Me.cmdEdit)
        Me.GroupBox15.Controls.Add(Me.cmdRemove)
        Me.GroupBox15.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(680, 436)
        Me.GroupBox15.TabIndex = 18
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "When merging encrypted PDF files into one PDF"
        '
        'lblUpgradeRequired
        '
        Me.lblUpgradeRequired.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpgradeRequired.Location = New System.Drawing.Point(109, 148)
        Me.lblUpgradeRequired.Name = "lblUpgradeRequired"
        Me.lblUpgradeRequired.Size = New System.Drawing.Size(399, 110)
        Me.lblUpgradeRequired.TabIndex = 5
        Me.lblUpgradeRequired.Text = "This feature requires a Professional, Team or Enterprise License to function"
        Me.lblUpgradeRequired.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkEnableAutomation
        '
        Me.chkEnableAutomation.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkEnableAutomation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnableAutomation.Location = New System.Drawing.Point(0, 0)
        Me.chkEnableAutomation.Name = "chkEnableAutomation"
        Me.chkEnableAutomation.Size = New System.Drawing.Size(680, 17)
        Me.chkEnableAutomation.TabIndex = 0
        Me.chkEnableAutomation.Text = "Enable Automation"
        Me.chkEnableAutomation.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAdd.ImageKey = "folder_add"
        Me.cmdAdd.ImageList = Me.il17
        Me.cmdAdd.Location = New System.Drawing.Point(5, 31)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(132, 24)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "Add Folder"
        Me.cmdAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'lvFolders
        '
        Me.lvFolders.CheckBoxes = True
        Me.lvFolders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFolder, Me.colExtensions, Me.colOutputFolder})
        Me.lvFolders.FullRowSelect = True
        Me.lvFolders.HideSelection = False
        Me.lvFolders.Location = New System.Drawing.Point(6, 61)
        Me.lvFolders.MultiSelect = False
        Me.lvFolders.Name = "lvFolders"
        Me.lvFolders.ShowItemToolTips = True
        Me.lvFolders.Size = New System.Drawing.Size(668, 369)
        Me.lvFolders.SmallImageList = Me.il17
        Me.lvFolders.TabIndex = 4
        Me.lvFolders.UseCompatibleStateImageBehavior = False
        Me.lvFolders.View = System.Windows.Forms.View.Details
        '
        'colFolder
        '
        Me.colFolder.Text = "Input Folder"
        Me.colFolder.Width = 214
        '
        'colExtensions
        '
        Me.colExtensions.Text = "Extensions"
        Me.colExtensions.Width = 177
        '
        'colOutputFolder
        '
        Me.colOutputFolder.Text = "Output Folder"
        Me.colOutputFolder.Width = 225
        '
        'cmdEdit
        '
        Me.cmdEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdEdit.ImageKey = "folder-edit"
        Me.cmdEdit.ImageList = Me.il17
        Me.cmdEdit.Location = New System.Drawing.Point(143, 31)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(134, 24)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit Folder"
        Me.cmdEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdRemove
        '
        Me.cmdRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdRemove.ImageKey = "folder_delete"
        Me.cmdRemove.ImageList = Me.il17
        Me.cmdRemove.Location = New System.Drawing.Point(283, 31)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(134, 24)
        Me.cmdRemove.TabIndex = 3
        Me.cmdRemove.Text = "Remove Folder"
        Me.cmdRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'lblUpgradeNow
        '
        Me.lblUpgradeNow.Location = New System.Drawing.Point(125, 205)
        Me.lblUpgradeNow.Name = "lblUpgradeNow"
        Me.lblUpgradeNow.Size = New System.Drawing.Size(394, 20)
        Me.lblUpgradeNow.TabIndex = 6
        Me.lblUpgradeNow.TabStop = True
        Me.lblUpgradeNow.Text = "Upgrade Now"
        Me.lblUpgradeNow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabDigitalSignature
        '
        Me.tabDigitalSignature.Controls.Add(Me.GroupBox21)
        Me.tabDigitalSignature.Location = New System.Drawing.Point(7, 4)
        Me.tabDigitalSignature.Name = "tabDigitalSignature"
        Me.tabDigitalSignature.Size = New System.Drawing.Size(696, 451)
        Me.tabDigitalSignature.TabIndex = 9
        Me.tabDigitalSignature.Text = "Digital Signature"
        Me.tabDigitalSignature.UseVisualStyleBackColor = True
        '
        'GroupBox21
        '
        Me.GroupBox21.Controls.Add(Me.Label7)
        Me.GroupBox21.Controls.Add(Me.lblSignatureLogoSize)
        Me.GroupBox21.Controls.Add(Me.cmdDeleteCRTfile)
        Me.GroupBox21.Controls.Add(Me.cbDeleteImageFile)
        Me.GroupBox21.Controls.Add(Me.chkImprintDateToSignature)
        Me.GroupBox21.Controls.Add(Me.Label53)
        Me.GroupBox21.Controls.Add(Me.tbLocation)
        Me.GroupBox21.Controls.Add(Me.Label45)
        Me.GroupBox21.Controls.Add(Me.tbReason)
        Me.GroupBox21.Controls.Add(Me.tbSignatureImagePath)
        Me.GroupBox21.Controls.Add(Me.cbChooseImageFile)
        Me.GroupBox21.Controls.Add(Me.Label41)
        Me.GroupBox21.Controls.Add(Me.Label10)
        Me.GroupBox21.Controls.Add(Me.cmdChooseCRTfile)
        Me.GroupBox21.Controls.Add(Me.tbCRTFile)
        Me.GroupBox21.Controls.Add(Me.logoSignature)
        Me.GroupBox21.Controls.Add(Me.Label11)
        Me.GroupBox21.Controls.Add(Me.cbDeleteSignatureFile)
        Me.GroupBox21.Controls.Add(Me.chkAddSignature)
        Me.GroupBox21.Controls.Add(Me.chkSignatureAutoPdf)
        Me.GroupBox21.Controls.Add(Me.chkSignaturePdfAppended)
        Me.GroupBox21.Controls.Add(Me.chkSignaturePdfEmailed)
        Me.GroupBox21.Controls.Add(Me.chkSignaturePdfFileSystem)
        Me.GroupBox21.Controls.Add(Me.lblSignaturePassword)
        Me.GroupBox21.Controls.Add(Me.tbSignaturePassword)
        Me.GroupBox21.Controls.Add(Me.lblChoosePFX)
        Me.GroupBox21.Controls.Add(Me.cbChooseSignatureFile)
        Me.GroupBox21.Controls.Add(Me.tbSignaturePath)
        Me.GroupBox21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox21.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New System.Drawing.Size(680, 436)
        Me.GroupBox21.TabIndex = 0
        Me.GroupBox21.TabStop = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(12, 338)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(668, 17)
        Me.Label7.TabIndex = 104
        Me.Label7.Text = "Check the PDF output types that will this feature"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSignatureLogoSize
        '
        Me.lblSignatureLogoSize.Location = New System.Drawing.Point(563, 84)
        Me.lblSignatureLogoSize.Name = "lblSignatureLogoSize"
        Me.lblSignatureLogoSize.Size = New System.Drawing.Size(111, 13)
        Me.lblSignatureLogoSize.TabIndex = 103
        Me.lblSignatureLogoSize.Text = "Size:"
        Me.lblSignatureLogoSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSignatureLogoSize.Visible = False
        '
        'cmdDeleteCRTfile
        '
        Me.cmdDeleteCRTfile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdDeleteCRTfile.ImageKey = "delete"
        Me.cmdDeleteCRTfile.ImageList = Me.il17
        Me.cmdDeleteCRTfile.Location = New System.Drawing.Point(530, 298)
        Me.cmdDeleteCRTfile.Name = "cmdDeleteCRTfile"
        Me.cmdDeleteCRTfile.Size = New System.Drawing.Size(24, 24)
        Me.cmdDeleteCRTfile.TabIndex = 102
        Me.cmdDeleteCRTfile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdDeleteCRTfile.UseVisualStyleBackColor = True
        '
        'cbDeleteImageFile
        '
        Me.cbDeleteImageFile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDeleteImageFile.ImageKey = "delete"
        Me.cbDeleteImageFile.ImageList = Me.il17
        Me.cbDeleteImageFile.Location = New System.Drawing.Point(530, 133)
        Me.cbDeleteImageFile.Name = "cbDeleteImageFile"
        Me.cbDeleteImageFile.Size = New System.Drawing.Size(24, 24)
        Me.cbDeleteImageFile.TabIndex = 101
        Me.cbDeleteImageFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDeleteImageFile.UseVisualStyleBackColor = True
        '
        'chkImprintDateToSignature
        '
        Me.chkImprintDateToSignature.AutoSize = True
        Me.chkImprintDateToSignature.Location = New System.Drawing.Point(296, 192)
        Me.chkImprintDateToSignature.Name = "chkImprintDateToSignature"
        Me.chkImprintDateToSignature.Size = New System.Drawing.Size(134, 17)
        Me.chkImprintDateToSignature.TabIndex = 100
        Me.chkImprintDateToSignature.Text = "Imprint date of signing"
        Me.chkImprintDateToSignature.UseVisualStyleBackColor = True
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(18, 193)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(51, 13)
        Me.Label53.TabIndex = 99
        Me.Label53.Text = "Location:"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLocation
        '
        Me.tbLocation.BackColor = System.Drawing.SystemColors.Window
        Me.tbLocation.Location = New System.Drawing.Point(75, 190)
        Me.tbLocation.Name = "tbLocation"
        Me.tbLocation.Size = New System.Drawing.Size(215, 21)
        Me.tbLocation.TabIndex = 98
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(22, 166)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(47, 13)
        Me.Label45.TabIndex = 97
        Me.Label45.Text = "Reason:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbReason
        '
        Me.tbReason.BackColor = System.Drawing.SystemColors.Window
        Me.tbReason.Location = New System.Drawing.Point(75, 163)
        Me.tbReason.Name = "tbReason"
        Me.tbReason.Size = New System.Drawing.Size(355, 21)
        Me.tbReason.TabIndex = 96
        '
        'tbSignatureImagePath
        '
        Me.tbSignatureImagePath.Location = New System.Drawing.Point(13, 136)
        Me.tbSignatureImagePath.Name = "tbSignatureImagePath"
        Me.tbSignatureImagePath.ReadOnly = True
        Me.tbSignatureImagePath.Size = New System.Drawing.Size(417, 21)
        Me.tbSignatureImagePath.TabIndex = 89
        '
        'cbChooseImageFile
        '
        Me.cbChooseImageFile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbChooseImageFile.ImageKey = "folder"
        Me.cbChooseImageFile.ImageList = Me.il16
        Me.cbChooseImageFile.Location = New System.Drawing.Point(436, 134)
        Me.cbChooseImageFile.Name = "cbChooseImageFile"
        Me.cbChooseImageFile.Size = New System.Drawing.Size(88, 24)
        Me.cbChooseImageFile.TabIndex = 90
        Me.cbChooseImageFile.Text = "Choose"
        Me.cbChooseImageFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbChooseImageFile.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "pdf")
        Me.il16.Images.SetKeyName(1, "security")
        Me.il16.Images.SetKeyName(2, "page")
        Me.il16.Images.SetKeyName(3, "watermark")
        Me.il16.Images.SetKeyName(4, "key")
        Me.il16.Images.SetKeyName(5, "menu")
        Me.il16.Images.SetKeyName(6, "convert")
        Me.il16.Images.SetKeyName(7, "signature")
        Me.il16.Images.SetKeyName(8, "compression")
        Me.il16.Images.SetKeyName(9, "overwrite")
        Me.il16.Images.SetKeyName(10, "merge")
        Me.il16.Images.SetKeyName(11, "remove")
        Me.il16.Images.SetKeyName(12, "up")
        Me.il16.Images.SetKeyName(13, "down")
        Me.il16.Images.SetKeyName(14, "folder")
        Me.il16.Images.SetKeyName(15, "automation")
        Me.il16.Images.SetKeyName(16, "bates")
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(10, 234)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(38, 13)
        Me.Label41.TabIndex = 95
        Me.Label41.Text = "NOTE:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(10, 247)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(663, 46)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = resources.GetString("Label10.Text")
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdChooseCRTfile
        '
        Me.cmdChooseCRTfile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdChooseCRTfile.ImageKey = "folder"
        Me.cmdChooseCRTfile.ImageList = Me.il16
        Me.cmdChooseCRTfile.Location = New System.Drawing.Point(436, 298)
        Me.cmdChooseCRTfile.Name = "cmdChooseCRTfile"
        Me.cmdChooseCRTfile.Size = New System.Drawing.Size(88, 24)
        Me.cmdChooseCRTfile.TabIndex = 93
        Me.cmdChooseCRTfile.Text = "Choose"
        Me.cmdChooseCRTfile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdChooseCRTfile.UseVisualStyleBackColor = True
        '
        'tbCRTFile
        '
        Me.tbCRTFile.BackColor = System.Drawing.SystemColors.Window
        Me.tbCRTFile.Location = New System.Drawing.Point(13, 298)
        Me.tbCRTFile.Name = "tbCRTFile"
        Me.tbCRTFile.Size = New System.Drawing.Size(417, 21)
        Me.tbCRTFile.TabIndex = 92
        '
        'logoSignature
        '
        Me.logoSignature.Location = New System.Drawing.Point(563, 100)
        Me.logoSignature.Name = "logoSignature"
        Me.logoSignature.Size = New System.Drawing.Size(111, 81)
        Me.logoSignature.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.logoSignature.TabIndex = 91
        Me.logoSignature.TabStop = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 118)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(441, 13)
        Me.Label11.TabIndex = 88
        Me.Label11.Text = "Specify an image or logo file to visually represent the digital signature in the " &
    "PDF (optional)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbDeleteSignatureFile
        '
        Me.cbDeleteSignatureFile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDeleteSignatureFile.ImageKey = "delete"
        Me.cbDeleteSignatureFile.ImageList = Me.il17
        Me.cbDeleteSignatureFile.Location = New System.Drawing.Point(530, 37)
        Me.cbDeleteSignatureFile.Name = "cbDeleteSignatureFile"
        Me.cbDeleteSignatureFile.Size = New System.Drawing.Size(24, 24)
        Me.cbDeleteSignatureFile.TabIndex = 87
        Me.cbDeleteSignatureFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDeleteSignatureFile.UseVisualStyleBackColor = True
        '
        'chkAddSignature
        '
        Me.chkAddSignature.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkAddSignature.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddSignature.Location = New System.Drawing.Point(6, 0)
        Me.chkAddSignature.Name = "chkAddSignature"
        Me.chkAddSignature.Padding = New System.Windows.Forms.Padding(3, 1, 0, 0)
        Me.chkAddSignature.Size = New System.Drawing.Size(674, 17)
        Me.chkAddSignature.TabIndex = 86
        Me.chkAddSignature.Text = "Add a digital signature to PDF documents"
        Me.chkAddSignature.UseVisualStyleBackColor = False
        '
        'chkSignatureAutoPdf
        '
        Me.chkSignatureAutoPdf.AutoSize = True
        Me.chkSignatureAutoPdf.Location = New System.Drawing.Point(298, 392)
        Me.chkSignatureAutoPdf.Name = "chkSignatureAutoPdf"
        Me.chkSignatureAutoPdf.Size = New System.Drawing.Size(156, 17)
        Me.chkSignatureAutoPdf.TabIndex = 9
        Me.chkSignatureAutoPdf.Text = "Apply to Auto Created PDF"
        Me.chkSignatureAutoPdf.UseVisualStyleBackColor = True
        '
        'chkSignaturePdfAppended
        '
        Me.chkSignaturePdfAppended.AutoSize = True
        Me.chkSignaturePdfAppended.Location = New System.Drawing.Point(298, 369)
        Me.chkSignaturePdfAppended.Name = "chkSignaturePdfAppended"
        Me.chkSignaturePdfAppended.Size = New System.Drawing.Size(140, 17)
        Me.chkSignaturePdfAppended.TabIndex = 8
        Me.chkSignaturePdfAppended.Text = "Apply to Appended PDF"
        Me.chkSignaturePdfAppended.UseVisualStyleBackColor = True
        '
        'chkSignaturePdfEmailed
        '
        Me.chkSignaturePdfEmailed.AutoSize = True
        Me.chkSignaturePdfEmailed.Location = New System.Drawing.Point(15, 392)
        Me.chkSignaturePdfEmailed.Name = "chkSignaturePdfEmailed"
        Me.chkSignaturePdfEmailed.Size = New System.Drawing.Size(198, 17)
        Me.chkSignaturePdfEmailed.TabIndex = 7
        Me.chkSignaturePdfEmailed.Text = "Apply to PDF attached to New Email"
        Me.chkSignaturePdfEmailed.UseVisualStyleBackColor = True
        '
        'chkSignaturePdfFileSystem
        '
        Me.chkSignaturePdfFileSystem.AutoSize = True
        Me.chkSignaturePdfFileSystem.Location = New System.Drawing.Point(15, 369)
        Me.chkSignaturePdfFileSystem.Name = "chkSignaturePdfFileSystem"
        Me.chkSignaturePdfFileSystem.Size = New System.Drawing.Size(174, 17)
        Me.chkSignaturePdfFileSystem.TabIndex = 6
        Me.chkSignaturePdfFileSystem.Text = "Apply to Newly Converted PDF"
        Me.chkSignaturePdfFileSystem.UseVisualStyleBackColor = True
        '
        'lblSignaturePassword
        '
        Me.lblSignaturePassword.AutoSize = True
        Me.lblSignaturePassword.Location = New System.Drawing.Point(10, 64)
        Me.lblSignaturePassword.Name = "lblSignaturePassword"
        Me.lblSignaturePassword.Size = New System.Drawing.Size(160, 13)
        Me.lblSignaturePassword.TabIndex = 4
        Me.lblSignaturePassword.Text = "Your digital certificate password"
        Me.lblSignaturePassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbSignaturePassword
        '
        Me.tbSignaturePassword.Location = New System.Drawing.Point(13, 84)
        Me.tbSignaturePassword.Name = "tbSignaturePassword"
        Me.tbSignaturePassword.Size = New System.Drawing.Size(263, 21)
        Me.tbSignaturePassword.TabIndex = 5
        '
        'lblChoosePFX
        '
        Me.lblChoosePFX.AutoSize = True
        Me.lblChoosePFX.Location = New System.Drawing.Point(10, 20)
        Me.lblChoosePFX.Name = "lblChoosePFX"
        Me.lblChoosePFX.Size = New System.Drawing.Size(343, 13)
        Me.lblChoosePFX.TabIndex = 1
        Me.lblChoosePFX.Text = "Specify your PKCS#12 certificate (with a .pfx or a .p12 file extension)"
        Me.lblChoosePFX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbChooseSignatureFile
        '
        Me.cbChooseSignatureFile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbChooseSignatureFile.ImageKey = "folder"
        Me.cbChooseSignatureFile.ImageList = Me.il16
        Me.cbChooseSignatureFile.Location = New System.Drawing.Point(436, 37)
        Me.cbChooseSignatureFile.Name = "cbChooseSignatureFile"
        Me.cbChooseSignatureFile.Size = New System.Drawing.Size(88, 24)
        Me.cbChooseSignatureFile.TabIndex = 3
        Me.cbChooseSignatureFile.Text = "Choose"
        Me.cbChooseSignatureFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbChooseSignatureFile.UseVisualStyleBackColor = True
        '
        'tbSignaturePath
        '
        Me.tbSignaturePath.BackColor = System.Drawing.SystemColors.Window
        Me.tbSignaturePath.Location = New System.Drawing.Point(13, 40)
        Me.tbSignaturePath.Name = "tbSignaturePath"
        Me.tbSignaturePath.Size = New System.Drawing.Size(417, 21)
        Me.tbSignaturePath.TabIndex = 2
        '
        'tabCompression
        '
        Me.tabCompression.Controls.Add(Me.GroupBox22)
        Me.tabCompression.Location = New System.Drawing.Point(7, 4)
        Me.tabCompression.Name = "tabCompression"
        Me.tabCompression.Size = New System.Drawing.Size(696, 451)
        Me.tabCompression.TabIndex = 10
        Me.tabCompression.Text = "PDF Compression"
        Me.tabCompression.UseVisualStyleBackColor = True
        '
        'GroupBox22
        '
        Me.GroupBox22.Controls.Add(Me.Label54)
        Me.GroupBox22.Controls.Add(Me.chkEnableImageDpi)
        Me.GroupBox22.Controls.Add(Me.cboImageDPI)
        Me.GroupBox22.Controls.Add(Me.Label46)
        Me.GroupBox22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox22.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New System.Drawing.Size(680, 436)
        Me.GroupBox22.TabIndex = 0
        Me.GroupBox22.TabStop = False
        Me.GroupBox22.Text = "PDF Compression"
        '
        'Label54
        '
        Me.Label54.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label54.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(2, -3)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(678, 17)
        Me.Label54.TabIndex = 22
        Me.Label54.Text = "PDF Compression"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnableImageDpi
        '
        Me.chkEnableImageDpi.AutoSize = True
        Me.chkEnableImageDpi.Location = New System.Drawing.Point(19, 30)
        Me.chkEnableImageDpi.Name = "chkEnableImageDpi"
        Me.chkEnableImageDpi.Size = New System.Drawing.Size(308, 17)
        Me.chkEnableImageDpi.TabIndex = 21
        Me.chkEnableImageDpi.Text = "Enable Image Optimization in PDF - Choose a Standard DPI"
        Me.chkEnableImageDpi.UseVisualStyleBackColor = True
        '
        'cboImageDPI
        '
        Me.cboImageDPI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboImageDPI.FormattingEnabled = True
        Me.cboImageDPI.Location = New System.Drawing.Point(43, 53)
        Me.cboImageDPI.Name = "cboImageDPI"
        Me.cboImageDPI.Size = New System.Drawing.Size(373, 21)
        Me.cboImageDPI.TabIndex = 20
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(40, 87)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(574, 47)
        Me.Label46.TabIndex = 19
        Me.Label46.Text = "NOTE: Smaller the DPI value, smaller is the file size and lower quality of the im" &
    "age"
        '
        'tabOverwrite
        '
        Me.tabOverwrite.Controls.Add(Me.GroupBox17)
        Me.tabOverwrite.Controls.Add(Me.gbAppendExistingPDF)
        Me.tabOverwrite.Location = New System.Drawing.Point(7, 4)
        Me.tabOverwrite.Name = "tabOverwrite"
        Me.tabOverwrite.Size = New System.Drawing.Size(696, 451)
        Me.tabOverwrite.TabIndex = 11
        Me.tabOverwrite.Text = "Overwrite Policy"
        Me.tabOverwrite.UseVisualStyleBackColor = True
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.optRenameExistingFileAsBak)
        Me.GroupBox17.Controls.Add(Me.Label36)
        Me.GroupBox17.Controls.Add(Me.optKeepExistingPdf)
        Me.GroupBox17.Controls.Add(Me.optOverwritePdf)
        Me.GroupBox17.Location = New System.Drawing.Point(19, 17)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(403, 123)
        Me.GroupBox17.TabIndex = 0
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "When appending to existing PDF"
        '
        'optRenameExistingFileAsBak
        '
        Me.optRenameExistingFileAsBak.AutoSize = True
        Me.optRenameExistingFileAsBak.Location = New System.Drawing.Point(20, 56)
        Me.optRenameExistingFileAsBak.Name = "optRenameExistingFileAsBak"
        Me.optRenameExistingFileAsBak.Size = New System.Drawing.Size(181, 17)
        Me.optRenameExistingFileAsBak.TabIndex = 2
        Me.optRenameExistingFileAsBak.TabStop = True
        Me.optRenameExistingFileAsBak.Text = "Rename existing file as _BAK.pdf"
        Me.optRenameExistingFileAsBak.UseVisualStyleBackColor = True
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label36.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(6, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(397, 17)
        Me.Label36.TabIndex = 0
        Me.Label36.Text = "Overwrite PDF output policy"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optKeepExistingPdf
        '
        Me.optKeepExistingPdf.AutoSize = True
        Me.optKeepExistingPdf.Location = New System.Drawing.Point(20, 80)
        Me.optKeepExistingPdf.Name = "optKeepExistingPdf"
        Me.optKeepExistingPdf.Size = New System.Drawing.Size(237, 17)
        Me.optKeepExistingPdf.TabIndex = 3
        Me.optKeepExistingPdf.TabStop = True
        Me.optKeepExistingPdf.Text = "Keep existing file and use iterative numbering"
        Me.optKeepExistingPdf.UseVisualStyleBackColor = True
        '
        'optOverwritePdf
        '
        Me.optOverwritePdf.AutoSize = True
        Me.optOverwritePdf.Location = New System.Drawing.Point(20, 31)
        Me.optOverwritePdf.Name = "optOverwritePdf"
        Me.optOverwritePdf.Size = New System.Drawing.Size(124, 17)
        Me.optOverwritePdf.TabIndex = 1
        Me.optOverwritePdf.TabStop = True
        Me.optOverwritePdf.Text = "Overwrite existing file"
        Me.optOverwritePdf.UseVisualStyleBackColor = True
        '
        'gbAppendExistingPDF
        '
        Me.gbAppendExistingPDF.Controls.Add(Me.OptionAppendNewFile)
        Me.gbAppendExistingPDF.Controls.Add(Me.Label18)
        Me.gbAppendExistingPDF.Controls.Add(Me.OptionAppendExisting)
        Me.gbAppendExistingPDF.Location = New System.Drawing.Point(19, 146)
        Me.gbAppendExistingPDF.Name = "gbAppendExistingPDF"
        Me.gbAppendExistingPDF.Size = New System.Drawing.Size(403, 93)
        Me.gbAppendExistingPDF.TabIndex = 1
        Me.gbAppendExistingPDF.TabStop = False
        Me.gbAppendExistingPDF.Text = "When appending to existing PDF"
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(6, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(397, 17)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "When appending to existing PDF"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabMergingPdfs
        '
        Me.tabMergingPdfs.Controls.Add(Me.chkEmbedPdfsEOF)
        Me.tabMergingPdfs.Controls.Add(Me.chkEmbedPdfsBOF)
        Me.tabMergingPdfs.Controls.Add(Me.lbEOF)
        Me.tabMergingPdfs.Controls.Add(Me.lbBOF)
        Me.tabMergingPdfs.Controls.Add(Me.cbUpEof)
        Me.tabMergingPdfs.Controls.Add(Me.cbRemoveEof)
        Me.tabMergingPdfs.Controls.Add(Me.cbDownEof)
        Me.tabMergingPdfs.Controls.Add(Me.cbUpBof)
        Me.tabMergingPdfs.Controls.Add(Me.cbRemoveBof)
        Me.tabMergingPdfs.Controls.Add(Me.cmdAddEof)
        Me.tabMergingPdfs.Controls.Add(Me.cbDownBof)
        Me.tabMergingPdfs.Controls.Add(Me.cmdAddBof)
        Me.tabMergingPdfs.Location = New System.Drawing.Point(7, 4)
        Me.tabMergingPdfs.Name = "tabMergingPdfs"
        Me.tabMergingPdfs.Size = New System.Drawing.Size(696, 451)
        Me.tabMergingPdfs.TabIndex = 12
        Me.tabMergingPdfs.Text = "Merging additional PDFs"
        Me.tabMergingPdfs.UseVisualStyleBackColor = True
        '
        'chkEmbedPdfsEOF
        '
        Me.chkEmbedPdfsEOF.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkEmbedPdfsEOF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEmbedPdfsEOF.Location = New System.Drawing.Point(15, 228)
        Me.chkEmbedPdfsEOF.Name = "chkEmbedPdfsEOF"
        Me.chkEmbedPdfsEOF.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.chkEmbedPdfsEOF.Size = New System.Drawing.Size(665, 17)
        Me.chkEmbedPdfsEOF.TabIndex = 6
        Me.chkEmbedPdfsEOF.Text = "Embed the following PDFs at the end of file (EOF) when outputting a merged PDF fi" &
    "le"
        Me.chkEmbedPdfsEOF.UseVisualStyleBackColor = False
        '
        'chkEmbedPdfsBOF
        '
        Me.chkEmbedPdfsBOF.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkEmbedPdfsBOF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEmbedPdfsBOF.Location = New System.Drawing.Point(15, 13)
        Me.chkEmbedPdfsBOF.Name = "chkEmbedPdfsBOF"
        Me.chkEmbedPdfsBOF.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.chkEmbedPdfsBOF.Size = New System.Drawing.Size(665, 17)
        Me.chkEmbedPdfsBOF.TabIndex = 0
        Me.chkEmbedPdfsBOF.Text = "Embed the following PDFs at begining of file (BOF) when outputting a merged PDF fi" &
    "le"
        Me.chkEmbedPdfsBOF.UseVisualStyleBackColor = False
        '
        'lbEOF
        '
        Me.lbEOF.AllowColumnReorder = True
        Me.lbEOF.AllowDrop = True
        Me.lbEOF.AutoArrange = False
        Me.lbEOF.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lbEOF.FullRowSelect = True
        Me.lbEOF.HideSelection = False
        Me.lbEOF.Location = New System.Drawing.Point(44, 251)
        Me.lbEOF.Name = "lbEOF"
        Me.lbEOF.Size = New System.Drawing.Size(544, 162)
        Me.lbEOF.SmallImageList = Me.il16
        Me.lbEOF.TabIndex = 11
        Me.lbEOF.UseCompatibleStateImageBehavior = False
        Me.lbEOF.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "File Name"
        Me.ColumnHeader2.Width = 161
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Location"
        Me.ColumnHeader3.Width = 292
        '
        'lbBOF
        '
        Me.lbBOF.AllowColumnReorder = True
        Me.lbBOF.AllowDrop = True
        Me.lbBOF.AutoArrange = False
        Me.lbBOF.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileName, Me.ColumnHeader4})
        Me.lbBOF.FullRowSelect = True
        Me.lbBOF.HideSelection = False
        Me.lbBOF.Location = New System.Drawing.Point(44, 36)
        Me.lbBOF.Name = "lbBOF"
        Me.lbBOF.Size = New System.Drawing.Size(544, 162)
        Me.lbBOF.SmallImageList = Me.il16
        Me.lbBOF.TabIndex = 5
        Me.lbBOF.UseCompatibleStateImageBehavior = False
        Me.lbBOF.View = System.Windows.Forms.View.Details
        '
        'colFileName
        '
        Me.colFileName.Text = "File Name"
        Me.colFileName.Width = 168
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Location"
        Me.ColumnHeader4.Width = 288
        '
        'cbUpEof
        '
        Me.cbUpEof.ImageKey = "up"
        Me.cbUpEof.ImageList = Me.il16
        Me.cbUpEof.Location = New System.Drawing.Point(10, 292)
        Me.cbUpEof.Name = "cbUpEof"
        Me.cbUpEof.Size = New System.Drawing.Size(28, 28)
        Me.cbUpEof.TabIndex = 9
        Me.cbUpEof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbUpEof.UseVisualStyleBackColor = True
        '
        'cbRemoveEof
        '
        Me.cbRemoveEof.ImageKey = "remove"
        Me.cbRemoveEof.ImageList = Me.il16
        Me.cbRemoveEof.Location = New System.Drawing.Point(10, 251)
        Me.cbRemoveEof.Name = "cbRemoveEof"
        Me.cbRemoveEof.Size = New System.Drawing.Size(28, 28)
        Me.cbRemoveEof.TabIndex = 7
        Me.cbRemoveEof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemoveEof.UseVisualStyleBackColor = True
        '
        'cbDownEof
        '
        Me.cbDownEof.ImageKey = "down"
        Me.cbDownEof.ImageList = Me.il16
        Me.cbDownEof.Location = New System.Drawing.Point(10, 325)
        Me.cbDownEof.Name = "cbDownEof"
        Me.cbDownEof.Size = New System.Drawing.Size(28, 28)
        Me.cbDownEof.TabIndex = 10
        Me.cbDownEof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDownEof.UseVisualStyleBackColor = True
        '
        'cbUpBof
        '
        Me.cbUpBof.ImageKey = "up"
        Me.cbUpBof.ImageList = Me.il16
        Me.cbUpBof.Location = New System.Drawing.Point(10, 77)
        Me.cbUpBof.Name = "cbUpBof"
        Me.cbUpBof.Size = New System.Drawing.Size(28, 28)
        Me.cbUpBof.TabIndex = 3
        Me.cbUpBof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbUpBof.UseVisualStyleBackColor = True
        '
        'cbRemoveBof
        '
        Me.cbRemoveBof.ImageKey = "remove"
        Me.cbRemoveBof.ImageList = Me.il16
        Me.cbRemoveBof.Location = New System.Drawing.Point(10, 36)
        Me.cbRemoveBof.Name = "cbRemoveBof"
        Me.cbRemoveBof.Size = New System.Drawing.Size(28, 28)
        Me.cbRemoveBof.TabIndex = 1
        Me.cbRemoveBof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemoveBof.UseVisualStyleBackColor = True
        '
        'cmdAddEof
        '
        Me.cmdAddEof.ImageKey = "merge"
        Me.cmdAddEof.ImageList = Me.il16
        Me.cmdAddEof.Location = New System.Drawing.Point(594, 251)
        Me.cmdAddEof.Name = "cmdAddEof"
        Me.cmdAddEof.Size = New System.Drawing.Size(86, 30)
        Me.cmdAddEof.TabIndex = 8
        Me.cmdAddEof.Text = "Add..."
        Me.cmdAddEof.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAddEof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAddEof.UseVisualStyleBackColor = True
        '
        'cbDownBof
        '
        Me.cbDownBof.ImageKey = "down"
        Me.cbDownBof.ImageList = Me.il16
        Me.cbDownBof.Location = New System.Drawing.Point(10, 110)
        Me.cbDownBof.Name = "cbDownBof"
        Me.cbDownBof.Size = New System.Drawing.Size(28, 28)
        Me.cbDownBof.TabIndex = 4
        Me.cbDownBof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDownBof.UseVisualStyleBackColor = True
        '
        'cmdAddBof
        '
        Me.cmdAddBof.ImageKey = "merge"
        Me.cmdAddBof.ImageList = Me.il16
        Me.cmdAddBof.Location = New System.Drawing.Point(594, 34)
        Me.cmdAddBof.Name = "cmdAddBof"
        Me.cmdAddBof.Size = New System.Drawing.Size(86, 30)
        Me.cmdAddBof.TabIndex = 2
        Me.cmdAddBof.Text = "Add..."
        Me.cmdAddBof.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAddBof.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAddBof.UseVisualStyleBackColor = True
        '
        'lblLearnAttachmentTypes
        '
        Me.lblLearnAttachmentTypes.AutoSize = True
        Me.lblLearnAttachmentTypes.Location = New System.Drawing.Point(12, 527)
        Me.lblLearnAttachmentTypes.Name = "lblLearnAttachmentTypes"
        Me.lblLearnAttachmentTypes.Size = New System.Drawing.Size(275, 13)
        Me.lblLearnAttachmentTypes.TabIndex = 4
        Me.lblLearnAttachmentTypes.TabStop = True
        Me.lblLearnAttachmentTypes.Text = "Learn more on file types supported for conversion to PDF"
        '
        'cmdLicense
        '
        Me.cmdLicense.ImageKey = "key"
        Me.cmdLicense.ImageList = Me.il16
        Me.cmdLicense.Location = New System.Drawing.Point(12, 482)
        Me.cmdLicense.Name = "cmdLicense"
        Me.cmdLicense.Size = New System.Drawing.Size(111, 26)
        Me.cmdLicense.TabIndex = 5
        Me.cmdLicense.Text = "License..."
        Me.cmdLicense.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLicense.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdLicense.UseVisualStyleBackColor = True
        '
        'lblPurchase
        '
        Me.lblPurchase.Location = New System.Drawing.Point(317, 486)
        Me.lblPurchase.Name = "lblPurchase"
        Me.lblPurchase.Size = New System.Drawing.Size(68, 20)
        Me.lblPurchase.TabIndex = 9
        Me.lblPurchase.TabStop = True
        Me.lblPurchase.Text = "Purchase"
        Me.lblPurchase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFAQs
        '
        Me.lblFAQs.Location = New System.Drawing.Point(209, 486)
        Me.lblFAQs.Name = "lblFAQs"
        Me.lblFAQs.Size = New System.Drawing.Size(48, 20)
        Me.lblFAQs.TabIndex = 7
        Me.lblFAQs.TabStop = True
        Me.lblFAQs.Text = "FAQs"
        Me.lblFAQs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(263, 486)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(48, 20)
        Me.lblHelp.TabIndex = 8
        Me.lblHelp.TabStop = True
        Me.lblHelp.Text = "Help"
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHomePage
        '
        Me.lblHomePage.Location = New System.Drawing.Point(135, 486)
        Me.lblHomePage.Name = "lblHomePage"
        Me.lblHomePage.Size = New System.Drawing.Size(68, 20)
        Me.lblHomePage.TabIndex = 6
        Me.lblHomePage.TabStop = True
        Me.lblHomePage.Text = "HomePage"
        Me.lblHomePage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkNewUpdate
        '
        Me.chkNewUpdate.Location = New System.Drawing.Point(697, 520)
        Me.chkNewUpdate.Name = "chkNewUpdate"
        Me.chkNewUpdate.Size = New System.Drawing.Size(230, 20)
        Me.chkNewUpdate.TabIndex = 3
        Me.chkNewUpdate.TabStop = True
        Me.chkNewUpdate.Text = "Check for New Update"
        Me.chkNewUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvMains
        '
        Me.lvMains.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvMains.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvMains.FullRowSelect = True
        Me.lvMains.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvMains.HideSelection = False
        Me.lvMains.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8, ListViewItem9, ListViewItem10, ListViewItem11, ListViewItem12, ListViewItem13})
        Me.lvMains.Location = New System.Drawing.Point(3, 2)
        Me.lvMains.MultiSelect = False
        Me.lvMains.Name = "lvMains"
        Me.lvMains.Scrollable = False
        Me.lvMains.Size = New System.Drawing.Size(238, 459)
        Me.lvMains.SmallImageList = Me.il16
        Me.lvMains.TabIndex = 0
        Me.lvMains.UseCompatibleStateImageBehavior = False
        Me.lvMains.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 236
        '
        'chkIncludeCC
        '
        Me.chkIncludeCC.AutoSize = True
        Me.chkIncludeCC.Location = New System.Drawing.Point(15, 213)
        Me.chkIncludeCC.Name = "chkIncludeCC"
        Me.chkIncludeCC.Size = New System.Drawing.Size(78, 17)
        Me.chkIncludeCC.TabIndex = 17
        Me.chkIncludeCC.Text = "Include CC"
        Me.chkIncludeCC.UseVisualStyleBackColor = True
        '
        'chkIncludeBCC
        '
        Me.chkIncludeBCC.AutoSize = True
        Me.chkIncludeBCC.Location = New System.Drawing.Point(15, 236)
        Me.chkIncludeBCC.Name = "chkIncludeBCC"
        Me.chkIncludeBCC.Size = New System.Drawing.Size(85, 17)
        Me.chkIncludeBCC.TabIndex = 18
        Me.chkIncludeBCC.Text = "Include BCC"
        Me.chkIncludeBCC.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(944, 561)
        Me.Controls.Add(Me.lvMains)
        Me.Controls.Add(Me.chkNewUpdate)
        Me.Controls.Add(Me.lblHomePage)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.lblFAQs)
        Me.Controls.Add(Me.lblPurchase)
        Me.Controls.Add(Me.cmdLicense)
        Me.Controls.Add(Me.lblLearnAttachmentTypes)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PDF Output Settings"
        Me.tabMain.ResumeLayout(False)
        Me.tabPdfOutput.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.gbExcel.ResumeLayout(False)
        Me.gbExcel.PerformLayout()
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox19.PerformLayout()
        Me.tabPageSetup.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbPageNumber.ResumeLayout(False)
        Me.gbPageNumber.PerformLayout()
        Me.tabZip.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.tabShell.ResumeLayout(False)
        Me.GroupBox11.ResumeLayout(False)
        Me.panelConvertToPDFAndEmail.ResumeLayout(False)
        Me.panelConvertToPDFAndEmail.PerformLayout()
        Me.tabWatermark.ResumeLayout(False)
        Me.tabWatermark.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.tabSecurity.ResumeLayout(False)
        Me.tabSecurity.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox25.ResumeLayout(False)
        Me.GroupBox25.PerformLayout()
        Me.GroupBox24.ResumeLayout(False)
        Me.GroupBox24.PerformLayout()
        Me.tabBates.ResumeLayout(False)
        Me.tabBates.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.tpUniqueIdentifier.ResumeLayout(False)
        Me.gbIdentifier.ResumeLayout(False)
        Me.gbIdentifier.PerformLayout()
        Me.gpCounter.ResumeLayout(False)
        Me.gpCounter.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox27.ResumeLayout(False)
        Me.GroupBox27.PerformLayout()
        Me.tabAutomation.ResumeLayout(False)
        Me.GroupBox15.ResumeLayout(False)
        Me.tabDigitalSignature.ResumeLayout(False)
        Me.GroupBox21.ResumeLayout(False)
        Me.GroupBox21.PerformLayout()
        CType(Me.logoSignature, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCompression.ResumeLayout(False)
        Me.GroupBox22.ResumeLayout(False)
        Me.GroupBox22.PerformLayout()
        Me.tabOverwrite.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.gbAppendExistingPDF.ResumeLayout(False)
        Me.gbAppendExistingPDF.PerformLayout()
        Me.tabMergingPdfs.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
