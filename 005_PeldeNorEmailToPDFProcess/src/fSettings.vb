' Fills the settings window's title and the captions of its controls with the LANG_ text values,
' and sends any failure to the shared error handler. The assignments run in a fixed numbered
' order, so that a failure can be traced to a single line.
#Region "Imports"
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.EmailToPDFHelper
#End Region
Partial Public Class fSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets each caption in one pass, using the LANG_ values as they stand when it is called. The
    ''' tab pages are given empty text rather than a LANG_ value. Every statement carries a numeric
    ''' label so that Erl can report which assignment failed. The Exit Sub keeps a successful run
    ''' from falling into the handler.
    ''' </summary>
    Private Sub setupCaptions()
10:     On Error GoTo ErrorHandler
20:     Me.Text = LANG_OUTPUT_SETTINGS
30:     tpQuickExport.Text = ""
40:     tpAttachments.Text = ""
50:     tpCompose.Text = ""
60:     tpNaming.Text = ""
70:     tpEmbedPdf.Text = ""
80:     tpExemptedExtensions.Text = ""
90:     tpWatermark.Text = ""
100:    tpSecurity.Text = ""
110:    tpBates.Text = ""
120:    tpForward.Text = ""
130:    tpPdfOutput.Text = ""
140:    tpOverwrite.Text = ""
150:    tpUI.Text = ""
160:    optSaveAsPDFPortfolio.Text = LANG_SAVE_AS_PDF_PORTFOLIO
170:    optSaveAsPdfOriginalAttachments.Text = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
180:    optSaveAsSeparatePDFs.Text = LANG_OUTPUT_INDIVIDUAL_PDF
190:    optCombineAttachmentsIntoOnePDF.Text = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF
200:    optCombineEmailAttachmentsIntoOnePDF.Text = LANG_CONVERT_MERGED_ALL_PDF_EMBED
210:    chkExportAttachmentsToPDF.Text = LANG_EXPORT_ATTACHMENTS_TO_PDF
220:    chkEmailAtEnd.Text = LANG_PUT_EMAIL_AT_THE_END_PDF
230:    chkOutputSubFolder.Text = LANG_OUTPUT_TO_SUBFOLDER
240:    chkExcludeAttachmentPDFs.Text = LANG_EXCLUDE_ATTACHMENTS_WHEN_FORWARDING
250:    chkIgnoreStylesInAttachment.Text = LANG_IGNORE_STYLES
260:    lblForOutlookMailItem.Text = LANG_MAIL
270:    lblForOutlookAppointmentItem.Text = LANG_APPOINTMENT
280:    lblForOutlookTaskItem.Text = LANG_TASK
290:    lblRibbonRestartRequired.Text = LANG_lblRibbonRestartRequired
350:    gbAppendExistingPDF.Text = LANG_WHEN_APPENDING_TO_EXISTING_PDF
360:    OptionAppendExisting.Text = LANG_OUTPUT_EXISTING_PDF
370:    OptionAppendNewFile.Text = LANG_OUTPUT_NEW_FILE
380:    gbAttachmentsOutput.Text = LANG_ATTACHMENTS_OUTPUT
390:    chkOutputAttachments.Text = LANG_OUTPUT_ATTACHMENTS_TO_SUBFOLDER
400:    chkExcludeInlineImages.Text = LANG_INLINE_IMAGES
410:    chkExcludeHiddenAttachments.Text = LANG_EXCLUDE_HIDDEN_ATTACHMENTS
420:    chkOverwriteFiles.Text = LANG_OVERWRITE_EXISTING_DOC
430:    chkExcludeAutoDocuments.Text = LANG_EXCLUDE_ATTACHMNETS_OUTPUT_AUTO
440:    gbPageSetup.Text = LANG_PAGE_SETUP
450:    lblPaperSize.Text = LANG_PAPER_SIZE
460:    lblOrientation.Text = LANG_ORIENTATION
470:    optOrientationPortrait.Text = LANG_PORTRAIT
480:    optOrientationLandscape.Text = LANG_LANDSCAPE
490:    lblSelectLang.Text = LANG_CHOOSE_A_LANGUAGE
500:    chkContextMenuOnTop.Text = LANG_CONTEXT_MENU_ON_TOP
510:    chkCheckNewVersion.Text = LANG_AUTO_CHECK_NEW_VERSION_FROM_WWW
520:    chkExcludeZIP.Text = LANG_EXCLUDE_ZIP
530:    chkExcludeMSG.Text = LANG_EXCLUDE_MSG
540:    chkExcludeEML.Text = LANG_EXCLUDE_EML
550:    cmdSave.Text = LANG_SAVE
560:    cmdExit.Text = LANG_EXIT
570:    Exit Sub
' A run-time error in any assignment jumps here. It passes the error text, the error number, the
' numeric label of the failing line from Erl and the routine name to subGlobalErrorHandler.
' Because there is no Resume, the captions after the failing line stay unset.
ErrorHandler:
580:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.setupCaptions")
    End Sub

End Class
