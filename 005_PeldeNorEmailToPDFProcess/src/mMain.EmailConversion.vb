' Converts one source item into a PDF and then finishes it. Depending on the chosen export mode,
' attachments are converted, embedded, copied to a folder or listed for forwarding. The routine
' then applies the footer and password steps, renames temporary outputs to ".pdf" and reports the
' result to the companion process through messages. The single-item routine reads and rewrites
' module-level state (OriginDestinationFile, SourceFile, strAttachmentsTempFolderPath, blnForward,
' intChosenPDFExportFile, objGlobalSettings), so that state must be set before it is called. Its
' order matters: attachments are embedded and password action applied before the temporary
' attachment folder is removed and the output renamed, and only then is the interface told which
' file was generated. Errors go to subGlobalErrorHandler with the routine's name, while several
' delete and open steps run under On Error Resume Next so one failed file operation does not abort
' the item.
Imports System.ComponentModel
Imports System.ComponentModel.Component
Imports System.IO
Imports System.Threading
Imports PeldeNor.EmailToPDFHelper.mGlobal
Imports PeldeNor.EmailToPDFHelper.mInterProcess
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports PeldeNor.EmailToPDFHelper.mErrorHandling
Imports PeldeNor.EmailToPDFHelper.mWordAutomation
Imports PeldeNor.EmailToPDFHelper.mShellInfo


Partial Module mMain

#Region "Global Variables"


#End Region

#Region "PDF Copy function from base file"

    ''' <summary>
    ''' Turns a temporary output path into a ".pdf" file in the same folder and returns the new full
    ''' path. A path ending ".pdf.tmp" gets its target name from GetFilePathWithoutExtensionGeneric.
    ''' Any other path not ending ".pdf" gets ".pdf" appended; for example, "C:\out\Mail.tmp" is
    ''' renamed to its file name plus ".pdf", and a leftover "C:\out\Mail.tmp.pdf" is deleted first.
    ''' A path that does not exist or already ends in ".pdf" is returned unchanged.
    ''' </summary>
    Public Function RenameOutputTmpToPdf(ByVal strTempPath As String) As String
10:     On Error GoTo L1
        'If Generated Output file is a TMP file which means its a VB6.TMP file then rename it to PDF
        'the output file might be a path that needs to be renamed
        'strTempPath = Last folder in path is a file with TMP extension
20:     Dim strRenameOutputTmpToPdfRet As String : strRenameOutputTmpToPdfRet = strTempPath

30:     Dim strTargetFilePath As String = ""
40:     Dim strTargetFileName As String = ""
50:     Dim strTempFilename As String = ""

60:     If My.Computer.FileSystem.FileExists(strTempPath) Then
70:         If Right(LCase(strTempPath), 8) = ".pdf.tmp" Then
                'Default from Word Macro
80:             strTempFilename = GetFilePathWithoutExtensionGeneric(strTempPath)
90:             strTargetFileName = fncGetFileName(strTempFilename)

100:            If My.Computer.FileSystem.FileExists(strTempFilename) Then
110:                On Error Resume Next
120:                SafeFileDelete(strTempFilename)
                    ' A failed delete is skipped; later failures reach L1 again.
                    Err.Clear()
                    On Error GoTo L1
130:            End If
140:            If My.Computer.FileSystem.FileExists(strTempPath) Then
150:                My.Computer.FileSystem.RenameFile(strTempPath, strTargetFileName)
160:                strTargetFilePath = fncGetFolderPath(strTempPath)
170:                strRenameOutputTmpToPdfRet = mPDFMerger.fncClearEndSlash(strTargetFilePath) & "\" & strTargetFileName
180:            End If
190:        ElseIf Right(LCase(strTempPath), 4) <> ".pdf" Then
200:            strTargetFileName = fncGetFileName(strTempPath) & ".pdf"
210:            strTempFilename = strTempPath & ".pdf"
220:            If My.Computer.FileSystem.FileExists(strTempFilename) Then
230:                On Error Resume Next
240:                SafeFileDelete(strTempFilename)
                    ' As in the ".pdf.tmp" branch, if the stale target could not be deleted, the
                    ' RenameFile below raises because the name is taken, and control reaches L1.
                    Err.Clear()
                    On Error GoTo L1
250:            End If

260:            If My.Computer.FileSystem.FileExists(strTempPath) Then
270:                My.Computer.FileSystem.RenameFile(strTempPath, strTargetFileName)
280:                strTargetFilePath = fncGetFolderPath(strTempPath)
290:                strRenameOutputTmpToPdfRet = mPDFMerger.fncClearEndSlash(strTargetFilePath) & "\" & strTargetFileName
300:            End If
310:        End If
320:    End If
330:    Return strRenameOutputTmpToPdfRet
340:    Exit Function
' The handler reports both paths. The function then returns the input path.
L1:
350:    subGlobalErrorHandler(Err.Description & vbNewLine & "Outputfile=" & strTempPath & vbNewLine & "strFinalPDFName=" & strTargetFileName, Err.Number, Erl, "FileToPDFMain.RenameOutputTmpToPdf")
        ' Because the input path comes back on failure, callers that assign the result to their
        ' path variable, such as the attachment-list loop, keep a usable entry instead of an empty
        ' one.
        Return strTempPath
    End Function

    ''' <summary>
    ''' Reads the HTML file and maps each image reference to a file in the HTML file's folder
    ''' through GetAllImagesUrlsFromHTML. Each existing JPEG or JPG is first rotated from its EXIF
    ''' tag. When IsImageWiderThan600Pixel reports a wide image, it also returns a width and height,
    ''' which UpdateHTMLBodyWith writes into that reference. The HTML is written back only if at
    ''' least one image was changed. If the folder cannot be resolved, ImageDirectory stays empty
    ''' and the function exits without touching the file.
    ''' </summary>
    Private Function FixInlineImagesResolution(ByVal strHTMLFile As String) As Boolean
10:     On Error GoTo L0
20:     Dim ResizeInlineImagesWider As Boolean = False
30:     Dim strHTMLString As String

40:     Dim ImageDirectory As String = ""
50:     On Error Resume Next
60:     ImageDirectory = My.Computer.FileSystem.GetDirectoryInfo(fncGetFolderPath(strHTMLFile)).FullName
70:     If ImageDirectory = "" Then Exit Function

80:     strHTMLString = My.Computer.FileSystem.ReadAllText(strHTMLFile)

90:     Dim AbsoluteCidUrlImages As Dictionary(Of String, String) = New Dictionary(Of String, String)
100:    AbsoluteCidUrlImages = GetAllImagesUrlsFromHTML(strHTMLString, ImageDirectory)

110:    If AbsoluteCidUrlImages IsNot Nothing Then
120:        If AbsoluteCidUrlImages.Count > 0 Then
130:            Dim ValueImagePath As String
140:            Dim KeyCidUrl As String
150:            Dim intMsoImageWidth As Integer = 0
160:            Dim strExtension As String = ""
170:            Dim intMsoImageHeight As Integer = 0
180:            For Each KeyCidUrl In AbsoluteCidUrlImages.Keys
190:                ValueImagePath = AbsoluteCidUrlImages.Item(KeyCidUrl)
200:                If My.Computer.FileSystem.FileExists(ValueImagePath) Then
210:                    strExtension = mFileHandling.GetExtensionNameWithoutDotFromFileName(ValueImagePath)
220:                    If LCase(strExtension) = "jpeg" Or LCase(strExtension) = "jpg" Then
230:                        mPDFMerger.RotateJPEGFromExifTag(ValueImagePath)
240:                    End If

250:                    If IsImageWiderThan600Pixel(ValueImagePath, intMsoImageWidth, intMsoImageHeight) Then
260:                        ResizeInlineImagesWider = True
270:                        strHTMLString = UpdateHTMLBodyWith(strHTMLString, KeyCidUrl, ValueImagePath, intMsoImageWidth, intMsoImageHeight)
280:                    End If

290:                End If
300:            Next
310:            If ResizeInlineImagesWider Then
320:                My.Computer.FileSystem.WriteAllText(strHTMLFile, strHTMLString, False)
330:            End If
340:        End If
350:    End If
360:    Exit Function
' Only errors raised before On Error Resume Next takes effect arrive here; after that point,
' failures in reading, resizing or writing are passed over and the loop continues.
L0:
370:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.FixInlineImagesResolution")
    End Function

    ''' <summary>
    ''' Embeds the attachments that GetUnsupportedAttachmentsInfo picks from the folder into an
    ''' existing PDF, leaving the others to the conversion steps. The password is passed ByRef, so a
    ''' value set during embedding carries back to the caller's variable. The path returned by the
    ''' embed call is discarded here, unlike in EmbedAttachmentsFromFolderToPdf.
    ''' </summary>
    Public Sub EmbedUnsupportedAttachmentsToPdf(ByVal strAttachmentsTempFolderPath As String, ByVal OriginDestinationFile As String, Optional ByRef correctPassword As String = "")
        On Error GoTo L0
        ' With no folder path there is nothing to look up, and the PDF is left as it is.
        If strAttachmentsTempFolderPath = "" Then Exit Sub

20:     Dim strAttachmentList() As String
30:     strAttachmentList = GetUnsupportedAttachmentsInfo(strAttachmentsTempFolderPath)
40:     mPDFMerger.EmbedAttachmentToExistingPdfFile(OriginDestinationFile, strAttachmentList, "", 1, "", correctPassword, False)
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.EmbedUnsupportedAttachmentsToPdf")
    End Sub

    ''' <summary>
    ''' Embeds every file found in the folder, without filtering, into the PDF and returns the path
    ''' that EmbedAttachmentToExistingPdfFile hands back, which callers should use from then on. An
    ''' empty folder path or a folder with no files returns the input path unchanged.
    ''' </summary>
    Public Function EmbedAttachmentsFromFolderToPdf(ByVal strTempFolder As String, ByVal OriginDestinationFile As String, Optional ByRef SuccessPassword As String = "", Optional ByVal blnSourceNameFromFileName As Boolean = False) As String
10:     On Error GoTo L0
20:     If strTempFolder <> "" Then
30:         Dim strTempFolderFiles() As String
40:         strTempFolderFiles = GetAllFilesInArrayFromFolder(strTempFolder)
50:         If strTempFolderFiles.Count > 0 Then
60:             OriginDestinationFile = mPDFMerger.EmbedAttachmentToExistingPdfFile(OriginDestinationFile, strTempFolderFiles, "", 1, "", SuccessPassword, False)
70:         End If
80:     End If
90:     Return OriginDestinationFile
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.EmbedAttachmentsFromFolderToPdf")
    End Function


    ''' <summary>
    ''' Runs the whole pipeline for one item. It generates the output with
    ''' fncConvertRTF2WordDocuments, optionally cuts it to two pages, converts attachments to
    ''' separate PDFs except in the two embedding modes, and adds the footer. Next it handles
    ''' attachments by mode, applies password action, removes temporary folders and renames the
    ''' outputs. Finally it either tells the interface with DOC_GENERATED or, when forwarding,
    ''' writes an XML index file and sends ATTACH_PDFS_TO_FORWARD_MAIL with its path. The main path,
    ''' attachment list and subject/ID fields are separated by "|", and attachment paths are joined
    ''' by new lines.
    ''' </summary>
    Public Sub ProcessSinglePdfConversion(ByRef BackgroundWorker1 As BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs)
10:     Dim strAttachmentsPDFList As String = ""
20:     Dim strAttachmentsPDFListToForward As String = ""
30:     Dim strAttachmentFolderToPush As String = ""
        ' Starts empty and follows the main file through every PDF step.
        ' EmbedUnsupportedAttachmentsToPdf receives it ByRef, so a value it sets reaches the later
        ' ProcessPasswordAction call. The separate attachment PDF in the without-attachments mode
        ' is given an empty string instead.
        Dim strAttachmentPasswords As String = ""
40:     Dim strMessage As String = ""


50:     On Error GoTo L0
60:     If OriginDestinationFile <> "" Then
            'If ConvertOnlyEmails=True then the rtf encoded body of the email must be converted to .pdf only
70:         Dim blnConvertOnlyEmails As Boolean
80:         If intChosenPDFExportFile = enPDFExportMode.FilesFoldersEmailsToPdfPerAttachment Then
90:             blnConvertOnlyEmails = True
100:        End If

            'Generate the desired format from existing object - either DOCX (Word) or TXT (Notepad) or original format (HTML, RTF)
110:        OriginDestinationFile = Trim(fncConvertRTF2WordDocuments(SourceFile, OriginDestinationFile, intOriginFileFormat, blnConvertOnlyEmails, True, 0, 0, blnAdvancedMode))
120:        If Not My.Computer.FileSystem.FileExists(OriginDestinationFile) Then
130:            Threading.Thread.Sleep(1000)
140:        End If

            'Check if we are using a trial version that we need to modify the file first page
150:        If objGlobalSettings.int2PagesPDF Then
160:            Dim objPDFManipulation2 As PdfManipulation2 : objPDFManipulation2 = New PdfManipulation2
170:            objPDFManipulation2.Only2Pages(OriginDestinationFile, strAttachmentPasswords)
180:            objPDFManipulation2 = Nothing
190:        End If

200:        If OriginDestinationFile = "" Then
                ' This is only a debug-mode notice: the quoted path is always empty here, and
                ' processing is not stopped.
                If blnDebugMode Then MsgBox("Error 103 - PDF file Failed to be generated from Word '" & OriginDestinationFile & "'")
            End If
            'strAttachmentsPDFList is the list of PDF Attachments created separately
            'strAttachmentsPDFListToForward is a list of PDF attachments to add to email shell defined for future versions
210:        If intChosenPDFExportFile <> enPDFExportMode.FilesToPDFsWithAttachments And intChosenPDFExportFile <> enPDFExportMode.EmbedAttachmentsIntoEMailPdf Then
220:            strAttachmentsPDFList = AttachmentsToPDF(OriginDestinationFile, strAttachmentsTempFolderPath, intOriginFileFormat, BackgroundWorker1, e, 1, "", blnForward, blnAdvancedMode, "", False, 0, strAttachmentFolderToPush)
230:        End If

            ' The footer is stamped on the main file before any embedding or password action.
            ' After the footer, the branch below chooses by mode. In the emails-only mode,
            ' unsupported attachments are embedded and password action runs with True.
            ' FilesToPDFsWithAttachments embeds every attachment listed by GetAttachmentsInfo.
            ' EmbedAttachmentsIntoEMailPdf copies attachments to a folder, or collects their paths
            ' when forwarding. Other modes embed only unsupported attachments, into the separate
            ' attachment PDF when it exists.
            mPDFMerger.AddPageNumberAndFooterCaption(OriginDestinationFile, False, strAttachmentPasswords)

            'strFilename is embedded in DOC_GENERATED communication between application. It is the main file generated not the PDF Attachment
240:        Dim strFileName As String : strFileName = ""
250:        Dim strWordFormat As String : strWordFormat = getDocumentFormatName(intOriginFileFormat)
260:        Dim blnWordGenerated As Boolean : blnWordGenerated = False

270:        If strAttachmentsPDFList <> "" Then
                'Word File was generated before PDF Attachments and blnAppendToExistingPDF=True
280:            If My.Computer.FileSystem.FileExists(strAttachmentsPDFList) Then
290:                blnWordGenerated = True
300:                strFileName = strAttachmentsPDFList
310:            End If
320:        Else
330:            If My.Computer.FileSystem.FileExists(OriginDestinationFile) Then
340:                blnWordGenerated = True
350:                strFileName = OriginDestinationFile
360:            End If
370:        End If

380:        If blnConvertOnlyEmails Then
390:            If OriginDestinationFile <> "" Then
                    'Remove Attachments if they can't be added as attachment files in word. Attach those only in PDF part
400:                If blnDebugMode Then
410:                    If My.Computer.FileSystem.FileExists(OriginDestinationFile) Then
420:                        MsgBox("Error 104 - OriginDestinationFile exists before sanitized action '" & OriginDestinationFile & "'")
430:                    End If
440:                End If

                    'Sanitize any attachments with potential macros or ActiveX
450:                If OriginDestinationFile <> "" Then
460:                    EmbedUnsupportedAttachmentsToPdf(strAttachmentsTempFolderPath, OriginDestinationFile, strAttachmentPasswords)
480:                    OriginDestinationFile = ProcessPasswordAction(OriginDestinationFile, True, strAttachmentPasswords)
490:                End If

500:                strFileName = fncGetFileName(OriginDestinationFile)
510:            End If
520:        Else
530:            If strAttachmentsTempFolderPath <> "" Then
                    'Copy Attachments to the same folder then merge
540:                If intChosenPDFExportFile = enPDFExportMode.FilesToPDFsWithAttachments Then
550:                    Dim varStrAttachmentList() As String
560:                    Dim lngListCount As Integer = 0
570:                    varStrAttachmentList = GetAttachmentsInfo(strAttachmentsTempFolderPath, lngListCount)
580:                    If lngListCount > 0 Then
590:                        mPDFMerger.EmbedAttachmentToExistingPdfFile(OriginDestinationFile, varStrAttachmentList, "", 1, "", strAttachmentPasswords, False)
600:                    End If
610:                ElseIf intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsIntoEMailPdf Then
620:                    Dim varStrAttachmentList() As String
630:                    Dim strPdfOriginDestinationFolder As String = ""
640:                    strPdfOriginDestinationFolder = fncGetFolderPath(OriginDestinationFile)
650:                    varStrAttachmentList = GetAttachmentsInfo(strAttachmentsTempFolderPath, 0)
660:                    If blnForward = False Then
670:                        If objGlobalSettings.intOutputToSubFolder Then
680:                            Dim strAttachmentList As String = ""
690:                            Dim strOutlookItemName As String = ""
700:                            strOutlookItemName = mFileHandling.GetFileNameWithoutExtension(mFileHandling.GetFolderNameFromPath(OriginDestinationFile))
710:                            strAttachmentList = mPDFMerger.fncClearEndSlash(strPdfOriginDestinationFolder) & "\" & strOutlookItemName
720:                            If objGlobalSettings.intOutputEmailPDFToSubFolder Then
730:                                strAttachmentList = mFileHandling.GetTruncatedFullFolderPath(strAttachmentList, Len("_PDFs"))
                                    'SaveAttachments to "<OriginDestinationFolder>\..name...\PDFs"
740:                                strPdfOriginDestinationFolder = mPDFMerger.fncClearEndSlash(strAttachmentList) & "_PDFs"
750:                            Else
760:                                strAttachmentList = mFileHandling.GetTruncatedFullFolderPath(strAttachmentList, Len("_Attachments"))
                                    'SaveAttachments to "<OriginDestinationFolder>\..name...\Attachments"
770:                                strPdfOriginDestinationFolder = mPDFMerger.fncClearEndSlash(strAttachmentList) & "_Attachments"
780:                            End If

790:                            strAttachmentFolderToPush = strPdfOriginDestinationFolder
800:                        End If

                            'Copy Attachments to target folder
810:                        mPDFMerger.CopyAttachmentsToDestinationFolder(strPdfOriginDestinationFolder, varStrAttachmentList, strAttachmentPrefix)
820:                    Else
830:                        For Each Attachment As String In varStrAttachmentList
840:                            If strAttachmentsPDFListToForward = "" Then
850:                                strAttachmentsPDFListToForward = Attachment
860:                            Else
870:                                strAttachmentsPDFListToForward = strAttachmentsPDFListToForward & vbNewLine & Attachment
880:                            End If
890:                        Next
900:                    End If
910:                Else
920:                    If intChosenPDFExportFile = enPDFExportMode.FilesToPDFsWithoutAttachments Then
930:                        If My.Computer.FileSystem.FileExists(strAttachmentsPDFList) Then
940:                            EmbedUnsupportedAttachmentsToPdf(strAttachmentsTempFolderPath, strAttachmentsPDFList)
950:                        Else
960:                            EmbedUnsupportedAttachmentsToPdf(strAttachmentsTempFolderPath, OriginDestinationFile, strAttachmentPasswords)
970:                        End If
980:                    Else
990:                        EmbedUnsupportedAttachmentsToPdf(strAttachmentsTempFolderPath, OriginDestinationFile, strAttachmentPasswords)
1000:                   End If
1010:               End If
1020:           End If

1040:           OriginDestinationFile = ProcessPasswordAction(OriginDestinationFile, False, strAttachmentPasswords)

1050:           If intChosenPDFExportFile = enPDFExportMode.FilesToPDFsWithoutAttachments Then
1060:               mPDFMerger.AddPageNumberAndFooterCaption(strAttachmentsPDFList, False, "")
1070:               strAttachmentsPDFList = ProcessPasswordAction(strAttachmentsPDFList, False, "")
1080:           End If
1090:       End If

            'Cleanup Folder temporary for RTF File Generation
1100:       subDeleteTempFilesFolder(SourceFile)

1110:       If intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsIntoEMailPdf And blnForward Then
1120:           'Delay deleting after reading PDFAttachments from folder before they are pushed to other folder
            Else
1130:           On Error Resume Next
1140:           If My.Computer.FileSystem.DirectoryExists(strAttachmentsTempFolderPath) Then
1150:               My.Computer.FileSystem.DeleteDirectory(strAttachmentsTempFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
1160:           End If
1170:           Err.Clear()
                ' Restores normal handling, so errors in the rename and move steps below reach L0
                ' instead of being passed over.
                On Error GoTo L0
1180:       End If

            'Rename Output TMP to PDF
            Dim strOriginBeforeRename As String = OriginDestinationFile
1190:       OriginDestinationFile = RenameOutputTmpToPdf(OriginDestinationFile)

1200:       If Not blnForward Then
                'If Original application was not closed the folder could already be a final folder
1210:           If objGlobalSettings.intOutputToSubFolder <> 0 And objGlobalSettings.intOutputEmailPDFToSubFolder <> 0 Then
1220:               If strAttachmentFolderToPush <> "" Then
1230:                   If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderToPush) Then
1240:                       Dim destinationPath As String = ""
1250:                       destinationPath = mPDFMerger.fncClearEndSlash(strAttachmentFolderToPush) & "\" & fncGetFileName(OriginDestinationFile)
                            ' The move into the attachment folder happens only when both subfolder
                            ' settings are on and the embed mode set strAttachmentFolderToPush.
                            ' For example, with subfolder output on, a PDF in folder "C:\out\Mail"
                            ' moves into "C:\out\Mail_PDFs", a folder name that was truncated to
                            ' leave room for its suffix. The full target path is truncated again
                            ' here before the move.
                            destinationPath = mFileHandling.GetTruncatedFullFilePath(destinationPath)
1260:                       My.Computer.FileSystem.MoveFile(OriginDestinationFile, destinationPath)
                            ' strFileName is what DOC_GENERATED will report, so it follows the
                            ' file to its new place, but only when it held this full path. In the
                            ' emails-only mode it holds just a file name.
                            If strFileName = OriginDestinationFile Then strFileName = destinationPath
1270:                       OriginDestinationFile = destinationPath
1280:                   End If
1290:               End If
1300:           End If
1310:       End If

            '------- Renaming Output TMP to PDF For AttachmentsPDFlist
            Dim strAttachmentsPDFListBeforeRename As String = strAttachmentsPDFList
1320:       If intChosenPDFExportFile <> enPDFExportMode.FilesToPDFsWithoutAttachments Then
1330:           If InStr(strAttachmentsPDFList, vbNewLine) > 0 Then
1340:               Dim strAttachmentIdx As String = ""
1350:               Dim strAttachmentsPDFMergeList As Object = Nothing
1360:               strAttachmentsPDFMergeList = Split(strAttachmentsPDFList, vbNewLine)
1370:               strAttachmentsPDFList = ""
1380:               For Each strAttachmentIdx In strAttachmentsPDFMergeList
1390:                   strAttachmentIdx = RenameOutputTmpToPdf(strAttachmentIdx)
1400:                   If strAttachmentsPDFList = "" Then
1410:                       strAttachmentsPDFList = strAttachmentIdx
1420:                   Else
1430:                       strAttachmentsPDFList = strAttachmentsPDFList & vbNewLine & strAttachmentIdx
1440:                   End If
1450:               Next
1460:           Else
1470:               If My.Computer.FileSystem.FileExists(strAttachmentsPDFList) Then
1480:                   strAttachmentsPDFList = RenameOutputTmpToPdf(strAttachmentsPDFList)
1490:               Else
1500:                   strAttachmentsPDFList = ""
1510:               End If
1520:           End If
1530:       Else
1540:           strAttachmentsPDFList = RenameOutputTmpToPdf(strAttachmentsPDFList)
1550:       End If

            'Inform Interface for display only
1560:       If blnWordGenerated And blnForward = False Then
                ' strFileName was captured before the renames, so it is matched against the values
                ' saved beforehand: the full main path, the bare main file name from the
                ' emails-only mode, or the attachment list. Whichever one matches is swapped for
                ' its renamed form, and anything else is reported as it was.
                If strFileName = strOriginBeforeRename Then
                    ' The renamed path returned by RenameOutputTmpToPdf, or the moved path when
                    ' the file was pushed into the attachment folder.
                    strFileName = OriginDestinationFile
                ElseIf strFileName = fncGetFileName(strOriginBeforeRename) Then
                    ' The emails-only mode reports a bare file name, so the new bare name is
                    ' reported too.
                    strFileName = fncGetFileName(OriginDestinationFile)
                ElseIf strFileName = strAttachmentsPDFListBeforeRename Then
                    ' When the attachment PDF was the main output, report the rebuilt list. That
                    ' list was split on new lines and each entry renamed separately. A single
                    ' entry that no longer exists was cleared, except in the without-attachments
                    ' mode, which renames it directly.
                    strFileName = strAttachmentsPDFList
                End If
1570:           Call subSendMessage("DOC_GENERATED|" & strWordFormat & "|" & strFileName & "|")

1580:           If objGlobalSettings.intOpenOutputFolder Then
1590:               Dim strOutputFolder As String : strOutputFolder = ""
1600:               strOutputFolder = fncGetFolderPath(OriginDestinationFile)
1610:               If My.Computer.FileSystem.DirectoryExists(strOutputFolder) Then
1620:                   Process.Start(strOutputFolder)
1630:               End If
1640:           End If

1650:           If objGlobalSettings.intOpenOutputFile Then
1660:               Dim strOutputFile As String : strOutputFile = ""
1670:               strOutputFile = OriginDestinationFile
1680:               If My.Computer.FileSystem.FileExists(strOutputFile) Then
1690:                   On Error Resume Next
1700:                   Process.Start(strOutputFile)
1710:                   Err.Clear()
1720:               End If
1730:           End If
1740:       End If

1750:       If blnForward Then
1760:           If strAttachmentsPDFList = "" Then
1770:               strAttachmentsPDFList = strAttachmentsPDFListToForward
1780:           Else
1790:               strAttachmentsPDFList = strAttachmentsPDFList & vbNewLine & strAttachmentsPDFListToForward
1800:           End If
1810:           strXMLIndexContent = OriginDestinationFile & "|" & strAttachmentsPDFList & "|"
1820:           If EmailEntryID <> "" Then
1830:               strXMLIndexContent = strXMLIndexContent & strEmailSubjectFromAddin & "|" & EmailEntryID & "|" & EmailStoreID & "|"
1840:           End If
1850:           strXMLIndexFile = mPDFMerger.fncClearEndSlash(mFileHandling.GetWindowsTempEpoFolder()) & "\" & mFileHandling.GenerateRandomString(7) & ".xml"
1860:           My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)
1870:           strMessage = "ATTACH_PDFS_TO_FORWARD_MAIL|" & strXMLIndexFile & "|"
1880:           Call subSendMessage(strMessage)
1890:       End If

1900:   Else
1910:       If blnDebugMode Then
                ' Without a destination path, nothing is converted, no temporary folder is removed
                ' and no message is sent; the notice appears only in debug mode.
                MsgBox("Error 105 - OriginDestinationFile is empty '" & OriginDestinationFile & "'")
            End If
1920:   End If

1930:   Exit Sub
' An error abandons the rest of the sequence, so later cleanup, renaming and the DOC_GENERATED or
' forward message are skipped for this item.
L0:
1940:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ProcessSinglePdfConversion")
    End Sub

    ''' <summary>
    ''' Handles a batch by passing the shared source path and the forward, merge and append flags to
    ''' ProcessMultipleConversionToPdfsXml, which does the per-item work.
    ''' </summary>
    Public Sub ProcessMultipleConversionToPdfs(ByRef BackgroundWorker1 As BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs)
10:     On Error GoTo L0

        ' An empty SourceFile ends the call without doing anything or raising an error.
        If SourceFile <> "" Then
            ProcessMultipleConversionToPdfsXml(SourceFile, blnForward, blnMergeItemsToPDF, BackgroundWorker1, e, blnAppendToExistingPDF)
        End If

270:    Exit Sub
L0:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ProcessMultipleConversionToPdfs")
    End Sub

#End Region


End Module
