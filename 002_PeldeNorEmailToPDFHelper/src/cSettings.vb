''' <summary>
''' Holds the program's user options as public fields and saves them to, and loads them from, the
''' registry. Each option goes through WriteSettingToRegistry and ReadSettingFromRegistry as one
''' named value, with an empty first argument. ReadSettings fills the fields from their keys and
''' passes a default string for keys that are missing. It converts numbers with CInt or CBool,
''' rebuilds the monitored-folder object, decrypts the license text and then applies a paper-size
''' fallback. WriteSettings writes the same keys back, and WriteRegLicense stores only the encrypted
''' license. Both main methods run under On Error Resume Next, so a failing line is skipped and the
''' rest still run; ReadSettings should run before WriteSettings.
''' </summary>
Public Class cSettings
    ''' <summary>
    ''' WriteSettings joins these entries with vbNewLine into the BofList key, and ReadSettings
    ''' passes vbNewLine back to FromString. Both calls use the same separator, so changing one
    ''' without the other changes how the stored text is split into entries.
    ''' </summary>
    Public dicBofList As New cSingleList
    ''' <summary>
    ''' Stored under the EofList key with the same vbNewLine separator on write and read as the Bof
    ''' list above. It is read with "" as the default when the key is missing.
    ''' </summary>
    Public dicEofList As New cSingleList
    ''' <summary>
    ''' The six template names that follow are stored under keys equal to their field names. Each is
    ''' read back with "" as the default when the key is absent.
    ''' </summary>
    Public DefaultTemplateSecurity1 As String
    Public DefaultTemplateWatermark1 As String
    Public DefaultTemplateBates1 As String
    Public DefaultTemplateSecurityAdvanced As String
    Public DefaultTemplateWatermarkAdvanced As String
    Public DefaultTemplateBatesAdvanced As String
    ''' <summary>
    ''' Saved under the keys PaperSizeAdvanced and OrientationAdvanced, not under the field names,
    ''' and read with default 0. Unlike intPaperSize, no fallback after the read replaces a 0 here.
    ''' </summary>
    Public intPaperSizeAdvanced As Integer
    Public intPaperOrientationAdvanced As Integer
    ''' <summary>
    ''' The initializer matters only on an instance that never calls ReadSettings. The read default
    ''' is also "0", so a missing key gives the same value.
    ''' </summary>
    Public intCheckNewVersion As Integer = 0
    ''' <summary>
    ''' Has no initializer, but ReadSettings reads it with default "1", so a missing key yields 1
    ''' after loading.
    ''' </summary>
    Public intContextMenuOnTop As Integer
    ''' <summary>
    ''' Typed as the mGlobal.enPDFExportMode enum but stored as an integer. WriteSettings converts
    ''' it with CInt, and ReadSettings assigns the CInt of the stored string (default "1") straight
    ''' back, relying on implicit conversion to the enum type.
    ''' </summary>
    Public intAttachmentsPDF As mGlobal.enPDFExportMode
    ''' <summary>
    ''' ReadSettings reads this with default "0" and, as its last step, replaces 0 with 2. A missing
    ''' key therefore gives CInt("0") = 0 and then 2, so after a read the field is not left at 0.
    ''' WriteSettings stores the field as it stands under intPaperSize.
    ''' </summary>
    Public intPaperSize As Integer
    ''' <summary>
    ''' Saved under the key Orientation rather than its own name. Any rename must keep WriteSettings
    ''' and ReadSettings using the identical key string.
    ''' </summary>
    Public intPaperOrientation As Integer
    ''' <summary>
    ''' This field and the two exclusion flags below use keys without the int prefix
    ''' (SaveAttachments, ExcludeInlineImages, ExcludeHiddenAttachments). All three read with
    ''' default 0.
    ''' </summary>
    Public intSaveAttachments As Integer
    Public intExcludeInlineImages As Integer
    Public intExcludeHiddenAttachments As Integer
    ''' <summary>
    ''' Holds the license text in plain form. WriteRegLicense sets it and stores an encrypted copy
    ''' under linfo. ReadSettings first loads the encrypted registry text into this field and only
    ''' at its end replaces it with fncDecrypt of that text, so between those steps the field holds
    ''' the stored form. An empty value skips decryption, and WriteSettings never writes this key.
    ''' </summary>
    Public strLicenseXML As String
    Public intOverwriteAttachments As Integer
    ''' <summary>
    ''' Stored under ExcludeAttachmentsOutputForAuto, without the int prefix, and read with default
    ''' 0.
    ''' </summary>
    Public intExcludeAttachmentsOutputForAuto As Integer
    ''' <summary>
    ''' Trimmed both when written and when read, so leading or trailing spaces never survive a
    ''' save-and-load cycle. It defaults to "" when the key is missing.
    ''' </summary>
    Public DateFormatToUse As String
    Public intAppendPDFOption As Integer
    ''' <summary>
    ''' Read with "" as the default, and written back unchanged under the same key name.
    ''' </summary>
    Public AppliedLanguage As String
    ''' <summary>
    ''' Read with default 0. intEmbedPdfsBOF and intEmbedPdfsEOF below also default to 0 and use
    ''' keys equal to their field names.
    ''' </summary>
    Public intEncryptedPdfPolicy As Integer
    Public intEmbedPdfsBOF As Integer
    Public intEmbedPdfsEOF As Integer
    Public intOpenOutputFolder As Integer
    Public intOpenOutputFile As Integer
    Public intDeleteAutoProcessedItems As Integer
    ''' <summary>
    ''' The initializer 1 matches the read default "1". If the stored text cannot be converted by
    ''' CInt, the assignment is skipped under On Error Resume Next, so a fresh instance keeps 1.
    ''' </summary>
    Public intAddBookmark As Integer = 1
    ''' <summary>
    ''' Stored under OutputToSubFolder, without the int prefix. This flag and
    ''' intOutputEmailPDFToSubFolder both default to 1 on read.
    ''' </summary>
    Public intOutputToSubFolder As Integer
    Public intOutputEmailPDFToSubFolder As Integer
    Public intEmailAtEnd As Integer
    ''' <summary>
    ''' One of the few flags whose read default is 1 rather than 0; intEmailAtEnd below defaults to
    ''' 0.
    ''' </summary>
    Public intExportAttachmentsToPDF As Integer
    Public intExcludeAttachmentPDFs As Integer
    Public intIgnoreStylesInHTMLAttachment As Integer
    ''' <summary>
    ''' Despite the int prefix this is a Boolean. ReadSettings converts the stored string with
    ''' CBool, so the default "0" gives False and "1" gives True, while a non-numeric string raises
    ''' and leaves the field unchanged.
    ''' </summary>
    Public intUseImageOriginalSize As Boolean
    ''' <summary>
    ''' Mail naming parts 1 to 5 pair with the four separators below. On read, part 1 defaults to
    ''' "Subject", parts 2 to 5 default to "", and every separator defaults to the text "None". The
    ''' appointment and task sets use exactly the same scheme and defaults.
    ''' </summary>
    Public strDefaultNameMail1 As String
    Public strDefaultNameMail2 As String
    Public strDefaultNameMail3 As String
    Public strDefaultNameMail4 As String
    Public strDefaultNameMail5 As String
    ''' <summary>
    ''' The first separator has no numeric suffix, while the others are numbered 2 to 4. The
    ''' registry keys copy these field names exactly, so the same irregular naming applies to the
    ''' stored values.
    ''' </summary>
    Public strDefaultNameSeparatorMail As String
    Public strDefaultNameSeparatorMail2 As String
    Public strDefaultNameSeparatorMail3 As String
    Public strDefaultNameSeparatorMail4 As String
    Public strDefaultNameAppointment1 As String
    Public strDefaultNameAppointment2 As String
    Public strDefaultNameAppointment3 As String
    Public strDefaultNameAppointment4 As String
    Public strDefaultNameAppointment5 As String
    Public strDefaultNameSeparatorAppointment As String
    Public strDefaultNameSeparatorAppointment2 As String
    Public strDefaultNameSeparatorAppointment3 As String
    Public strDefaultNameSeparatorAppointment4 As String
    Public strDefaultNameTask1 As String
    Public strDefaultNameTask2 As String
    Public strDefaultNameTask3 As String
    Public strDefaultNameTask4 As String
    Public strDefaultNameTask5 As String
    Public strDefaultNameSeparatorTask As String
    Public strDefaultNameSeparatorTask2 As String
    Public strDefaultNameSeparatorTask3 As String
    Public strDefaultNameSeparatorTask4 As String
    ''' <summary>
    ''' Read with default 0 under the key HidePopupMessage, which matches the field name despite the
    ''' missing int prefix.
    ''' </summary>
    Public HidePopupMessage As Integer
    ''' <summary>
    ''' Read with default 0; strGenericName and strBatchFolderPath below both default to "".
    ''' </summary>
    Public intBatchNamingOption As Integer
    Public strGenericName As String
    ''' <summary>
    ''' The initializer 1 survives only on an instance that never loads settings. ReadSettings uses
    ''' a different default for a missing key.
    ''' </summary>
    Public intOverwritePdfOutput As Integer = 1
    Public strBatchFolderPath As String
    ''' <summary>
    ''' Stays Nothing until ReadSettings runs, which creates a new cMonitoredFolders and calls
    ''' FromString only when the AutoMonitoredFolders text is not "". WriteSettings calls
    ''' ToStringValues on this object, so settings must be loaded first for that key to be written.
    ''' </summary>
    Public objMonitoredFolders As cMonitoredFolders
    ''' <summary>
    ''' The ZIP, MSG and EML exclusions here have a parallel trio with the Embed suffix further
    ''' down. All six start at 0, are read with default 0, and use keys equal to their field names.
    ''' </summary>
    Public intExcludeZIP As Integer = 0
    Public intExcludeMSG As Integer = 0
    Public intExcludeEML As Integer = 0
    ''' <summary>
    ''' Both extension lists are joined with a comma on write and split on a comma on read, under
    ''' the keys AttachmentExtensions and AttachmentExtensions2. The Bof and Eof lists use vbNewLine
    ''' instead.
    ''' </summary>
    Public Extensions As New cSingleList
    Public Extensions2 As New cSingleList
    ''' <summary>
    ''' This field, the page-number location and the footer caption flag all start at 0 and read
    ''' with default 0.
    ''' </summary>
    Public intAddPageNumber As Integer = 0
    ''' <summary>
    ''' Stored under the key intPageNumberChoice rather than its own name, so a search by field name
    ''' will not find the registry value.
    ''' </summary>
    Public intPageNumberLocation As Integer = 0
    Public intAddFooterCaption As Integer = 0
    ''' <summary>
    ''' Initialized to "" and read with "" as the default, so a missing key keeps it empty.
    ''' </summary>
    Public strFooterCaption As String = ""
    ''' <summary>
    ''' An Integer without the int prefix, stored under a key equal to its name and read with
    ''' default 0.
    ''' </summary>
    Public AddEmailBodyToIndividualPDFAttachment As Integer
    Public intAddPageNumberToAppendedPDF As Integer
    ''' <summary>
    ''' Read with default 2, the only conversion flag in this group whose missing-key value is
    ''' neither 0 nor 1. The MSG and ZIP conversion flags and their save-as choices all default to
    ''' 0.
    ''' </summary>
    Public intConvertNewAttachmentToPdf As Integer
    Public intConvertMsgToPdf As Integer
    Public intMsgSaveAsPdfChoice As Integer
    Public intConvertZipToPdf As Integer
    Public intZipSaveAsPdfChoice As Integer
    ''' <summary>
    ''' Read with default 0, as are the two discard flags that follow.
    ''' </summary>
    Public intPDFACompliant As Integer
    Public intDiscardMessageHeaders As Integer
    Public intDiscardEmailAddresses As Integer
    ''' <summary>
    ''' Read with default 1, while intUseMemoFirstPageEmailInPdf below defaults to 0.
    ''' </summary>
    Public intEmbedUnsupportedAttachmentsInOriginalFormat As Integer
    Public intUseMemoFirstPageEmailInPdf As Integer
    ''' <summary>
    ''' Watermark, security, Bates and signature each have five flags, one each for file-system,
    ''' forwarded, appended, converted and embedded output. On a missing key, only the watermark and
    ''' Bates flags for file-system and forwarded output default to 1; all the others default to 0.
    ''' Watermark, security and Bates spell the last flag Embeded, while signature uses Embedded,
    ''' and the keys copy these spellings.
    ''' </summary>
    Public intWatermarkPdfFileSystem As Integer
    Public intWatermarkPdfForwarded As Integer
    Public intWatermarkPdfAppended As Integer
    Public intWatermarkPdfConverted As Integer
    Public intWatermarkPdfEmbeded As Integer
    Public intSecurityPdfEmbeded As Integer
    Public intSecurityPdfFileSystem As Integer
    Public intSecurityPdfForwarded As Integer
    Public intSecurityPdfAppended As Integer
    Public intSecurityPdfConverted As Integer
    Public intBatesPdfEmbeded As Integer
    Public intBatesPdfFileSystem As Integer
    Public intBatesPdfForwarded As Integer
    Public intBatesPdfAppended As Integer
    Public intBatesPdfConverted As Integer
    ''' <summary>
    ''' Read with default 0, while intPagesEmail below defaults to 1 and intIncludeMarkup to 0.
    ''' </summary>
    Public int2PagesPDF As Integer
    Public intPagesEmail As Integer
    Public intIncludeMarkup As Integer
    ''' <summary>
    ''' Read with default 1, and so is intStickyMailFlag below.
    ''' </summary>
    Public intEmbedExemptedAttachmentsToPdf As Integer
    ''' <summary>
    ''' Read with default 1. The three tag strings that follow default, in order, to "",
    ''' "All_Attachments" and "All_Attachments_and_Email" when their keys are missing.
    ''' </summary>
    Public intTagToEmbedPDFMode1 As Integer
    Public strTagToEmbeddedPDF1 As String
    Public strTagToEmbeddedPDF2 As String
    Public strTagToEmbeddedPDF3 As String
    Public intExcludeZIPEmbed As Integer = 0
    Public intExcludeMSGEmbed As Integer = 0
    Public intExcludeEMLEmbed As Integer = 0
    Public intStickyMailFlag As Integer
    ''' <summary>
    ''' Read with default 0 under a key equal to its name.
    ''' </summary>
    Public intAdditionalActionPostEmbedPdf As Integer
    ''' <summary>
    ''' The three address strings start as "" and are read with "" as the default.
    ''' </summary>
    Public strTo As String = ""
    Public strCC As String = ""
    Public strFrom As String = ""
    ''' <summary>
    ''' Starts at 0 and is read with default 0.
    ''' </summary>
    Public intTagForwardedEmailAsComplete As Integer = 0
    ''' <summary>
    ''' The "" initializer does not survive loading when the key is missing: ReadSettings supplies
    ''' "(FORWARD COMPLETED)" as the default instead.
    ''' </summary>
    Public strForwardCompleteTag As String = ""
    ''' <summary>
    ''' Read with "" as the default. The five signature output flags below all default to 0.
    ''' </summary>
    Public strSignaturePath As String
    ''' <summary>
    ''' Persisted under the key strSPEnc rather than its own name. Neither WriteSettings nor
    ''' ReadSettings passes it through fncEncrypt or fncDecrypt, so the registry receives exactly
    ''' the form the field holds.
    ''' </summary>
    Public strSignaturePassword As String
    Public intSignaturePdfFileSystem As Integer
    Public intSignaturePdfForwarded As Integer
    Public intSignaturePdfAppended As Integer
    Public intSignaturePdfConverted As Integer
    Public intSignaturePdfEmbedded As Integer
    ''' <summary>
    ''' This switch and every compression option below read with default 0, except
    ''' intImageCompressionValue, which defaults to 50.
    ''' </summary>
    Public intApplyPdfCompression As Integer
    Public intPdfCompressionLevel As Integer
    Public intEnableStructureCompression As Integer
    Public intRemoveDuplicateFonts As Integer
    Public intRemoveUnusedFontGlyphs As Integer
    Public intEnableImagesCompression As Integer
    ''' <summary>
    ''' Read with default "50", so a missing key yields 50 rather than 0.
    ''' </summary>
    Public intImageCompressionValue As Integer
    Public intApplyAdvancedEncryptionSettings As Integer
    ''' <summary>
    ''' The algorithm and key length read with defaults 2 and 3; intApplyAdvancedEncryptionSettings
    ''' above defaults to 0.
    ''' </summary>
    Public intEncryptionAlgorithm As Integer
    Public intEncryptionKeyLength As Integer

    ''' <summary>
    ''' Keeps the plain license text in strLicenseXML and writes fncEncrypt of it under the linfo
    ''' key, which ReadSettings later reverses with fncDecrypt. Under On Error Resume Next, an error
    ''' while encrypting or writing skips that statement, so the field can be updated even when the
    ''' key was not written.
    ''' </summary>
    Public Sub WriteRegLicense(strXML As String)
        'to be activated
        '20150704 -> reactivated
10:     On Error Resume Next
20:     strLicenseXML = strXML
30:     WriteSettingToRegistry("", "linfo", fncEncrypt(strXML))
40:     Err.Clear()
50:     Exit Sub
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "WriteRegLicense")
    End Sub

    ''' <summary>
    ''' Writes each field to its registry key in one pass. The key strings form the contract with
    ''' ReadSettings, which must use identical names, and several differ from the field names, such
    ''' as Orientation, PaperSizeAdvanced, intPageNumberChoice and strSPEnc. A failing write, for
    ''' example when objMonitoredFolders is Nothing, skips only that key and the rest continue.
    ''' Booleans and enums are handed to the writer as their own types, except intAttachmentsPDF,
    ''' which is converted with CInt first.
    ''' </summary>
    Public Sub WriteSettings()
10:     On Error Resume Next
20:     WriteSettingToRegistry("", "BofList", dicBofList.ToStringValues(vbNewLine))
30:     WriteSettingToRegistry("", "EofList", dicEofList.ToStringValues(vbNewLine))
40:     WriteSettingToRegistry("", "strTo", strTo)
50:     WriteSettingToRegistry("", "strCC", strCC)
60:     WriteSettingToRegistry("", "strFrom", strFrom)
70:     WriteSettingToRegistry("", "intTagForwardedEmailAsComplete", intTagForwardedEmailAsComplete)
80:     WriteSettingToRegistry("", "strForwardCompleteTag", strForwardCompleteTag)
90:     WriteSettingToRegistry("", "DefaultTemplateWatermark1", DefaultTemplateWatermark1)
100:     WriteSettingToRegistry("", "DefaultTemplateSecurity1", DefaultTemplateSecurity1)
110:     WriteSettingToRegistry("", "DefaultTemplateBates1", DefaultTemplateBates1)
120:     WriteSettingToRegistry("", "DefaultTemplateWatermarkAdvanced", DefaultTemplateWatermarkAdvanced)
130:     WriteSettingToRegistry("", "DefaultTemplateSecurityAdvanced", DefaultTemplateSecurityAdvanced)
140:     WriteSettingToRegistry("", "DefaultTemplateBatesAdvanced", DefaultTemplateBatesAdvanced)
150:
160:     WriteSettingToRegistry("", "PaperSizeAdvanced", intPaperSizeAdvanced)
170:     WriteSettingToRegistry("", "OrientationAdvanced", intPaperOrientationAdvanced)
180:     WriteSettingToRegistry("", "intCheckNewVersion", intCheckNewVersion)
190:     WriteSettingToRegistry("", "intContextMenuOnTop", intContextMenuOnTop)
200:     WriteSettingToRegistry("", "HidePopupMessage", HidePopupMessage)
250:     WriteSettingToRegistry("", "strDefaultNameMail1", strDefaultNameMail1)
260:     WriteSettingToRegistry("", "strDefaultNameMail2", strDefaultNameMail2)
270:     WriteSettingToRegistry("", "strDefaultNameMail3", strDefaultNameMail3)
280:     WriteSettingToRegistry("", "strDefaultNameMail4", strDefaultNameMail4)
290:     WriteSettingToRegistry("", "strDefaultNameMail5", strDefaultNameMail5)
300:     WriteSettingToRegistry("", "strDefaultNameSeparatorMail", strDefaultNameSeparatorMail)
310:     WriteSettingToRegistry("", "strDefaultNameSeparatorMail2", strDefaultNameSeparatorMail2)
320:     WriteSettingToRegistry("", "strDefaultNameSeparatorMail3", strDefaultNameSeparatorMail3)
330:     WriteSettingToRegistry("", "strDefaultNameSeparatorMail4", strDefaultNameSeparatorMail4)
        '
340:     WriteSettingToRegistry("", "strDefaultNameAppointment1", strDefaultNameAppointment1)
350:     WriteSettingToRegistry("", "strDefaultNameAppointment2", strDefaultNameAppointment2)
360:     WriteSettingToRegistry("", "strDefaultNameAppointment3", strDefaultNameAppointment3)
370:     WriteSettingToRegistry("", "strDefaultNameAppointment4", strDefaultNameAppointment4)
380:     WriteSettingToRegistry("", "strDefaultNameAppointment5", strDefaultNameAppointment5)
390:     WriteSettingToRegistry("", "strDefaultNameSeparatorAppointment", strDefaultNameSeparatorAppointment)
400:     WriteSettingToRegistry("", "strDefaultNameSeparatorAppointment2", strDefaultNameSeparatorAppointment2)
410:     WriteSettingToRegistry("", "strDefaultNameSeparatorAppointment3", strDefaultNameSeparatorAppointment3)
420:     WriteSettingToRegistry("", "strDefaultNameSeparatorAppointment4", strDefaultNameSeparatorAppointment4)
        '
430:     WriteSettingToRegistry("", "strDefaultNameTask1", strDefaultNameTask1)
440:     WriteSettingToRegistry("", "strDefaultNameTask2", strDefaultNameTask2)
450:     WriteSettingToRegistry("", "strDefaultNameTask3", strDefaultNameTask3)
460:     WriteSettingToRegistry("", "strDefaultNameTask4", strDefaultNameTask4)
470:     WriteSettingToRegistry("", "strDefaultNameTask5", strDefaultNameTask5)
480:     WriteSettingToRegistry("", "strDefaultNameSeparatorTask", strDefaultNameSeparatorTask)
490:     WriteSettingToRegistry("", "strDefaultNameSeparatorTask2", strDefaultNameSeparatorTask2)
500:     WriteSettingToRegistry("", "strDefaultNameSeparatorTask3", strDefaultNameSeparatorTask3)
510:     WriteSettingToRegistry("", "strDefaultNameSeparatorTask4", strDefaultNameSeparatorTask4)

520:     WriteSettingToRegistry("", "AddEmailBodyToIndividualPDFAttachment", AddEmailBodyToIndividualPDFAttachment)
530:     WriteSettingToRegistry("", "intAddPageNumberToAppendedPDF", intAddPageNumberToAppendedPDF)
540:     WriteSettingToRegistry("", "int2PagesPDF", int2PagesPDF)
550:     WriteSettingToRegistry("", "intPagesEmail", intPagesEmail)
560:     WriteSettingToRegistry("", "intIncludeMarkup", intIncludeMarkup)
570:     WriteSettingToRegistry("", "intBatchNamingOption", intBatchNamingOption)
580:     WriteSettingToRegistry("", "strGenericName", strGenericName)
590:     WriteSettingToRegistry("", "intOverwritePdfOutput", intOverwritePdfOutput)
600:     WriteSettingToRegistry("", "strBatchFolderPath", strBatchFolderPath)
610:     WriteSettingToRegistry("", "intExcludeZIP", intExcludeZIP)
620:     WriteSettingToRegistry("", "intExcludeMSG", intExcludeMSG)
630:     WriteSettingToRegistry("", "intExcludeEML", intExcludeEML)
640:     WriteSettingToRegistry("", "intPaperSize", intPaperSize)
650:     WriteSettingToRegistry("", "Orientation", intPaperOrientation)
660:     WriteSettingToRegistry("", "SaveAttachments", intSaveAttachments)
670:     WriteSettingToRegistry("", "ExcludeInlineImages", intExcludeInlineImages)
680:     WriteSettingToRegistry("", "ExcludeHiddenAttachments", intExcludeHiddenAttachments)
690:     WriteSettingToRegistry("", "OutputToSubFolder", intOutputToSubFolder)
700:     WriteSettingToRegistry("", "intOutputEmailPDFToSubFolder", intOutputEmailPDFToSubFolder)
710:     WriteSettingToRegistry("", "intOverwriteAttachments", intOverwriteAttachments)
720:     WriteSettingToRegistry("", "ExcludeAttachmentsOutputForAuto", intExcludeAttachmentsOutputForAuto)
        '20150703 - option to activate again
730:     WriteSettingToRegistry("", "intEmbedPdfsBOF", intEmbedPdfsBOF)
740:     WriteSettingToRegistry("", "intEmbedPdfsEOF", intEmbedPdfsEOF)
750:     WriteSettingToRegistry("", "intEncryptedPdfPolicy", intEncryptedPdfPolicy)
760:     WriteSettingToRegistry("", "intOpenOutputFolder", intOpenOutputFolder)
770:     WriteSettingToRegistry("", "intOpenOutputFile", intOpenOutputFile)
780:     WriteSettingToRegistry("", "intDeleteAutoProcessedItems", intDeleteAutoProcessedItems)
790:     WriteSettingToRegistry("", "intAddBookmark", intAddBookmark)
800:     WriteSettingToRegistry("", "AutoMonitoredFolders", objMonitoredFolders.ToStringValues())
810:     WriteSettingToRegistry("", "AppliedLanguage", AppliedLanguage)
820:     WriteSettingToRegistry("", "intAppendPDFOption", intAppendPDFOption)
830:     WriteSettingToRegistry("", "DateFormatToUse", Trim(DateFormatToUse))
            '20140522-> remove function
840:
850:     WriteSettingToRegistry("", "intUseImageOriginalSize", intUseImageOriginalSize)
860:     WriteSettingToRegistry("", "intExportAttachmentsToPDF", intExportAttachmentsToPDF)
870:     WriteSettingToRegistry("", "intEmailAtEnd", intEmailAtEnd)
        'option export attachment pdf - no longer available
880:     WriteSettingToRegistry("", "intAttachmentsPDF", CInt(intAttachmentsPDF))
890:    WriteSettingToRegistry("", "intExcludeAttachmentPDFs", intExcludeAttachmentPDFs)
        'option import html styling
900:    WriteSettingToRegistry("", "intIgnoreStylesInHTMLAttachment", intIgnoreStylesInHTMLAttachment)
910:    WriteSettingToRegistry("", "AttachmentExtensions", Extensions.ToStringValues(","))
920:    WriteSettingToRegistry("", "AttachmentExtensions2", Extensions2.ToStringValues(","))
930:     WriteSettingToRegistry("", "intAddPageNumber", intAddPageNumber)
940:     WriteSettingToRegistry("", "intPageNumberChoice", intPageNumberLocation)
950:     WriteSettingToRegistry("", "intAddFooterCaption", intAddFooterCaption)
960:     WriteSettingToRegistry("", "strFooterCaption", strFooterCaption)
970:     WriteSettingToRegistry("", "intConvertNewAttachmentToPdf", intConvertNewAttachmentToPdf)
980:     WriteSettingToRegistry("", "intConvertMsgToPdf", intConvertMsgToPdf)
990:     WriteSettingToRegistry("", "intMsgSaveAsPdfChoice", intMsgSaveAsPdfChoice)
1000:     WriteSettingToRegistry("", "intConvertZipToPdf", intConvertZipToPdf)
1010:     WriteSettingToRegistry("", "intZipSaveAsPdfChoice", intZipSaveAsPdfChoice)
1020:     WriteSettingToRegistry("", "intPDFACompliant", intPDFACompliant)
1030:     WriteSettingToRegistry("", "intDiscardMessageHeaders", intDiscardMessageHeaders)
1040:     WriteSettingToRegistry("", "intDiscardEmailAddresses", intDiscardEmailAddresses)
1050:     WriteSettingToRegistry("", "intEmbedUnsupportedAttachmentsInOriginalFormat", intEmbedUnsupportedAttachmentsInOriginalFormat)
1060:     WriteSettingToRegistry("", "intUseMemoFirstPageEmailInPdf", intUseMemoFirstPageEmailInPdf)
1070:     WriteSettingToRegistry("", "intWatermarkPdfFileSystem", intWatermarkPdfFileSystem)
1080:     WriteSettingToRegistry("", "intWatermarkPdfForwarded", intWatermarkPdfForwarded)
1090:     WriteSettingToRegistry("", "intWatermarkPdfAppended", intWatermarkPdfAppended)
1100:     WriteSettingToRegistry("", "intWatermarkPdfEmbeded", intWatermarkPdfEmbeded)
1110:     WriteSettingToRegistry("", "intWatermarkPdfConverted", intWatermarkPdfConverted)
1120:     WriteSettingToRegistry("", "intSecurityPdfFileSystem", intSecurityPdfFileSystem)
1130:     WriteSettingToRegistry("", "intSecurityPdfForwarded", intSecurityPdfForwarded)
1140:     WriteSettingToRegistry("", "intSecurityPdfAppended", intSecurityPdfAppended)
1150:     WriteSettingToRegistry("", "intSecurityPdfConverted", intSecurityPdfConverted)
1160:     WriteSettingToRegistry("", "intSecurityPdfEmbeded", intSecurityPdfEmbeded)
1170:     WriteSettingToRegistry("", "intBatesPdfFileSystem", intBatesPdfFileSystem)
1180:     WriteSettingToRegistry("", "intBatesPdfForwarded", intBatesPdfForwarded)
1190:     WriteSettingToRegistry("", "intBatesPdfAppended", intBatesPdfAppended)
1200:     WriteSettingToRegistry("", "intBatesPdfConverted", intBatesPdfConverted)
1210:     WriteSettingToRegistry("", "intBatesPdfEmbeded", intBatesPdfEmbeded)
1220:     WriteSettingToRegistry("", "intEmbedExemptedAttachmentsToPdf", intEmbedExemptedAttachmentsToPdf)
1230:     WriteSettingToRegistry("", "intStickyMailFlag", intStickyMailFlag)
1240:     WriteSettingToRegistry("", "intAdditionalActionPostEmbedPdf", intAdditionalActionPostEmbedPdf)
1250:     WriteSettingToRegistry("", "intTagToEmbedPDFMode1", intTagToEmbedPDFMode1)
1260:     WriteSettingToRegistry("", "strTagToEmbeddedPDF1", strTagToEmbeddedPDF1)
1270:     WriteSettingToRegistry("", "strTagToEmbeddedPDF2", strTagToEmbeddedPDF2)
1280:     WriteSettingToRegistry("", "strTagToEmbeddedPDF3", strTagToEmbeddedPDF3)
1290:     WriteSettingToRegistry("", "intExcludeZIPEmbed", intExcludeZIPEmbed)
1300:     WriteSettingToRegistry("", "intExcludeMSGEmbed", intExcludeMSGEmbed)
1310:     WriteSettingToRegistry("", "intExcludeEMLEmbed", intExcludeEMLEmbed)
1320:     WriteSettingToRegistry("", "strSignaturePath", strSignaturePath)
1330:     WriteSettingToRegistry("", "strSPEnc", strSignaturePassword)
1340:     WriteSettingToRegistry("", "intSignaturePdfFileSystem", intSignaturePdfFileSystem)
1350:     WriteSettingToRegistry("", "intSignaturePdfForwarded", intSignaturePdfForwarded)
1360:     WriteSettingToRegistry("", "intSignaturePdfAppended", intSignaturePdfAppended)
1370:     WriteSettingToRegistry("", "intSignaturePdfConverted", intSignaturePdfConverted)
1380:     WriteSettingToRegistry("", "intSignaturePdfEmbedded", intSignaturePdfEmbedded)
1390:     WriteSettingToRegistry("", "intApplyPdfCompression", intApplyPdfCompression)
1400:     WriteSettingToRegistry("", "intPdfCompressionLevel", intPdfCompressionLevel)
1410:     WriteSettingToRegistry("", "intEnableStructureCompression", intEnableStructureCompression)
1420:     WriteSettingToRegistry("", "intRemoveDuplicateFonts", intRemoveDuplicateFonts)
1430:     WriteSettingToRegistry("", "intRemoveUnusedFontGlyphs", intRemoveUnusedFontGlyphs)
1440:     WriteSettingToRegistry("", "intEnableImagesCompression", intEnableImagesCompression)
1450:     WriteSettingToRegistry("", "intImageCompressionValue", intImageCompressionValue)
        ' Written after the compression values. As with every key here, each string must match the
        ' one ReadSettings reads, or the value will not load back.
        WriteSettingToRegistry("", "intApplyAdvancedEncryptionSettings", intApplyAdvancedEncryptionSettings)
        WriteSettingToRegistry("", "intEncryptionAlgorithm", intEncryptionAlgorithm)
        WriteSettingToRegistry("", "intEncryptionKeyLength", intEncryptionKeyLength)

1460:     Err.Clear()
1470:     Exit Sub
1480:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "WriteSettings")
    End Sub

    ''' <summary>
    ''' Loads each field from its registry key, passing a default string for missing keys, and
    ''' overwrites any field initializers. Numeric fields go through CInt, so a value CInt cannot
    ''' convert skips that assignment and the field keeps its prior value. A decimal string is
    ''' rounded to even, so "2.5" becomes 2. The end of the method depends on order: the license is
    ''' decrypted only after its raw text has been read, and the paper-size fallback runs last.
    ''' </summary>
    Public Sub ReadSettings()
10:     On Error Resume Next
        '-> Bof list
20:     dicBofList.FromString(ReadSettingFromRegistry("", "BofList", ""), vbNewLine)
        '-> Eof List
30:     dicEofList.FromString(ReadSettingFromRegistry("", "EofList", ""), vbNewLine)
        '-> strTo 
40:     strTo = ReadSettingFromRegistry("", "strTo", "")
        '-> strCC
50:     strCC = ReadSettingFromRegistry("", "strCC", "")
        '-> strFrom
60:     strFrom = ReadSettingFromRegistry("", "strFrom", "")
        '-> tag forwarded email as compleat
70:     intTagForwardedEmailAsComplete = CInt(ReadSettingFromRegistry("", "intTagForwardedEmailAsComplete", "0"))
        '-> strForwardCompleteTag 
80:     strForwardCompleteTag = ReadSettingFromRegistry("", "strForwardCompleteTag", "(FORWARD COMPLETED)")
        '-> DefaultTemplateWatermark1
90:     DefaultTemplateWatermark1 = ReadSettingFromRegistry("", "DefaultTemplateWatermark1", "")
        '-> DefaultTemplateSecurity1
100:     DefaultTemplateSecurity1 = ReadSettingFromRegistry("", "DefaultTemplateSecurity1", "")
        '-> DefaultTemplateBates1
110:     DefaultTemplateBates1 = ReadSettingFromRegistry("", "DefaultTemplateBates1", "")
        '-> DefaultTemplateWatermarkAdvanced
120:     DefaultTemplateWatermarkAdvanced = ReadSettingFromRegistry("", "DefaultTemplateWatermarkAdvanced", "")
        '-> DefaultTemplateSecurityAdvanced
130:     DefaultTemplateSecurityAdvanced = ReadSettingFromRegistry("", "DefaultTemplateSecurityAdvanced", "")
        '-> DefaultTemplateBatesAdvanced
140:     DefaultTemplateBatesAdvanced = ReadSettingFromRegistry("", "DefaultTemplateBatesAdvanced", "")
150:
        '-> PageSizeAdvanced
160:     intPaperSizeAdvanced = CInt(ReadSettingFromRegistry("", "PaperSizeAdvanced", "0"))
        '-> OrientationAdvanced
170:     intPaperOrientationAdvanced = CInt(ReadSettingFromRegistry("", "OrientationAdvanced", "0"))
        '-> Hide popup
180:     HidePopupMessage = CInt(ReadSettingFromRegistry("", "HidePopupMessage", "0"))
        '-> Paper Size
190:     intPaperSize = CInt(ReadSettingFromRegistry("", "intPaperSize", "0"))
        '-> Orientation
200:     intPaperOrientation = CInt(ReadSettingFromRegistry("", "Orientation", "0"))
        '-> Save attachments
210:     intSaveAttachments = CInt(ReadSettingFromRegistry("", "SaveAttachments", "0"))
        ' Both subfolder options default to 1 when the key is missing. The first uses the key
        ' OutputToSubFolder, without the int prefix, to match WriteSettings.
        intOutputToSubFolder = CInt(ReadSettingFromRegistry("", "OutputToSubFolder", "1"))
        intOutputEmailPDFToSubFolder = CInt(ReadSettingFromRegistry("", "intOutputEmailPDFToSubFolder", "1"))
        '-> Exluce Inline images
220:     intExcludeInlineImages = CInt(ReadSettingFromRegistry("", "ExcludeInlineImages", "0"))
        '-> Exclude hidden attachments
230:     intExcludeHiddenAttachments = CInt(ReadSettingFromRegistry("", "ExcludeHiddenAttachments", "0"))
        '-> License Info using xml
240:     strLicenseXML = ReadSettingFromRegistry("", "linfo", "")
        '-> pdf encryption 
250:     intEncryptedPdfPolicy = CInt(ReadSettingFromRegistry("", "intEncryptedPdfPolicy", "0"))
        '-> embed pdfs at the beginning of email
260:     intEmbedPdfsBOF = CInt(ReadSettingFromRegistry("", "intEmbedPdfsBOF", "0"))
        '-> embed pdf attachments at the end of email
270:     intEmbedPdfsEOF = CInt(ReadSettingFromRegistry("", "intEmbedPdfsEOF", "0"))

280:     AddEmailBodyToIndividualPDFAttachment = CInt(ReadSettingFromRegistry("", "AddEmailBodyToIndividualPDFAttachment", "0"))

290:     intAddPageNumberToAppendedPDF = CInt(ReadSettingFromRegistry("", "intAddPageNumberToAppendedPDF", "0"))
        ' Both open-after-output options default to 0 and use keys equal to their field names.
        intOpenOutputFolder = CInt(ReadSettingFromRegistry("", "intOpenOutputFolder", "0"))
        intOpenOutputFile = CInt(ReadSettingFromRegistry("", "intOpenOutputFile", "0"))
        '-> delete autoprocessed items
300:     intDeleteAutoProcessedItems = CInt(ReadSettingFromRegistry("", "intDeleteAutoProcessedItems", "0"))
        '-> add bookmarks to pdf/embedded pdfs
310:     intAddBookmark = CInt(ReadSettingFromRegistry("", "intAddBookmark", "1"))
        ' Read with default 0 under the same key name that WriteSettings uses.
        intOverwriteAttachments = CInt(ReadSettingFromRegistry("", "intOverwriteAttachments", "0"))
        '-> dis-/allow output of attachment files for auto conversion
320:     intExcludeAttachmentsOutputForAuto = CInt(ReadSettingFromRegistry("", "ExcludeAttachmentsOutputForAuto", "0"))
        '-> appendPDF option - manually selection of files
330:     intAppendPDFOption = CInt(ReadSettingFromRegistry("", "intAppendPDFOption", "0"))
        '-> DateTimeFormat
340:     DateFormatToUse = Trim(ReadSettingFromRegistry("", "DateFormatToUse", ""))
        '-> language used - last
350:     AppliedLanguage = ReadSettingFromRegistry("", "AppliedLanguage", "")
        '-> 2 up pdf
360:     int2PagesPDF = CInt(ReadSettingFromRegistry("", "int2PagesPDF", "0"))
        '-> pages email
370:     intPagesEmail = CInt(ReadSettingFromRegistry("", "intPagesEmail", "1"))
        '-> include markup
380:     intIncludeMarkup = CInt(ReadSettingFromRegistry("", "intIncludeMarkup", "0"))
        '-> auto new version notifications disablement
390:     intCheckNewVersion = CInt(ReadSettingFromRegistry("", "intCheckNewVersion", "0"))
        '-> setup to show context menu provide current directory as a toplevel choice
400:     intContextMenuOnTop = CInt(ReadSettingFromRegistry("", "intContextMenuOnTop", "1"))
410:
        '-> no output file for attachments selected
420:     intExportAttachmentsToPDF = CInt(ReadSettingFromRegistry("", "intExportAttachmentsToPDF", "1"))
        '-> retain original size image
430:     intUseImageOriginalSize = CBool(ReadSettingFromRegistry("", "intUseImageOriginalSize", "0"))
        '-> email at the end of pdf or normally?
440:     intEmailAtEnd = CInt(ReadSettingFromRegistry("", "intEmailAtEnd", "0"))
        '-> include PDF of attachments in output or not
450:     intAttachmentsPDF = CInt(ReadSettingFromRegistry("", "intAttachmentsPDF", "1"))
        '-> terminate the conversion of attachments where a pdf of the same name already exists in the output directory
460:     intExcludeAttachmentPDFs = CInt(ReadSettingFromRegistry("", "intExcludeAttachmentPDFs", "0"))
        'option to import styling from html templates
470:     intIgnoreStylesInHTMLAttachment = CInt(ReadSettingFromRegistry("", "intIgnoreStylesInHTMLAttachment", "0"))
        '-> streamlined extension
480:
        '-> monitor settings
490:     objMonitoredFolders = New cMonitoredFolders
500:     Dim strMonitoredFolders As String = ReadSettingFromRegistry("", "AutoMonitoredFolders", "")
510:     If strMonitoredFolders <> "" Then
520:         objMonitoredFolders.FromString(strMonitoredFolders)
530:     End If
        '-> default names - mail
580:     strDefaultNameMail1 = ReadSettingFromRegistry("", "strDefaultNameMail1", "Subject")
590:     strDefaultNameMail2 = ReadSettingFromRegistry("", "strDefaultNameMail2", "")
600:     strDefaultNameMail3 = ReadSettingFromRegistry("", "strDefaultNameMail3", "")
610:     strDefaultNameMail4 = ReadSettingFromRegistry("", "strDefaultNameMail4", "")
620:     strDefaultNameMail5 = ReadSettingFromRegistry("", "strDefaultNameMail5", "")
630:     strDefaultNameSeparatorMail = ReadSettingFromRegistry("", "strDefaultNameSeparatorMail", "None")
640:     strDefaultNameSeparatorMail2 = ReadSettingFromRegistry("", "strDefaultNameSeparatorMail2", "None")
650:     strDefaultNameSeparatorMail3 = ReadSettingFromRegistry("", "strDefaultNameSeparatorMail3", "None")
660:     strDefaultNameSeparatorMail4 = ReadSettingFromRegistry("", "strDefaultNameSeparatorMail4", "None")
670:     strDefaultNameAppointment1 = ReadSettingFromRegistry("", "strDefaultNameAppointment1", "Subject")
680:     strDefaultNameAppointment2 = ReadSettingFromRegistry("", "strDefaultNameAppointment2", "")
690:     strDefaultNameAppointment3 = ReadSettingFromRegistry("", "strDefaultNameAppointment3", "")
700:     strDefaultNameAppointment4 = ReadSettingFromRegistry("", "strDefaultNameAppointment4", "")
710:     strDefaultNameAppointment5 = ReadSettingFromRegistry("", "strDefaultNameAppointment5", "")
720:     strDefaultNameSeparatorAppointment = ReadSettingFromRegistry("", "strDefaultNameSeparatorAppointment", "None")
730:     strDefaultNameSeparatorAppointment2 = ReadSettingFromRegistry("", "strDefaultNameSeparatorAppointment2", "None")
740:     strDefaultNameSeparatorAppointment3 = ReadSettingFromRegistry("", "strDefaultNameSeparatorAppointment3", "None")
750:     strDefaultNameSeparatorAppointment4 = ReadSettingFromRegistry("", "strDefaultNameSeparatorAppointment4", "None")
760:     strDefaultNameTask1 = ReadSettingFromRegistry("", "strDefaultNameTask1", "Subject")
770:     strDefaultNameTask2 = ReadSettingFromRegistry("", "strDefaultNameTask2", "")
780:     strDefaultNameTask3 = ReadSettingFromRegistry("", "strDefaultNameTask3", "")
790:     strDefaultNameTask4 = ReadSettingFromRegistry("", "strDefaultNameTask4", "")
800:     strDefaultNameTask5 = ReadSettingFromRegistry("", "strDefaultNameTask5", "")
810:     strDefaultNameSeparatorTask = ReadSettingFromRegistry("", "strDefaultNameSeparatorTask", "None")
820:     strDefaultNameSeparatorTask2 = ReadSettingFromRegistry("", "strDefaultNameSeparatorTask2", "None")
830:     strDefaultNameSeparatorTask3 = ReadSettingFromRegistry("", "strDefaultNameSeparatorTask3", "None")
840:     strDefaultNameSeparatorTask4 = ReadSettingFromRegistry("", "strDefaultNameSeparatorTask4", "None")
850:     intBatchNamingOption = CInt(ReadSettingFromRegistry("", "intBatchNamingOption", "0"))
860:     strGenericName = ReadSettingFromRegistry("", "strGenericName", "")
        ' The default "2" differs from the field initializer 1. On a missing key, loading settings
        ' changes the value from 1 to 2, and a later WriteSettings then stores 2.
        intOverwritePdfOutput = CInt(ReadSettingFromRegistry("", "intOverwritePdfOutput", "2"))
870:     strBatchFolderPath = ReadSettingFromRegistry("", "strBatchFolderPath", "")
880:     intExcludeZIP = CInt(ReadSettingFromRegistry("", "intExcludeZIP", "0"))
890:     intExcludeMSG = CInt(ReadSettingFromRegistry("", "intExcludeMSG", "0"))
900:     intExcludeEML = CInt(ReadSettingFromRegistry("", "intExcludeEML", "0"))

910:     Extensions.FromString(ReadSettingFromRegistry("", "AttachmentExtensions", ""), ",")
920:     Extensions2.FromString(ReadSettingFromRegistry("", "AttachmentExtensions2", ""), ",")

930:     intAddPageNumber = CInt(ReadSettingFromRegistry("", "intAddPageNumber", "0"))
940:     intPageNumberLocation = CInt(ReadSettingFromRegistry("", "intPageNumberChoice", "0"))
950:     intAddFooterCaption = CInt(ReadSettingFromRegistry("", "intAddFooterCaption", "0"))
960:     strFooterCaption = ReadSettingFromRegistry("", "strFooterCaption", "")

        '-> new 
        '
970:     intConvertNewAttachmentToPdf = CInt(ReadSettingFromRegistry("", "intConvertNewAttachmentToPdf", "2"))
980:     intConvertMsgToPdf = CInt(ReadSettingFromRegistry("", "intConvertMsgToPdf", "0"))
990:     intMsgSaveAsPdfChoice = CInt(ReadSettingFromRegistry("", "intMsgSaveAsPdfChoice", "0"))
1000:     intConvertZipToPdf = CInt(ReadSettingFromRegistry("", "intConvertZipToPdf", "0"))
1010:     intZipSaveAsPdfChoice = CInt(ReadSettingFromRegistry("", "intZipSaveAsPdfChoice", "0"))
1020:     intPDFACompliant = CInt(ReadSettingFromRegistry("", "intPDFACompliant", "0"))
1030:     intDiscardMessageHeaders = CInt(ReadSettingFromRegistry("", "intDiscardMessageHeaders", "0"))
1040:     intDiscardEmailAddresses = CInt(ReadSettingFromRegistry("", "intDiscardEmailAddresses", "0"))
1050:     intEmbedUnsupportedAttachmentsInOriginalFormat = CInt(ReadSettingFromRegistry("", "intEmbedUnsupportedAttachmentsInOriginalFormat", "1"))
1060:     intUseMemoFirstPageEmailInPdf = CInt(ReadSettingFromRegistry("", "intUseMemoFirstPageEmailInPdf", "0"))
1070:     intBatesPdfFileSystem = CInt(ReadSettingFromRegistry("", "intBatesPdfFileSystem", "1"))
1080:     intBatesPdfForwarded = CInt(ReadSettingFromRegistry("", "intBatesPdfForwarded", "1"))
1090:     intBatesPdfAppended = CInt(ReadSettingFromRegistry("", "intBatesPdfAppended", "0"))
1100:     intBatesPdfConverted = CInt(ReadSettingFromRegistry("", "intBatesPdfConverted", "0"))
1110:     intBatesPdfEmbeded = CInt(ReadSettingFromRegistry("", "intBatesPdfEmbeded", "0"))


1120:     intWatermarkPdfFileSystem = CInt(ReadSettingFromRegistry("", "intWatermarkPdfFileSystem", "1"))
1130:     intWatermarkPdfForwarded = CInt(ReadSettingFromRegistry("", "intWatermarkPdfForwarded", "1"))
1140:     intWatermarkPdfAppended = CInt(ReadSettingFromRegistry("", "intWatermarkPdfAppended", "0"))
1150:     intWatermarkPdfEmbeded = CInt(ReadSettingFromRegistry("", "intWatermarkPdfEmbeded", "0"))
1160:     intWatermarkPdfConverted = CInt(ReadSettingFromRegistry("", "intWatermarkPdfConverted", "0"))
1170:     intSecurityPdfFileSystem = CInt(ReadSettingFromRegistry("", "intSecurityPdfFileSystem", "0"))
1180:     intSecurityPdfForwarded = CInt(ReadSettingFromRegistry("", "intSecurityPdfForwarded", "0"))
1190:     intSecurityPdfAppended = CInt(ReadSettingFromRegistry("", "intSecurityPdfAppended", "0"))
1200:     intSecurityPdfConverted = CInt(ReadSettingFromRegistry("", "intSecurityPdfConverted", "0"))
1210:     intSecurityPdfEmbeded = CInt(ReadSettingFromRegistry("", "intSecurityPdfEmbeded", "0"))
1220:     intEmbedExemptedAttachmentsToPdf = CInt(ReadSettingFromRegistry("", "intEmbedExemptedAttachmentsToPdf", "1"))
1230:     intStickyMailFlag = CInt(ReadSettingFromRegistry("", "intStickyMailFlag", "1"))
1240:     intAdditionalActionPostEmbedPdf = CInt(ReadSettingFromRegistry("", "intAdditionalActionPostEmbedPdf", "0"))
1250:     intTagToEmbedPDFMode1 = CInt(ReadSettingFromRegistry("", "intTagToEmbedPDFMode1", "1"))
1260:     strTagToEmbeddedPDF1 = ReadSettingFromRegistry("", "strTagToEmbeddedPDF1", "")
1270:     strTagToEmbeddedPDF2 = ReadSettingFromRegistry("", "strTagToEmbeddedPDF2", "All_Attachments")
1280:     strTagToEmbeddedPDF3 = ReadSettingFromRegistry("", "strTagToEmbeddedPDF3", "All_Attachments_and_Email")
1290:     intExcludeZIPEmbed = CInt(ReadSettingFromRegistry("", "intExcludeZIPEmbed", "0"))
1300:     intExcludeMSGEmbed = CInt(ReadSettingFromRegistry("", "intExcludeMSGEmbed", "0"))
1310:     intExcludeEMLEmbed = CInt(ReadSettingFromRegistry("", "intExcludeEMLEmbed", "0"))
1320:     strSignaturePath = ReadSettingFromRegistry("", "strSignaturePath", "")
1330:     strSignaturePassword = ReadSettingFromRegistry("", "strSPEnc", "")
1340:     intSignaturePdfFileSystem = CInt(ReadSettingFromRegistry("", "intSignaturePdfFileSystem", "0"))
1350:     intSignaturePdfForwarded = CInt(ReadSettingFromRegistry("", "intSignaturePdfForwarded", "0"))
1360:     intSignaturePdfAppended = CInt(ReadSettingFromRegistry("", "intSignaturePdfAppended", "0"))
1370:     intSignaturePdfConverted = CInt(ReadSettingFromRegistry("", "intSignaturePdfConverted", "0"))
1380:     intSignaturePdfEmbedded = CInt(ReadSettingFromRegistry("", "intSignaturePdfEmbedded", "0"))
1390:     intApplyPdfCompression = CInt(ReadSettingFromRegistry("", "intApplyPdfCompression", "0"))
1400:     intPdfCompressionLevel = CInt(ReadSettingFromRegistry("", "intPdfCompressionLevel", "0"))
1410:     intEnableStructureCompression = CInt(ReadSettingFromRegistry("", "intEnableStructureCompression", "0"))
1420:     intRemoveDuplicateFonts = CInt(ReadSettingFromRegistry("", "intRemoveDuplicateFonts", "0"))
1430:     intRemoveUnusedFontGlyphs = CInt(ReadSettingFromRegistry("", "intRemoveUnusedFontGlyphs", "0"))
1440:     intEnableImagesCompression = CInt(ReadSettingFromRegistry("", "intEnableImagesCompression", "0"))
1450:     intImageCompressionValue = CInt(ReadSettingFromRegistry("", "intImageCompressionValue", "50"))

        ' These are the last registry reads, just before the license decryption and the paper-size
        ' fallback. A stored value that CInt cannot convert leaves the field at its previous
        ' value, which is 0 on a fresh instance.
        intApplyAdvancedEncryptionSettings = CInt(ReadSettingFromRegistry("", "intApplyAdvancedEncryptionSettings", "0"))
        intEncryptionAlgorithm = CInt(ReadSettingFromRegistry("", "intEncryptionAlgorithm", "2"))
        intEncryptionKeyLength = CInt(ReadSettingFromRegistry("", "intEncryptionKeyLength", "3"))

1460:     If strLicenseXML <> "" Then
1470:         strLicenseXML = fncDecrypt(strLicenseXML)
1480:     End If
1490:     If intPaperSize = 0 Then intPaperSize = 2
1500:     Err.Clear()
1510:     Exit Sub
1520:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "ReadSettings")
    End Sub
End Class
