' Appends converted content to an existing PDF and prepares the settings for emailing converted
' files. ToPDFAppend reads the shared PDFParameters (ExistingPDFFile, PDFExportMode, dicFiles). In
' portfolio mode it embeds every source file as an attachment. Otherwise it converts each source
' and any extracted attachment folder to PDF, merges the results behind the existing PDF's
' ".PASSWORD" companion path, embeds what could not be converted and applies the password step.
' The two zip helpers extract into a fresh temp subfolder and return its path, which callers keep
' in a file's AttachmentsFolder for later conversion and deletion. EmailPDF fills PDFParameters
' with default templates, temp output paths and an export mode, then opens the progress form
' modally.
Imports GemBox.Pdf
Imports GemBox.Pdf.Content
Imports PeldeNor.PdfHelper.mGlobal
Imports GemBox.Pdf.Objects
Imports GemBox.Pdf.Security
Imports GemBox.Presentation
Imports GemBox.Spreadsheet
Imports PeldeNor.PdfHelper.mSettings
Imports PeldeNor.PdfHelper.mFileHandling
Imports PeldeNor.PdfHelper.mTranslation
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System.ComponentModel
Imports PeldeNor.PdfHelper
Imports System.Drawing
Imports GemBox.Pdf.Texts
Imports PeldeNor.PdfHelper.mRegistry
Imports PeldeNor.PdfHelper.mInteropWord

Partial Public Module mMain


#Region "Private Variables"

#End Region

#Region "Public Variables"

#End Region


#Region "PDF Append"

    ''' <summary>
    ''' Runs on a BackgroundWorker and reports progress through it, but cancellation is checked only
    ''' inside the batch loop. The merged result is written back to PDFParameters.ExistingPDFFile,
    ''' while the first merge input is that path plus ".PASSWORD". For example, "C:\x\doc.pdf" is
    ''' merged from "C:\x\doc.pdf.PASSWORD" onward and written to "C:\x\doc.pdf". The single-file
    ''' branch is taken only when dicFiles holds exactly one entry. Every other count, including
    ''' zero, goes to the batch branch. There an empty dictionary yields a merge list holding only
    ''' the companion path.
    ''' </summary>
    Public Sub ToPDFAppend(ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs, lbl As Label)
10:     On Error GoTo ErrorHandler
20:     Dim objInputFile As cFileInfo
30:     Dim strInputFile As String
40:     Dim strOutputFile As String
50:     Dim strExistingPDFPasswordFile As String
60:     Dim strInputFilePieces As String()
70:     Dim strReturnString As String = ""
80:     Dim blnExtractZip As Boolean
90:     Dim strIntermediaryPDFName As String = ""
100:    Dim strInputFileList As String = ""
110:    Dim strOriginalContentFileList As String = ""
120:    Dim strZipSubFolder As String = ""
130:    Dim strLogFile As String = ""
140:    Dim strFileNames As String = ""
150:    Dim strTmpZIPPDF As String = ""
160:    Dim strPassword As String = ""

170:    strOutputFile = PDFParameters.ExistingPDFFile
180:    strExistingPDFPasswordFile = strOutputFile & ".PASSWORD"

190:    If PDFParameters.PDFExportMode = enPDFExportMode.Portfolio Then
            'Embed all input files into the existing PDF.
200:        For Each objInputFile In PDFParameters.dicFiles.Values

210:            If strInputFileList = "" Then
220:                strInputFileList = objInputFile.SourceFile
230:            Else
240:                strInputFileList = strInputFileList & vbCrLf & objInputFile.SourceFile
250:            End If

260:        Next
270:
280:        strInputFilePieces = Split(strInputFileList, vbCrLf)
290:        strOutputFile = EmbedAttachmentToExistingPdfFile(strExistingPDFPasswordFile, strInputFilePieces, "", "", "", False, "")
300:        strOutputFile = ProcessPasswordAction(strOutputFile, False, "")
310:    Else
320:        If PDFParameters.dicFiles.Count = 1 Then
                'In the case that there is only one source file.
330:            strInputFile = PDFParameters.dicFiles.First.Key
340:            objInputFile = PDFParameters.dicFiles.Item(strInputFile)

350:            blnExtractZip = IsZipFile(strInputFile)

360:            strOriginalContentFileList = "Original Content"
370:            If blnExtractZip = False Then
380:                If IsSupportedSourceFileFormat(strInputFile) Then
390:                    If IsPdfFile(strInputFile) = False Then
400:                        strZipSubFolder = GetWindowsTempEpoSubFolder()
410:                        strIntermediaryPDFName = fncClearEndSlash(strZipSubFolder) & "\" & "Sample.pdf"
420:                        strFileNames = fncGetFileName(strInputFile)
430:                        strIntermediaryPDFName = FileToPDF(strInputFile, strIntermediaryPDFName, True, False, "")
440:                    Else
450:                        strIntermediaryPDFName = CopyFileToTempFolder(strInputFile)
460:                    End If

470:                    strTmpZIPPDF = fncGetFileName(strInputFile)

540:                    If strOriginalContentFileList = "" Then
550:                        strOriginalContentFileList = strTmpZIPPDF
560:                    Else
570:                        strOriginalContentFileList = strOriginalContentFileList & vbCrLf & strTmpZIPPDF
580:                    End If
590:                Else
                        'If the source file format is not supported, embed it into the existing PDF file.
600:                    Dim strSourcePieces As String()
610:                    strSourcePieces = Split(strInputFile, vbCrLf)
620:                    EmbedAttachmentToExistingPdfFile(strOutputFile, strSourcePieces, "", "", "", False, "")
630:                End If
640:            End If

                'Convert the attachments of the source file.
650:            If objInputFile.AttachmentsFolder <> "" Then
660:                strInputFileList = FolderToPDF(BackgroundWorker1, e, lbl, objInputFile.AttachmentsFolder, False, strReturnString, "", blnExtractZip, False, False, strOriginalContentFileList, strFileNames)
670:            End If

                'Merge all PDF into one PDF document.
680:            If strIntermediaryPDFName <> "" Then
690:                If strInputFileList <> "" Then
700:                    strInputFileList = strExistingPDFPasswordFile & vbCrLf & strIntermediaryPDFName & vbCrLf & strInputFileList
710:                Else
720:                    strInputFileList = strExistingPDFPasswordFile & vbCrLf & strIntermediaryPDFName
730:                End If
740:            Else
750:                If strInputFileList <> "" Then
760:                    strInputFileList = strExistingPDFPasswordFile & vbCrLf & strInputFileList
770:                Else
780:                    strInputFileList = strExistingPDFPasswordFile
790:                End If
800:            End If
                ' Removes every "|" from the content list before it goes to the merger. The list
                ' starts with "Original Content", so the file name is always added after a line
                ' break: "Report.docx" gives "Original Content" CRLF "Report.docx". The merge
                ' order is the companion path, then the intermediary PDF (a temp conversion or a
                ' temp copy of a PDF), then the PDFs that FolderToPDF returned for the attachments
                ' folder. A zip source or an unsupported source leaves the intermediary empty, so
                ' only the companion and attachment PDFs are merged. An unsupported source was
                ' already embedded into the output file before this merge.
                strOriginalContentFileList = Replace(strOriginalContentFileList, "|", "")

810:            If PerformPDFMerger(strInputFileList, strOriginalContentFileList, strOutputFile, True, False, "") Then

830:                If objInputFile.AttachmentsFolder <> "" Then
                        'Embed unsupported attachments if there is any.
840:                    EmbedUnsupportedAttachmentsToPdf(objInputFile.AttachmentsFolder, strOutputFile, "")
850:                End If

860:                strOutputFile = ProcessPasswordAction(strOutputFile, False, "")
870:            End If

                'Delete pre-existing zip sub-folder as not needed.
880:            If strZipSubFolder <> "" Then
890:                DeleteFolderRobust(strZipSubFolder)
900:            End If

                'Delete zip sub-folder as not needed.
910:            If objInputFile.AttachmentsFolder <> "" Then
920:                DeleteFolderRobust(objInputFile.AttachmentsFolder)
930:            End If
940:        Else
                '## ----------------------
                '## Batch Mode
                '## ---------------------

950:            Dim totalAttempts As Integer = 0
960:            Dim strZIPSubFiles As String = ""
970:            Dim strTmpZipSubFolder As String = ""
980:            Dim strOrignalContentFileList2 As String = ""

990:            strOriginalContentFileList = "Original Content"

1000:           For Each objInputFile In PDFParameters.dicFiles.Values

1010:               strFileNames = ""
1020:               strZIPSubFiles = ""

1030:               totalAttempts += 1

1040:               If BackgroundWorker1.CancellationPending Then
1050:                   e.Cancel = True
1060:                   Exit For
1070:               End If

1080:               strInputFile = objInputFile.SourceFile
1090:               strIntermediaryPDFName = objInputFile.OutputFile

1100:               strTmpZIPPDF = fncGetFileName(strInputFile)
1160:               strLogFile = "Appending to Pdf : " & CStr(totalAttempts) & "/" & PDFParameters.dicFiles.Count & " (" & GetFileName30characters(strTmpZIPPDF) & ")"
1170:               BackgroundWorker1.ReportProgress(totalAttempts, New ControlWithText(strLogFile, PDFParameters.dicFiles.Count, False))

1180:               blnExtractZip = IsZipFile(strInputFile)

1190:               If blnExtractZip = False Then
1200:                   If IsPdfFile(strInputFile) = False Then
                            'If the source file is not a PDF file, first convert it to PDF.
1210:                       strFileNames = fncGetFileName(strInputFile)

1220:                       If IsSupportedSourceFileFormat(strInputFile) Then
1230:                           strIntermediaryPDFName = FileToPDF(strInputFile, strIntermediaryPDFName, False, False, "")
1240:                       Else
1250:                           If strOrignalContentFileList2 = "" Then
1260:                               strOrignalContentFileList2 = strInputFile
1270:                           Else
1280:                               strOrignalContentFileList2 = strOrignalContentFileList2 & vbCrLf & strInputFile
1290:                           End If
1300:                           strIntermediaryPDFName = ""
1310:                       End If
1320:                   Else
1330:                       strIntermediaryPDFName = CopyFileToTempFolder(strInputFile)
1340:                   End If

1360:                   If strOriginalContentFileList = "" Then
1370:                       strOriginalContentFileList = strTmpZIPPDF
1380:                   Else
1390:                       strOriginalContentFileList = strOriginalContentFileList & vbCrLf & strTmpZIPPDF
1400:                   End If
1410:               Else
1420:                   strIntermediaryPDFName = ""
1430:               End If

1440:               If objInputFile.AttachmentsFolder <> "" Then
                        'Record the attachments folder for embedding its unsupported files later.
1450:                   If strTmpZipSubFolder = "" Then
1460:                       strTmpZipSubFolder = objInputFile.AttachmentsFolder
1470:                   Else
1480:                       strTmpZipSubFolder = strTmpZipSubFolder & vbCrLf & objInputFile.AttachmentsFolder
1490:                   End If

1500:                   strZIPSubFiles = FolderToPDF(BackgroundWorker1, e, lbl, objInputFile.AttachmentsFolder, False, strReturnString, "", blnExtractZip, False, False, strOriginalContentFileList, strFileNames)

1510:               End If

                    'Add the PDF files to the list of files to merge.
1520:               If strIntermediaryPDFName <> "" Then
1530:                   If strInputFileList = "" Then
1540:                       strInputFileList = strIntermediaryPDFName
1550:                   Else
1560:                       strInputFileList = strInputFileList & vbCrLf & strIntermediaryPDFName
1570:                   End If
1580:               End If

1590:               If strZIPSubFiles <> "" Then
1600:                   If strInputFileList = "" Then
1610:                       strInputFileList = strZIPSubFiles
1620:                   Else
1630:                       strInputFileList = strInputFileList & vbCrLf & strZIPSubFiles
1640:                   End If
1650:               End If
1660:
1670:           Next

1680:           If strInputFileList = "" Then
1690:               strInputFileList = strExistingPDFPasswordFile
1700:           Else

1710:               strInputFileList = strExistingPDFPasswordFile & vbCrLf & strInputFileList
1720:           End If

1730:           If strOutputFile <> "" Then 'The output format is PDF.

                    ' Strips "|" from the accumulated list. Unsupported sources also appear in it,
                    ' because their names are added whenever the source is not a zip. In the merge
                    ' list the companion path comes first, then, in dictionary order, each file's
                    ' intermediary PDF followed at once by its attachment PDFs. For example, a.pdf
                    ' and b.zip give the companion, a temp copy of a.pdf, then b's extracted PDFs.
                    ' Attachment-folder embedding, source embedding, the password step, folder
                    ' deletion and opening the output folder all run only when the merge returns
                    ' True. Opening the folder is also skipped after a cancellation.
                    strOriginalContentFileList = Replace(strOriginalContentFileList, "|", "")

1740:               If PerformPDFMerger(strInputFileList, strOriginalContentFileList, strOutputFile, True, objGlobalSettings.intAppendPDFOption, strPassword) Then

1760:                   If strTmpZipSubFolder <> "" Then
1770:                       Dim pieces As String() = Split(strTmpZipSubFolder, vbCrLf)
1780:                       For Each tmp As String In pieces
                                'Embed unsupported attachments if there is any.
1790:                           EmbedUnsupportedAttachmentsToPdf(tmp, strOutputFile, "")
1800:                       Next
1810:                   End If

                        'Embed the unsupported source files into the output file.
1820:                   If strOrignalContentFileList2 <> "" Then
1830:                       Dim pieces As String() = Split(strOrignalContentFileList2, vbCrLf)
1840:                       If My.Computer.FileSystem.FileExists(strOutputFile) = False Then
1850:                           WriteCoverNotePdfPortfolio(strOutputFile, "", pieces, "")
1860:                       End If
1870:                       EmbedAttachmentToExistingPdfFile(strOutputFile, pieces, "", "", "", CType(strPassword, Boolean), "")
1880:                   End If

1890:                   strOutputFile = ProcessPasswordAction(strOutputFile, False, strPassword)

1900:                   For Each objInputFile In PDFParameters.dicFiles.Values
                            'Delete zip sub-folder as not needed.
1910:                       If objInputFile.AttachmentsFolder <> "" Then
1920:                           DeleteFolderRobust(objInputFile.AttachmentsFolder)
1930:                       End If
1940:                   Next

1950:                   If e.Cancel = False Then
1960:                       If PDFParameters.OutputFolderPath <> "" Then
1970:                           If My.Computer.FileSystem.DirectoryExists(PDFParameters.OutputFolderPath) Then
                                    'Open the output folder.
1980:                               ExecuteShell(PDFParameters.OutputFolderPath, "")
1990:                           End If
2000:                       End If
2010:                   End If
2020:               End If
2030:           End If


2040:       End If
2050:   End If

2060:   Exit Sub
' Any runtime error jumps here and is reported with its description, number and location. The sub
' then ends, so every step after the failing one is skipped, including deleting the temp and
' attachment folders.
ErrorHandler:
2070:   subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ToPDFAppend")

    End Sub

#End Region

#Region "Utils"

    ''' <summary>
    ''' Returns "" for a source that is not a zip, so callers can test AttachmentsFolder against "".
    ''' A zip is extracted into a new temp subfolder, and its path is returned without a trailing
    ''' slash. Unlike ExtractFilesFromZIP, it calls ExtractZipFile and forwards blnProcessInnerFile,
    ''' while the other extractor flag and the last argument are fixed to False and "".
    ''' </summary>
    Public Function ExtractFilesFromZIP2(ByVal strSourceFile As String, Optional intPDFType As enPDFExportMode = enPDFExportMode.None, Optional intLocalPDFExportMode As enPDFExportMode = enPDFExportMode.None, Optional blnProcessInnerFile As Boolean = False, Optional blnRootCall As Boolean = False) As String
10:     On Error GoTo ErrorHandler
20:     Dim strZipSubFolder As String = ""

40:     If IsZipFile(strSourceFile) Then

50:         strZipSubFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())
60:         ExtractZipFile(strSourceFile, strZipSubFolder, intPDFType, False, intLocalPDFExportMode, blnProcessInnerFile, "")

220:    End If
230:    Return strZipSubFolder
' On error the Return is never reached, so the function yields Nothing. VB string comparison
' treats Nothing as equal to "", so a caller's <> "" test sees no folder.
ErrorHandler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ExtractFilesFromZIP2")

    End Function

    ''' <summary>
    ''' Does the same as ExtractFilesFromZIP2 but calls ExtractZipFile3 and forwards
    ''' strParentFolderNamePrefix instead of an inner-file flag. EmailPDF calls it for every source
    ''' in the IndividualPDF and MergeAll email modes, so non-zip sources get an AttachmentsFolder
    ''' of "".
    ''' </summary>
    Public Function ExtractFilesFromZIP(ByVal strSourceFile As String, Optional intPDFType As enPDFExportMode = enPDFExportMode.None, Optional intLocalPDFExportMode As enPDFExportMode = enPDFExportMode.None, Optional blnRootCall As Boolean = False, Optional strParentFolderNamePrefix As String = "") As String
10:     On Error GoTo ErrorHandler
20:     Dim strZipSubFolder As String = ""

40:     If IsZipFile(strSourceFile) Then

50:         strZipSubFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())
60:         ExtractZipFile3(strSourceFile, strZipSubFolder, intPDFType, False, intLocalPDFExportMode, strParentFolderNamePrefix)

220:    End If
230:    Return strZipSubFolder
' A failed extraction is reported here and the function returns Nothing. The caller's loop goes on
' with that value as the file's AttachmentsFolder.
ErrorHandler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ExtractFilesFromZIP")

    End Function

    ''' <summary>
    ''' Only prepares shared state and returns after the modal progress form closes. The branch is
    ''' picked by the blnSingleFileMode flag, not by the dictionary count. Default templates are
    ''' applied first, and each one only when its name is non-blank and found in its dictionary, so
    ''' a missing name keeps the current PDFParameters value. blnContinue is set to True just before
    ''' the form is shown.
    ''' </summary>
    Public Sub EmailPDF()
10:     On Error GoTo ErrorHandler
20:     Dim strSourceFile As String = ""
30:     Dim strOutputFile As String = ""
40:     Dim strTmp As String = ""
50:
60:     'If the user has stated in the Configuration a different override option.
70:
90:     If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then
            ' Trim only decides whether a name was given; the lookup uses the untrimmed name. So "
            ' Draft" with a leading space matches only a key spelled the same way. Without
            ' ContainsKey, an unknown name would jump to the handler and abort the whole email
            ' setup.
            If objGlobalSettings.Watermarks.dicList.ContainsKey(objGlobalSettings.DefaultTemplateWatermark) Then
110:            PDFParameters.PDFWatermark = objGlobalSettings.Watermarks.dicList.Item(objGlobalSettings.DefaultTemplateWatermark)
            End If
120:    End If

130:    If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
            ' The same guard for the security template. A stale default name that no longer exists
            ' in the security list is ignored instead of raising an error.
            If objGlobalSettings.Securitys.dicList.ContainsKey(objGlobalSettings.DefaultTemplateSecurity) Then
150:            PDFParameters.PDFSecurity = objGlobalSettings.Securitys.dicList.Item(objGlobalSettings.DefaultTemplateSecurity)
            End If
160:    End If

170:    If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
            ' The Bates template follows the same rule. All three lookups run before the export
            ' mode is set, so the templates apply to every email mode, including portfolio.
            If objGlobalSettings.Bates.dicList.ContainsKey(objGlobalSettings.DefaultTemplateBates) Then
190:            PDFParameters.PDFBates = objGlobalSettings.Bates.dicList.Item(objGlobalSettings.DefaultTemplateBates)
            End If
200:    End If

        ' The single-file branch reads dicFiles.First, so the dictionary must not be empty; an
        ' empty one raises an error and lands in the handler. Output paths go into a fresh temp
        ' subfolder with a ".pdf.tmp" suffix, e.g. "C:\in\Report.docx" becomes "<temp
        ' sub>\Report.pdf.tmp". A source that shares its base name with another file (not a PDF)
        ' in its folder, such as a.docx beside a.xlsx, keeps the extension: "a.docx.pdf.tmp"; the
        ' one PDF's step PDFs always keep it. A nonzero intZIPChoice switches a zip source to
        ' MergeAllInOnePdf before it is extracted, so the extraction uses the final mode. With
        ' intEmailChoice 0 or 1 every source is extracted if it is a zip. With any other value only
        ' the portfolio path is set; no per-file output or extraction is prepared.
        Dim objInputFile As cFileInfo

210:    If blnSingleFileMode Then

            'Case of only one input file.

220:        strSourceFile = PDFParameters.dicFiles.First.Key

230:        strTmp = GetFileNameWithoutExtension(strSourceFile)

240:        objInputFile = PDFParameters.dicFiles.Item(strSourceFile)

250:        strOutputFile = fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\" & GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"

260:        PDFParameters.AttachToEmail = True
270:        PDFParameters.ParentPDFPath = strOutputFile
280:        objInputFile.OutputFile = strOutputFile
290:        PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF

300:        'If the case of a ZIP file.
310:        If IsZipFile(strSourceFile) Then

320:            If objGlobalSettings.intZIPChoice <> 0 Then
330:                PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
340:            End If

350:            strTmp = fncClearEndSlash(GetWindowsTempEpoSubFolder())
360:            ExtractZipFile(strSourceFile, strTmp, PDFParameters.PDFExportMode, False, enPDFExportMode.None, False, "")
370:            objInputFile.AttachmentsFolder = strTmp
380:        End If

640:    Else

            'If the case of multiple input files.
650:        Dim tmpOutputFolder As String = ""

670:        If objGlobalSettings.intEmailChoice = 0 Then
680:            PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF
690:            PDFParameters.AttachToEmail = True

700:            tmpOutputFolder = GetWindowsTempEpoSubFolder()
710:            PDFParameters.ParentPDFPath = tmpOutputFolder

720:            For Each strSourceFile In PDFParameters.dicFiles.Keys
740:                strOutputFile = fncClearEndSlash(tmpOutputFolder) & "\" & PdfNameOf(strSourceFile) & ".pdf.tmp"
750:                objInputFile = PDFParameters.dicFiles.Item(strSourceFile)
810:                objInputFile.OutputFile = strOutputFile
820:                objInputFile.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, PDFParameters.PDFExportMode, enPDFExportMode.None, False, "")
860:            Next
870:        ElseIf objGlobalSettings.intEmailChoice = 1 Then
880:            PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
890:            PDFParameters.AttachToEmail = True

900:            tmpOutputFolder = GetWindowsTempEpoSubFolder()

910:            strOutputFile = fncClearEndSlash(tmpOutputFolder) & "\" & objGlobalSettings.EmailOnePDFName & ".pdf.tmp"
920:            PDFParameters.ParentPDFPath = strOutputFile

930:            For Each strSourceFile In PDFParameters.dicFiles.Keys
950:                strOutputFile = fncClearEndSlash(tmpOutputFolder) & "\" & fncGetFileName(strSourceFile) & ".pdf.tmp"
960:                objInputFile = PDFParameters.dicFiles.Item(strSourceFile)
970:                If (objInputFile IsNot Nothing) Then
1030:                   objInputFile.OutputFile = strOutputFile
1040:                   objInputFile.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, PDFParameters.PDFExportMode, enPDFExportMode.None, False, "")
1080:               End If
1090:           Next
1100:       Else
1110:           PDFParameters.PDFExportMode = enPDFExportMode.Portfolio
1120:           PDFParameters.AttachToEmail = True

1130:           tmpOutputFolder = GetWindowsTempEpoSubFolder()

1140:           strOutputFile = fncClearEndSlash(tmpOutputFolder) & "\" & objGlobalSettings.EmailPortfolioName & ".pdf.tmp"
1150:           PDFParameters.ParentPDFPath = strOutputFile

1160:       End If

1170:   End If

1180:   PDFParameters.blnContinue = True

1190:   fProgress = New frmProgress
1200:   fProgress.ShowDialog()

1210:   Exit Sub
' Reached on any error during setup, such as a failed lookup or extraction. blnContinue is not set
' and the progress form is never shown, so no conversion starts for this call.
ErrorHandler:
1220:   subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.EmailPDF")
    End Sub

#End Region

End Module
