' Saves the settings window: it checks the digital-signature inputs, copies the state of the
' form's controls into the shared objGlobalSettings object, writes that object with WriteSettings,
' and then notifies the rest of the program. The checks run first. If a non-empty signature path
' points to a missing file, or a path is given without a password, the method returns early and
' leaves objGlobalSettings unchanged. Checkboxes are copied as their Checked values, most combo
' boxes as SelectedItem, and each radio-button group becomes a small integer code. The last steps
' run in a fixed order: write the settings, send UPDATE_SETTINGS through subSendMessage, then
' close the form.
Imports PeldeNor.EmailToPDFHelper

Partial Public Class fSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When a check fails, item 11 of lvMains is selected and the matching label turns red before
    ''' the message box appears. From the AppliedLanguage assignment until WriteSettings, On Error
    ''' Resume Next is in force, so any assignment that fails there is skipped and the rest still
    ''' run. Several radio groups share intOption without resetting it, so a group with no checked
    ''' option stores the value left by the group before it. Empty merge-tag boxes are given default
    ''' names in the textbox itself before they are stored. For example, checking BottomCenter
    ''' stores intPageNumberLocation 4.
    ''' </summary>
    Private Sub cmdSave_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
        ) Handles cmdSave.Click

10:     On Error GoTo L2

20:     If Trim(tbSignaturePath.Text) <> System.String.Empty And _
        Not My.Computer.FileSystem.FileExists(Trim(tbSignaturePath.Text)) Then
30:         lvMains.Items(11).Selected = True
40:         lblChoosePFX.ForeColor = System.Drawing.Color.Red
50:         MsgBox("The specified digital signature file does not exists." & vbCrLf & vbCrLf & "Please choose a valid .pfx or .p12 file to continue or leave the path empty", MsgBoxStyle.Information)
60:         Return
70:     End If

80:     If Trim(tbSignaturePassword.Text) = System.String.Empty And _
        Trim(tbSignaturePath.Text) <> System.String.Empty Then
90:         lvMains.Items(11).Selected = True
100:        lblSignaturePassword.ForeColor = System.Drawing.Color.Red
110:        MsgBox("You need to specify your private key password for the chosen certificate file to continue", MsgBoxStyle.Information)
120:        Return
130:    End If

140:    objGlobalSettings.dicBofList.FromListView(lbBOF)
150:    objGlobalSettings.dicEofList.FromListView(lbEOF)

160:    objGlobalSettings.intPaperSize = mSettings.GetWordPaperSizeFromSelectedIndex(cboPaperSize.SelectedIndex)
170:    If optOrientationPortrait.Checked Then
180:        objGlobalSettings.intPaperOrientation = 0
190:    Else
200:        objGlobalSettings.intPaperOrientation = 1
210:    End If

220:    objGlobalSettings.intSaveAttachments = chkOutputAttachments.Checked
230:    objGlobalSettings.intExcludeInlineImages = chkExcludeInlineImages.Checked
240:    objGlobalSettings.intOutputToSubFolder = chkOutputSubFolder.Checked
250:    objGlobalSettings.intOutputEmailPDFToSubFolder = chkOutputSubFolderEmailToo.Checked
260:    objGlobalSettings.intExcludeHiddenAttachments = chkExcludeHiddenAttachments.Checked
270:    objGlobalSettings.intOverwriteAttachments = chkOverwriteFiles.Checked
280:    objGlobalSettings.intExcludeAttachmentsOutputForAuto = chkExcludeAutoDocuments.Checked
290:    objGlobalSettings.intUseImageOriginalSize = chkUseOriginalImageSize.Checked
300:    objGlobalSettings.intOpenOutputFolder = chkOpenOutputFolder.Checked
310:    objGlobalSettings.intOpenOutputFile = chkOpenOutputFile.Checked
320:    objGlobalSettings.intDeleteAutoProcessedItems = chkDeleteAutoProcessedItems.Checked
330:    objGlobalSettings.intAddBookmark = chkAddBookmark.Checked
340:    objGlobalSettings.intExportAttachmentsToPDF = chkExportAttachmentsToPDF.Checked
350:    objGlobalSettings.intEmailAtEnd = chkEmailAtEnd.Checked

360:    If optSaveAsSeparatePDFs.Checked Then
370:        objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.SeparatePDF
380:    ElseIf optSaveAsPdfOriginalAttachments.Checked Then
390:        objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.OriginalPDFAttachments
400:    ElseIf optCombineAttachmentsIntoOnePDF.Checked Then
410:        objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.OnePDF
420:    ElseIf optCombineEmailAttachmentsIntoOnePDF.Checked Then
430:        objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.EmailPDF
440:    ElseIf optSaveAsPDFPortfolio.Checked Then
450:        objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.Portfolio
460:    End If

470:    If OptionAppendExisting.Checked Then
480:        objGlobalSettings.intAppendPDFOption = 0
490:    ElseIf OptionAppendNewFile.Checked Then
500:        objGlobalSettings.intAppendPDFOption = 1
510:    End If

520:    If optOverwritePdf.Checked Then
530:        objGlobalSettings.intOverwritePdfOutput = 0
540:    ElseIf optRenameExistingFileAsBak.Checked Then
550:        objGlobalSettings.intOverwritePdfOutput = 1
560:    ElseIf optKeepExistingPdf.Checked Then
570:        objGlobalSettings.intOverwritePdfOutput = 2
580:    End If

590:    objGlobalSettings.DateFormatToUse = cboDateFormat.SelectedItem
600:    objGlobalSettings.intExcludeAttachmentPDFs = chkExcludeAttachmentPDFs.Checked
610:    objGlobalSettings.intIgnoreStylesInHTMLAttachment = chkIgnoreStylesInAttachment.Checked
620:    objGlobalSettings.intContextMenuOnTop = chkContextMenuOnTop.Checked
630:    objGlobalSettings.strDefaultNameMail1 = cboMail1.SelectedItem
640:    objGlobalSettings.strDefaultNameMail2 = cboMail2.SelectedItem
650:    objGlobalSettings.strDefaultNameMail3 = cboMail3.SelectedItem
660:    objGlobalSettings.strDefaultNameMail4 = cboMail4.SelectedItem
670:    objGlobalSettings.strDefaultNameMail5 = cboMail5.SelectedItem

720:    objGlobalSettings.strDefaultNameSeparatorMail = cboSeparatorMail.SelectedItem
730:    objGlobalSettings.strDefaultNameSeparatorMail2 = cboSeparatorMail2.SelectedItem
740:    objGlobalSettings.strDefaultNameSeparatorMail3 = cboSeparatorMail3.SelectedItem
750:    objGlobalSettings.strDefaultNameSeparatorMail4 = cboSeparatorMail4.SelectedItem

760:    objGlobalSettings.strDefaultNameAppointment1 = cboAppointment1.SelectedItem
770:    objGlobalSettings.strDefaultNameAppointment2 = cboAppointment2.SelectedItem
780:    objGlobalSettings.strDefaultNameAppointment3 = cboAppointment3.SelectedItem
790:    objGlobalSettings.strDefaultNameAppointment4 = cboAppointment4.SelectedItem
800:    objGlobalSettings.strDefaultNameAppointment5 = cboAppointment5.SelectedItem

810:    objGlobalSettings.strDefaultNameSeparatorAppointment = cboSeparatorAppointment.SelectedItem
820:    objGlobalSettings.strDefaultNameSeparatorAppointment2 = cboSeparatorAppointment2.SelectedItem
830:    objGlobalSettings.strDefaultNameSeparatorAppointment3 = cboSeparatorAppointment3.SelectedItem
840:    objGlobalSettings.strDefaultNameSeparatorAppointment4 = cboSeparatorAppointment4.SelectedItem

850:    objGlobalSettings.strDefaultNameTask1 = cboTask1.SelectedItem
860:    objGlobalSettings.strDefaultNameTask2 = cboTask2.SelectedItem
870:    objGlobalSettings.strDefaultNameTask3 = cboTask3.SelectedItem
880:    objGlobalSettings.strDefaultNameTask4 = cboTask4.SelectedItem
890:    objGlobalSettings.strDefaultNameTask5 = cboTask5.SelectedItem

900:    objGlobalSettings.strDefaultNameSeparatorTask = cboSeparatorTask.SelectedItem
910:    objGlobalSettings.strDefaultNameSeparatorTask2 = cboSeparatorTask2.SelectedItem
920:    objGlobalSettings.strDefaultNameSeparatorTask3 = cboSeparatorTask3.SelectedItem
930:    objGlobalSettings.strDefaultNameSeparatorTask4 = cboSeparatorTask4.SelectedItem

940:    objGlobalSettings.HidePopupMessage = chkHidePopupMessage.Checked
950:    objGlobalSettings.intExcludeZIP = chkExcludeZIP.Checked
960:    objGlobalSettings.intExcludeMSG = chkExcludeMSG.Checked
970:    objGlobalSettings.intExcludeEML = chkExcludeEML.Checked
980:    objGlobalSettings.AddEmailBodyToIndividualPDFAttachment = chkAddEmailBodyToIndividualPDFAttachment.Checked
990:    objGlobalSettings.intAddPageNumberToAppendedPDF = chkPageNumberToAppendedPDF.Checked

1000:   objGlobalSettings.intWatermarkPdfFileSystem = chkWatermarkPdfFileSystem.Checked
1010:   objGlobalSettings.intWatermarkPdfForwarded = chkWatermarkPdfForwarded.Checked
1020:   objGlobalSettings.intWatermarkPdfEmbeded = chkWatermarkPdfEmbedded.Checked
1030:   objGlobalSettings.intWatermarkPdfAppended = chkWatermarkPdfAppended.Checked
1040:   objGlobalSettings.intWatermarkPdfConverted = chkWatermarkPdfConverted.Checked

1050:   objGlobalSettings.intSecurityPdfFileSystem = chkSecurityPdfFileSystem.Checked
1060:   objGlobalSettings.intSecurityPdfForwarded = chkSecurityPdfForwarded.Checked
1070:   objGlobalSettings.intSecurityPdfAppended = chkSecurityPdfAppended.Checked
1080:   objGlobalSettings.intSecurityPdfConverted = chkSecurityPdfConverted.Checked
1090:   objGlobalSettings.intSecurityPdfEmbeded = chkSecurityPdfEmbedded.Checked

1100:   objGlobalSettings.intBatesPdfFileSystem = chkBatesPdfFileSystem.Checked
1110:   objGlobalSettings.intBatesPdfForwarded = chkBatesPdfForwarded.Checked
1120:   objGlobalSettings.intBatesPdfAppended = chkBatesPdfAppended.Checked
1130:   objGlobalSettings.intBatesPdfConverted = chkBatesPdfConverted.Checked
1140:   objGlobalSettings.intBatesPdfEmbeded = chkBatesPdfEmbedded.Checked

1150:   objGlobalSettings.intEmbedExemptedAttachmentsToPdf = chkEmbedExemptedAttachmentsToPdf.Checked

1160:   objGlobalSettings.int2PagesPDF = chk2PagesPDF.Checked
1170:   objGlobalSettings.intPagesEmail = CInt(cmbPages.SelectedItem)
1180:   objGlobalSettings.intIncludeMarkup = chkIncludeMarkup.Checked
1190:   objGlobalSettings.intCheckNewVersion = chkCheckNewVersion.Checked
1200:   objGlobalSettings.Extensions.FromListBox(lbExtensions)
1210:   objGlobalSettings.Extensions2.FromListBox(lbExtensions2)

1220:   On Error Resume Next

1230:   objGlobalSettings.AppliedLanguage = cboLangs.SelectedItem
1240:   Err.Clear()

1250:   objGlobalSettings.DefaultTemplateWatermark1 = cboTemplatesWatermark1.Text
1260:   objGlobalSettings.DefaultTemplateSecurity1 = cboTemplatesSecurity1.Text
1270:   objGlobalSettings.DefaultTemplateBates1 = cboTemplatesBates1.Text

1280:   objGlobalSettings.intAddPageNumber = chkAddPageNumber.Checked
1290:   Dim intOption As System.Int32 = 0
1300:   If optTopLeft.Checked Then
1310:       intOption = 0
1320:   ElseIf optTopCenter.Checked Then
1330:       intOption = 1
1340:   ElseIf optTopRight.Checked Then
1350:       intOption = 2
1360:   ElseIf optBottomLeft.Checked Then
1370:       intOption = 3
1380:   ElseIf optBottomCenter.Checked Then
1390:       intOption = 4
1400:   ElseIf optBottomRight.Checked Then
1410:       intOption = 5
1420:   End If
1430:   objGlobalSettings.intPageNumberLocation = intOption
1440:   objGlobalSettings.intAddFooterCaption = chkAddFooterCaption.Checked
1450:   objGlobalSettings.strFooterCaption = tbFooterCaption.Text

1460:   objGlobalSettings.strTo = tbForwardTo.Text
1470:   objGlobalSettings.strCC = tbForwardCC.Text
1480:   objGlobalSettings.strFrom = tbForwardFrom.Text

1490:   objGlobalSettings.intTagForwardedEmailAsComplete = chkFlagOriginalEmailAsCompleted.Checked
1500:   objGlobalSettings.strForwardCompleteTag = tbFowardedSuffix.Text

1510:   If optConvertNewAttachmentToPdfAuto.Checked Then
1520:       intOption = 0
1530:   ElseIf optConvertNewAttachmentToPdfPrompt.Checked Then
1540:       intOption = 1
1550:   ElseIf optConvertNewAttachmentToPdfNothing.Checked Then
1560:       intOption = 2
1570:   End If
1580:   objGlobalSettings.intConvertNewAttachmentToPdf = intOption

1590:   objGlobalSettings.intConvertMsgToPdf = chkConvertMsgToPdf.Checked
1600:   objGlobalSettings.intPDFACompliant = chkPDFACompliant.Checked
1610:   objGlobalSettings.intDiscardMessageHeaders = chkDiscardMessageHeaders.Checked
1620:   objGlobalSettings.intDiscardEmailAddresses = chkDiscardEmailAddresses.Checked
1630:   objGlobalSettings.intEmbedUnsupportedAttachmentsInOriginalFormat = chkEmbedAttachmentsInOriginalFormat.Checked

1640:   If optEncryptedPdfPromptPassword.Checked Then
1650:       objGlobalSettings.intEncryptedPdfPolicy = 0
1660:   ElseIf optEncryptedPdfEmbedAsAttachments.Checked Then
1670:       objGlobalSettings.intEncryptedPdfPolicy = 1
1680:   Else
1690:       objGlobalSettings.intEncryptedPdfPolicy = 2
1700:   End If

1710:   objGlobalSettings.intEmbedPdfsBOF = chkEmbedPdfsBOF.Checked
1720:   objGlobalSettings.intEmbedPdfsEOF = chkEmbedPdfsEOF.Checked

1730:   objGlobalSettings.intUseMemoFirstPageEmailInPdf = chkUseMemoFirstPageEmail.Checked

1740:   If optMsgSaveAsPdfPortfolio.Checked Then
1750:       intOption = 0
1760:   ElseIf optMsgOwnPDFs.Checked Then
1770:       intOption = 1
1780:   ElseIf optMsgOnePDF.Checked Then
1790:       intOption = 2
1800:   ElseIf optMsgIgnoreAttachments.Checked Then
1810:       intOption = 3
1820:   Else
1830:       intOption = 4
1840:   End If
1850:   objGlobalSettings.intMsgSaveAsPdfChoice = intOption

1860:   objGlobalSettings.intConvertZipToPdf = chkConvertZipToPdf.Checked
1870:   If optZipOwnPDFs.Checked Then
1880:       intOption = 0
1890:   ElseIf optZipOnePDF.Checked Then
1900:       intOption = 1
1910:   ElseIf optZipPrompt.Checked Then
1920:       intOption = 2
1930:   End If
1940:   objGlobalSettings.intZipSaveAsPdfChoice = intOption

1950:   If optFlagNone.Checked Then
1960:       objGlobalSettings.intStickyMailFlag = 0
1970:   ElseIf optFlagCompleted.Checked Then
1980:       objGlobalSettings.intStickyMailFlag = 1
1990:   ElseIf optFlagMarked.Checked Then
2000:       objGlobalSettings.intStickyMailFlag = 2
2010:   End If

2020:   If optAdditionalActionNone.Checked Then
2030:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 0
2040:   ElseIf optAdditionalActionRemove.Checked Then
2050:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 1
2060:   Else
2070:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 2
2080:   End If

2090:   objGlobalSettings.strTagToEmbeddedPDF1 = tbTagIndividual.Text

2100:   If optPrefixIndividual.Checked Then
2110:       objGlobalSettings.intTagToEmbedPDFMode1 = 0
2120:   Else
2130:       objGlobalSettings.intTagToEmbedPDFMode1 = 1
2140:   End If

2150:   If Trim(tbTagMergeAttachments.Text) = System.String.Empty Then
2160:       tbTagMergeAttachments.Text = "All_Attachments"
2170:   End If
2180:   If Trim(tbTagMergedEmailAttachments.Text) = System.String.Empty Then
2190:       tbTagMergedEmailAttachments.Text = "All_Attachments_and_Email"
2200:   End If

2210:   objGlobalSettings.strTagToEmbeddedPDF2 = tbTagMergeAttachments.Text
2220:   objGlobalSettings.strTagToEmbeddedPDF3 = tbTagMergedEmailAttachments.Text

2230:   objGlobalSettings.intExcludeZIPEmbed = chkExcludeZipEmbed.Checked
2240:   objGlobalSettings.intExcludeMSGEmbed = chkExcludeMsgEmbed.Checked
2250:   objGlobalSettings.intExcludeEMLEmbed = chkExcludeEmlEmbed.Checked

2260:   objGlobalSettings.strSignaturePath = tbSignaturePath.Text
2270:   objGlobalSettings.strSignaturePassword = tbSignaturePassword.Text

2280:   objGlobalSettings.intSignaturePdfFileSystem = chkSignaturePdfFileSystem.Checked
2290:   objGlobalSettings.intSignaturePdfForwarded = chkSignaturePdfForwarded.Checked
2300:   objGlobalSettings.intSignaturePdfAppended = chkSignaturePdfAppended.Checked
2310:   objGlobalSettings.intSignaturePdfConverted = chkSignaturePdfConverted.Checked
2320:   objGlobalSettings.intSignaturePdfEmbedded = chkSignaturePdfEmbedded.Checked

2330:   objGlobalSettings.intApplyPdfCompression = chkApplyPdfCompression.Checked
2340:   objGlobalSettings.intPdfCompressionLevel = cboPdfCompressionLevel.SelectedIndex
2350:   objGlobalSettings.intEnableStructureCompression = chkEnableStructureCompression.Checked
2360:   objGlobalSettings.intRemoveDuplicateFonts = chkRemoveDuplicateFonts.Checked
2370:   objGlobalSettings.intRemoveUnusedFontGlyphs = chkRemoveUnusedFontGlyphs.Checked
2380:   objGlobalSettings.intEnableImagesCompression = chkEnableImagesCompression.Checked
2390:   objGlobalSettings.intImageCompressionValue = tbImageCompression.Value

2400:   If optAdditionalActionNone.Checked Then
2410:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 0
2420:   ElseIf optAdditionalActionRemove.Checked Then
2430:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 1
2440:   Else
2450:       objGlobalSettings.intAdditionalActionPostEmbedPdf = 2
2460:   End If

2470:   objGlobalSettings.intApplyAdvancedEncryptionSettings = chkAdvancedEncryptionSettings.Checked

2480:   If opt40bits.Checked Then
2490:       objGlobalSettings.intEncryptionKeyLength = 1
2500:   ElseIf opt128bits.Checked Then
2510:       objGlobalSettings.intEncryptionKeyLength = 2
2520:   ElseIf opt256bits.Checked Then
2530:       objGlobalSettings.intEncryptionKeyLength = 3
2540:   End If

2550:   If optRC4.Checked Then
2560:       objGlobalSettings.intEncryptionAlgorithm = 1
2570:   ElseIf optAES.Checked Then
2580:       objGlobalSettings.intEncryptionAlgorithm = 2
2590:   End If

2595:   On Error GoTo L2
2600:   objGlobalSettings.WriteSettings()
2610:   subSendMessage("UPDATE_SETTINGS")
2620:   Me.Close()

2630:   Exit Sub
' Errors raised before the switch to On Error Resume Next, or by WriteSettings, reach this point. By then, any
' options already assigned stay changed in objGlobalSettings but are not written. No message is
' sent, and the window stays open so the user can correct the input and save again. Erl is passed
' along with the error number and description so the report shows the last labelled statement
' reached. The procedure name is passed as a fixed string, so it has to be updated if this handler
' is renamed or moved.
L2:

2640:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdSave_Click")

    End Sub

End Class
