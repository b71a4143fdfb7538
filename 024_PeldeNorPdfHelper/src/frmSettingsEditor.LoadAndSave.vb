''' <summary>
''' The settings dialog of the Editor edition. It holds a part of frmSettings' controls, and each
''' handler does what the handler of the same control does in frmSettings.
''' </summary>
Partial Public Class frmSettingsEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The two combo lists are filled before any SelectedIndex is assigned, because SelectedIndex
    ''' indexes the Items already present. A stored index beyond the list raises an error and jumps
    ''' to ErrorHandler, which skips every later step, including the Enabled syncing at the end.
    ''' </summary>
    Private Sub frmSettingsEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        With cboImageDPI.Items
            .Add("96 dpi (Good quality for smaller file sizes)")
            .Add("150 dpi (Good quality for web pages and projectors)")
            .Add("220 dpi (Good quality for most printers and displays)")
            .Add("330 dpi (Good quality for HD displays)")
        End With
        ' A list position is the stored intPaperSize value, so intPaperSize 4 selects "A4" and
        ' cmdSave writes 4 back. The empty last entry sits at index 10.
        cboPaperSize.Items.AddRange(New Object() {"Letter", "Legal", "A2", "A3", "A4", "A5", "A6", "B4", "B5", "Tabloid - 11x17", ""})

        With objGlobalSettings
            ' Option Strict is off in this class, so the stored values are converted to Boolean
            ' implicitly. A numeric value reads as checked for any nonzero value.
            chkEnableImageDpi.Checked = .intEnableImageDpi
            cboImageDPI.SelectedIndex = .intImageDPI
            chkExcelPrintHeadings.Checked = .intExcelPrintHeadings
            chkExcelPrintGridlines.Checked = .intExcelPrintGridlines
            chkExcelCenterHorizontally.Checked = .intExcelCenterHorizontally
            chkExcelCenterVertically.Checked = .intExcelCenterVertically
            chkAddTitleCaption.Checked = .intAddTitleCaption
            tbTitleCaption.Text = .strTitleCaption
            ' One stored value drives a pair of options: 0 checks the header option and any other
            ' value checks the footer. cmdSave writes back only 0 or 1.
            optTitleCaptionHeader.Checked = .intTitleCaptionLocation = 0
            optTitleCaptionFooter.Checked = .intTitleCaptionLocation <> 0
            chkOverwritePageSetup.Checked = .intOverwritePageSetup
            cboPaperSize.SelectedIndex = .intPaperSize
            optOrientationPortrait.Checked = .intPaperOrientation = 0
            optOrientationLandscape.Checked = .intPaperOrientation <> 0

            tbSignatureImagePath.Text = .strSignatureImagePath
            ' This must follow the line above, because ShowSignatureImage reads the path from
            ' tbSignatureImagePath rather than from the settings.
            ShowSignatureImage()
            chkImprintDateToSignature.Checked = .ImprintDateToSign
            tbReason.Text = .SignatureReason
            tbLocation.Text = .SignatureLocation
            tbCRTFile.Text = .strSignatureCRTFile
            chkAddSignature.Checked = .intAddSignature
            tbSignaturePath.Text = .strSignaturePath
            tbSignaturePassword.Text = .strSignaturePassword

            chkFlattenFormFields.Checked = .FlattenFormFields
            chkRetainExistingBookmarksInCombinedPdf.Checked = .RetainExistingBookmarksInCombinedPdf
            chkPrintFileNameInHeader.Checked = .intPrintFileNameInHeader
            optFileNameTop.Checked = .intPrintFileNameLocation = 0
            optFileNameBottom.Checked = .intPrintFileNameLocation <> 0
            chkWin11ClassicMenu.Checked = .intShowClassicMenuInWin11
            chkAddPageNumber.Checked = .intAddPageNumber
            ' There is no Case Else here, so a value outside 0–5 leaves every position option
            ' unchecked. cmdSave then stores -1, because Array.IndexOf finds no True.
            Select Case .intPageNumberLocation
                Case 0 : optTopLeft.Checked = True
                Case 1 : optTopCenter.Checked = True
                Case 2 : optTopRight.Checked = True
                Case 3 : optBottomLeft.Checked = True
                Case 4 : optBottomCenter.Checked = True
                Case 5 : optBottomRight.Checked = True
            End Select
            chkAddBookmark.Checked = .intAddBookmark
            chkAddPagesCountInBookmark.Checked = .intAddPagesCountInBookmark
            chkDiscardMessageHeaders.Checked = .intDiscardMessageHeaders
            chkEmbedUnsupportedFilesInOriginalFormat.Checked = .intEmbedUnsupportedFilesInOriginalFormat

            ' The three options split the range 0, 1 and above 1. A negative value checks none of
            ' them, and cmdSave then writes 2.
            optEncryptedPdfPromptPassword.Checked = .intEncryptedPdfPolicy = 0
            optEncryptedPdfEmbedAsAttachments.Checked = .intEncryptedPdfPolicy = 1
            optEncryptedPdfIgnore.Checked = .intEncryptedPdfPolicy > 1
            ' Case Else covers 6 and every other unlisted value, including negatives. This matches
            ' the seventh slot, index 6, in the array that cmdSave searches.
            Select Case .intMboxChoice
                Case 0 : optMboxOwnPdf.Checked = True
                Case 1 : optMboxOnePdf.Checked = True
                Case 2 : optMboxEmbedAttachments.Checked = True
                Case 3 : optMboxIgnoreAttachments.Checked = True
                Case 4 : optMboxMergeAllWithAttachments.Checked = True
                Case 5 : optMboxMergeAllWithAttachmentsEmbedded.Checked = True
                Case Else : optMboxMergeAllWithoutAttachments.Checked = True
            End Select
            Select Case .intMSGChoice
                Case 0 : optMsgOwnPDFs.Checked = True
                Case 1 : optMsgOnePDF.Checked = True
                Case 2 : optMsgPortfolio.Checked = True
                Case Else : optMsgNone.Checked = True
            End Select
            Select Case .intZIPChoice
                Case 0 : optZipOwnPDFs.Checked = True
                Case 1 : optZipOnePDF.Checked = True
                Case Else : optZipPortfolio.Checked = True
            End Select
            optTiFFOwnPDFs.Checked = .intTiFFChoice = 0
            optTiFFOnePDF.Checked = .intTiFFChoice <> 0

            chkAdvancedEncryptionSettings.Checked = .intApplyAdvancedEncryptionSettings
            ' Value 2 and any unlisted value select AES-128. cmdSave stores the index in the order
            ' RC4_40, RC4_128, AES_128, AES_256, so AES-128 round-trips as 2.
            Select Case .intEncryptionAlgorithm
                Case 0 : optRC4_40.Checked = True
                Case 1 : optRC4_128.Checked = True
                Case 3 : optAES_256.Checked = True
                Case Else : optAES_128.Checked = True
            End Select
            optEncryptAll.Checked = .intEncryptAll
            optEncryptContent.Checked = .intEncryptContent
            optEncryptMetadata.Checked = .intEncryptMetadata
            optEncryptEmbeddedFiles.Checked = .intEncryptEmbeddedFiles
        End With

        ' The templates load after the With block. LoadTemplatesToComboBox reads objGlobalSettings
        ' directly, not the controls set above.
        LoadTemplatesToComboBox()
        cmdLicense.Visible = Not IsEnterpriseLicense
        lblPurchase.Visible = Not IsEnterpriseLicense And Not blnRegistered
        chkNewUpdate.Visible = Not IsEnterpriseLicense

        ' As in frmSettings, the dependent controls follow the loaded values even when setting
        ' Checked raised no event.
        cboImageDPI.Enabled = chkEnableImageDpi.Checked
        ' The handlers ignore their arguments, so passing Nothing is enough. Each call touches its
        ' own set of controls, so their order does not matter.
        chkOverwritePageSetup_CheckedChanged(Nothing, Nothing)
        chkAddSignature_CheckedChanged(Nothing, Nothing)
        chkAdvancedEncryptionSettings_CheckedChanged(Nothing, Nothing)
        chkAddPageNumber_CheckedChanged(Nothing, Nothing)
        chkAddTitleCaption_CheckedChanged(Nothing, Nothing)
        chkPrintFileNameInHeader_CheckedChanged(Nothing, Nothing)
        Exit Sub
' Any error above lands here and Load ends, so the dialog can open with only part of the values
' and enabled states applied.
ErrorHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSettingsEditor.frmSettingsEditor_Load")
    End Sub

    ''' <summary>
    ''' The default-template texts are set after the lists are refilled, so refilling the combos
    ''' cannot overwrite the selection with their own contents.
    ''' </summary>
    Private Sub LoadTemplatesToComboBox()
        objGlobalSettings.Watermarks.ToListBox(lbTemplatesWatermark)
        objGlobalSettings.Watermarks.ToComboBox(cboTemplatesWatermark, True)
        objGlobalSettings.Securitys.ToListBox(lbTemplatesSecurity)
        objGlobalSettings.Securitys.ToComboBox(cboTemplatesSecurity, True)
        objGlobalSettings.Bates.ToListBox(lbTemplatesBates)
        objGlobalSettings.Bates.ToComboBox(cboTemplatesBates, True)
        cboTemplatesWatermark.Text = objGlobalSettings.DefaultTemplateWatermark
        cboTemplatesSecurity.Text = objGlobalSettings.DefaultTemplateSecurity
        cboTemplatesBates.Text = objGlobalSettings.DefaultTemplateBates
    End Sub

    ''' <summary>
    ''' Reloads the template lists after a change, keeping the defaults chosen so far.
    ''' </summary>
    Private Sub ReloadTemplates()
        ' The current combo texts are copied into objGlobalSettings first, because
        ' LoadTemplatesToComboBox resets each combo's Text from those fields. Without this step, a
        ' default picked since the dialog opened would revert. These are in-memory fields only;
        ' WriteSettings runs in cmdSave_Click.
        objGlobalSettings.DefaultTemplateWatermark = cboTemplatesWatermark.Text
        objGlobalSettings.DefaultTemplateSecurity = cboTemplatesSecurity.Text
        objGlobalSettings.DefaultTemplateBates = cboTemplatesBates.Text
        LoadTemplatesToComboBox()
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        On Error GoTo ErrorHandler
        ' The path is trimmed before the existence test. An empty path passes, whether or not
        ' chkAddSignature is ticked, because disabling the signature controls does not clear them.
        If Trim(tbSignaturePath.Text) <> "" And Not My.Computer.FileSystem.FileExists(Trim(tbSignaturePath.Text)) Then
            ' The list item whose index matches the signature tab's index is selected.
            ' lvMains_ItemSelectionChanged then switches tabMain to that tab, which depends on the
            ' list items and tab pages being in the same order.
            lvMains.Items(tabMain.TabPages.IndexOf(tabDigitalSignature)).Selected = True
            lblChoosePFX.ForeColor = Color.Red
            MsgBox("The specified digital signature file does not exists." & vbNewLine & vbNewLine & "Please choose a valid .pfx or .p12 file to continue or leave the path empty", vbInformation)
            Exit Sub
        End If
        ' This runs only after the file check has passed, so at most one of the two labels turns
        ' red per click.
        If Trim(tbSignaturePassword.Text) = "" And Trim(tbSignaturePath.Text) <> "" Then
            lvMains.Items(tabMain.TabPages.IndexOf(tabDigitalSignature)).Selected = True
            lblSignaturePassword.ForeColor = Color.Red
            MsgBox("You need to specify your private key password for the chosen certificate file to continue", vbInformation)
            Exit Sub
        End If

        ' Nothing is persisted until both checks pass. A validation failure exits with the dialog
        ' still open and the settings untouched.
        With objGlobalSettings
            .intEnableImageDpi = chkEnableImageDpi.Checked
            .intImageDPI = cboImageDPI.SelectedIndex
            .intExcelPrintHeadings = chkExcelPrintHeadings.Checked
            .intExcelPrintGridlines = chkExcelPrintGridlines.Checked
            .intExcelCenterHorizontally = chkExcelCenterHorizontally.Checked
            .intExcelCenterVertically = chkExcelCenterVertically.Checked
            .intAddTitleCaption = chkAddTitleCaption.Checked
            .strTitleCaption = tbTitleCaption.Text
            ' IIf evaluates both branches, which is harmless here because both are constants.
            .intTitleCaptionLocation = IIf(optTitleCaptionHeader.Checked, 0, 1)
            .intOverwritePageSetup = chkOverwritePageSetup.Checked
            .intPaperSize = cboPaperSize.SelectedIndex
            .intPaperOrientation = IIf(optOrientationPortrait.Checked, 0, 1)

            .strSignatureImagePath = tbSignatureImagePath.Text
            .ImprintDateToSign = chkImprintDateToSignature.Checked
            .SignatureReason = tbReason.Text
            .SignatureLocation = tbLocation.Text
            .strSignatureCRTFile = tbCRTFile.Text
            .intAddSignature = chkAddSignature.Checked
            .strSignaturePath = tbSignaturePath.Text
            .strSignaturePassword = tbSignaturePassword.Text

            .FlattenFormFields = chkFlattenFormFields.Checked
            .RetainExistingBookmarksInCombinedPdf = chkRetainExistingBookmarksInCombinedPdf.Checked
            .intPrintFileNameInHeader = chkPrintFileNameInHeader.Checked
            .intPrintFileNameLocation = IIf(optFileNameTop.Checked, 0, 1)
            .intShowClassicMenuInWin11 = chkWin11ClassicMenu.Checked
            .intAddPageNumber = chkAddPageNumber.Checked
            ' The Checked flags are listed in the same order as the cases in Load. Array.IndexOf
            ' returns the position of the first True, so optBottomLeft gives 3; with no option
            ' checked it gives -1.
            .intPageNumberLocation = Array.IndexOf(New RadioButton() {optTopLeft, optTopCenter, optTopRight, optBottomLeft, optBottomCenter, optBottomRight}.Select(Function(o) o.Checked).ToArray, True)
            .intAddBookmark = chkAddBookmark.Checked
            .intAddPagesCountInBookmark = chkAddPagesCountInBookmark.Checked
            .intDiscardMessageHeaders = chkDiscardMessageHeaders.Checked
            .intEmbedUnsupportedFilesInOriginalFormat = chkEmbedUnsupportedFilesInOriginalFormat.Checked

            ' Prompt maps to 0 and embed maps to 1. Everything else, including the case where none
            ' of the three is checked, maps to 2.
            .intEncryptedPdfPolicy = IIf(optEncryptedPdfPromptPassword.Checked, 0, IIf(optEncryptedPdfEmbedAsAttachments.Checked, 1, 2))
            ' The array order matches the cases in Load: positions 0 to 5, then
            ' optMboxMergeAllWithoutAttachments at 6, which Load reaches through Case Else.
            .intMboxChoice = Array.IndexOf(New RadioButton() {optMboxOwnPdf, optMboxOnePdf, optMboxEmbedAttachments, optMboxIgnoreAttachments, optMboxMergeAllWithAttachments, optMboxMergeAllWithAttachmentsEmbedded, optMboxMergeAllWithoutAttachments}.Select(Function(o) o.Checked).ToArray, True)
            ' Writes 3 when none of the first three is checked, which Load maps back to optMsgNone
            ' through Case Else.
            .intMSGChoice = IIf(optMsgOwnPDFs.Checked, 0, IIf(optMsgOnePDF.Checked, 1, IIf(optMsgPortfolio.Checked, 2, 3)))
            .intZIPChoice = IIf(optZipOwnPDFs.Checked, 0, IIf(optZipOnePDF.Checked, 1, 2))
            .intTiFFChoice = IIf(optTiFFOwnPDFs.Checked, 0, 1)

            .intApplyAdvancedEncryptionSettings = chkAdvancedEncryptionSettings.Checked
            ' AES_128 is third in this array, so it saves as 2. That matches Load, where 2 falls
            ' to Case Else and selects AES-128.
            .intEncryptionAlgorithm = Array.IndexOf(New RadioButton() {optRC4_40, optRC4_128, optAES_128, optAES_256}.Select(Function(o) o.Checked).ToArray, True)
            .intEncryptAll = optEncryptAll.Checked
            .intEncryptContent = optEncryptContent.Checked
            .intEncryptMetadata = optEncryptMetadata.Checked
            .intEncryptEmbeddedFiles = optEncryptEmbeddedFiles.Checked

            .DefaultTemplateWatermark = cboTemplatesWatermark.Text
            .DefaultTemplateSecurity = cboTemplatesSecurity.Text
            .DefaultTemplateBates = cboTemplatesBates.Text
            ' Settings are written to storage before the "UPDATE_SETTINGS" message is sent and the
            ' form closes.
            .WriteSettings()
        End With
        subSendMessage("UPDATE_SETTINGS")
        Close()
        Exit Sub
ErrorHandler:
        ' An error anywhere above ends up here without calling Close, so the dialog stays open.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSettingsEditor.cmdSave_Click")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Close()
    End Sub

    Private Sub cmdLicense_Click(sender As Object, e As EventArgs) Handles cmdLicense.Click
        ' Using disposes the license form once ShowDialog returns.
        Using frm As New fLicense
            frm.ShowDialog()
        End Using
        ' Both lines re-read the global flags after the license dialog returns, so the save button
        ' and the purchase link reflect any change made while it was open.
        cmdSave.Enabled = blnEval
        lblPurchase.Visible = Not blnRegistered
    End Sub

    Private Sub lvMains_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvMains.ItemSelectionChanged
        ' ItemSelectionChanged fires for deselection as well as selection. A change of item
        ' therefore sets SelectedIndex twice, and the newly selected item's index is set last.
        tabMain.SelectedIndex = e.ItemIndex
    End Sub

    Private Sub lblPurchase_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblPurchase.LinkClicked
        PurchaseUrl()
    End Sub

    Private Sub lblHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHelp.LinkClicked
        OpenHelpPDFFile()
    End Sub

    Private Sub lblFAQs_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblFAQs.LinkClicked
        KbUrl()
    End Sub

    Private Sub lblHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        ProductUrl()
    End Sub

    Private Sub chkNewUpdate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles chkNewUpdate.LinkClicked
        subCheckUpgrade(False)
    End Sub

#Region "Templates"

    ''' <summary>
    ''' Opens frmWatermark, frmSecurity or frmBates in settings mode on strTemplateName ("" for a
    ''' new template) and reloads the lists when it returns OK.
    ''' </summary>
    Private Sub EditTemplate(ByVal frm As Object, ByVal strTemplateName As String)
        ' frm is typed Object, so these members are bound at run time. Any form passed in must
        ' expose TemplateNameToEdit and blnSettingsMode, or a run-time error is raised.
        frm.TemplateNameToEdit = strTemplateName
        frm.blnSettingsMode = True
        ' Forms shown with ShowDialog are not disposed when they close, so Dispose is called
        ' explicitly. The lists reload only on OK, so a cancelled edit leaves them as they were.
        If frm.ShowDialog() = DialogResult.OK Then ReloadTemplates()
        frm.Dispose()
    End Sub

    Private Sub cbNewWatermark_Click(sender As Object, e As EventArgs) Handles cbNewWatermark.Click
        EditTemplate(New frmWatermark, "")
    End Sub

    Private Sub cbEditWatermark_Click(sender As Object, e As EventArgs) Handles cbEditWatermark.Click
        ' CStr of no selection is "", so Edit does nothing until an item is chosen.
        If CStr(lbTemplatesWatermark.SelectedItem) <> "" Then EditTemplate(New frmWatermark, CStr(lbTemplatesWatermark.SelectedItem))
    End Sub

    Private Sub cbRemoveWatermark_Click(sender As Object, e As EventArgs) Handles cbRemoveWatermark.Click
        ' Templates are saved and reloaded only when Remove reports that a key was removed. With
        ' no selection the key is "", so normally nothing happens.
        If objGlobalSettings.Watermarks.dicList.Remove(CStr(lbTemplatesWatermark.SelectedItem)) Then
            objGlobalSettings.SaveWatermarkTemplates()
            ReloadTemplates()
        End If
    End Sub

    Private Sub cbNewSecurity_Click(sender As Object, e As EventArgs) Handles cbNewSecurity.Click
        EditTemplate(New frmSecurity, "")
    End Sub

    Private Sub cbEditSecurity_Click(sender As Object, e As EventArgs) Handles cbEditSecurity.Click
        If CStr(lbTemplatesSecurity.SelectedItem) <> "" Then EditTemplate(New frmSecurity, CStr(lbTemplatesSecurity.SelectedItem))
    End Sub

    Private Sub cbRemoveSecurity_Click(sender As Object, e As EventArgs) Handles cbRemoveSecurity.Click
        If objGlobalSettings.Securitys.dicList.Remove(CStr(lbTemplatesSecurity.SelectedItem)) Then
            objGlobalSettings.SaveSecurityTemplates()
            ReloadTemplates()
        End If
    End Sub

    Private Sub cbNewBates_Click(sender As Object, e As EventArgs) Handles cbNewBates.Click
        EditTemplate(New frmBates, "")
    End Sub

    Private Sub cbEditBates_Click(sender As Object, e As EventArgs) Handles cbEditBates.Click
        If CStr(lbTemplatesBates.SelectedItem) <> "" Then EditTemplate(New frmBates, CStr(lbTemplatesBates.SelectedItem))
    End Sub

    Private Sub cbDeleteBates_Click(sender As Object, e As EventArgs) Handles cbDeleteBates.Click
        If objGlobalSettings.Bates.dicList.Remove(CStr(lbTemplatesBates.SelectedItem)) Then
            objGlobalSettings.SaveBatesTemplates()
            ReloadTemplates()
        End If
    End Sub

#End Region

#Region "Signature and options"

    Private Sub ShowSignatureImage()
        ' The label's visibility doubles as the file-exists flag. When the file is missing, the
        ' label is hidden and logoSignature keeps whatever image it already showed.
        lblSignatureLogoSize.Visible = My.Computer.FileSystem.FileExists(tbSignatureImagePath.Text)
        If lblSignatureLogoSize.Visible Then
            logoSignature.ImageLocation = tbSignatureImagePath.Text
            lblSignatureLogoSize.Text = logoSignature.Width & " x " & logoSignature.Height
        End If
    End Sub

    Private Sub cbChooseSignatureFile_Click(sender As Object, e As EventArgs) Handles cbChooseSignatureFile.Click
        ' FilterIndex is 1-based, so 1 selects the first filter, the .pfx files.
        OFD.Filter = "PFX file (*.pfx)|*.pfx|PKCS 12 file (*.p12)|*.p12|Supported Types|*.pfx;*.p12"
        OFD.FilterIndex = 1
        ' On Cancel, or when the chosen file does not exist, the text box keeps its previous path.
        If OFD.ShowDialog() = DialogResult.OK AndAlso My.Computer.FileSystem.FileExists(OFD.FileName) Then tbSignaturePath.Text = OFD.FileName
    End Sub

    Private Sub cbChooseImageFile_Click(sender As Object, e As EventArgs) Handles cbChooseImageFile.Click
        OFD.Filter = "GIF Image (*.gif)|*.gif|JPEG Image (*.jpg)|*.jpg|PNG Image (*.png)|*.png|All Image Files|*.gif;*.jpg;*.png"
        ' FilterIndex 3 selects the third filter, the PNG images.
        OFD.FilterIndex = 3
        If OFD.ShowDialog() = DialogResult.OK AndAlso My.Computer.FileSystem.FileExists(OFD.FileName) Then
            tbSignatureImagePath.Text = OFD.FileName
            ShowSignatureImage()
        End If
    End Sub

    Private Sub cbDeleteImageFile_Click(sender As Object, e As EventArgs) Handles cbDeleteImageFile.Click
        ' Clearing ImageLocation removes the preview. The size label is emptied but stays visible
        ' until ShowSignatureImage runs again.
        tbSignatureImagePath.Text = ""
        logoSignature.ImageLocation = ""
        lblSignatureLogoSize.Text = ""
    End Sub

    Private Sub cmdChooseCRTfile_Click(sender As Object, e As EventArgs) Handles cmdChooseCRTfile.Click
        OFD.Filter = "Certificate file (*.crt)|*.crt"
        OFD.FilterIndex = 1
        If OFD.ShowDialog() = DialogResult.OK AndAlso My.Computer.FileSystem.FileExists(OFD.FileName) Then tbCRTFile.Text = OFD.FileName
    End Sub

    Private Sub cmdDeleteCRTfile_Click(sender As Object, e As EventArgs) Handles cmdDeleteCRTfile.Click
        tbCRTFile.Text = ""
    End Sub

    Private Sub chkAddSignature_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddSignature.CheckedChanged
        ' All of these inputs are enabled together from one flag. Unticking the box keeps their
        ' values, and cmdSave_Click still saves them.
        For Each objControl As Control In New Control() {tbSignaturePath, cbChooseSignatureFile, cbDeleteSignatureFile, tbSignaturePassword, tbSignatureImagePath,
                                                       cbChooseImageFile, cbDeleteImageFile, tbReason, tbLocation, chkImprintDateToSignature, tbCRTFile, cmdChooseCRTfile, cmdDeleteCRTfile}
            objControl.Enabled = chkAddSignature.Checked
        Next
    End Sub

    Private Sub chkAddPageNumber_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddPageNumber.CheckedChanged
        ' Only Enabled follows the checkbox; the checked position is kept and saved as
        ' intPageNumberLocation.
        For Each objOption As RadioButton In New RadioButton() {optTopLeft, optTopCenter, optTopRight, optBottomLeft, optBottomCenter, optBottomRight}
            objOption.Enabled = chkAddPageNumber.Checked
        Next
    End Sub

    Private Sub chkOverwritePageSetup_CheckedChanged(sender As Object, e As EventArgs) Handles chkOverwritePageSetup.CheckedChanged
        ' Paper size and orientation become editable only when the page setup is to be
        ' overwritten, but their values are saved either way.
        optOrientationPortrait.Enabled = chkOverwritePageSetup.Checked
        optOrientationLandscape.Enabled = chkOverwritePageSetup.Checked
        cboPaperSize.Enabled = chkOverwritePageSetup.Checked
    End Sub

#End Region

End Class
