' Loads the stored settings from the shared objGlobalSettings object into the settings form's
' controls when the form opens. It first fills the fixed combo lists and calls the field and
' separator loaders, and only then selects items and sets check and option states. Selecting a
' value before its list is filled would find no match. Most integer flags become checkboxes by
' treating 0 as off and any other value as on. At the end it calls the CheckedChanged handlers
' directly with Nothing arguments. This brings the enabled state of dependent controls in line
' with the restored values, since setting Checked here does not account for all of it.
Imports PeldeNor.EmailToPDFHelper

Partial Public Class fSettings
    Inherits System.Windows.Forms.Form

    Private Sub fSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
10:     On Error GoTo ErrHandler

20:     setupCaptions()

30:     With cboPdfCompressionLevel
40:         .Items.Add("No Compression")
50:         .Items.Add("Normal Compression")
60:         .Items.Add("Best Compression")
70:     End With

80:     With cboLangs
90:         .Items.Add("English")
100:        .Items.Add("Chinese")
110:        .Items.Add("Danish")
120:        .Items.Add("Dutch")
130:        .Items.Add("Finnish")
140:        .Items.Add("French")
150:        .Items.Add("German")
160:        .Items.Add("Greek")
170:        .Items.Add("Italian")
180:        .Items.Add("Japanese")
190:        .Items.Add("Korean")
200:        .Items.Add("Malay")
210:        .Items.Add("Portuguese")
220:        .Items.Add("Spanish")
230:        .Items.Add("Swedish")
240:        .Items.Add("Turkish")
250:    End With

        'Load Application Language
260:    On Error Resume Next
270:    cboLangs.SelectedItem = objGlobalSettings.AppliedLanguage
280:    Err.Clear()

290:    With cboPaperSize
300:        .Items.Add("Letter")
310:        .Items.Add("Ledger")

320:        .Items.Add("Legal")

330:        .Items.Add("A3")
340:        .Items.Add("A4")
350:        .Items.Add("A5")

360:        .Items.Add("B4")
370:        .Items.Add("B5")

380:        .Items.Add("Note")
390:        .Items.Add("11x17")
400:        .Items.Add("")
410:    End With

420:    With cboDateFormat
430:        .Items.Add("")
440:        .Items.Add("yyyyMMdd.HHmmss")
450:        .Items.Add("yyyyMMdd_HHmmss")
460:        .Items.Add("yyyyMMdd-HHmmss")
470:        .Items.Add("yyyy.MM.dd.HH.mm.ss")
480:        .Items.Add("yyyy_MM_dd_HH_mm_ss")
490:        .Items.Add("yyyy-MM-dd-HH-mm-ss")
500:        .Items.Add("MM.dd.yyyy.HH.mm.ss")
510:        .Items.Add("MM_dd_yyyy_HH_mm_ss")
520:        .Items.Add("MM-dd-yyyy-HH-mm-ss")
530:        .Items.Add("dd.MM.yyyy.HH.mm.ss")
540:        .Items.Add("dd_MM_yyyy_HH_mm_ss")
550:        .Items.Add("dd-MM-yyyy-HH-mm-ss")
560:        .Items.Add("yyyyMMdd")
570:        .Items.Add("yyyy.MM.dd")
580:        .Items.Add("yyyy_MM_dd")
590:        .Items.Add("yyyy-MM-dd")
600:        .Items.Add("MM.dd.yyyy")
610:        .Items.Add("MM_dd_yyyy")
620:        .Items.Add("MM-dd-yyyy")
630:        .Items.Add("dd.MM.yyyy")
640:        .Items.Add("dd_MM_yyyy")
650:        .Items.Add("dd-MM-yyyy")
660:        .Items.Add("yyyyMMddHHmm")
670:    End With

680:    On Error Resume Next
690:    cboDateFormat.SelectedItem = objGlobalSettings.DateFormatToUse
700:    Err.Clear()
710:    On Error GoTo ErrHandler

740:    LoadComboMailFields(cboMail1)
750:    LoadComboMailFields(cboMail2)
760:    LoadComboMailFields(cboMail3)
770:    LoadComboMailFields(cboMail4)
780:    LoadComboMailFields(cboMail5)

790:    LoadComboAppointmentFields(cboAppointment1)
800:    LoadComboAppointmentFields(cboAppointment2)
810:    LoadComboAppointmentFields(cboAppointment3)
820:    LoadComboAppointmentFields(cboAppointment4)
830:    LoadComboAppointmentFields(cboAppointment5)

840:    LoadComboTaskFields(cboTask1)
850:    LoadComboTaskFields(cboTask2)
860:    LoadComboTaskFields(cboTask3)
870:    LoadComboTaskFields(cboTask4)
880:    LoadComboTaskFields(cboTask5)

910:    LoadComboSeparator(cboSeparatorMail)
920:    LoadComboSeparator(cboSeparatorMail2)
930:    LoadComboSeparator(cboSeparatorMail3)
940:    LoadComboSeparator(cboSeparatorMail4)
950:    LoadComboSeparator(cboSeparatorAppointment)
960:    LoadComboSeparator(cboSeparatorAppointment2)
970:    LoadComboSeparator(cboSeparatorAppointment3)
980:    LoadComboSeparator(cboSeparatorAppointment4)
990:    LoadComboSeparator(cboSeparatorTask)
1000:   LoadComboSeparator(cboSeparatorTask2)
1010:   LoadComboSeparator(cboSeparatorTask3)
1020:   LoadComboSeparator(cboSeparatorTask4)

1030:   objGlobalSettings.dicBofList.ToListView(lbBOF)
1040:   objGlobalSettings.dicEofList.ToListView(lbEOF)

1050:   For n As Integer = 1 To 20
1060:       With cmbPages
1070:           .Items.Add(n)
1080:       End With
1090:   Next

1100:   If objGlobalSettings.intPaperOrientation = 0 Then
1110:       optOrientationPortrait.Checked = True
1120:   Else
1130:       optOrientationLandscape.Checked = True
1140:   End If

1150:   cboPaperSize.SelectedIndex = GetSelectedIndexFromPaperSize(objGlobalSettings.intPaperSize)

1160:   chkOutputSubFolder.Checked = Not (objGlobalSettings.intOutputToSubFolder = 0)
1170:   chkOutputSubFolderEmailToo.Checked = Not (objGlobalSettings.intOutputEmailPDFToSubFolder = 0)
1180:   chkOutputAttachments.Checked = Not (objGlobalSettings.intSaveAttachments = 0)
1190:   chkExcludeInlineImages.Checked = Not (objGlobalSettings.intExcludeInlineImages = 0)
1200:   chkExcludeHiddenAttachments.Checked = Not (objGlobalSettings.intExcludeHiddenAttachments = 0)
1210:   chkHidePopupMessage.Checked = Not (objGlobalSettings.HidePopupMessage = 0)
1220:   chkUseOriginalImageSize.Checked = objGlobalSettings.intUseImageOriginalSize
1230:   chkOverwriteFiles.Checked = Not (objGlobalSettings.intOverwriteAttachments = 0)
1240:   chkExcludeAutoDocuments.Checked = Not (objGlobalSettings.intExcludeAttachmentsOutputForAuto = 0)

1250:   If objGlobalSettings.intEncryptedPdfPolicy = 0 Then
1260:       optEncryptedPdfPromptPassword.Checked = True
1270:   ElseIf objGlobalSettings.intEncryptedPdfPolicy = 1 Then
1280:       optEncryptedPdfEmbedAsAttachments.Checked = True
1290:   Else
1300:       optEncryptedPdfIgnore.Checked = True
1310:   End If

1320:   chkEmbedPdfsBOF.Checked = Not (objGlobalSettings.intEmbedPdfsBOF = 0)
1330:   chkEmbedPdfsEOF.Checked = Not (objGlobalSettings.intEmbedPdfsEOF = 0)

1340:   chkOpenOutputFolder.Checked = Not (objGlobalSettings.intOpenOutputFolder = 0)
1350:   chkOpenOutputFile.Checked = Not (objGlobalSettings.intOpenOutputFile = 0)
1360:   chkDeleteAutoProcessedItems.Checked = Not (objGlobalSettings.intDeleteAutoProcessedItems = 0)
1370:   chkAddBookmark.Checked = Not (objGlobalSettings.intAddBookmark = 0)
1380:   chkPageNumberToAppendedPDF.Checked = Not (objGlobalSettings.intAddPageNumberToAppendedPDF = 0)
1390:   chkAddEmailBodyToIndividualPDFAttachment.Checked = Not (objGlobalSettings.AddEmailBodyToIndividualPDFAttachment = 0)

1400:   If objGlobalSettings.intOverwritePdfOutput = 0 Then
1410:       optOverwritePdf.Checked = True
1420:   ElseIf objGlobalSettings.intOverwritePdfOutput = 1 Then
1430:       optRenameExistingFileAsBak.Checked = True
1440:   Else
1450:       optKeepExistingPdf.Checked = True
1460:   End If

1470:   If objGlobalSettings.intAppendPDFOption = 0 Then
1480:       OptionAppendExisting.Checked = True
1490:   Else
1500:       OptionAppendNewFile.Checked = True
1510:   End If

1520:   If objGlobalSettings.intStickyMailFlag = 0 Then
1530:       optFlagNone.Checked = True
1540:   ElseIf objGlobalSettings.intStickyMailFlag = 1 Then
1550:       optFlagCompleted.Checked = True
1560:   Else
1570:       optFlagMarked.Checked = True
1580:   End If

1590:   If objGlobalSettings.intAdditionalActionPostEmbedPdf = 0 Then
1600:       optAdditionalActionNone.Checked = True
1610:   ElseIf objGlobalSettings.intAdditionalActionPostEmbedPdf = 1 Then
1620:       optAdditionalActionRemove.Checked = True
1630:   Else
1640:       optAdditionalActionPrompt.Checked = True
1650:   End If

1660:   chkEmailAtEnd.Checked = Not (objGlobalSettings.intEmailAtEnd = 0)

1670:   If objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.SeparatePDF Then
1680:       optSaveAsSeparatePDFs.Checked = True
1690:   ElseIf objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.OriginalPDFAttachments Then
1700:       optSaveAsPdfOriginalAttachments.Checked = True
1710:   ElseIf objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.OnePDF Then
1720:       optCombineAttachmentsIntoOnePDF.Checked = True
1730:   ElseIf objGlobalSettings.intAttachmentsPDF = mGlobal.enPDFExportMode.EmailPDF Then
1740:       optCombineEmailAttachmentsIntoOnePDF.Checked = True
1750:   Else
1760:       optSaveAsPDFPortfolio.Checked = True
1770:   End If

1780:   chkExportAttachmentsToPDF.Checked = Not (objGlobalSettings.intExportAttachmentsToPDF = 0)
1790:   chkExcludeAttachmentPDFs.Checked = Not (objGlobalSettings.intExcludeAttachmentPDFs = 0)
1800:   chkIgnoreStylesInAttachment.Checked = Not (objGlobalSettings.intIgnoreStylesInHTMLAttachment = 0)
1810:   chkContextMenuOnTop.Checked = Not (objGlobalSettings.intContextMenuOnTop = 0)
1860:   cboMail1.SelectedItem = objGlobalSettings.strDefaultNameMail1
1870:   cboMail2.SelectedItem = objGlobalSettings.strDefaultNameMail2
1880:   cboMail3.SelectedItem = objGlobalSettings.strDefaultNameMail3
1890:   cboMail4.SelectedItem = objGlobalSettings.strDefaultNameMail4
1900:   cboMail5.SelectedItem = objGlobalSettings.strDefaultNameMail5
1910:   cboSeparatorMail.SelectedItem = objGlobalSettings.strDefaultNameSeparatorMail
1920:   cboSeparatorMail2.SelectedItem = objGlobalSettings.strDefaultNameSeparatorMail2
1930:   cboSeparatorMail3.SelectedItem = objGlobalSettings.strDefaultNameSeparatorMail3
1940:   cboSeparatorMail4.SelectedItem = objGlobalSettings.strDefaultNameSeparatorMail4
1950:   cboAppointment1.SelectedItem = objGlobalSettings.strDefaultNameAppointment1
1960:   cboAppointment2.SelectedItem = objGlobalSettings.strDefaultNameAppointment2
1970:   cboAppointment3.SelectedItem = objGlobalSettings.strDefaultNameAppointment3
1980:   cboAppointment4.SelectedItem = objGlobalSettings.strDefaultNameAppointment4
1990:   cboAppointment5.SelectedItem = objGlobalSettings.strDefaultNameAppointment5
2000:   cboSeparatorAppointment.SelectedItem = objGlobalSettings.strDefaultNameSeparatorAppointment
2010:   cboSeparatorAppointment2.SelectedItem = objGlobalSettings.strDefaultNameSeparatorAppointment2
2020:   cboSeparatorAppointment3.SelectedItem = objGlobalSettings.strDefaultNameSeparatorAppointment3
2030:   cboSeparatorAppointment4.SelectedItem = objGlobalSettings.strDefaultNameSeparatorAppointment4
2040:   cboTask1.SelectedItem = objGlobalSettings.strDefaultNameTask1
2050:   cboTask2.SelectedItem = objGlobalSettings.strDefaultNameTask2
2060:   cboTask3.SelectedItem = objGlobalSettings.strDefaultNameTask3
2070:   cboTask4.SelectedItem = objGlobalSettings.strDefaultNameTask4
2080:   cboTask5.SelectedItem = objGlobalSettings.strDefaultNameTask5
2090:   cboSeparatorTask.SelectedItem = objGlobalSettings.strDefaultNameSeparatorTask
2100:   cboSeparatorTask2.SelectedItem = objGlobalSettings.strDefaultNameSeparatorTask2
2110:   cboSeparatorTask3.SelectedItem = objGlobalSettings.strDefaultNameSeparatorTask3
2120:   cboSeparatorTask4.SelectedItem = objGlobalSettings.strDefaultNameSeparatorTask4
2130:   chkCheckNewVersion.Checked = Not (objGlobalSettings.intCheckNewVersion = 0)

2140:   chkWatermarkPdfFileSystem.Checked = Not (objGlobalSettings.intWatermarkPdfFileSystem = 0)
2150:   chkWatermarkPdfForwarded.Checked = Not (objGlobalSettings.intWatermarkPdfForwarded = 0)
2160:   chkWatermarkPdfAppended.Checked = Not (objGlobalSettings.intWatermarkPdfAppended = 0)
2170:   chkWatermarkPdfConverted.Checked = Not (objGlobalSettings.intWatermarkPdfConverted = 0)
2180:   chkWatermarkPdfEmbedded.Checked = Not (objGlobalSettings.intWatermarkPdfEmbeded = 0)

2190:   chkSecurityPdfEmbedded.Checked = Not (objGlobalSettings.intSecurityPdfEmbeded = 0)
2200:   chkSecurityPdfFileSystem.Checked = Not (objGlobalSettings.intSecurityPdfFileSystem = 0)
2210:   chkSecurityPdfForwarded.Checked = Not (objGlobalSettings.intSecurityPdfForwarded = 0)
2220:   chkSecurityPdfAppended.Checked = Not (objGlobalSettings.intSecurityPdfAppended = 0)
2230:   chkSecurityPdfConverted.Checked = Not (objGlobalSettings.intSecurityPdfConverted = 0)

2240:   chkBatesPdfEmbedded.Checked = Not (objGlobalSettings.intBatesPdfEmbeded = 0)
2250:   chkBatesPdfFileSystem.Checked = Not (objGlobalSettings.intBatesPdfFileSystem = 0)
2260:   chkBatesPdfForwarded.Checked = Not (objGlobalSettings.intBatesPdfForwarded = 0)
2270:   chkBatesPdfAppended.Checked = Not (objGlobalSettings.intBatesPdfAppended = 0)
2280:   chkBatesPdfConverted.Checked = Not (objGlobalSettings.intBatesPdfConverted = 0)


2290:   chkEmbedExemptedAttachmentsToPdf.Checked = Not (objGlobalSettings.intEmbedExemptedAttachmentsToPdf = 0)
2300:   chk2PagesPDF.Checked = Not (objGlobalSettings.int2PagesPDF = 0)
2310:   cmbPages.SelectedItem = objGlobalSettings.intPagesEmail
2320:   chkIncludeMarkup.Checked = Not (objGlobalSettings.intIncludeMarkup = 0)

2330:   cmbPages.Enabled = chk2PagesPDF.Checked

2340:   chkExcludeZIP.Checked = Not (objGlobalSettings.intExcludeZIP = 0)
2350:   chkExcludeMSG.Checked = Not (objGlobalSettings.intExcludeMSG = 0)
2360:   chkExcludeEML.Checked = Not (objGlobalSettings.intExcludeEML = 0)

2370:   objGlobalSettings.Extensions.ToListBox(lbExtensions)
2380:   objGlobalSettings.Extensions2.ToListBox(lbExtensions2)

2390:   chkAddPageNumber.Checked = Not (objGlobalSettings.intAddPageNumber = 0)
2400:   Select Case objGlobalSettings.intPageNumberLocation
            ' The page number location is an index from 0 to 5, where 0 to 2 are top left, centre
            ' and right, and 3 to 5 are bottom left, centre and right. For example, a stored 4
            ' checks optBottomCenter. A value outside 0 to 5 matches no Case, so no option is set
            ' here and the group keeps whatever the designer checked. The footer caption text and
            ' enabled state are restored next. The page-number group and the appended-PDF
            ' page-number checkbox are enabled only after Err.Clear and the attachment handlers
            ' run, and both follow chkAddPageNumber. LoadTemplatesToComboBox(False) runs before
            ' the new-attachment conversion choice below.
            Case 0
2410:           optTopLeft.Checked = True
2420:       Case 1
2430:           optTopCenter.Checked = True
2440:       Case 2
2450:           optTopRight.Checked = True
2460:       Case 3
2470:           optBottomLeft.Checked = True
2480:       Case 4
2490:           optBottomCenter.Checked = True
2500:       Case 5
2510:           optBottomRight.Checked = True
2520:   End Select

2530:   chkAddFooterCaption.Checked = Not (objGlobalSettings.intAddFooterCaption = 0)
2540:   tbFooterCaption.Text = objGlobalSettings.strFooterCaption

2550:   Err.Clear()

2560:   chkOutputAttachments_CheckedChanged(Nothing, Nothing)
2570:   chkExportAttachmentsToPDF_CheckedChanged(Nothing, Nothing)

2580:   tbFooterCaption.Enabled = chkAddFooterCaption.Checked
2590:   gbPageNumber.Enabled = chkAddPageNumber.Checked
2600:   chkPageNumberToAppendedPDF.Enabled = chkAddPageNumber.Checked

2610:   LoadTemplatesToComboBox(False)

2620:   Select Case objGlobalSettings.intConvertNewAttachmentToPdf
            ' The conversion choice for newly added attachments maps 0 to automatic, 1 to prompt
            ' and 2 to do nothing. For example, a stored 1 checks
            ' optConvertNewAttachmentToPdfPrompt. Any other value leaves all three options as the
            ' designer set them. The three choices are restored from one integer setting, and
            ' unlike the two-way flags above there is no Else branch. The MSG, PDF/A,
            ' header-discarding, address-discarding, original-format embedding and memo first-page
            ' flags that follow all use the same rule: zero means unchecked and anything else
            ' means checked. The memo and original-format lines use Not before the comparison
            ' without parentheses. Because comparison binds tighter than Not in Visual Basic, they
            ' evaluate the same way as the bracketed lines.
            Case 0
2630:           optConvertNewAttachmentToPdfAuto.Checked = True
2640:       Case 1
2650:           optConvertNewAttachmentToPdfPrompt.Checked = True
2660:       Case 2
2670:           optConvertNewAttachmentToPdfNothing.Checked = True
2680:   End Select

2690:   chkConvertMsgToPdf.Checked = Not (objGlobalSettings.intConvertMsgToPdf = 0)

2700:   chkPDFACompliant.Checked = Not (objGlobalSettings.intPDFACompliant = 0)
2710:   chkDiscardMessageHeaders.Checked = Not (objGlobalSettings.intDiscardMessageHeaders = 0)
2720:   chkDiscardEmailAddresses.Checked = Not (objGlobalSettings.intDiscardEmailAddresses = 0)

2730:   chkEmbedAttachmentsInOriginalFormat.Checked = Not objGlobalSettings.intEmbedUnsupportedAttachmentsInOriginalFormat = 0

2740:   chkUseMemoFirstPageEmail.Checked = Not objGlobalSettings.intUseMemoFirstPageEmailInPdf = 0

2750:   Select Case objGlobalSettings.intMsgSaveAsPdfChoice
            ' The choice for saving MSG attachments as PDF maps 0 to portfolio, 1 to separate
            ' PDFs, 2 to one PDF, 3 to ignore attachments and 4 to prompt. For example, a stored 2
            ' checks optMsgOnePDF. A value outside 0 to 4 leaves every option unchanged.
            ' chkConvertMsgToPdf_CheckedChanged is called only after both the checkbox and the
            ' chosen option are set, so the handler reacts to the final restored state. Moving
            ' this call above the Select Case would let it act on designer defaults instead. The
            ' same order holds for the other handler calls in this method.
            Case 0
2760:           optMsgSaveAsPdfPortfolio.Checked = True
2770:       Case 1
2780:           optMsgOwnPDFs.Checked = True
2790:       Case 2
2800:           optMsgOnePDF.Checked = True
2810:       Case 3
2820:           optMsgIgnoreAttachments.Checked = True
2830:       Case 4
2840:           optMsgPrompt.Checked = True
2850:   End Select
2860:   chkConvertMsgToPdf_CheckedChanged(Nothing, Nothing)
2870:   chkConvertZipToPdf.Checked = Not (objGlobalSettings.intConvertZipToPdf = 0)

2880:   Select Case objGlobalSettings.intZipSaveAsPdfChoice
            ' The choice for saving ZIP attachments maps 0 to separate PDFs, 1 to one PDF and 2 to
            ' prompt. For example, a stored 0 checks optZipOwnPDFs, and any other value changes
            ' nothing. As with MSG, chkConvertZipToPdf_CheckedChanged runs after both the checkbox
            ' and the option are loaded. Next the embedded-PDF tag mode selects prefix only for 0
            ' and suffix for every other value, so a stored 7 still checks optSuffixIndividual.
            ' Three text boxes then take the embedded-PDF tag strings. The suffix text box for
            ' forwarded mail is enabled only while the flag to mark the original as completed is
            ' checked. The signature path and password are copied as plain text into their text
            ' boxes. The compression trackbar value is also copied into its label as a string, so
            ' both start in agreement before chkApplyPdfCompression_CheckedChanged runs.
            Case 0
2890:           optZipOwnPDFs.Checked = True
2900:       Case 1
2910:           optZipOnePDF.Checked = True
2920:       Case 2
2930:           optZipPrompt.Checked = True
2940:   End Select
2950:   chkConvertZipToPdf_CheckedChanged(Nothing, Nothing)

2960:   tbTagIndividual.Text = objGlobalSettings.strTagToEmbeddedPDF1
2970:   If objGlobalSettings.intTagToEmbedPDFMode1 = 0 Then
2980:       optPrefixIndividual.Checked = True
2990:   Else
3000:       optSuffixIndividual.Checked = True
3010:   End If
3020:   tbTagMergeAttachments.Text = objGlobalSettings.strTagToEmbeddedPDF2
3030:   tbTagMergedEmailAttachments.Text = objGlobalSettings.strTagToEmbeddedPDF3

3040:   chkExcludeZipEmbed.Checked = Not (objGlobalSettings.intExcludeZIPEmbed = 0)
3050:   chkExcludeMsgEmbed.Checked = Not (objGlobalSettings.intExcludeMSGEmbed = 0)
3060:   chkExcludeEmlEmbed.Checked = Not (objGlobalSettings.intExcludeEMLEmbed = 0)

3070:   tbForwardTo.Text = objGlobalSettings.strTo
3080:   tbForwardCC.Text = objGlobalSettings.strCC
3090:   tbForwardFrom.Text = objGlobalSettings.strFrom

3100:   chkFlagOriginalEmailAsCompleted.Checked = Not objGlobalSettings.intTagForwardedEmailAsComplete = 0
3110:   tbFowardedSuffix.Text = objGlobalSettings.strForwardCompleteTag

3120:   tbFowardedSuffix.Enabled = chkFlagOriginalEmailAsCompleted.Checked

3130:   tbSignaturePath.Text = objGlobalSettings.strSignaturePath
3140:   tbSignaturePassword.Text = objGlobalSettings.strSignaturePassword

3150:   chkSignaturePdfFileSystem.Checked = Not (objGlobalSettings.intSignaturePdfFileSystem = 0)
3160:   chkSignaturePdfForwarded.Checked = Not (objGlobalSettings.intSignaturePdfForwarded = 0)
3170:   chkSignaturePdfAppended.Checked = Not (objGlobalSettings.intSignaturePdfAppended = 0)
3180:   chkSignaturePdfConverted.Checked = Not (objGlobalSettings.intSignaturePdfConverted = 0)
3190:   chkSignaturePdfEmbedded.Checked = Not (objGlobalSettings.intSignaturePdfEmbedded = 0)

3200:   chkApplyPdfCompression.Checked = Not (objGlobalSettings.intApplyPdfCompression = 0)

3210:   cboPdfCompressionLevel.SelectedIndex = objGlobalSettings.intPdfCompressionLevel

3220:   chkEnableStructureCompression.Checked = Not (objGlobalSettings.intEnableStructureCompression = 0)
3230:   chkRemoveDuplicateFonts.Checked = Not (objGlobalSettings.intRemoveDuplicateFonts = 0)
3240:   chkRemoveUnusedFontGlyphs.Checked = Not (objGlobalSettings.intRemoveUnusedFontGlyphs = 0)
3250:   chkEnableImagesCompression.Checked = Not (objGlobalSettings.intEnableImagesCompression = 0)
3260:   tbImageCompression.Value = objGlobalSettings.intImageCompressionValue
3270:   lblImageCompression.Text = CStr(objGlobalSettings.intImageCompressionValue)

3280:   chkApplyPdfCompression_CheckedChanged(Nothing, Nothing)

3290:   chkAdvancedEncryptionSettings.Checked = Not (objGlobalSettings.intApplyAdvancedEncryptionSettings = 0)

3300:   If objGlobalSettings.intEncryptionKeyLength = 1 Then
3310:       opt40bits.Checked = True
3320:   ElseIf objGlobalSettings.intEncryptionKeyLength = 2 Then
3330:       opt128bits.Checked = True
3340:   ElseIf objGlobalSettings.intEncryptionKeyLength = 3 Then
3350:       opt256bits.Checked = True
3360:   End If

3370:   If objGlobalSettings.intEncryptionAlgorithm = 1 Then
3380:       optRC4.Checked = True
3390:   ElseIf objGlobalSettings.intEncryptionAlgorithm = 2 Then
3400:       optAES.Checked = True
3410:   End If

3430:   optRC4_CheckedChanged(Nothing, Nothing)
3440:   optAES_CheckedChanged(Nothing, Nothing)

3420:   chkAdvancedEncryptionSettings_CheckedChanged(Nothing, Nothing)

        'grey out autoupdate
3450:   If (IsEnterpriseSetup) Then
3460:       chkCheckNewVersion.Visible = False
3470:   End If

3480:   Exit Sub
' Reached only through On Error GoTo. It passes the error description, the error number, Erl and
' the location text "fSettings.Form_Load" to subGlobalErrorHandler. Erl gives the numeric label in
' front of the failing statement, not its position in the method, so the three algorithm and
' encryption handler calls can report labels out of order. The sub then ends without going back.
' Controls set before the failure keep their loaded values, and every later control keeps its
' designer default. The handler calls near the end, which set enabled states, may not have run at
' all.
ErrHandler:
3490:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.Form_Load")
    End Sub


End Class
