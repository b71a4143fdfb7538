' Converts single files, or every file in a folder, into PDFs. FileToPDF chooses a converter from
' the source file's name and returns the path it produced, or an empty string when nothing was
' produced. FolderToPDF walks a folder in name order and calls FileToPDF for each convertible
' file, reporting progress and honouring cancellation through a BackgroundWorker. It can then
' merge the results into a parent PDF. In zip mode, files that cannot be converted directly are
' wrapped instead: WriteCoverNotePdfPortfolio writes a cover-note PDF and the file is embedded
' into it. GetAttachmentsInfo lists a folder's files as an array, leaving out the source file.
' Every function sends errors to the global error handler and then returns whatever its result
' held at that point, which for the String functions is Nothing if nothing was returned yet.
Imports System.ComponentModel
Imports System.IO

Imports PeldeNor.PdfHelper

Partial Public Module mMain

    ''' <summary>
    ''' Builds the cover-note text from the current long date and time and a numbered list of
    ''' attachment names, then has mPDF.CreateBlankPdf write the PDF, passing the source file's
    ''' name. When strNames is given, its CRLF-separated lines are paired with strFiles by position,
    ''' and each line gets the extension from GetExtensionNameFromFileName appended. strNames must
    ''' therefore have at least as many lines as strFiles has entries, or the indexing fails and the
    ''' error handler runs. Without strNames, each file's own name is used.
    ''' </summary>
    Public Function WriteCoverNotePdfPortfolio(strOutputFile As String, strSourceFile As String,
                                               strFiles() As String,
                                               Optional strNames As String = "") As String
        '********************************************************************************
        'Description:  Writes combined PDF Portfolio, with cover note.
        'Parameters:   strOutputFile - output file name
        '              strSourceFile - source file name
        '              strFiles - array of source file paths for attachments
        '              strNames - optional - email formatted names of files
        'Returns:      Error description on failure
        'Throws:       None
        'References:   None
        '********************************************************************************
10:         On Error GoTo ErrorHandler

20:         Dim objNames As Object = Nothing
        ' strShortFilesNames gathers the numbered list. It is wrapped in leading and trailing
        ' CRLFs only when at least one name was added, and stays "" otherwise.
        Dim strShortFilesNames, strShortFileName, strCoverNote As String
        ' A 1-based counter serves both as the list number and, minus one, as the index into
        ' objNames. It counts every file, even one whose name comes out empty, so numbers can
        ' skip: if file 2 yields "", the list reads "1) ..." then "3) ...".
        Dim i As Integer

30:         strShortFilesNames = ""
40:         strShortFileName = ""
50:         strCoverNote = "PDF Portfolio created on " & FormatDateTime(Now(), DateFormat.LongDate) &
            " " & FormatDateTime(Now(), DateFormat.LongTime) & vbCrLf & vbCrLf

60:         If strNames <> "" Then
70:             objNames = Split(strNames, vbCrLf)
80:         End If

90:         If strFiles.Count > 0 Then
100:            i = 0
110:            For Each strFile As String In strFiles
120:                i = i + 1
130:                If strNames <> "" Then
140:                    strShortFileName = objNames(i - 1) & mFileHandling.GetExtensionNameFromFileName(strFile)
150:                Else
160:                    strShortFileName = mFileHandling.fncGetFileName(strFile)
170:                End If

180:                If strShortFileName <> "" Then
190:                    If strShortFilesNames = "" Then
200:                        strShortFilesNames = i & ") " & strShortFileName
210:                    Else
220:                        strShortFilesNames &= vbCrLf & i & ") " & strShortFileName
230:                    End If
240:                End If

250:            Next

260:            If strShortFilesNames <> "" Then
270:                strShortFilesNames = vbCrLf & strShortFilesNames & vbCrLf
280:            End If

290:        End If

300:        Call mPDF.CreateBlankPdf(strOutputFile, strCoverNote,
            mFileHandling.fncGetFileName(strSourceFile), strShortFilesNames)

310:        Exit Function

' Erl() reports the numbered line that failed, which is why the statements carry line labels.
ErrorHandler:
320:        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.WriteCoverNotePdfPortfolio")
    End Function


    ''' <summary>
    ''' Returns the CRLF-joined full paths, split into an array; with no As clause the return type
    ''' is Object. The source file is skipped by a case-insensitive comparison of full paths, so
    ''' only an exact path match is excluded. intTotalAttachments is the raw file count, including
    ''' the excluded source file, so it can be one more than the array length. If the folder is
    ''' missing or empty, Split of "" gives a single-element array holding "", not an empty array.
    ''' </summary>
    Public Function GetAttachmentsInfo(strAttachmentFolderPath As String, Optional ByRef intTotalAttachments As Integer = 0,
                                       Optional strSourceFile As String = "")
        '********************************************************************************
        'Description:  Returns array of file paths, along with total number of files
        'Parameters:   strAttachmentFolderPath - folder containing attachments
        '              intTotalAttachments - returns total number of files in folder
        '              strSourceFile - the input file path - exclude this file name
        'Returns:      Array of file paths in the folder or null
        'Throws:       None
        'References:   System.IO.DirectoryInfo
        '********************************************************************************
10:         On Error GoTo ErrorHandler

20:         Dim strAttachmentsList As String = ""
30:         Dim intTotalFiles As Integer = 0

50:         If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then
60:             Dim objAttachmentInfos As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

70:             If Not objAttachmentInfos Is Nothing Then
80:                 intTotalFiles = objAttachmentInfos.GetFiles.Count()
                ' GetFiles is called once for the count and again for the loop, so each call reads
                ' the folder separately.
                Dim filInfo As System.IO.FileInfo

90:                 For Each filInfo In objAttachmentInfos.GetFiles
100:                    If LCase(filInfo.FullName) <> LCase(strSourceFile) Then
110:                        If strAttachmentsList = "" Then
120:                            strAttachmentsList = filInfo.FullName
130:                        Else
140:                            strAttachmentsList &= vbCrLf & filInfo.FullName
150:                        End If
160:                    End If
170:                Next
180:            End If
190:        End If

200:        intTotalAttachments = intTotalFiles
210:        GetAttachmentsInfo = Split(strAttachmentsList, vbCrLf)

220:        Exit Function

' After a failure intTotalAttachments may be unchanged from its input, and the function returns
' Nothing.
ErrorHandler:
230:        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.GetAttachmentsInfo")
    End Function

    ''' <summary>
    ''' First settles the output path, then picks a converter by testing the source file name in a
    ''' fixed order. GemBox checks come before the Word, Excel and PowerPoint automation checks, so
    ''' a format that both recognise goes to GemBox. Anything supported but unmatched falls through
    ''' to Word. Each converter's return value replaces strTempPDFFile, so the result is whatever
    ''' path the converter reports. Only the MBox path uses blnMergeWithMultipleFiles and fills
    ''' strNotSupportedFiles.
    ''' </summary>
    Public Function FileToPDF(strSourceFile As String, PDFFile As String,
                              Optional blnSingleMode As Boolean = True, Optional blnMergeWithMultipleFiles As Boolean = False,
                              Optional ByRef strNotSupportedFiles As String = "") As String
        '********************************************************************************
        'Description:  Converts a file to PDF.
        'Parameters:   strSourceFile - source file path
        '              PDFFile - output file path
        '              blnSingleMode - 
        '              blnMergeWithMultipleFiles
        '              strNotSupportedFiles - return paramaterised string of not supported file details
        'Returns:      Error on failure
        'Throws:       None
        'References:   PdfHelper\mFileHandling.vb
        '              PdfHelper\mFileExtension.vb
        '              PdfHelper\mFileOrFolderExists.vb
        '              PeldeNor.PdfProcess\dllMain.vb
        '              PeldeNor.PdfProcess\mPdfConversion.vb
        '              PdfHelper\mErrorHandling.vb
        '********************************************************************************
10:         On Error GoTo ErrorHandler

        ' Set when the requested path ends in ".pdf.tmp". The path then goes through
        ' GetFilePathWithoutExtension before truncation and the overwrite policy, and ".tmp" is
        ' appended again afterwards, so those helpers never see the ".tmp" part. A path whose
        ' extension is not pdf gets ".pdf" added, for example "out.docx" becomes "out.docx.pdf".
        Dim blnCreateTempPDF As Boolean
        ' strShortTempPDFFile holds the source file's bare name, and every format test below is
        ' made against it rather than against the full path.
        Dim strTempPDFFile, strShortTempPDFFile As String

30:         strTempPDFFile = ""
40:         blnCreateTempPDF = False

50:         If Right(LCase(PDFFile), 8) = ".pdf.tmp" Then
60:             strTempPDFFile = mFileHandling.GetFilePathWithoutExtension(PDFFile)
70:             blnCreateTempPDF = True
80:         ElseIf LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(PDFFile)) <> "pdf" Then
90:             strTempPDFFile = PDFFile & ".pdf"
100:        Else
110:            strTempPDFFile = PDFFile
120:        End If

130:        strTempPDFFile = mFileHandling.GetTruncatedFullFilePath(strTempPDFFile)
140:        strTempPDFFile = mStringHandling.GetFileNamePathAfterOverwritePolicy(strTempPDFFile)

150:        If blnCreateTempPDF Then
160:            strTempPDFFile = strTempPDFFile & ".tmp"
170:        End If

180:        strShortTempPDFFile = mFileHandling.fncGetFileName(strSourceFile)

190:        If My.Computer.FileSystem.FileExists(strSourceFile) Then
200:            If mFileExtension.IsSupportedSourceFileFormat(strShortTempPDFFile) = True Then

210:                If mFileExtension.IsWordUnfriendlyFileFormat(strShortTempPDFFile) = False Then

220:                    If mFileExtension.IsGemBoxDocumentDocs(strShortTempPDFFile) Then
230:                        strTempPDFFile = mPdfConversion.GemBoxDocumentToPdf(strSourceFile, strTempPDFFile, strShortTempPDFFile)

240:                    ElseIf mFileExtension.IsWordDocs(strShortTempPDFFile) = True Then
                        'Convert Word to PDF
250:                        strTempPDFFile = mWordAutomation.WordAppToPdf(strSourceFile, strTempPDFFile, False, 0.0F, 0.0F)

260:                    ElseIf mFileExtension.IsGemBoxSpreadSheetDocs(strShortTempPDFFile) Then
270:                        strTempPDFFile = mPdfConversion.GemBoxSpreadSheetToPdf(strSourceFile, strTempPDFFile, strShortTempPDFFile)

280:                    ElseIf mFileExtension.IsExcelDocs(strShortTempPDFFile) = True Then
                        'Convert Excel to PDF
290:                        strTempPDFFile = mExcelAutomation.ExcelAppToPdf(strSourceFile, strTempPDFFile)

300:                    ElseIf mFileExtension.IsGemBoxPresentationDocs(strShortTempPDFFile) Then
310:                        strTempPDFFile = mPdfConversion.GemBoxPresentationToPdf(strSourceFile, strTempPDFFile, strShortTempPDFFile)

320:                    ElseIf mFileExtension.IsPowerPointDocs(strShortTempPDFFile) = True Then
                        'Convert PowerPoint Presentations to PDF
330:                        strTempPDFFile = mPowerPointAutomation.PowerPointAppToPdf(strSourceFile, strTempPDFFile)

340:                    ElseIf mFileExtension.IsImageDocs(strShortTempPDFFile) = True Then
                        'Convert Images to PDF
350:                        strTempPDFFile = mPdfConversion.ConvertImageToPDF(strShortTempPDFFile, strSourceFile, strTempPDFFile)

360:                    ElseIf mFileExtension.IsEmailMBoxFormat(strShortTempPDFFile) = True Then
                        'Convert MBox Email File to PDF(s)
370:                        strTempPDFFile = mBox.ConvertMboxToPdf(strSourceFile, strTempPDFFile, blnMergeWithMultipleFiles, strNotSupportedFiles)

380:                    ElseIf mWordAutomation.IsMsgFile(strShortTempPDFFile) Then
390:                        strTempPDFFile = mBox.ConvertMsgFileToPdf(strSourceFile, strTempPDFFile)

400:                    ElseIf mWordAutomation.IsEmlFile(strShortTempPDFFile) Then
410:                        strTempPDFFile = mBox.ConvertEmlFileToPdf(strSourceFile, strTempPDFFile)

420:                    Else
                        'Convert Other Filetypes if supported
430:                        strTempPDFFile = mWordAutomation.WordAppToPdf(strSourceFile, strTempPDFFile, False, 0.0F, 0.0F)

440:                    End If
450:                Else
460:                    If LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(strShortTempPDFFile)) = "pdf" Then
                        'If Filename is pdf then copy
470:                        If mFileHandling.SafeFileCopy(strSourceFile, strTempPDFFile) Then
                        Else
480:                            strTempPDFFile = ""
490:                        End If
500:                        If strTempPDFFile <> "" Then strTempPDFFile = strTempPDFFile & ".PASSWORD"
                    Else
                        ' A Word-unfriendly source that is not a PDF produces no output, signalled
                        ' by "".
                        strTempPDFFile = ""
510:                    End If
520:                End If
            Else
                ' The format is not supported, so the result is "".
                strTempPDFFile = ""
530:            End If
        Else
            ' The source file does not exist, so the result is "".
            strTempPDFFile = ""
540:        End If

550:        Return strTempPDFFile

' Returning Nothing on error still compares equal to "" in Visual Basic, so callers that test for
' "" treat a failure as no output.
ErrorHandler:
570:        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.AttachmentsToPDF")
    End Function

    ''' <summary>
    ''' Output goes to strDestinationFolder, or by default to a "PDF" subfolder of the source
    ''' folder. The ByRef strDestinationFolder is updated only when that subfolder had to be
    ''' created. Files are processed in name order. Convertible files become "&lt;name&gt;.pdf.tmp"
    ''' files through FileToPDF, and the file named strParentFileName is skipped. In zip mode, files
    ''' that cannot be converted directly become cover-note PDFs with the file embedded. The return
    ''' value depends on blnOnePDF. When it is False, the result is the CRLF list of new PDFs. When
    ''' it is True, the result is strParentPDFfile after merging, or, without a parent file, the
    ''' last destination path computed in the loop.
    ''' </summary>
    Public Function FolderToPDF(ByRef BackgroundWorker1 As BackgroundWorker, ByRef e As DoWorkEventArgs,
                                ByVal lbl As System.Windows.Forms.Label,
                                strSourceFolder As String, blnOnePDF As Boolean,
                                Optional ByRef strDestinationFolder As String = "",
                                Optional strParentPDFfile As String = "",
                                Optional blnZipFile As Boolean = False,
                                Optional blnAttachToEmail As Boolean = False,
                                Optional blnAppendToExistingPDFFile As Boolean = False,
                                Optional ByRef strSourceFiles As String = "",
                                Optional strParentFileName As String = "") As String
        '********************************************************************************
        'Description:  Converts all files in a folder to PDFs.
        'Parameters:   Standard
        'Returns:      
        'Throws:       None
        'References:   System.IO.Directory
        '********************************************************************************
10:         On Error GoTo ErrorHandler

        ' strNewPdfFiles holds one FileToPDF result, and strAllNewPdfFiles gathers all of them,
        ' CRLF-separated, in processing order.
        Dim strNewPdfFiles, strPdfFile, strAllNewPdfFiles, strExistingPdfFile As String
        Dim filCurrentFile As System.IO.FileInfo
        Dim currentSourceFolder As IO.DirectoryInfo
        ' blnIsParentFile keeps the parent file from being converted as one of its own
        ' attachments. It is reset for every file.
        Dim blnIsParentFile, blnAppendMode As Boolean
        Dim filAllFiles() As System.IO.FileInfo
        ' Counts successful conversions only. The count is not returned.
        Dim lngProcessedFilesCount As Long
        ' strDestinationFilesList collects the source names that converted successfully. It is
        ' later appended to the ByRef strSourceFiles, so repeated calls build up one combined
        ' list.
        Dim strCurrentFileInProcess, strDestinationFilesList, strCurrentSourceFileDestinationPDFPath As String
        ' In zip mode with a parent name, strNewCurrentSourceFileDestinationPDFName is the prefix
        ' "parent: " placed before each listed source name, for example "pack.zip: a.docx".
        Dim strCurrentSourceFileName, strZipDestinationFolder, strNewCurrentSourceFileDestinationPDFName As String
        ' intCurrentFileCount advances for every file, including skipped ones, so the "n of total"
        ' progress matches the folder's full file count.
        Dim intTotalFilesInfoCount, intCurrentFileCount As Integer
        ' strProgressFeedback is the message prefix, which differs between attachment mode and zip
        ' mode.
        Dim strProgressFeedback, strProgressMessage As String

50:         strNewPdfFiles = ""
60:         strAllNewPdfFiles = ""
70:         strExistingPdfFile = ""
90:         blnAppendMode = False
110:        lngProcessedFilesCount = 0
120:        strCurrentSourceFileDestinationPDFPath = ""
130:        strCurrentFileInProcess = ""
150:        strZipDestinationFolder = strDestinationFolder
160:        strNewCurrentSourceFileDestinationPDFName = ""
170:        strDestinationFilesList = ""
180:        strProgressFeedback = ""
210:        intTotalFilesInfoCount = 0
220:        strCurrentSourceFileName = ""

230:        If blnZipFile = False Then
240:            strNewCurrentSourceFileDestinationPDFName = ""
250:            strProgressFeedback = "Attachments to Pdf: "
260:        Else
270:            If strParentFileName <> "" Then
280:                strNewCurrentSourceFileDestinationPDFName = strParentFileName & ": "
290:            Else
300:                strNewCurrentSourceFileDestinationPDFName = ""
310:            End If
320:            strProgressFeedback = "Zip to Pdf: "
330:        End If

340:        If My.Computer.FileSystem.DirectoryExists(strSourceFolder) Then
350:            currentSourceFolder = My.Computer.FileSystem.GetDirectoryInfo(strSourceFolder)

360:            If Not currentSourceFolder Is Nothing Then

370:                If strZipDestinationFolder = "" Then
380:                    strZipDestinationFolder = fncClearEndSlash(strSourceFolder) & "\PDF"
390:                    If Not My.Computer.FileSystem.DirectoryExists(strZipDestinationFolder) Then
400:                        My.Computer.FileSystem.CreateDirectory(strZipDestinationFolder)
410:                        strDestinationFolder = strZipDestinationFolder
420:                    End If
430:                End If

450:                lngProcessedFilesCount = 0
460:                filAllFiles = currentSourceFolder.GetFiles

470:                intTotalFilesInfoCount = filAllFiles.Count

490:                For Each filCurrentFile In filAllFiles.OrderBy(Function(x) x.Name)
500:                    blnIsParentFile = False
510:                    intCurrentFileCount = intCurrentFileCount + 1

520:                    If BackgroundWorker1.CancellationPending() Then
530:                        e.Cancel = True
540:                        Exit For
550:                    Else
560:                        strCurrentFileInProcess = filCurrentFile.FullName
570:                        strCurrentSourceFileName = mFileHandling.fncGetFileName(strCurrentFileInProcess)
580:                        If mFileExtension.IsSupportedSourceFileFormatForDirectConversion(strCurrentFileInProcess) Then

590:                            If Left(strCurrentSourceFileName, 2) <> "~$" Then
690:                                strProgressMessage = strProgressFeedback & intCurrentFileCount & " of " & intTotalFilesInfoCount & " (" & strCurrentSourceFileName & ")"
700:                                BackgroundWorker1.ReportProgress(intCurrentFileCount, New mFileHandling.ControlWithText(strProgressMessage, intTotalFilesInfoCount, True))

710:                                strCurrentSourceFileDestinationPDFPath = fncClearEndSlash(strZipDestinationFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(strCurrentFileInProcess) & ".pdf.tmp"
                                ' The pattern "<base>.*" always matches the current file itself,
                                ' so more than one match means another file shares the base name.
                                ' For example, with report.docx and report.xlsx both present, the
                                ' outputs become "report.docx.pdf.tmp" and "report.xlsx.pdf.tmp"
                                ' instead of both being "report.pdf.tmp".
                                If currentSourceFolder.GetFiles(mFileHandling.GetFileNameWithoutExtension(strCurrentFileInProcess) & ".*").Length > 1 Then strCurrentSourceFileDestinationPDFPath = fncClearEndSlash(strZipDestinationFolder) & "\" & strCurrentSourceFileName & ".pdf.tmp"

720:                                If mFileExtension.IsSupportedSourceFileFormat(strCurrentFileInProcess) Then
730:                                    If strParentFileName <> "" Then
740:                                        If LCase(filCurrentFile.Name) = LCase(strParentFileName) Then
750:                                            blnIsParentFile = True
760:                                        End If
770:                                    End If

780:                                    If blnIsParentFile = False Then
790:                                        strNewPdfFiles = FileToPDF(strCurrentFileInProcess, strCurrentSourceFileDestinationPDFPath, False, False, "")

800:                                        If strNewPdfFiles <> "" Then
810:                                            If strAllNewPdfFiles = "" Then
820:                                                strAllNewPdfFiles = strNewPdfFiles
830:                                            Else
840:                                                strAllNewPdfFiles = strAllNewPdfFiles & vbCrLf & strNewPdfFiles
850:                                            End If

860:                                            If strCurrentSourceFileName <> "" Then
880:                                                If strDestinationFilesList = "" Then
890:                                                    strDestinationFilesList = strNewCurrentSourceFileDestinationPDFName & strCurrentSourceFileName
900:                                                Else
910:                                                    strDestinationFilesList = strDestinationFilesList & vbCrLf & strNewCurrentSourceFileDestinationPDFName & strCurrentSourceFileName
920:                                                End If
930:                                            End If
940:                                            lngProcessedFilesCount += 1
950:                                        End If
960:                                    End If
970:                                Else
                                    'Not supported
980:                                End If
990:                            End If
1000:                       Else
1010:                           If blnZipFile Then
                                'Created pdf file with attachments
1020:                               strCurrentSourceFileDestinationPDFPath = fncClearEndSlash(strZipDestinationFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(strCurrentFileInProcess) & ".pdf"

1030:                               WriteCoverNotePdfPortfolio(strCurrentSourceFileDestinationPDFPath, strCurrentFileInProcess, Split(strCurrentFileInProcess, vbCrLf))

1040:                               mPDFMerger.EmbedAttachmentToExistingPdfFile(strCurrentSourceFileDestinationPDFPath, Split(strCurrentFileInProcess, vbCrLf), "", "", "", False, "")

1050:                               ProcessPasswordAction(strCurrentSourceFileDestinationPDFPath, False, "")

1060:                           End If
1070:                       End If
1080:                   End If
1090:               Next
1100:           End If
1110:           currentSourceFolder = Nothing
1120:       End If

1130:       If strDestinationFilesList <> "" Then
1140:           If strSourceFiles = "" Then
1150:               strSourceFiles = strDestinationFilesList
1160:           Else
1170:               strSourceFiles = strSourceFiles & vbCrLf & strDestinationFilesList
1180:           End If
1190:       End If

1200:       strPdfFile = ""

1210:       If blnOnePDF Then
            ' Split of "" still yields one element, so the Count check passes even when nothing
            ' was converted, and whether merging happens depends only on strParentPDFfile.
            Dim arrFileNames() As String
1220:           If strParentPDFfile <> "" Then
1230:               If My.Computer.FileSystem.FileExists(strParentPDFfile) Then
1240:                   strPdfFile = mFileHandling.fncGetFileName(strParentPDFfile)
1250:                   Dim strCurrentSourceFileDestinationPDFPathCopy As String = ""

1260:                   strCurrentSourceFileDestinationPDFPathCopy = fncClearEndSlash(strZipDestinationFolder) & "\" & strPdfFile

1270:                   If mFileHandling.SafeFileCopy(strParentPDFfile, strCurrentSourceFileDestinationPDFPathCopy) Then
1280:                       If strAllNewPdfFiles = "" Then
1290:                           strAllNewPdfFiles = strCurrentSourceFileDestinationPDFPathCopy
1300:                       Else
1310:                           strAllNewPdfFiles = strCurrentSourceFileDestinationPDFPathCopy & vbCrLf & strAllNewPdfFiles
1320:                       End If
1330:                   End If
1340:               End If
1350:           End If
1360:           arrFileNames = Split(strAllNewPdfFiles, vbCrLf)

1370:           If arrFileNames.Count > 0 Then
1380:               blnAppendMode = blnAppendToExistingPDFFile
1390:               strExistingPdfFile = strParentPDFfile
1400:               If strExistingPdfFile <> "" Then
                    ' Pipes are removed from the source list before merging. The merge targets the
                    ' original strParentPDFfile, while the copy placed in the destination folder
                    ' has been put at the head of strAllNewPdfFiles so that it leads the merged
                    ' content.
                    strSourceFiles = Replace(strSourceFiles, "|", "")
1410:                   mPDFMerger.PerformPDFMerger(strAllNewPdfFiles, strSourceFiles, strExistingPdfFile, blnAppendMode, False, "")
1420:                   strCurrentSourceFileDestinationPDFPath = strExistingPdfFile
1430:               End If
1440:           End If
1450:       Else
1460:           strCurrentSourceFileDestinationPDFPath = strAllNewPdfFiles
1470:       End If

1480:       Return strCurrentSourceFileDestinationPDFPath

' On failure the function returns Nothing, and the ByRef outputs keep whatever was assigned before
' the error.
ErrorHandler:
1500:       Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.FolderToPDF")
    End Function

End Module
