' Fills the settings form's controls from the shared objGlobalSettings object and one registry
' value when the form loads. Choice lists are filled with fixed entries, and stored integers are
' then turned into list positions, radio-button choices and checkbox states.
' LoadTemplatesToComboBox fills the watermark, security and Bates template lists and selects each
' saved default. Enabling and visibility rules that depend on other controls are applied last. The
' load handler then calls several CheckedChanged handlers directly, so that the dependent controls
' match the loaded values.
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        '----- Populate list -----
        With cboFonts.Items
            .Add("Courier")
            .Add("Helvetica")
            .Add("Times Roman")
        End With

        ' Adds the eleven sizes 8 through 18 inclusive as list entries.
        For lngSize = 8 To 18
            cboSize.Items.Add(lngSize)
        Next

        ' The counter comes straight from the registry value IDENTIFIER_FILE, passed through fNZ,
        ' rather than from objGlobalSettings.
        tbCounter.Text = fNZ(ReadSettingFromRegistry("", "IDENTIFIER_FILE", ""), VariantType.Integer)
        chkUniqueIdentifier.Checked = objGlobalSettings.EmbedUniqueIdentifierToPdf
        tbDigits.Text = objGlobalSettings.IdentifierDigits
        tbStart.Text = objGlobalSettings.IdentifierStartAt
        tbPrefix.Text = objGlobalSettings.IdentifierPrefix
        tbSuffix.Text = objGlobalSettings.IdentifierSuffix
        cboFonts.Text = objGlobalSettings.IdentifierFontName
        cboSize.Text = objGlobalSettings.IdentifierFontSize

        ' Only 0 means first page; any other stored value selects all pages.
        If objGlobalSettings.IdentifierPages = 0 Then
            optFirstPage.Checked = True
        Else
            optAllPages.Checked = True
        End If
        ' Values 0 to 2 are the top row and 3 to 5 are the bottom row, left to right; any other
        ' value leaves every placement option unchecked.
        Select Case objGlobalSettings.IdentifierPlacement
            Case 0
                optIdentifierTopLeft.Checked = True
            Case 1
                optIdentifierTopCenter.Checked = True
            Case 2
                optIdentifierTopRight.Checked = True
            Case 3
                optIdentifierBottomLeft.Checked = True
            Case 4
                optIdentifierBottomCenter.Checked = True
            Case 5
                optIdentifierBottomRight.Checked = True
        End Select

        ' 0 appends to the existing PDF; any other value selects a new file.
        If objGlobalSettings.intAppendPDFOption = 0 Then
            OptionAppendExisting.Checked = True
        Else
            OptionAppendNewFile.Checked = True
        End If

        With cboPDFA
            .Items.Add("None")
            .Items.Add("PDF/A-1a")
            .Items.Add("PDF/A-2a")
            .Items.Add("PDF/A-3a")
            .Items.Add("PDF/A-1b")
            .Items.Add("PDF/A-2b")
            .Items.Add("PDF/A-3b")
            .Items.Add("PDF/A-2u")
            .Items.Add("PDF/A-3u")
        End With

        ' The position in this list is the stored intImageDPI; for example, 2 selects the 220 dpi
        ' entry.
        With cboImageDPI
            .Items.Add("96 dpi (Good quality for smaller file sizes)")
            .Items.Add("150 dpi (Good quality for web pages and projectors)")
            .Items.Add("220 dpi (Good quality for most printers and displays)")
            .Items.Add("330 dpi (Good quality for HD displays)")
        End With

        ' The integer setting is converted to Boolean, so any nonzero value checks the box.
        chkEnableImageDpi.Checked = objGlobalSettings.intEnableImageDpi
        ' An index outside 0 to 3 makes SelectedIndex throw, which sends control to ErrorHandler
        ' and skips every later step of the load.
        cboImageDPI.SelectedIndex = objGlobalSettings.intImageDPI
        ' The combo's enabled state is taken from the checkbox once, here, at load time.
        cboImageDPI.Enabled = chkEnableImageDpi.Checked

        cboPDFA.SelectedIndex = objGlobalSettings.intPdfConformanceLevel

        chkExcelPrintHeadings.Checked = objGlobalSettings.intExcelPrintHeadings
        chkExcelPrintGridlines.Checked = objGlobalSettings.intExcelPrintGridlines
        chkExcelCenterHorizontally.Checked = objGlobalSettings.intExcelCenterHorizontally
        chkExcelCenterVertically.Checked = objGlobalSettings.intExcelCenterVertically

        chkAddTitleCaption.Checked = objGlobalSettings.intAddTitleCaption
        tbTitleCaption.Text = objGlobalSettings.strTitleCaption
        If objGlobalSettings.intTitleCaptionLocation = 0 Then
            optTitleCaptionHeader.Checked = True
        Else
            optTitleCaptionFooter.Checked = True
        End If

        With cboPaperSize
            .Items.Clear()
            .Items.Add("Letter")
            .Items.Add("Legal")
            .Items.Add("A2")
            .Items.Add("A3")
            .Items.Add("A4")
            .Items.Add("A5")
            .Items.Add("A6")
            .Items.Add("B4")
            .Items.Add("B5")
            .Items.Add("Tabloid - 11x17")
            .Items.Add("")
        End With

        With cboDateFormat
            .Items.Add("")
            .Items.Add("yyyyMMdd.HHmmss")
            .Items.Add("yyyyMMdd_HHmmss")
            .Items.Add("yyyyMMdd-HHmmss")
            .Items.Add("yyyy.MM.dd.HH.mm.ss")
            .Items.Add("yyyy_MM_dd_HH_mm_ss")
            .Items.Add("yyyy-MM-dd-HH-mm-ss")
            .Items.Add("MM.dd.yyyy.HH.mm.ss")
            .Items.Add("MM_dd_yyyy_HH_mm_ss")
            .Items.Add("MM-dd-yyyy-HH-mm-ss")
            .Items.Add("dd.MM.yyyy.HH.mm.ss")
            .Items.Add("dd_MM_yyyy_HH_mm_ss")
            .Items.Add("dd-MM-yyyy-HH-mm-ss")

            .Items.Add("yyyyMMdd")
            .Items.Add("yyyy.MM.dd")
            .Items.Add("yyyy_MM_dd")
            .Items.Add("yyyy-MM-dd")
            .Items.Add("MM.dd.yyyy")
            .Items.Add("MM_dd_yyyy")
            .Items.Add("MM-dd-yyyy")
            .Items.Add("dd.MM.yyyy")
            .Items.Add("dd_MM_yyyy")
            .Items.Add("dd-MM-yyyy")

            .Items.Add("yyyyMMddHHmm")

        End With

        With cboPDFNamingScheme
            .Items.Add("Source Filename")
            .Items.Add("Source Filename + Source Extension")
            .Items.Add("Source Filename + Created TimeStamp")
            .Items.Add("Source Filename + TimeStamp (Now)")
            .Items.Add("Created TimeStamp + Source Filename")
            .Items.Add("TimeStamp (Now) + Source Filename")
        End With


        ' The orientation and paper-size controls can be used only while the page-setup override
        ' is checked.
        chkOverwritePageSetup.Checked = objGlobalSettings.intOverwritePageSetup
        optOrientationPortrait.Enabled = chkOverwritePageSetup.Checked
        optOrientationLandscape.Enabled = chkOverwritePageSetup.Checked
        cboPaperSize.Enabled = chkOverwritePageSetup.Checked


        'Add Signature
        lblSignatureLogoSize.Visible = False
        ' The size label is hidden first and shown only when the stored signature image path
        ' points to an existing file.
        tbSignatureImagePath.Text = objGlobalSettings.strSignatureImagePath
        If My.Computer.FileSystem.FileExists(tbSignatureImagePath.Text) Then
            logoSignature.ImageLocation = tbSignatureImagePath.Text
            ' The size shown is the picture box control's Width and Height as they stand right
            ' after ImageLocation is set.
            lblSignatureLogoSize.Text = logoSignature.Width & " x " & logoSignature.Height
            lblSignatureLogoSize.Visible = True
        End If
        chkImprintDateToSignature.Checked = objGlobalSettings.ImprintDateToSign
        tbReason.Text = objGlobalSettings.SignatureReason
        tbLocation.Text = objGlobalSettings.SignatureLocation

        'CRT File
        tbCRTFile.Text = objGlobalSettings.strSignatureCRTFile

        'PFX file
        chkAddSignature.Checked = objGlobalSettings.intAddSignature
        tbSignaturePath.Text = objGlobalSettings.strSignaturePath
        tbSignaturePassword.Text = objGlobalSettings.strSignaturePassword


        'Post Process Options
        chkFlattenFormFields.Checked = objGlobalSettings.FlattenFormFields

        'Bookmarks
        chkRetainExistingBookmarksInCombinedPdf.Checked = objGlobalSettings.RetainExistingBookmarksInCombinedPdf

        'Email BCC
        chkIncludeBCC.Checked = objGlobalSettings.IncludeBCC

        'Email CC
        chkIncludeCC.Checked = objGlobalSettings.IncludeCC

        'Embed Digital Signature
        chkSignaturePdfFileSystem.Checked = objGlobalSettings.intSignaturePdfFileSystem
        chkSignaturePdfAppended.Checked = objGlobalSettings.intSignaturePdfAppended
        chkSignatureAutoPdf.Checked = objGlobalSettings.intSignatureAutoPdf
        chkSignaturePdfEmailed.Checked = objGlobalSettings.intSignaturePdfEmailed

        chkIncludeSubFolders.Checked = objGlobalSettings.intIncludeSubFolders
        chkPrintFileNameInHeader.Checked = objGlobalSettings.intPrintFileNameInHeader

        chkEmbedPdfsBOF.Checked = objGlobalSettings.intEmbedPdfsBOF
        chkEmbedPdfsEOF.Checked = objGlobalSettings.intEmbedPdfsEOF

        ' The lists of PDFs to embed at the beginning and end of file are copied into their list
        ' views by ToListView.
        objGlobalSettings.dicBofList.ToListView(Me.lbBOF)
        objGlobalSettings.dicEofList.ToListView(Me.lbEOF)

        ' 0 prompts for a password, 1 embeds the PDF as attachments, and any other value ignores
        ' encrypted PDFs.
        If objGlobalSettings.intEncryptedPdfPolicy = 0 Then
            optEncryptedPdfPromptPassword.Checked = True
        ElseIf objGlobalSettings.intEncryptedPdfPolicy = 1 Then
            optEncryptedPdfEmbedAsAttachments.Checked = True
        Else
            optEncryptedPdfIgnore.Checked = True
        End If

        If objGlobalSettings.intPrintFileNameLocation = 0 Then
            optFileNameTop.Checked = True
        Else
            optFileNameBottom.Checked = True
        End If

        chkShowContextMenuQuickPDF.Checked = objGlobalSettings.intShowContextMenuQuickPDF
        chkShowContextMenuAppendPDF.Checked = objGlobalSettings.intShowContextMenuAppendPDF
        chkShowContextMenuEmailPDF.Checked = objGlobalSettings.intShowContextMenuEmailPDF
        chkWin11ClassicMenu.Checked = objGlobalSettings.intShowClassicMenuInWin11

        ' Values 0 to 5 each select their own option; 6, or any value outside 0 to 5, falls to
        ' merging everything without attachments.
        If objGlobalSettings.intMboxChoice = 0 Then
            optMboxOwnPdf.Checked = True
        ElseIf objGlobalSettings.intMboxChoice = 1 Then
            optMboxOnePdf.Checked = True
        ElseIf objGlobalSettings.intMboxChoice = 2 Then
            optMboxEmbedAttachments.Checked = True
        ElseIf objGlobalSettings.intMboxChoice = 3 Then
            optMboxIgnoreAttachments.Checked = True
        ElseIf objGlobalSettings.intMboxChoice = 4 Then
            optMboxMergeAllWithAttachments.Checked = True
        ElseIf objGlobalSettings.intMboxChoice = 5 Then
            optMboxMergeAllWithAttachmentsEmbedded.Checked = True
        Else
            optMboxMergeAllWithoutAttachments.Checked = True
        End If

        ' Values 0 to 2 pick separate PDFs, one PDF or a portfolio; anything else selects none.
        If objGlobalSettings.intMSGChoice = 0 Then
            optMsgOwnPDFs.Checked = True
        ElseIf objGlobalSettings.intMSGChoice = 1 Then
            optMsgOnePDF.Checked = True
        ElseIf objGlobalSettings.intMSGChoice = 2 Then
            optMsgPortfolio.Checked = True
        Else
            optMsgNone.Checked = True
        End If

        If objGlobalSettings.intZIPChoice = 0 Then
            optZipOwnPDFs.Checked = True
        ElseIf objGlobalSettings.intZIPChoice = 1 Then
            optZipOnePDF.Checked = True
        Else
            optZipPortfolio.Checked = True
        End If

        If objGlobalSettings.intTiFFChoice = 0 Then
            optTiFFOwnPDFs.Checked = True
        Else
            optTiFFOnePDF.Checked = True
        End If

        ' 0 gives separate PDFs, 1 gives one PDF, and any other value gives a portfolio.
        If objGlobalSettings.intEmailChoice = 0 Then
            optEmailOwnPDFs.Checked = True
        ElseIf objGlobalSettings.intEmailChoice = 1 Then
            optEmailOnePDF.Checked = True
        Else
            optEmailPortfolio.Checked = True
        End If

        tbEmailOnePDFName.Text = objGlobalSettings.EmailOnePDFName
        tbEmailPortfolioName.Text = objGlobalSettings.EmailPortfolioName

        chkZipFileToPDFSubfolder.Checked = objGlobalSettings.intZipFileToPDFSubfolder
        chkZipFileToPDFOpenFolder.Checked = objGlobalSettings.intZipFileToPDFOpenFolder
        chkAddPageNumber.Checked = objGlobalSettings.intAddPageNumber

        ' This uses the same 0 to 5 mapping as the identifier placement above; values outside that
        ' range check nothing.
        Select Case objGlobalSettings.intPageNumberLocation
            Case 0
                optTopLeft.Checked = True
            Case 1
                optTopCenter.Checked = True
            Case 2
                optTopRight.Checked = True
            Case 3
                optBottomLeft.Checked = True
            Case 4
                optBottomCenter.Checked = True
            Case 5
                optBottomRight.Checked = True
        End Select

        chkAddBookmark.Checked = objGlobalSettings.intAddBookmark
        chkAddPagesCountInBookmark.Checked = objGlobalSettings.intAddPagesCountInBookmark

        ' Called without blnReload, so the remembering step inside it is skipped on first load.
        LoadTemplatesToComboBox()

        ' The email panel follows the email context-menu checkbox. The ZIP subfolder option
        ' depends on the quick-PDF checkbox, and open-folder needs both. For example, if quick PDF
        ' is checked but subfolder is unchecked, open-folder is disabled.
        panelConvertToPDFAndEmail.Enabled = chkShowContextMenuEmailPDF.Checked
        chkZipFileToPDFSubfolder.Enabled = chkShowContextMenuQuickPDF.Checked
        chkZipFileToPDFOpenFolder.Enabled = chkZipFileToPDFSubfolder.Enabled And chkZipFileToPDFSubfolder.Checked

        'Watermark Pdf in File System
        chkWatermarkPdfFileSystem.Checked = objGlobalSettings.intWatermarkPdfFileSystem
        chkWatermarkPdfEmailed.Checked = objGlobalSettings.intWatermarkPdfEmailed
        chkWatermarkPdfAppended.Checked = objGlobalSettings.intWatermarkPdfAppended
        chkWatermarkAutoPdf.Checked = objGlobalSettings.intWatermarkAutoPdf

        'Password to Open Pdf in File System
        chkSecurityPdfFileSystem.Checked = objGlobalSettings.intSecurityPdfFileSystem
        chkSecurityPdfEmailed.Checked = objGlobalSettings.intSecurityPdfEmailed
        chkSecurityPdfAppended.Checked = objGlobalSettings.intSecurityPdfAppended
        chkSecurityAutoPdf.Checked = objGlobalSettings.intSecurityAutoPdf


        'Bates Options

        chkBatesPdfFileSystem.Checked = objGlobalSettings.intBatesPdfFileSystem
        chkBatesPdfEmailed.Checked = objGlobalSettings.intBatesPdfEmailed
        chkBatesPdfAppended.Checked = objGlobalSettings.intBatesPdfAppended
        chkBatesAutoPdf.Checked = objGlobalSettings.intBatesAutoPdf


        chkInsertFolderTitleInPDF.Checked = objGlobalSettings.intInsertFolderTitlePage
        chkDiscardMessageHeaders.Checked = objGlobalSettings.intDiscardMessageHeaders
        chkEmbedUnsupportedFilesInOriginalFormat.Checked = objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat

        With objGlobalSettings
            On Error Resume Next
            cboPDFNamingScheme.SelectedIndex = .intNamingScheme
            ' Clears the error, if any, so that a failed naming-scheme index is not left in Err
            ' for the steps that follow.
            Err.Clear()
            On Error Resume Next
            cboDateFormat.SelectedItem = .DateFormatToUse
            Err.Clear()

            cboPaperSize.SelectedIndex = .intPaperSize
            If .intPaperOrientation = 0 Then
                optOrientationPortrait.Checked = True
            Else
                optOrientationLandscape.Checked = True
            End If

            ' The loaded automation flag is kept in a form-level variable in addition to the
            ' checkbox.
            intLocalEnableAutomation = .intEnableAutomation
            chkEnableAutomation.Checked = .intEnableAutomation

        End With


        objGlobalSettings.objAutomationList.ToListView(Me.lvFolders)

        ' Enterprise licences hide the licence, purchase, update and upgrade controls. Otherwise,
        ' the purchase label shows only when the copy is not registered, and the automation
        ' controls are enabled. The upgrade labels are hidden in both branches.
        If IsEnterpriseLicense Then
            cmdLicense.Visible = False
            lblPurchase.Visible = False
            Me.chkNewUpdate.Visible = False
            lblUpgradeRequired.Visible = False
            lblUpgradeNow.Visible = False
        Else
            lblPurchase.Visible = Not blnRegistered
            chkEnableAutomation.Enabled = True
            cmdAdd.Enabled = True
            cmdEdit.Enabled = True
            cmdRemove.Enabled = True
            lvFolders.Enabled = True
            lblUpgradeRequired.Visible = False
            lblUpgradeNow.Visible = False
        End If

        ' 0 overwrites the output, 1 renames the existing file as a backup, and any other value
        ' keeps the existing PDF.
        If objGlobalSettings.intOverwritePdfOutput = 0 Then
            optOverwritePdf.Checked = True
        ElseIf objGlobalSettings.intOverwritePdfOutput = 1 Then
            optRenameExistingFileAsBak.Checked = True
        Else
            optKeepExistingPdf.Checked = True
        End If

        If objGlobalSettings.intAppendPDFOption = 0 Then
            OptionAppendExisting.Checked = True
        Else
            OptionAppendNewFile.Checked = True
        End If

        'Encryption Settings
        chkAdvancedEncryptionSettings.Checked = objGlobalSettings.intApplyAdvancedEncryptionSettings

        ' 0 and 1 are RC4 with 40-bit and 128-bit keys; 2 and 3 are AES with 128-bit and 256-bit
        ' keys.
        Select Case objGlobalSettings.intEncryptionAlgorithm
            Case 0
                optRC4_40.Checked = True
            Case 1
                optRC4_128.Checked = True
            Case 2
                optAES_128.Checked = True
            Case 3
                optAES_256.Checked = True
            Case Else
                ' Default to AES 128 as it uses Standard Security handler which is most widely supported
                optAES_128.Checked = True
        End Select

        optEncryptAll.Checked = objGlobalSettings.intEncryptAll
        optEncryptContent.Checked = objGlobalSettings.intEncryptContent
        optEncryptMetadata.Checked = objGlobalSettings.intEncryptMetadata
        optEncryptEmbeddedFiles.Checked = objGlobalSettings.intEncryptEmbeddedFiles

        ' Each handler is run once with Nothing for sender and args, so that whatever it derives
        ' from its checkbox uses the loaded values. These calls must come after all the
        ' assignments above, or they would act on the controls' default states.
        Call chkAddSignature_CheckedChanged(Nothing, Nothing)

        Call chkAdvancedEncryptionSettings_CheckedChanged(Nothing, Nothing)
        Call chkUniqueIdentifier_CheckedChanged(Nothing, Nothing)
        Call chkAddPageNumber_CheckedChanged(Nothing, Nothing)
        Call chkAddTitleCaption_CheckedChanged(Nothing, Nothing)
        Call chkPrintFileNameInHeader_CheckedChanged(Nothing, Nothing)
        Call chkEnableAutomation_CheckedChanged(Nothing, Nothing)

        Exit Sub
ErrorHandler:
        ' Reports the error description, number, Erl and a location tag to the shared handler; the
        ' remaining load steps are not run.
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.frmSettings_Load")
    End Sub

    ''' <summary>
    ''' Fills the watermark, security and Bates template lists and combos, then selects each saved
    ''' default template by name. With blnReload set, RememberChosenTemplateComboBoxesValues runs
    ''' first, before the lists are refilled.
    ''' </summary>
    Private Sub LoadTemplatesToComboBox(Optional ByVal blnReload As Boolean = False)
        On Error GoTo ErrorHandler

        If blnReload Then
            'Reload only if needed.
            Call RememberChosenTemplateComboBoxesValues()
        End If

        'Watermarks
        objGlobalSettings.Watermarks.ToListBox(Me.lbTemplatesWatermark)
        objGlobalSettings.Watermarks.ToComboBox(Me.cboTemplatesWatermark, True)

        'Password to Open PDF
        objGlobalSettings.Securitys.ToListBox(Me.lbTemplatesSecurity)
        objGlobalSettings.Securitys.ToComboBox(Me.cboTemplatesSecurity, True)

        'Bates Printing
        objGlobalSettings.Bates.ToListBox(Me.lbTemplatesBates)
        objGlobalSettings.Bates.ToComboBox(Me.cboTemplatesBates, True)

        ' Resume Next here means that a default template name which cannot be applied does not
        ' reach ErrorHandler.
        On Error Resume Next
        ' A default that is empty or only spaces leaves the combo as ToComboBox left it.
        If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then
            Me.cboTemplatesWatermark.Text = objGlobalSettings.DefaultTemplateWatermark
        End If

        If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
            Me.cboTemplatesSecurity.Text = objGlobalSettings.DefaultTemplateSecurity
        End If

        If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
            Me.cboTemplatesBates.Text = objGlobalSettings.DefaultTemplateBates
        End If

        ' Clears any error from applying the defaults, so Err is empty when the method exits.
        Err.Clear()

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSettings.LoadTemplatesToComboBox")

    End Sub


End Class
