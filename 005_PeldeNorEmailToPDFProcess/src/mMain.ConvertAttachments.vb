' Turns the files in one email's attachment folder into PDFs, then leaves them as separate files,
' merges them into one attachments PDF, or merges them into the email's own PDF, depending on the
' module-level export mode. ConvertAttachmentsToPDF chooses the order from the ReorderList.txt
' entries or the folder listing, reports progress on the BackgroundWorker, and stops when
' cancellation is pending. It hands each file to toPDF and skips any empty result. toPDF picks a
' target path and a converter by file type, and the ExtLst.txt entries reach it as names of web
' images to leave unconverted. Both functions read shared module state: intChosenPDFExportFile,
' strAttachmentPrefix, strEmailSubjectFromAddin and the global settings.
Imports PeldeNor.EmailToPDFHelper
Imports System.IO

Partial Module mMain

#Region "Publicly Accessible Procedures"

    ''' <summary>
    ''' Converts every attachment in strAttachmentFolderPath and returns either the merged PDF path
    ''' (none when they are merged into the email's own PDF, which the caller holds already)
    ''' or, in IndividualFiles mode, the produced PDF paths joined by CRLF. Order comes from
    ''' ReorderList.txt when it has entries. Otherwise every file in the folder is used except
    ''' ExtLst.txt and ReorderList.txt; those two still count in the progress totals.
    ''' intConvertedPdfs is reset only when the folder exists, so for a missing folder it keeps the
    ''' caller's value and the list stays empty. strSourceFilesInFolder receives one "Attachment:
    ''' name" line per converted file, plus the email line when merging with the body. The naming
    ''' number given to toPDF differs between the loops: the reorder loop passes the count of
    ''' supported non-child attachments, while the folder loop passes the raw file position. That
    ''' count grows only for supported files that IsChildAttachment does not match against the name
    ''' of the last counted output.
    ''' </summary>
    Public Function ConvertAttachmentsToPDF(ByVal strAttachmentFolderPath As String, ByVal strDestinationFolderPath As String, ByVal strEmailPDFFilePath As String, ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs, ByVal intEmailCounter As Integer, ByVal blnLocalForward As Boolean, ByVal blnAdvancedMode As Boolean, Optional ByRef strSourceFilesInFolder As String = "", Optional ByVal blnOutputRawPDFOnly As Boolean = False, Optional ByRef intConvertedPdfs As Integer = 0)
10:     On Error GoTo ErrorHandler

20:     Dim objDirInfo As DirectoryInfo
30:     Dim objFileInfo As FileInfo
40:     Dim strSourceFilePath As String = ""
50:     Dim strPDFFileList As String = ""
60:     Dim strEmailPurposeSummary As String = ""
70:     Dim strConsolidatedAttachmentPath As String = ""

80:     'consolidation of attachments
90:     Dim blnCreateConsolidatedAttachments As Boolean = False
100:    Dim strConsolidateAttachmentPURPOSE As String = ""
110:    Dim strMergedAttachmentsFilePath As String = ""

120:    Dim strMessage As String
130:    Dim lngCounter As Integer = 0
140:    Dim lngNumberOfFiles As Integer = 0

        'sorting of attachments
150:    Dim strExtLstPath As String = ""
160:    Dim strExtLstText As String = ""
170:    Dim dicAttachment As New cSingleList
180:    Dim strReorderListPath As String
190:    Dim strReorderListText As String = ""
200:    Dim dicAttachmentViaReorderList As New cSingleList
210:    Dim strAttachmentName As String
220:    Dim strAttachmentOfEmailSubjectOrFilename As String = ""
230:    Dim strParentFileName As String = ""
240:    Dim intSupportedAttachmentCount As Integer = 0
250:    Dim blnAddAttachmentCount As Boolean = False

260:    If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) = True Then

270:        strExtLstPath = mPDFMerger.fncClearEndSlash(strAttachmentFolderPath) & "\" & "ExtLst.txt"
280:        strReorderListPath = mPDFMerger.fncClearEndSlash(strAttachmentFolderPath) & "\" & "ReorderList.txt"

290:        If My.Computer.FileSystem.FileExists(strExtLstPath) = True Then
300:            strExtLstText = My.Computer.FileSystem.ReadAllText(strExtLstPath)
310:            dicAttachment.FromString(strExtLstText, vbCrLf)
320:        End If

330:        If My.Computer.FileSystem.FileExists(strReorderListPath) = True Then
340:            strReorderListText = My.Computer.FileSystem.ReadAllText(strReorderListPath)
350:            dicAttachmentViaReorderList.FromString(strReorderListText, vbCrLf)
360:        End If

370:        objDirInfo = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

380:        If objDirInfo IsNot Nothing Then

390:            intConvertedPdfs = 0

                'SORTING CHECK - REORDER LIST
400:            If dicAttachmentViaReorderList.dicList.Count > 0 Then

410:                lngNumberOfFiles = dicAttachmentViaReorderList.dicList.Count

420:                For Each strValue As String In dicAttachmentViaReorderList.dicList.Values

430:                    blnAddAttachmentCount = False
440:                    objFileInfo = My.Computer.FileSystem.GetFileInfo(strValue)

450:                    If objFileInfo IsNot Nothing Then

460:                        lngCounter = lngCounter + 1

                            'Stop processing if FileWatcher Background thread requests cancellation
470:                        If BackgroundWorker1.CancellationPending Then
480:                            e.Cancel = True
490:                            Exit For
500:                        End If

510:                        strMessage = "Processing attachments of Email " & intEmailCounter & " : " & lngCounter & " of " & lngNumberOfFiles

520:                        BackgroundWorker1.ReportProgress(lngCounter, New mFileHandling.ControlWithText(strMessage, lngNumberOfFiles, True, ""))

                            'get parent's file name
530:                        strParentFileName = mFileHandling.fncGetFileName(objFileInfo.Name)

                            'OK, check if this file is supported
540:                        If mFileFormats.IsSupportedSourceFileFormat(strParentFileName) = True And mFileFormats.IsExemptedFileFormat(strParentFileName) = False Then

                                'OK, to address the issue where attachment with custom name highlighted (Case 7783) and 
                                'ensure that the correct displayed name of the pdf is displayed even for custom name emails with non-supported parent attachments, 
550:                            If Not IsChildAttachment(strParentFileName, strAttachmentOfEmailSubjectOrFilename) Then
560:                                intSupportedAttachmentCount = intSupportedAttachmentCount + 1
570:                                blnAddAttachmentCount = True
580:                            End If

590:                        End If

600:                        strSourceFilePath = toPDF(objFileInfo, strDestinationFolderPath, dicAttachment, blnAdvancedMode, blnOutputRawPDFOnly, intSupportedAttachmentCount)

610:                        If strSourceFilePath <> "" Then

                                'log attachment pdf content if any for later merging to the email body pdf
620:                            If intChosenPDFExportFile = mGlobal.enPDFExportMode.IndividualFiles Then
630:                                If mGlobal.objGlobalSettings.AddEmailBodyToIndividualPDFAttachment Then

                                        ' Each converted file is merged with the email PDF right
                                        ' away, before its path joins strPDFFileList. The
                                        ' pipe-delimited fields use the same slots as the final
                                        ' merge call. The email PDF takes the slot where that call
                                        ' passes the file list, and the attachment PDF takes the
                                        ' slot where it passes the consolidated path. This
                                        ' constant fills the last text slot. The flag is fixed at
                                        ' Math.Abs(-1) = 1, the value the final call sends when
                                        ' blnCreateConsolidatedAttachments is True, because
                                        ' CInt(True) is -1. When intEmailAtEnd is nonzero, the
                                        ' caption puts the attachment line first.
                                        Const strProgramName As String = "CORN"
640:                                    Dim strEmailName As String = "Email: " & strEmailSubjectFromAddin
650:                                    strAttachmentName = "Attachment: " & objFileInfo.Name
660:                                    If mGlobal.objGlobalSettings.intEmailAtEnd Then
670:                                        strAttachmentName = strAttachmentName & vbCrLf & strEmailName
680:                                    Else
690:                                        strAttachmentName = strEmailName & vbCrLf & strAttachmentName
700:                                    End If

710:                                    Dim strArgumentParam As String = ""

720:                                    strArgumentParam = mWordAutomation.EncodeFriendlyCommandParameter(strEmailPDFFilePath) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strAttachmentName) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strSourceFilePath) & "|" & mGlobal.objGlobalSettings.intEmailAtEnd & "|0|" & Math.Abs(-1) & "|0|" & strProgramName & "|"

730:                                    mPDFMerger.PerformPDFMerger(strArgumentParam, "")

740:                                End If

750:                            End If

760:                            If strPDFFileList = "" Then
                                    'put first part
770:                                strPDFFileList = strSourceFilePath
780:                            Else
                                    'add parts one below the other
790:                                strPDFFileList = strPDFFileList & vbCrLf & strSourceFilePath
800:                            End If

810:                            intConvertedPdfs = intConvertedPdfs + 1

                                'append name of file on text
820:                            If strEmailPurposeSummary = "" Then
830:                                strEmailPurposeSummary = "Attachment: " & objFileInfo.Name
840:                            Else
850:                                strEmailPurposeSummary = strEmailPurposeSummary & vbCrLf & "Attachment: " & objFileInfo.Name
860:                            End If

870:                        End If

880:                        If blnAddAttachmentCount Then strAttachmentOfEmailSubjectOrFilename = mFileHandling.fncGetFileName(strSourceFilePath)

890:                    End If

900:                    'next attachment in the reorder list
910:                Next

920:            Else

930:                lngNumberOfFiles = objDirInfo.GetFiles.Count

940:                For Each objFileInfo In objDirInfo.GetFiles

950:                    blnAddAttachmentCount = False

960:                    lngCounter = lngCounter + 1

                        'Stop processing if FileWatcher Background thread requests cancellation
970:                    If BackgroundWorker1.CancellationPending Then
980:                        e.Cancel = True
990:                        Exit For
1000:                   End If

1010:                   If objFileInfo.Name <> "ExtLst.txt" And objFileInfo.Name <> "ReorderList.txt" Then

1020:                       strMessage = "Processing attachments of Email " & intEmailCounter & " : " & lngCounter & " of " & lngNumberOfFiles

1030:                       BackgroundWorker1.ReportProgress(lngCounter, New mFileHandling.ControlWithText(strMessage, lngNumberOfFiles, True, ""))

                            'get parent's file name
1040:                       strParentFileName = mFileHandling.fncGetFileName(objFileInfo.Name)

                            'OK, check if this file is supported
1050:                       If mFileFormats.IsSupportedSourceFileFormat(strParentFileName) = True And mFileFormats.IsExemptedFileFormat(strParentFileName) = False Then

                                'OK, to address the issue where attachment with custom name highlighted (Case 7783) and 
                                'ensure that the correct displayed name of the pdf is displayed even for custom name emails with non-supported parent attachments, 
1060:                           If Not IsChildAttachment(strParentFileName, strAttachmentOfEmailSubjectOrFilename) Then
1070:                               intSupportedAttachmentCount = intSupportedAttachmentCount + 1
1080:                               blnAddAttachmentCount = True
1090:                           End If

1100:                       End If

1110:                       strSourceFilePath = toPDF(objFileInfo, strDestinationFolderPath, dicAttachment, blnAdvancedMode, blnOutputRawPDFOnly, lngCounter)

1120:                       If strSourceFilePath <> "" Then

                                'log attachment pdf content if any for later merging to the email body pdf
1130:                           If intChosenPDFExportFile = mGlobal.enPDFExportMode.IndividualFiles Then
1140:                               If mGlobal.objGlobalSettings.AddEmailBodyToIndividualPDFAttachment Then

                                        ' This is the same per-file merge as in the reorder loop.
                                        ' Here toPDF gets lngCounter, which also advances for
                                        ' ExtLst.txt, ReorderList.txt and unsupported files. For
                                        ' example, if GetFiles returns ExtLst.txt, a.docx and
                                        ' b.png in that order, the two attachments are named with
                                        ' 2 and 3. The reorder loop would pass 1 and 2 if both are
                                        ' supported and neither matches IsChildAttachment.
                                        ' Cancellation is checked before the helper-file name
                                        ' filter, so a helper file can also be the point where
                                        ' processing stops.
                                        Const strProgramName As String = "CORN"
1150:                                   Dim strEmailName As String = "Email: " & strEmailSubjectFromAddin
1160:                                   strAttachmentName = "Attachment: " & objFileInfo.Name
1170:                                   If mGlobal.objGlobalSettings.intEmailAtEnd Then
1180:                                       strAttachmentName = strAttachmentName & vbCrLf & strEmailName
1190:                                   Else
1200:                                       strAttachmentName = strEmailName & vbCrLf & strAttachmentName
1210:                                   End If

1220:                                   Dim strArgumentParam As String = ""

1230:                                   strArgumentParam = mWordAutomation.EncodeFriendlyCommandParameter(strEmailPDFFilePath) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strAttachmentName) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strSourceFilePath) & "|" & mGlobal.objGlobalSettings.intEmailAtEnd & "|0|" & Math.Abs(-1) & "|0|" & strProgramName & "|"

1240:                                   mPDFMerger.PerformPDFMerger(strArgumentParam, "")

1250:                               End If

1260:                           End If

1270:                           If strPDFFileList = "" Then
                                    'put first part
1280:                               strPDFFileList = strSourceFilePath
1290:                           Else
                                    'add parts one below the other
1300:                               strPDFFileList = strPDFFileList & vbCrLf & strSourceFilePath
1310:                           End If

1320:                           intConvertedPdfs = intConvertedPdfs + 1

                                'append name of file on text
1330:                           If strEmailPurposeSummary = "" Then
1340:                               strEmailPurposeSummary = "Attachment: " & objFileInfo.Name
1350:                           Else
1360:                               strEmailPurposeSummary = strEmailPurposeSummary & vbCrLf & "Attachment: " & objFileInfo.Name
1370:                           End If

1380:                       End If

1390:                       If blnAddAttachmentCount Then strAttachmentOfEmailSubjectOrFilename = mFileHandling.fncGetFileName(strSourceFilePath)

1400:                   End If

1410:                   'next file in the attachment folder
1420:               Next

1430:           End If

1440:       End If

1450:       objDirInfo = Nothing

1460:   End If

1470:   If intChosenPDFExportFile = mGlobal.enPDFExportMode.AllAvailableAttachmentsIntoOne Then
            'proceed with consolidation
1480:       strConsolidatedAttachmentPath = mPDFMerger.fncClearEndSlash(strDestinationFolderPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strEmailPDFFilePath) & "_AttachmentsMerged.pdf"
1490:       mFileHandling.SafeFileDelete(strConsolidatedAttachmentPath)

1500:       blnCreateConsolidatedAttachments = False
1510:       strConsolidateAttachmentPURPOSE = strEmailPDFFilePath

1520:   ElseIf intChosenPDFExportFile = mGlobal.enPDFExportMode.BothAttachmentsAndEmail Or intChosenPDFExportFileChild = mGlobal.enPDFExportMode.BothAttachmentsAndEmail Then

1530:       strConsolidatedAttachmentPath = strEmailPDFFilePath

1540:       blnCreateConsolidatedAttachments = True

1550:       strConsolidateAttachmentPURPOSE = ""

1560:       Dim strProgName As String = "Email: " & strEmailSubjectFromAddin

1570:       If mGlobal.objGlobalSettings.intEmailAtEnd Then
1580:           strEmailPurposeSummary = strEmailPurposeSummary & vbCrLf & strProgName
1590:       Else
1600:           strEmailPurposeSummary = strProgName & vbCrLf & strEmailPurposeSummary
1610:       End If

1620:   End If

1630:   If intChosenPDFExportFile <> mGlobal.enPDFExportMode.IndividualFiles Then

            'Merge Attachments
            ' here we will consolidate all attachment pdf

1640:       If intConvertedPdfs = 1 Then

1650:           If intChosenPDFExportFile = mGlobal.enPDFExportMode.AllAvailableAttachmentsIntoOne Then

                    'remove password tags from the pdf file list
1660:               strPDFFileList = Replace(strPDFFileList, ".PASSWORD", "")

1670:               strConsolidatedAttachmentPath = mFileHandling.GetTruncatedFullFilePath(strConsolidatedAttachmentPath)

1680:               mFileHandling.SafeFileCopy(strPDFFileList, strConsolidatedAttachmentPath)

1690:               strPDFFileList = ""
1700:               strMergedAttachmentsFilePath = strConsolidatedAttachmentPath

1710:           End If

1720:       End If

1730:       If strPDFFileList <> "" Then

                'merging of attachments here!

1740:           Dim strArguments As String = ""
1750:           strArguments = mWordAutomation.EncodeFriendlyCommandParameter(strPDFFileList) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strEmailPurposeSummary) & "|" & mWordAutomation.EncodeFriendlyCommandParameter(strConsolidatedAttachmentPath) & "|" & mGlobal.objGlobalSettings.intEmailAtEnd & "|0|" & Math.Abs(CInt(blnCreateConsolidatedAttachments)) & "|0|" & mWordAutomation.EncodeFriendlyCommandParameter(strConsolidateAttachmentPURPOSE) & "|"

1760:           strMergedAttachmentsFilePath = mPDFMerger.PerformPDFMerger(strArguments, "")

1770:       End If

1780:   Else

1790:       strMergedAttachmentsFilePath = Replace(strPDFFileList, ".PASSWORD", "")

1800:   End If

1810:   strSourceFilesInFolder = strEmailPurposeSummary

1820:   ConvertAttachmentsToPDF = IIf(blnCreateConsolidatedAttachments, "", strMergedAttachmentsFilePath)

1830:   Exit Function
' Any runtime error after On Error GoTo lands here, and subGlobalErrorHandler receives the
' description, the number, Erl and a fixed location name. If that call returns, the function ends
' without assigning its result, so the caller gets Nothing. The ByRef outputs keep whatever they
' held at that moment. intConvertedPdfs may hold a partial count. strSourceFilesInFolder stays as
' the caller passed it, because it is written only just before the normal return.
ErrorHandler:
1840:   mErrorHandling.subGlobalErrorHandler(Err.Description, CLng(Err.Number), Erl, "DocumentProcess.ConvertAttachmentsToPDF")
    End Function

    ''' <summary>
    ''' For supported, non-exempted files that are not Word-unfriendly, a target path is chosen and
    ''' then replaced by what the Excel, PowerPoint, image or Word converter returns. In
    ''' IndividualFiles mode the target is a named file in the destination folder. Otherwise it is a
    ''' temp-folder name ending in an underscore plus GetRandom(111, 999), with no .pdf extension.
    ''' Among Word-unfriendly files, only PDFs yield a path, and that path is tagged with .PASSWORD.
    ''' Unsupported files, exempted files and non-PDF Word-unfriendly files leave the branches with
    ''' the empty string. Web images named in the exempted list skip conversion.
    ''' </summary>
    Private Function toPDF(ByVal objFile As FileInfo, ByVal strDestinationFolderPath As String, ByVal dicExemptedList As cSingleList, ByVal blnAdvancedMode As Boolean, ByVal blnOutputOnlyRawPDF As Boolean, ByVal intCounter As Integer)
10:     On Error GoTo ErrorHandler
20:     Dim strReturnValue As String = ""
30:     Dim strAttachmentFileName As String = ""
40:     If (mFileFormats.IsSupportedSourceFileFormat(objFile.Name)) And (mFileFormats.IsExemptedFileFormat(objFile.Name) = False) Then

50:         If mFileFormats.IsWordUnfriendlyFileFormat(objFile.Name) = False Then

60:             If intChosenPDFExportFile = mGlobal.enPDFExportMode.IndividualFiles Then

70:                 strAttachmentFileName = mFileHandling.fncGetFileName(objFile.Name)
80:                 strAttachmentFileName = mPDFMerger.GetAttachmentNameFormat(strAttachmentPrefix, strAttachmentFileName, intCounter)
90:                 If Right(LCase(strAttachmentFileName), 8) = ".msg.htm" Then
100:                    strAttachmentFileName = mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName) & " - "
110:                ElseIf Right(LCase(strAttachmentFileName), 8) = ".eml.htm" Then
120:                    strAttachmentFileName = mFileHandling.GetFileNameWithoutExtension(strAttachmentFileName) & " - "
130:                End If

140:                strReturnValue = mPDFMerger.fncClearEndSlash(strDestinationFolderPath) & "\" & strAttachmentFileName

150:                strReturnValue = strReturnValue & ".pdf"

                    ' The overwrite policy is applied to the planned destination name before
                    ' conversion. The converter receives that path, and its return value then
                    ' replaces it. Unlike the copied-PDF branch, this path is not passed through
                    ' GetTruncatedFullFilePath here.
                    strReturnValue = mStringHandling.GetFileNamePathAfterOverwritePolicy(strReturnValue)

190:            Else

200:                strReturnValue = mPDFMerger.fncClearEndSlash(mFileHandling.GetWindowsTempEpoFolder()) & "\" & mFileHandling.GetFileNameWithoutExtension(objFile.Name) & "_" & mPDFMerger.GetRandom(111, 999)

210:            End If

220:            If mFileFormats.IsExcelDocs(objFile.Name) Then
230:                strReturnValue = mExcelAutomation.fncConvertExcelDocumentsToPDF(objFile.FullName, strReturnValue, typExportToFile.wdFormatPDF, False)

240:            ElseIf mFileFormats.IsPowerPointDocs(objFile.Name) Then

250:                strReturnValue = mPowerPointAutomation.fncConvertPowerPointDocumentsToPDF(objFile.FullName, strReturnValue, typExportToFile.wdFormatPDF, False)

260:            ElseIf mFileFormats.IsImageDocs(objFile.Name) Then

270:                Dim blnProcessPotentialWebImageFromConversion As Boolean = True

280:                If mFileFormats.IsWebImages(objFile.Name) = True Then

                        'we presume it is a web image, do not convert to pdf if inside the exempted list
290:                    If dicExemptedList.dicList.ContainsKey(objFile.Name) Then
300:                        blnProcessPotentialWebImageFromConversion = False
310:                    End If

320:                End If

330:                If blnProcessPotentialWebImageFromConversion Then
340:                    strReturnValue = fncConvertImageToPDF(objFile.Name, objFile.FullName, strReturnValue, blnAdvancedMode)
350:                End If

360:            Else
370:                If mGlobal.objGlobalSettings.intIgnoreStylesInHTMLAttachment Then

380:                    If mFileFormats.IsHTMLDocs(objFile.Name) Then

390:                        Dim strHTMLCurrentContent As String

400:                        On Error Resume Next

410:                        strHTMLCurrentContent = My.Computer.FileSystem.ReadAllText(objFile.FullName)

420:                        strHTMLCurrentContent = HideStyleBlocks(strHTMLCurrentContent)

480:                        My.Computer.FileSystem.WriteAllText(objFile.FullName, strHTMLCurrentContent, False)

490:                        Err.Clear()

500:                    End If
510:                End If

520:                strReturnValue = mWordAutomation.fncConvertRTF2WordDocuments(objFile.FullName, strReturnValue, mWordAutomation.typExportToFile.wdFormatPDF, False, False, 0, 0, blnAdvancedMode)

530:            End If

540:        Else

550:            On Error GoTo ErrorHandler

560:            If LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(objFile.Name)) = "pdf" Then
                    'copy file to the destination folder

570:                If intChosenPDFExportFile = mGlobal.enPDFExportMode.IndividualFiles Then
580:                    strAttachmentFileName = mFileHandling.fncGetFileName(objFile.Name)
590:                    strAttachmentFileName = mPDFMerger.GetAttachmentNameFormat(strAttachmentPrefix, strAttachmentFileName, intCounter)
600:                    If mFileHandling.GetExtensionNameFromFileName(strAttachmentFileName) <> ".pdf" Then
610:                        strAttachmentFileName = strAttachmentFileName & ".pdf"
620:                    End If
630:                    strReturnValue = mPDFMerger.fncClearEndSlash(strDestinationFolderPath) & "\" & strAttachmentFileName

                        ' For copied PDFs the overwrite policy is applied first and then path
                        ' truncation, so the truncated name is the one checked against the copy. A
                        ' failed copy leaves the path empty, and no tag is added.
                        strReturnValue = mStringHandling.GetFileNamePathAfterOverwritePolicy(strReturnValue)

750:                    strReturnValue = mFileHandling.GetTruncatedFullFilePath(strReturnValue)

760:                    If mFileHandling.SafeFileCopy(objFile.FullName, strReturnValue) = False Then

770:                        strReturnValue = ""

780:                    End If

                        ' Err is cleared so that no error number from the copy step carries into
                        ' the tagging and footer steps that follow. Outside IndividualFiles mode,
                        ' the attachment's own path is returned and tagged: C:\att\a.pdf becomes
                        ' C:\att\a.pdf.PASSWORD. The caller strips the tag with Replace before the
                        ' single-file copy and before returning the IndividualFiles list. In a
                        ' multi-file merge, the tagged paths go to PerformPDFMerger unchanged.
                        Err.Clear()

790:                Else

800:                    strReturnValue = objFile.FullName

810:                End If

820:                If strReturnValue <> "" Then strReturnValue = strReturnValue & ".PASSWORD"

830:            End If

840:        End If

850:    End If

860:    If Not blnOutputOnlyRawPDF Then

870:        If intChosenPDFExportFile = mGlobal.enPDFExportMode.IndividualFiles Then
                ' Page numbers, the footer caption and the password step apply only in
                ' IndividualFiles mode when blnOutputOnlyRawPDF is False, and only to sources
                ' whose extension is not pdf. A copied PDF skips this block and keeps its
                ' .PASSWORD tag until the caller's Replace. ProcessPasswordAction's return value
                ' replaces the path, so the path it returns is the one the caller lists, merges
                ' and counts.
                If LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(objFile.Name)) <> "pdf" Then
880:                mPDFMerger.AddPageNumberAndFooterCaption(strReturnValue, False, "")

890:                strReturnValue = ProcessPasswordAction(strReturnValue, False, "")
                End If

900:        End If

910:    End If

920:    toPDF = strReturnValue

930:    Exit Function
' Errors reach this handler only while On Error GoTo ErrorHandler is the active mode. Once the
' HTML style step switches to On Error Resume Next, that mode stays in force for the Word
' conversion and the footer steps of the same call, so their errors are passed over. If
' subGlobalErrorHandler returns, toPDF yields Nothing. VB string comparison treats Nothing as
' equal to "", so the caller handles that result like an empty path and skips the file.
ErrorHandler:
940:    mErrorHandling.subGlobalErrorHandler(Err.Description, CLng(Err.Number), Erl, "DocumentProcess.toPDF")
    End Function
#End Region

End Module
