''' <summary>
''' The layout of the settings window: the list of sections on the left picks the page of tabMains
''' (in the list's order), each page and group shows its controls one below the other, and Save and
''' Exit stand at the bottom. Captions the language text gives are set by setupCaptions.
''' </summary>
Partial Class fSettings
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Adds the control below the last one of the page or group, with its caption.
    ''' </summary>
    Private Function Add(Of T As Control)(ByVal objContainer As Control, ByVal objControl As T, Optional ByVal strText As String = "") As T
        If objContainer.Controls.Count = 0 Then
            objContainer.Controls.Add(New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True, .AutoScroll = TypeOf objContainer Is TabPage, .Dock = If(TypeOf objContainer Is TabPage, DockStyle.Fill, DockStyle.None), .Location = New Point(6, 18)})
        End If
        objControl.Text = strText
        If TypeOf objControl Is ButtonBase Or TypeOf objControl Is Label Or TypeOf objControl Is GroupBox Then objControl.AutoSize = True
        If TypeOf objControl Is GroupBox Then CType(CObj(objControl), GroupBox).AutoSizeMode = AutoSizeMode.GrowAndShrink
        If TypeOf objControl Is TextBox Or TypeOf objControl Is ComboBox Then objControl.Width = 300
        objContainer.Controls(0).Controls.Add(objControl)
        Return objControl
    End Function

    Private Function Group(ByVal objContainer As Control, ByVal strText As String) As GroupBox
        Return Add(objContainer, New GroupBox, strText)
    End Function

    Private Function List(Of T As Control)(ByVal objContainer As Control, ByVal objList As T) As T
        Add(objContainer, objList).Size = New Size(420, 110)
        Return objList
    End Function

    ''' <summary>
    ''' A page of profiles: their list, New, Edit and Remove, the profile used and the PDFs it applies to.
    ''' </summary>
    Private Sub ProfilePage(ByVal tpPage As TabPage, ByVal strKind As String, ByRef lbProfiles As ListBox, ByRef cbNew As Button, ByRef cbEdit As Button,
                            ByRef cbRemove As Button, ByRef cboUsed As ComboBox, ByRef chkFileSystem As CheckBox, ByRef chkForwarded As CheckBox,
                            ByRef chkAppended As CheckBox, ByRef chkConverted As CheckBox, ByRef chkEmbedded As CheckBox)
        Add(tpPage, New Label, strKind & " profiles")
        lbProfiles = List(tpPage, New ListBox)
        cbNew = Add(tpPage, New Button, "New...")
        cbEdit = Add(tpPage, New Button, "Edit...")
        cbRemove = Add(tpPage, New Button, "Remove")
        Add(tpPage, New Label, "Profile used")
        cboUsed = Add(tpPage, New ComboBox)
        chkFileSystem = Add(tpPage, New CheckBox, "On PDFs saved to disk")
        chkForwarded = Add(tpPage, New CheckBox, "On PDFs forwarded")
        chkAppended = Add(tpPage, New CheckBox, "On PDFs appended to")
        chkConverted = Add(tpPage, New CheckBox, "On attachments converted to PDF")
        chkEmbedded = Add(tpPage, New CheckBox, "On PDFs embedded in the email")
    End Sub

    ''' <summary>
    ''' The combos of a file name for one kind of item: field, separator, field... (cboMail1,
    ''' cboSeparatorMail, cboMail2, cboSeparatorMail2... cboMail5) below the kind's label.
    ''' </summary>
    Private Sub NameParts(ByVal strKind As String)
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        GetType(fSettings).GetProperty("lblForOutlook" & strKind & "Item", Flags).SetValue(Me, Add(tpNaming, New Label))
        For intPart As Integer = 1 To 5
            GetType(fSettings).GetProperty("cbo" & strKind & intPart, Flags).SetValue(Me, Add(tpNaming, New ComboBox))
            If intPart < 5 Then GetType(fSettings).GetProperty("cboSeparator" & strKind & If(intPart = 1, "", CStr(intPart)), Flags).SetValue(Me, Add(tpNaming, New ComboBox))
        Next
    End Sub

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        OpenFileDialog1 = New OpenFileDialog With {.Multiselect = True}
        lvMains = New ListView With {.Dock = DockStyle.Left, .Width = 170, .View = View.List, .MultiSelect = False, .HideSelection = False}
        tabMains = New TabControl With {.Dock = DockStyle.Fill, .Appearance = TabAppearance.FlatButtons, .ItemSize = New Size(0, 1), .SizeMode = TabSizeMode.Fixed}
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        cmdExit = New Button With {.AutoSize = True}
        cmdSave = New Button With {.AutoSize = True}
        pnlButtons.Controls.AddRange({cmdExit, cmdSave})

        tpQuickExport = New TabPage : tpAttachments = New TabPage : tpCompose = New TabPage : tpNaming = New TabPage
        tpEmbedPdf = New TabPage : tpExemptedExtensions = New TabPage : tpWatermark = New TabPage : tpSecurity = New TabPage
        tpBates = New TabPage : tpForward = New TabPage : tpPdfOutput = New TabPage : tpSignature = New TabPage
        tpCompression = New TabPage : tpAdditionalPDFs = New TabPage : tpOverwrite = New TabPage : tpUI = New TabPage
        tabMains.TabPages.AddRange({tpQuickExport, tpAttachments, tpCompose, tpNaming, tpEmbedPdf, tpExemptedExtensions, tpWatermark, tpSecurity,
                                   tpBates, tpForward, tpPdfOutput, tpSignature, tpCompression, tpAdditionalPDFs, tpOverwrite, tpUI})
        lvMains.Items.AddRange({New ListViewItem("Save as PDF"), New ListViewItem("Attachments"), New ListViewItem("New attachments"),
                                New ListViewItem("File names"), New ListViewItem("Embed as PDF"), New ListViewItem("Exempted extensions"),
                                New ListViewItem("Watermark"), New ListViewItem("Security"), New ListViewItem("Bates numbering"),
                                New ListViewItem("Forward"), New ListViewItem("PDF output"), New ListViewItem("Digital signature"),
                                New ListViewItem("Compression"), New ListViewItem("Additional PDFs"), New ListViewItem("Overwriting"),
                                New ListViewItem("Interface")})

        'Save as PDF: what is made of the attachments
        chkExportAttachmentsToPDF = Add(tpQuickExport, New CheckBox)
        Dim gbMode As GroupBox = Group(tpQuickExport, "Attachments")
        optSaveAsSeparatePDFs = Add(gbMode, New RadioButton)
        optCombineAttachmentsIntoOnePDF = Add(gbMode, New RadioButton)
        optCombineEmailAttachmentsIntoOnePDF = Add(gbMode, New RadioButton)
        optSaveAsPDFPortfolio = Add(gbMode, New RadioButton)
        optSaveAsPdfOriginalAttachments = Add(gbMode, New RadioButton)
        lblLearnPDFPortfolio = Add(tpQuickExport, New LinkLabel, "What is a PDF portfolio?")
        chkEmailAtEnd = Add(tpQuickExport, New CheckBox)
        chkAddEmailBodyToIndividualPDFAttachment = Add(tpQuickExport, New CheckBox, "Add the email to each attachment's PDF")
        chkOutputSubFolder = Add(tpQuickExport, New CheckBox)
        chkOutputSubFolderEmailToo = Add(tpQuickExport, New CheckBox, "Save the email's PDF to the subfolder too")
        chkExcludeAttachmentPDFs = Add(tpQuickExport, New CheckBox)
        chkIgnoreStylesInAttachment = Add(tpQuickExport, New CheckBox)
        chkExcludeZIP = Add(tpQuickExport, New CheckBox)
        chkExcludeMSG = Add(tpQuickExport, New CheckBox)
        chkExcludeEML = Add(tpQuickExport, New CheckBox)

        'Attachments saved as files
        gbAttachmentsOutput = Group(tpAttachments, "")
        chkOutputAttachments = Add(gbAttachmentsOutput, New CheckBox)
        chkExcludeInlineImages = Add(gbAttachmentsOutput, New CheckBox)
        chkExcludeHiddenAttachments = Add(gbAttachmentsOutput, New CheckBox)
        chkOverwriteFiles = Add(gbAttachmentsOutput, New CheckBox)
        chkExcludeAutoDocuments = Add(gbAttachmentsOutput, New CheckBox)
        chkEmbedAttachmentsInOriginalFormat = Add(tpAttachments, New CheckBox, "Embed attachments that can't be converted in their own format")
        chkEmbedExemptedAttachmentsToPdf = Add(tpAttachments, New CheckBox, "Embed attachments of exempted types in the PDF")
        lblLearnAttachmentTypes = Add(tpAttachments, New LinkLabel, "Which attachments can be converted to PDF?")

        'Attachments added to a new mail
        Dim gbNewAttachments As GroupBox = Group(tpCompose, "When an attachment is added to a new mail")
        optConvertNewAttachmentToPdfAuto = Add(gbNewAttachments, New RadioButton, "Convert it to PDF")
        optConvertNewAttachmentToPdfPrompt = Add(gbNewAttachments, New RadioButton, "Ask whether to convert it to PDF")
        optConvertNewAttachmentToPdfNothing = Add(gbNewAttachments, New RadioButton, "Leave it as it is")
        chkConvertMsgToPdf = Add(tpCompose, New CheckBox, "Convert attached emails (MSG, EML)")
        Dim gbMsg As GroupBox = Group(tpCompose, "Attached emails")
        optMsgSaveAsPdfPortfolio = Add(gbMsg, New RadioButton, "As a PDF portfolio")
        optMsgOwnPDFs = Add(gbMsg, New RadioButton, "Each part as its own PDF")
        optMsgOnePDF = Add(gbMsg, New RadioButton, "Email and attachments as one PDF")
        optMsgIgnoreAttachments = Add(gbMsg, New RadioButton, "The email only, without its attachments")
        optMsgPrompt = Add(gbMsg, New RadioButton, "Ask each time")
        chkConvertZipToPdf = Add(tpCompose, New CheckBox, "Convert attached ZIP files")
        Dim gbZip As GroupBox = Group(tpCompose, "Attached ZIP files")
        optZipOwnPDFs = Add(gbZip, New RadioButton, "Each file as its own PDF")
        optZipOnePDF = Add(gbZip, New RadioButton, "All files as one PDF")
        optZipPrompt = Add(gbZip, New RadioButton, "Ask each time")

        'File names made of item fields and separators
        NameParts("Mail") : NameParts("Appointment") : NameParts("Task")
        lblDateFormatToUse = Add(tpNaming, New Label, "Date format")
        cboDateFormat = Add(tpNaming, New ComboBox)

        'Attachments embedded in the mail as PDF
        Add(tpEmbedPdf, New Label, "Name of each attachment's PDF: tag")
        tbTagIndividual = Add(tpEmbedPdf, New TextBox)
        Dim gbTag As GroupBox = Group(tpEmbedPdf, "The tag goes")
        optPrefixIndividual = Add(gbTag, New RadioButton, "Before the attachment's name")
        optSuffixIndividual = Add(gbTag, New RadioButton, "After the attachment's name")
        Add(tpEmbedPdf, New Label, "Name of the PDF of all attachments")
        tbTagMergeAttachments = Add(tpEmbedPdf, New TextBox)
        Add(tpEmbedPdf, New Label, "Name of the PDF of the email and all attachments")
        tbTagMergedEmailAttachments = Add(tpEmbedPdf, New TextBox)
        chkExcludeZipEmbed = Add(tpEmbedPdf, New CheckBox, "Convert ZIP attachments")
        chkExcludeMsgEmbed = Add(tpEmbedPdf, New CheckBox, "Convert MSG attachments")
        chkExcludeEmlEmbed = Add(tpEmbedPdf, New CheckBox, "Convert EML attachments")
        Dim gbFlag As GroupBox = Group(tpEmbedPdf, "Then flag the email")
        optFlagNone = Add(gbFlag, New RadioButton, "Not at all")
        optFlagCompleted = Add(gbFlag, New RadioButton, "As completed")
        optFlagMarked = Add(gbFlag, New RadioButton, "For follow up")
        Dim gbAction As GroupBox = Group(tpEmbedPdf, "Then, the original attachments")
        optAdditionalActionNone = Add(gbAction, New RadioButton, "Are kept")
        optAdditionalActionRemove = Add(gbAction, New RadioButton, "Are removed")
        optAdditionalActionPrompt = Add(gbAction, New RadioButton, "Ask each time")

        'Attachment types not converted
        lblDontProcessFollowingAttachments = Add(tpExemptedExtensions, New Label, "Don't convert attachments of these types")
        lbExtensions = List(tpExemptedExtensions, New ListBox With {.SelectionMode = SelectionMode.MultiExtended})
        lblEnterDotNote = Add(tpExemptedExtensions, New Label, "Extensions without the dot, separated by commas")
        txtNewExtension = Add(tpExemptedExtensions, New TextBox)
        cmdAddNewExtension = Add(tpExemptedExtensions, New Button, "Add")
        cmdRemoveExtensions = Add(tpExemptedExtensions, New Button, "Remove")
        lblDontProcessFollowingAttachments2 = Add(tpExemptedExtensions, New Label, "Don't embed attachments of these types")
        lbExtensions2 = List(tpExemptedExtensions, New ListBox With {.SelectionMode = SelectionMode.MultiExtended})
        lblEnterDotNote2 = Add(tpExemptedExtensions, New Label, "Extensions without the dot, separated by commas")
        txtNewExtension2 = Add(tpExemptedExtensions, New TextBox)
        cmdAddNewExtension2 = Add(tpExemptedExtensions, New Button, "Add")
        cmdRemoveExtensions2 = Add(tpExemptedExtensions, New Button, "Remove")

        'Watermark, security and Bates profiles and where they apply
        ProfilePage(tpWatermark, "Watermark", lbTemplatesWatermark, cbNewWatermark, cbEditWatermark, cbRemoveWatermark, cboTemplatesWatermark1,
                    chkWatermarkPdfFileSystem, chkWatermarkPdfForwarded, chkWatermarkPdfAppended, chkWatermarkPdfConverted, chkWatermarkPdfEmbedded)
        ProfilePage(tpSecurity, "Security", lbTemplatesSecurity, cbNewSecurity, cbEditSecurity, cbRemoveSecurity, cboTemplatesSecurity1,
                    chkSecurityPdfFileSystem, chkSecurityPdfForwarded, chkSecurityPdfAppended, chkSecurityPdfConverted, chkSecurityPdfEmbedded)
        chkAdvancedEncryptionSettings = Add(tpSecurity, New CheckBox, "Advanced encryption")
        lblEncryptionAlgorithm = Add(tpSecurity, New Label, "Algorithm")
        Dim gbAlgorithm As GroupBox = Group(tpSecurity, "")
        optRC4 = Add(gbAlgorithm, New RadioButton, "RC4")
        optAES = Add(gbAlgorithm, New RadioButton, "AES")
        lblEncryptionKeyLenth = Add(tpSecurity, New Label, "Key length")
        Dim gbKeyLength As GroupBox = Group(tpSecurity, "")
        opt40bits = Add(gbKeyLength, New RadioButton, "40 bits")
        opt128bits = Add(gbKeyLength, New RadioButton, "128 bits")
        opt256bits = Add(gbKeyLength, New RadioButton, "256 bits")


        ProfilePage(tpBates, "Bates numbering", lbTemplatesBates, cbNewBates, cbEditBates, cbDeleteBates, cboTemplatesBates1,
                    chkBatesPdfFileSystem, chkBatesPdfForwarded, chkBatesPdfAppended, chkBatesPdfConverted, chkBatesPdfEmbedded)

        'Mails that forward the PDFs
        Add(tpForward, New Label, "To")
        tbForwardTo = Add(tpForward, New TextBox)
        Add(tpForward, New Label, "Cc")
        tbForwardCC = Add(tpForward, New TextBox)
        Add(tpForward, New Label, "From")
        tbForwardFrom = Add(tpForward, New TextBox)
        chkFlagOriginalEmailAsCompleted = Add(tpForward, New CheckBox, "Flag the original email as completed, with this text")
        tbFowardedSuffix = Add(tpForward, New TextBox)

        'The PDF made
        gbPageSetup = Group(tpPdfOutput, "")
        lblPaperSize = Add(gbPageSetup, New Label)
        cboPaperSize = Add(gbPageSetup, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        lblOrientation = Add(gbPageSetup, New Label)
        optOrientationPortrait = Add(gbPageSetup, New RadioButton)
        optOrientationLandscape = Add(gbPageSetup, New RadioButton)
        gbAppendExistingPDF = Group(tpPdfOutput, "")
        OptionAppendExisting = Add(gbAppendExistingPDF, New RadioButton)
        OptionAppendNewFile = Add(gbAppendExistingPDF, New RadioButton)
        chkAddPageNumber = Add(tpPdfOutput, New CheckBox, "Add page numbers")
        gbPageNumber = Group(tpPdfOutput, "Page number position")
        optTopLeft = Add(gbPageNumber, New RadioButton, "Top left")
        optTopCenter = Add(gbPageNumber, New RadioButton, "Top center")
        optTopRight = Add(gbPageNumber, New RadioButton, "Top right")
        optBottomLeft = Add(gbPageNumber, New RadioButton, "Bottom left")
        optBottomCenter = Add(gbPageNumber, New RadioButton, "Bottom center")
        optBottomRight = Add(gbPageNumber, New RadioButton, "Bottom right")
        chkPageNumberToAppendedPDF = Add(tpPdfOutput, New CheckBox, "Number the pages of PDFs appended to as well")
        chkAddFooterCaption = Add(tpPdfOutput, New CheckBox, "Add a footer caption")
        tbFooterCaption = Add(tpPdfOutput, New TextBox)
        chkAddBookmark = Add(tpPdfOutput, New CheckBox, "Add bookmarks")
        chkPDFACompliant = Add(tpPdfOutput, New CheckBox, "PDF/A compliant")
        chkIncludeMarkup = Add(tpPdfOutput, New CheckBox, "Include document markup")
        chkDiscardMessageHeaders = Add(tpPdfOutput, New CheckBox, "Leave out the email headers")
        chkDiscardEmailAddresses = Add(tpPdfOutput, New CheckBox, "Leave out the email addresses")
        chkUseMemoFirstPageEmail = Add(tpPdfOutput, New CheckBox, "Memo style first page")
        chkUseOriginalImageSize = Add(tpPdfOutput, New CheckBox, "Images in their original size")
        chk2PagesPDF = Add(tpPdfOutput, New CheckBox, "Only the first pages of the email")
        cmbPages = Add(tpPdfOutput, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        Dim gbEncryptedPdf As GroupBox = Group(tpPdfOutput, "Password protected PDF attachments")
        optEncryptedPdfPromptPassword = Add(gbEncryptedPdf, New RadioButton, "Ask for the password")
        optEncryptedPdfEmbedAsAttachments = Add(gbEncryptedPdf, New RadioButton, "Embed them as attachments")
        optEncryptedPdfIgnore = Add(gbEncryptedPdf, New RadioButton, "Leave them out")

        'Digital signature
        lblChoosePFX = Add(tpSignature, New Label, "Certificate file (.pfx, .p12)")
        tbSignaturePath = Add(tpSignature, New TextBox)
        cbChooseSignatureFile = Add(tpSignature, New Button, "Choose...")
        lblSignaturePassword = Add(tpSignature, New Label, "Private key password")
        tbSignaturePassword = Add(tpSignature, New TextBox With {.UseSystemPasswordChar = True})
        chkSignaturePdfFileSystem = Add(tpSignature, New CheckBox, "Sign PDFs saved to disk")
        chkSignaturePdfForwarded = Add(tpSignature, New CheckBox, "Sign PDFs forwarded")
        chkSignaturePdfAppended = Add(tpSignature, New CheckBox, "Sign PDFs appended to")
        chkSignaturePdfConverted = Add(tpSignature, New CheckBox, "Sign attachments converted to PDF")
        chkSignaturePdfEmbedded = Add(tpSignature, New CheckBox, "Sign PDFs embedded in the email")

        'Compression
        chkApplyPdfCompression = Add(tpCompression, New CheckBox, "Compress the PDFs")
        cboPdfCompressionLevel = Add(tpCompression, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        chkEnableStructureCompression = Add(tpCompression, New CheckBox, "Compress the document structure")
        chkRemoveDuplicateFonts = Add(tpCompression, New CheckBox, "Remove duplicate fonts")
        chkRemoveUnusedFontGlyphs = Add(tpCompression, New CheckBox, "Remove unused font glyphs")
        chkEnableImagesCompression = Add(tpCompression, New CheckBox, "Compress images, quality")
        tbImageCompression = Add(tpCompression, New TrackBar With {.Minimum = 0, .Maximum = 100, .TickFrequency = 10, .Width = 300})
        lblImageCompression = Add(tpCompression, New Label)

        'PDFs put before and after each PDF
        chkEmbedPdfsBOF = Add(tpAdditionalPDFs, New CheckBox, "Put these PDFs before each PDF")
        lbBOF = List(tpAdditionalPDFs, New ListView With {.View = View.Details})
        colFileName = lbBOF.Columns.Add("File", 200) : colFolder = lbBOF.Columns.Add("Folder", 200)
        cmdAddBof = Add(tpAdditionalPDFs, New Button, "Add...")
        cbRemoveBof = Add(tpAdditionalPDFs, New Button, "Remove")
        cbUpBof = Add(tpAdditionalPDFs, New Button, "Up")
        cbDownBof = Add(tpAdditionalPDFs, New Button, "Down")
        chkEmbedPdfsEOF = Add(tpAdditionalPDFs, New CheckBox, "Put these PDFs after each PDF")
        lbEOF = List(tpAdditionalPDFs, New ListView With {.View = View.Details})
        ColumnHeader2 = lbEOF.Columns.Add("File", 200) : ColumnHeader3 = lbEOF.Columns.Add("Folder", 200)
        cmdAddEof = Add(tpAdditionalPDFs, New Button, "Add...")
        cbRemoveEof = Add(tpAdditionalPDFs, New Button, "Remove")
        cbUpEof = Add(tpAdditionalPDFs, New Button, "Up")
        cbDownEof = Add(tpAdditionalPDFs, New Button, "Down")

        'An existing PDF of the same name
        Dim gbOverwrite As GroupBox = Group(tpOverwrite, "When the PDF exists already")
        optOverwritePdf = Add(gbOverwrite, New RadioButton, "Overwrite it")
        optRenameExistingFileAsBak = Add(gbOverwrite, New RadioButton, "Rename it to .bak first")
        optKeepExistingPdf = Add(gbOverwrite, New RadioButton, "Keep it and number the new one")

        'The add-in's interface
        lblSelectLang = Add(tpUI, New Label)
        cboLangs = Add(tpUI, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        chkContextMenuOnTop = Add(tpUI, New CheckBox)
        lblRibbonRestartRequired = Add(tpUI, New Label)
        chkCheckNewVersion = Add(tpUI, New CheckBox)
        chkHidePopupMessage = Add(tpUI, New CheckBox, "Hide the message when a PDF is made")
        chkOpenOutputFolder = Add(tpUI, New CheckBox, "Open the folder of the PDF")
        chkOpenOutputFile = Add(tpUI, New CheckBox, "Open the PDF")
        chkDeleteAutoProcessedItems = Add(tpUI, New CheckBox, "Delete emails once exported automatically")

        ClientSize = New Size(900, 640)
        StartPosition = FormStartPosition.CenterScreen
        Controls.AddRange({tabMains, lvMains, pnlButtons})
        For Each objProperty As Reflection.PropertyInfo In GetType(fSettings).GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            Dim objControl As Control = TryCast(objProperty.GetValue(Me), Control)
            If objControl IsNot Nothing Then objControl.Name = objProperty.Name
        Next
    End Sub
End Class
