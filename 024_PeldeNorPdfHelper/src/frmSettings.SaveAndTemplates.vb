' Handles the settings form's save and cancel buttons, its watermark and security template
' buttons, and a few checkbox handlers that enable or disable dependent controls. Saving checks
' the signature certificate path and password first. It then copies each listed control's state
' into the shared objGlobalSettings object, turning each group of option buttons into a small
' integer code. Only after that does it persist the settings with WriteSettings, update the
' Windows startup automation entry and send UPDATE_SETTINGS. The template buttons either open
' frmWatermark or frmSecurity in settings mode, or delete a dictionary entry and save the
' templates, and then reload the template combo boxes. Routines with an error handler report to
' subGlobalErrorHandler with the label value from Erl and a routine name.
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both checks run before any field is copied, so a bad certificate path or a missing password
    ''' leaves objGlobalSettings untouched and the form open. Both compare trimmed text, so a path
    ''' of only spaces counts as empty and passes. In both cases the tenth entry of lvMains is
    ''' selected and the relevant label turns red. Option groups are mapped by ordered If/ElseIf
    ''' chains. Where a chain has no Else (encryption algorithm, append option, overwrite policy,
    ''' identifier placement), the setting keeps its previous value if no button is checked. Page
    ''' number location falls back to 0 through Loc.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo errorhandler

20:     If Trim(tbSignaturePath.Text) <> "" And Not My.Computer.FileSystem.FileExists(Trim(tbSignaturePath.Text)) Then
            'A signature file must be provided
30:         lvMains.Items(9).Selected = True
40:         lblChoosePFX.ForeColor = Color.Red
50:         MsgBox("The specified digital signature file does not exists." & vbNewLine & vbNewLine & "Please choose a valid .pfx or .p12 file to continue or leave the path empty", vbInformation)
60:         Exit Sub
70:     End If
80:     If Trim(tbSignaturePassword.Text) = "" And Trim(tbSignaturePath.Text) <> "" Then
            'A password is required if a signature is going to be used
90:         lvMains.Items(9).Selected = True
100:        lblSignaturePassword.ForeColor = Color.Red
110:        MsgBox("You need to specify your private key password for the chosen certificate file to continue", vbInformation)
120:        Exit Sub
130:    End If

140:    objGlobalSettings.intPdfConformanceLevel = cboPDFA.SelectedIndex
150:    objGlobalSettings.intExcelPrintHeadings = IIf(chkExcelPrintHeadings.Checked, True, False)
160:    objGlobalSettings.intExcelPrintGridlines = IIf(chkExcelPrintGridlines.Checked, True, False)
170:    objGlobalSettings.intExcelCenterHorizontally = IIf(chkExcelCenterHorizontally.Checked, True, False)
180:    objGlobalSettings.intExcelCenterVertically = IIf(chkExcelCenterVertically.Checked, True, False)
190:    objGlobalSettings.intApplyAdvancedEncryptionSettings = IIf(chkAdvancedEncryptionSettings.Checked, True, False)
200:    objGlobalSettings.intEncryptAll = IIf(optEncryptAll.Checked, True, False)
210:    objGlobalSettings.intEncryptContent = IIf(optEncryptContent.Checked, True, False)
220:    objGlobalSettings.intEncryptMetadata = IIf(optEncryptMetadata.Checked, True, False)
230:    objGlobalSettings.intEncryptEmbeddedFiles = IIf(optEncryptEmbeddedFiles.Checked, True, False)
240:    If optRC4_40.Checked = True Then
250:        objGlobalSettings.intEncryptionAlgorithm = 0
260:    ElseIf optRC4_128.Checked = True Then
270:        objGlobalSettings.intEncryptionAlgorithm = 1
280:    ElseIf optAES_128.Checked = True Then
290:        objGlobalSettings.intEncryptionAlgorithm = 2
300:    ElseIf optAES_256.Checked = True Then
310:        objGlobalSettings.intEncryptionAlgorithm = 3
320:    End If

330:    objGlobalSettings.intImageDPI = cboImageDPI.SelectedIndex
340:    objGlobalSettings.intEnableImageDpi = IIf(chkEnableImageDpi.Checked, True, False)

350:    If My.Computer.FileSystem.FileExists(tbSignatureImagePath.Text) Then
360:        logoSignature.ImageLocation = tbSignatureImagePath.Text
370:        lblSignatureLogoSize.Text = logoSignature.Width & " x " & logoSignature.Height
380:        lblSignatureLogoSize.Visible = True
390:    End If

400:    objGlobalSettings.strSignatureImagePath = tbSignatureImagePath.Text
410:    objGlobalSettings.intAddSignature = IIf(chkAddSignature.Checked, True, False)
420:    objGlobalSettings.ImprintDateToSign = IIf(chkImprintDateToSignature.Checked, True, False)
430:    objGlobalSettings.SignatureReason = tbReason.Text
440:    objGlobalSettings.SignatureLocation = tbLocation.Text
450:    objGlobalSettings.strSignatureCRTFile = tbCRTFile.Text
460:    objGlobalSettings.strSignaturePath = tbSignaturePath.Text
470:    objGlobalSettings.strSignaturePassword = tbSignaturePassword.Text
480:    objGlobalSettings.intSignaturePdfFileSystem = IIf(chkSignaturePdfFileSystem.Checked, True, False)
490:    objGlobalSettings.FlattenFormFields = IIf(chkFlattenFormFields.Checked, True, False)
500:    objGlobalSettings.RetainExistingBookmarksInCombinedPdf = IIf(chkRetainExistingBookmarksInCombinedPdf.Checked, True, False)
        ' This line has no line label, so if it fails, Erl reports the last label executed before
        ' it, 500. The CC flag on the next line behaves the same way.
        objGlobalSettings.IncludeBCC = IIf(chkIncludeBCC.Checked, True, False)
        ' Stored as a Boolean through IIf, like the other flags here. It is written in the same
        ' pass, before the signature append and auto flags.
        objGlobalSettings.IncludeCC = IIf(chkIncludeCC.Checked, True, False)
510:    objGlobalSettings.intSignaturePdfAppended = IIf(chkSignaturePdfAppended.Checked = True, True, False)
520:    objGlobalSettings.intSignatureAutoPdf = IIf(chkSignatureAutoPdf.Checked = True, True, False)
530:    objGlobalSettings.intSignaturePdfEmailed = IIf(chkSignaturePdfEmailed.Checked, True, False)

540:    objGlobalSettings.intAddPagesCountInBookmark = IIf(chkAddPagesCountInBookmark.Checked = True, True, False)
550:    objGlobalSettings.intEmbedPdfsBOF = IIf(chkEmbedPdfsBOF.Checked = True, True, False)
560:    objGlobalSettings.intEmbedPdfsEOF = IIf(chkEmbedPdfsEOF.Checked = True, True, False)
570:    objGlobalSettings.dicBofList.FromListView(lbBOF)
580:    objGlobalSettings.dicEofList.FromListView(lbEOF)

590:    If optEncryptedPdfPromptPassword.Checked = True Then
600:        objGlobalSettings.intEncryptedPdfPolicy = 0
610:    ElseIf optEncryptedPdfEmbedAsAttachments.Checked = True Then
620:        objGlobalSettings.intEncryptedPdfPolicy = 1
630:    Else
640:        objGlobalSettings.intEncryptedPdfPolicy = 2
650:    End If

660:    objGlobalSettings.intPrintFileNameInHeader = IIf(chkPrintFileNameInHeader.Checked = True, True, False)
670:    objGlobalSettings.intIncludeSubFolders = IIf(chkIncludeSubFolders.Checked = True, True, False)

680:    If optFileNameTop.Checked = True Then
690:        objGlobalSettings.intPrintFileNameLocation = 0
700:    Else
710:        objGlobalSettings.intPrintFileNameLocation = 1
720:    End If

730:    objGlobalSettings.intShowContextMenuQuickPDF = IIf(chkShowContextMenuQuickPDF.Checked = True, True, False)
740:    objGlobalSettings.intShowContextMenuAppendPDF = IIf(chkShowContextMenuAppendPDF.Checked = True, True, False)
750:    objGlobalSettings.intShowContextMenuEmailPDF = IIf(chkShowContextMenuEmailPDF.Checked = True, True, False)
        ' Also unlabelled, so a failure in the Windows 11 classic menu assignment is reported
        ' under label 750, the last context-menu flag before it.
        objGlobalSettings.intShowClassicMenuInWin11 = IIf(chkWin11ClassicMenu.Checked = True, True, False)

760:    If optMboxOwnPdf.Checked = True Then
770:        objGlobalSettings.intMboxChoice = 0
780:    ElseIf optMboxOnePdf.Checked = True Then
790:        objGlobalSettings.intMboxChoice = 1
800:    ElseIf optMboxEmbedAttachments.Checked = True Then
810:        objGlobalSettings.intMboxChoice = 2
820:    ElseIf optMboxIgnoreAttachments.Checked = True Then
830:        objGlobalSettings.intMboxChoice = 3
840:    ElseIf optMboxMergeAllWithAttachments.Checked = True Then
850:        objGlobalSettings.intMboxChoice = 4
860:    ElseIf optMboxMergeAllWithAttachmentsEmbedded.Checked = True Then
870:        objGlobalSettings.intMboxChoice = 5
880:    ElseIf optMboxMergeAllWithoutAttachments.Checked = True Then
890:        objGlobalSettings.intMboxChoice = 6
900:    End If

910:    If optMsgOwnPDFs.Checked = True Then
920:        objGlobalSettings.intMSGChoice = 0
930:    ElseIf optMsgOnePDF.Checked = True Then
940:        objGlobalSettings.intMSGChoice = 1
950:    ElseIf optMsgPortfolio.Checked = True Then
960:        objGlobalSettings.intMSGChoice = 2
970:    Else
980:        objGlobalSettings.intMSGChoice = 3
990:    End If

1000:   If optZipOwnPDFs.Checked = True Then
1010:       objGlobalSettings.intZIPChoice = 0
1020:   ElseIf optZipOnePDF.Checked = True Then
1030:       objGlobalSettings.intZIPChoice = 1
1040:   Else
1050:       objGlobalSettings.intZIPChoice = 2
1060:   End If

1070:   If optTiFFOwnPDFs.Checked = True Then
1080:       objGlobalSettings.intTiFFChoice = 0
1090:   Else
1100:       objGlobalSettings.intTiFFChoice = 1
1110:   End If

1120:   If optEmailOwnPDFs.Checked = True Then
1130:       objGlobalSettings.intEmailChoice = 0
1140:   ElseIf optEmailOnePDF.Checked = True Then
1150:       objGlobalSettings.intEmailChoice = 1
1160:   Else
1170:       objGlobalSettings.intEmailChoice = 2
1180:   End If

1190:   objGlobalSettings.EmailOnePDFName = tbEmailOnePDFName.Text
1200:   objGlobalSettings.EmailPortfolioName = tbEmailPortfolioName.Text

1210:   objGlobalSettings.intZipFileToPDFSubfolder = IIf(chkZipFileToPDFSubfolder.Checked = True, True, False)
1220:   objGlobalSettings.intZipFileToPDFOpenFolder = IIf(chkZipFileToPDFOpenFolder.Checked = True, True, False)

1230:   objGlobalSettings.DefaultTemplateWatermark = cboTemplatesWatermark.Text
1240:   objGlobalSettings.DefaultTemplateSecurity = cboTemplatesSecurity.Text
1250:   objGlobalSettings.DefaultTemplateBates = cboTemplatesBates.Text


1260:   objGlobalSettings.intAddPageNumber = IIf(chkAddPageNumber.Checked = True, True, False)
1270:   Dim Loc As Integer = 0
1280:   If optTopLeft.Checked Then
1290:       Loc = 0
1300:   ElseIf optTopCenter.Checked Then
1310:       Loc = 1
1320:   ElseIf optTopRight.Checked Then
1330:       Loc = 2
1340:   ElseIf optBottomLeft.Checked Then
1350:       Loc = 3
1360:   ElseIf optBottomCenter.Checked Then
1370:       Loc = 4
1380:   ElseIf optBottomRight.Checked Then
1390:       Loc = 5
1400:   End If
1410:   objGlobalSettings.intPageNumberLocation = Loc
1420:   objGlobalSettings.intAddBookmark = IIf(chkAddBookmark.Checked = True, True, False)
1430:   objGlobalSettings.intOverwritePageSetup = IIf(chkOverwritePageSetup.Checked = True, True, False)
1440:   objGlobalSettings.intAddTitleCaption = IIf(chkAddTitleCaption.Checked = True, True, False)

1450:   If optTitleCaptionHeader.Checked Then
1460:       objGlobalSettings.intTitleCaptionLocation = 0
1470:   Else
1480:       objGlobalSettings.intTitleCaptionLocation = 1
1490:   End If

1500:   objGlobalSettings.strTitleCaption = tbTitleCaption.Text

1510:   objGlobalSettings.intWatermarkPdfFileSystem = IIf(chkWatermarkPdfFileSystem.Checked = True, True, False)
1520:   objGlobalSettings.intWatermarkPdfEmailed = IIf(chkWatermarkPdfEmailed.Checked = True, True, False)
1530:   objGlobalSettings.intWatermarkPdfAppended = IIf(chkWatermarkPdfAppended.Checked = True, True, False)
1540:   objGlobalSettings.intWatermarkAutoPdf = IIf(chkWatermarkAutoPdf.Checked = True, True, False)

1550:   objGlobalSettings.intSecurityPdfFileSystem = IIf(chkSecurityPdfFileSystem.Checked = True, True, False)
1560:   objGlobalSettings.intSecurityPdfEmailed = IIf(chkSecurityPdfEmailed.Checked = True, True, False)
1570:   objGlobalSettings.intSecurityPdfAppended = IIf(chkSecurityPdfAppended.Checked = True, True, False)
1580:   objGlobalSettings.intSecurityAutoPdf = IIf(chkSecurityAutoPdf.Checked = True, True, False)

1590:   objGlobalSettings.intBatesPdfFileSystem = IIf(chkBatesPdfFileSystem.Checked = True, True, False)
1600:   objGlobalSettings.intBatesPdfEmailed = IIf(chkBatesPdfEmailed.Checked = True, True, False)
1610:   objGlobalSettings.intBatesPdfAppended = IIf(chkBatesPdfAppended.Checked = True, True, False)
1620:   objGlobalSettings.intBatesAutoPdf = IIf(chkBatesAutoPdf.Checked = True, True, False)

1630:   objGlobalSettings.intInsertFolderTitlePage = IIf(chkInsertFolderTitleInPDF.Checked = True, True, False)

1640:   objGlobalSettings.intDiscardMessageHeaders = IIf(chkDiscardMessageHeaders.Checked = True, True, False)

1650:   objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat = IIf(chkEmbedUnsupportedFilesInOriginalFormat.Checked = True, True, False)

1660:   objGlobalSettings.intPaperSize = cboPaperSize.SelectedIndex
1670:   If optOrientationPortrait.Checked Then
1680:       objGlobalSettings.intPaperOrientation = 0
1690:   Else
1700:       objGlobalSettings.intPaperOrientation = 1
1710:   End If

1720:   objGlobalSettings.intEnableAutomation = IIf(chkEnableAutomation.Checked = True, True, False)
1730:   objGlobalSettings.objAutomationList.FromListView(lvFolders)

1740:   objGlobalSettings.intNamingScheme = cboPDFNamingScheme.SelectedIndex
1750:   objGlobalSettings.DateFormatToUse = cboDateFormat.SelectedItem


1760:   If OptionAppendExisting.Checked = True Then
1770:       objGlobalSettings.intAppendPDFOption = 0
1780:   ElseIf OptionAppendNewFile.Checked = True Then
1790:       objGlobalSettings.intAppendPDFOption = 1
1800:   End If

1810:   If optOverwritePdf.Checked = True Then
1820:       objGlobalSettings.intOverwritePdfOutput = 0
1830:   ElseIf optRenameExistingFileAsBak.Checked = True Then
1840:       objGlobalSettings.intOverwritePdfOutput = 1
1850:   ElseIf optKeepExistingPdf.Checked = True Then
1860:       objGlobalSettings.intOverwritePdfOutput = 2
1870:   End If


1880:   objGlobalSettings.EmbedUniqueIdentifierToPdf = IIf(chkUniqueIdentifier.Checked = True, True, False)
1890:   objGlobalSettings.IdentifierDigits = tbDigits.Text
1900:   objGlobalSettings.IdentifierStartAt = tbStart.Text
1910:   objGlobalSettings.IdentifierPrefix = tbPrefix.Text
1920:   objGlobalSettings.IdentifierSuffix = tbSuffix.Text
1930:   objGlobalSettings.IdentifierFontName = cboFonts.Text
1940:   objGlobalSettings.IdentifierFontSize = cboSize.Text
1950:   If optFirstPage.Checked = True Then
1960:       objGlobalSettings.IdentifierPages = 0
1970:   Else
1980:       objGlobalSettings.IdentifierPages = 1
1990:   End If

2000:   If optIdentifierTopLeft.Checked = True Then
2010:       objGlobalSettings.IdentifierPlacement = 0
2020:   ElseIf optIdentifierTopCenter.Checked = True Then
2030:       objGlobalSettings.IdentifierPlacement = 1
2040:   ElseIf optIdentifierTopRight.Checked = True Then
2050:       objGlobalSettings.IdentifierPlacement = 2
2060:   ElseIf optIdentifierBottomLeft.Checked = True Then
2070:       objGlobalSettings.IdentifierPlacement = 3
2080:   ElseIf optIdentifierBottomCenter.Checked = True Then
2090:       objGlobalSettings.IdentifierPlacement = 4
2100:   ElseIf optIdentifierBottomRight.Checked = True Then
2110:       objGlobalSettings.IdentifierPlacement = 5
2120:   End If

2130:   If blnResetCounter Then
2140:       WriteSettingToRegistry("", "IDENTIFIER_FILE", CInt(tbStart.Text) - 1)
2150:   End If

        'Save Global Settings ----

2160:   objGlobalSettings.WriteSettings()

2170:   If chkEnableAutomation.Checked = True Then
2180:       SetPDFAutomationAtWindowsStartup()
2190:   Else
2200:       RemovePDFAutomationFromWindowsStartup()
2210:   End If

2220:   subSendMessage("UPDATE_SETTINGS")

2230:   Err.Clear()
2240:   Me.Close()
2250:   Exit Sub
' Any failing step jumps here, including CInt when blnResetCounter is set and the start box is not
' numeric. The form then stays open. Fields already assigned stay changed in memory but are not
' persisted, because WriteSettings comes later. When the reset succeeds, IDENTIFIER_FILE in the
' registry is set to the start value minus one, so a start of 100 stores 99. That registry write
' happens before WriteSettings, so it remains even if WriteSettings then fails.
errorhandler:
2260:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdSave_Click")
    End Sub
    ''' <summary>
    ''' Closes without copying any control into objGlobalSettings, so unsaved edits on the form are
    ''' dropped. Template removals are not affected, because the remove buttons already saved them
    ''' through SaveWatermarkTemplates or SaveSecurityTemplates.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens frmWatermark on the selected template name. With nothing selected, SelectedItem is
    ''' Nothing; assigned to a String it compares equal to "", so no dialog opens. The dialog result
    ''' is not acted on, and unlike the new-template button, the combo boxes are not reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub cbEditWatermark_Click(sender As Object, e As EventArgs) Handles cbEditWatermark.Click

10:     On Error GoTo errorhandler
20:     Dim TemplateName As String = ""

30:     TemplateName = lbTemplatesWatermark.SelectedItem
50:     If TemplateName <> "" Then

60:         Dim f As frmWatermark = New frmWatermark
70:         f.TemplateNameToEdit = TemplateName
80:         f.blnSettingsMode = True
90:         If f.ShowDialog = DialogResult.OK Then
100:        End If
110:        On Error Resume Next
120:        f.Close()
125:        f.Dispose()
130:        f = Nothing
140:        Err.Clear()
150:    End If
160:    Exit Sub
' Only errors raised before the switch to On Error Resume Next reach this handler. Failures while
' closing or disposing the dialog are ignored and then cleared by Err.Clear.
errorhandler:
170:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbEditWatermark_Click")
    End Sub

    ''' <summary>
    ''' An empty TemplateNameToEdit opens frmWatermark to create a template. Only an OK result
    ''' reloads the template lists through LoadTemplatesToComboBox(True). Cancelling leaves the
    ''' lists as they were, and the dialog is closed and disposed in either case.
    ''' </summary>
    Private Sub cbNewWatermark_Click(sender As Object, e As EventArgs) Handles cbNewWatermark.Click

10:     On Error GoTo errorhandler
20:     Dim f As frmWatermark = New frmWatermark
30:     f.TemplateNameToEdit = ""
40:     f.blnSettingsMode = True
50:     If f.ShowDialog = DialogResult.OK Then
60:         LoadTemplatesToComboBox(True)
70:     End If
80:     On Error Resume Next
90:     f.Close()
95:     f.Dispose()
100:    f = Nothing
110:    Err.Clear()

120:    Exit Sub
' Errors from creating or showing the dialog, or from reloading the lists, land here. Errors from
' cleanup are swallowed by the Resume Next section above.
errorhandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbNewWatermark_Click")
    End Sub

    ''' <summary>
    ''' Deletes the selected name from Watermarks.dicList. The templates are saved only when the key
    ''' exists, so a stale or unknown name changes nothing on disk. The combo boxes are reloaded
    ''' either way, so the display matches the dictionary. No confirmation is asked, and nothing
    ''' checks whether the name is the current DefaultTemplateWatermark.
    ''' </summary>
    Private Sub cbRemoveWatermark_Click(sender As Object, e As EventArgs) Handles cbRemoveWatermark.Click

10:     On Error GoTo errorhandler
20:     Dim TemplateName As String = ""

40:     TemplateName = lbTemplatesWatermark.SelectedItem
50:     If TemplateName <> "" Then

70:         If objGlobalSettings.Watermarks.dicList.ContainsKey(TemplateName) Then
80:             objGlobalSettings.Watermarks.dicList.Remove(TemplateName)
81:             objGlobalSettings.SaveWatermarkTemplates()
90:         End If
100:        LoadTemplatesToComboBox(True)
110:    End If
120:    Exit Sub
' Reports failures from the dictionary removal, from SaveWatermarkTemplates or from the reload
' under this routine's name. A failure in the save leaves the entry already removed from the
' in-memory dictionary.
errorhandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbRemoveWatermark_Click")
    End Sub

    ''' <summary>
    ''' Same flow as the watermark edit, with frmSecurity and lbTemplatesSecurity. An empty
    ''' selection does nothing, and the dialog result is ignored, so the lists are not reloaded
    ''' after editing.
    ''' </summary>
    Private Sub cbEditSecurity_Click(sender As Object, e As EventArgs) Handles cbEditSecurity.Click
10:     On Error GoTo errorhandler

20:     Dim TemplateName As String = ""

30:     TemplateName = lbTemplatesSecurity.SelectedItem
50:     If TemplateName <> "" Then

60:         Dim f As frmSecurity = New frmSecurity
70:         f.TemplateNameToEdit = TemplateName
80:         f.blnSettingsMode = True
90:         If f.ShowDialog = DialogResult.OK Then
100:        End If
110:        On Error Resume Next
120:        f.Close()
125:        f.Dispose()
130:        f = Nothing
140:        Err.Clear()
150:    End If
160:    Exit Sub
' Reached only for errors before the cleanup section; problems closing or disposing frmSecurity
' are suppressed and cleared.
errorhandler:
170:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbEditSecurity_Click")
    End Sub

    ''' <summary>
    ''' Creates a security template by opening frmSecurity with an empty name in settings mode. As
    ''' with watermarks, the lists are refreshed only when the dialog returns OK.
    ''' </summary>
    Private Sub cbNewSecurity_Click(sender As Object, e As EventArgs) Handles cbNewSecurity.Click
10:     On Error GoTo errorhandler
20:     Dim f As frmSecurity = New frmSecurity
30:     f.TemplateNameToEdit = ""
40:     f.blnSettingsMode = True
50:     If f.ShowDialog = DialogResult.OK Then
60:         LoadTemplatesToComboBox(True)
70:     End If
80:     On Error Resume Next
90:     f.Close()
95:     f.Dispose()
100:    f = Nothing
110:    Err.Clear()

120:    Exit Sub
' Handles errors from constructing, configuring or showing frmSecurity, or from the reload that
' follows an OK result.
errorhandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbNewSecurity_Click")
    End Sub

    ''' <summary>
    ''' Mirrors the watermark removal on Securitys.dicList. The entry is removed and
    ''' SaveSecurityTemplates runs only when the key is present, then the lists are always reloaded
    ''' when a name was selected.
    ''' </summary>
    Private Sub cbRemoveSecurity_Click(sender As Object, e As EventArgs) Handles cbRemoveSecurity.Click

10:     On Error GoTo errorhandler
20:     Dim TemplateName As String = ""

40:     TemplateName = lbTemplatesSecurity.SelectedItem
50:     If TemplateName <> "" Then

70:         If objGlobalSettings.Securitys.dicList.ContainsKey(TemplateName) Then
80:             objGlobalSettings.Securitys.dicList.Remove(TemplateName)
81:             objGlobalSettings.SaveSecurityTemplates()
90:         End If
100:        LoadTemplatesToComboBox(True)
110:    End If
120:    Exit Sub
' A SaveSecurityTemplates failure lands here after the entry has already left the in-memory
' dictionary, and the reload is skipped.
errorhandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbRemoveSecurity_Click")
    End Sub

    ''' <summary>
    ''' Copies the three default-template combo texts into objGlobalSettings without calling
    ''' WriteSettings. The values therefore last only in memory unless a later save writes them.
    ''' cmdSave_Click makes the same three assignments before writing.
    ''' </summary>
    Private Sub RememberChosenTemplateComboBoxesValues()

10:     On Error GoTo errorhandler

30:     objGlobalSettings.DefaultTemplateWatermark = cboTemplatesWatermark.Text
40:     objGlobalSettings.DefaultTemplateSecurity = cboTemplatesSecurity.Text
50:     objGlobalSettings.DefaultTemplateBates = cboTemplatesBates.Text

140:    Exit Sub
' Only the three property assignments can fail here; the error is reported under this routine's
' name and the remaining assignments are skipped.
errorhandler:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.RememberChosenTemplateComboBoxesValues")

    End Sub

    ''' <summary>
    ''' The open-folder box is enabled only while the subfolder box is both enabled and checked.
    ''' Clearing Quick PDF disables both boxes.
    ''' </summary>
    Private Sub chkShowContextMenuQuickPDF_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowContextMenuQuickPDF.CheckedChanged

10:     On Error GoTo errorhandler
20:     chkZipFileToPDFSubfolder.Enabled = chkShowContextMenuQuickPDF.Checked
30:     chkZipFileToPDFOpenFolder.Enabled = chkZipFileToPDFSubfolder.Enabled AndAlso chkZipFileToPDFSubfolder.Checked
40:     Exit Sub
' Reports any failure from setting the Enabled properties. The open-folder box may then be left
' out of step with the subfolder box.
errorhandler:
50:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.chkShowContextMenuQuickPDF_CheckedChanged")
    End Sub

    ''' <summary>
    ''' Runs whenever the subfolder box is toggled, including by the user. It keeps the open-folder
    ''' box enabled only while the subfolder box is checked. It has no error handler, and it looks
    ''' only at the checked state; the Quick PDF handler also takes the subfolder box's Enabled
    ''' state into account.
    ''' </summary>
    Private Sub chkZipFileToPDFSubfolder_CheckedChanged(sender As Object, e As EventArgs) Handles chkZipFileToPDFSubfolder.CheckedChanged
        ' Setting Enabled does not change the open-folder box's checked state, so its saved value
        ' is still copied by cmdSave_Click even while it is disabled.
        chkZipFileToPDFOpenFolder.Enabled = chkZipFileToPDFSubfolder.Checked
    End Sub

    ''' <summary>
    ''' Enables or disables the whole convert-and-email panel at once. Its child controls follow the
    ''' panel's Enabled state, and their values are still read by cmdSave_Click when the panel is
    ''' disabled.
    ''' </summary>
    Private Sub chkShowContextMenuEmailPDF_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowContextMenuEmailPDF.CheckedChanged
        panelConvertToPDFAndEmail.Enabled = chkShowContextMenuEmailPDF.Checked
    End Sub
End Class
