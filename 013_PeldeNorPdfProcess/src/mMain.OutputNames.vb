' Builds output PDF names and paths from source files according to the global naming scheme
' (objGlobalSettings.intNamingScheme, cases 0 to 5), and prepares the shared PDFParameters for a
' run. QuickPDF copies the default watermark, security and Bates templates into PDFParameters,
' then shows the progress dialog modally; once that dialog closes, it renames whatever
' ProcessedPDFFiles lists. The "Only" name functions return a bare name, while the full-path
' functions add a folder and pass the result through GetFinalPdfOutputFile. The zip and TIFF
' initializers clear PDFParameters.dicFiles and refill it from a temp folder. They then set each
' cFileInfo.OutputFile, the export mode and, when merging, ParentPDFPath, and hand the chosen
' folder back through their ByRef strOutputFolder.
Imports System.IO
Imports PeldeNor.PdfHelper

Partial Public Module mMain

    ''' <summary>
    ''' Each default template is copied only when its setting is non-blank and names an existing
    ''' dictionary entry; otherwise the PDFParameters value is left as it was. With no files queued,
    ''' the sub returns before blnContinue is set or the dialog opens. ShowDialog blocks, so the
    ''' ProcessedPDFFiles check runs only after the progress form has closed.
    ''' </summary>
    Public Sub QuickPDF()
10:     On Error GoTo ErrorHandler

100:    Dim lngFileCount As Integer = 0

170:    If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then
            ' A template name missing from the dictionary leaves PDFWatermark unchanged instead of
            ' raising a KeyNotFoundException; the security and Bates blocks below follow the same
            ' two-step guard.
            If objGlobalSettings.Watermarks.dicList.ContainsKey(objGlobalSettings.DefaultTemplateWatermark) Then
190:            PDFParameters.PDFWatermark = objGlobalSettings.Watermarks.dicList(objGlobalSettings.DefaultTemplateWatermark)
200:        End If
        End If

210:    If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
            If objGlobalSettings.Securitys.dicList.ContainsKey(objGlobalSettings.DefaultTemplateSecurity) Then
230:            PDFParameters.PDFSecurity = objGlobalSettings.Securitys.dicList(objGlobalSettings.DefaultTemplateSecurity)
240:        End If
        End If

2101:   If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
            If objGlobalSettings.Bates.dicList.ContainsKey(objGlobalSettings.DefaultTemplateBates) Then
2301:           PDFParameters.PDFBates = objGlobalSettings.Bates.dicList(objGlobalSettings.DefaultTemplateBates)
2401:       End If
        End If

1000:   lngFileCount = PDFParameters.dicFiles.Count

1010:   If lngFileCount = 0 Then
1030:       Exit Sub
        End If

1060:   PDFParameters.blnContinue = True

1100:   fProgress = New frmProgress
1110:   fProgress.ShowDialog()

1120:   If ProcessedPDFFiles <> "" Then
1130:       RenameToPDFAfterCancellation()
1140:   End If

1150:   Exit Sub
' Erl reports the numeric label of the failing line, for example 1110 if showing the dialog fails.
ErrorHandler:
1160:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.QuickPDF")
    End Sub

    ''' <summary>
    ''' ProcessedPDFFiles holds one path per line separated by vbCrLf, and each piece goes to
    ''' RenameOutputTmpToPdf. A trailing vbCrLf produces an empty last element, which is passed on
    ''' as well.
    ''' </summary>
    Private Sub RenameToPDFAfterCancellation()
10:     On Error GoTo ErrorHandler

20:     Dim arrProcessedFiles() As String
40:     arrProcessedFiles = Split(ProcessedPDFFiles, vbCrLf)

50:     For Each strProcessedFile In arrProcessedFiles
60:         RenameOutputTmpToPdf(strProcessedFile)
70:     Next

80:     Exit Sub
' An error on any entry jumps straight here, so the entries after it in the list are not renamed.
ErrorHandler:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.RenameToPDFAfterCancellation")
    End Sub

    ''' <summary>
    ''' Returns only the name part, with no folder, for the current naming scheme. For report.docx:
    ''' scheme 0 gives "report", 1 gives "report.docx", 2 and 4 put the file's creation time,
    ''' formatted with DateFormatToUse, after or before an underscore, and 3 and 5 do the same with
    ''' the current time. Unlike GetOutputFileName, it adds no extension for files that share a name
    ''' and does not call GetFinalPdfOutputFile. A scheme outside 0 to 5 returns an empty string.
    ''' </summary>
    Public Function GetOutputFileNameOnly(ByVal strSourceFile As String) As String
10:     On Error GoTo ErrorHandler
20:     Dim strOutputFile As String = ""
30:     Dim strFileName As String = ""
40:     Dim strFileExtension As String = ""
50:     Dim dteFileCreationDate As Date

        'Get Source File Name without extension
70:     strFileName = GetFileNameWithoutExtension(strSourceFile)
80:     strFileExtension = GetExtensionNameWithoutDotFromFileName(strSourceFile)

        ' From here on, errors are ignored. If GetFileInfo fails, dteFileCreationDate keeps the
        ' Date default value, and schemes 2 and 4 format that value instead.
        On Error Resume Next
90:     dteFileCreationDate = My.Computer.FileSystem.GetFileInfo(strSourceFile).CreationTime

150:    Select Case objGlobalSettings.intNamingScheme
            Case 0
160:            strOutputFile = strFileName
170:        Case 1
180:            strOutputFile = strFileName & "." & strFileExtension
190:        Case 2
200:            strOutputFile = strFileName & "_" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse)
210:        Case 3
220:            strOutputFile = strFileName & "_" & Now.ToString(objGlobalSettings.DateFormatToUse)
230:        Case 4
240:            strOutputFile = dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
250:        Case 5
260:            strOutputFile = Now.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
270:    End Select

280:    Return strOutputFile
290:    Exit Function
' Reached only by errors raised before On Error Resume Next; the function then returns Nothing.
ErrorHandler:
300:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.GetOutputFileNameOnly")
    End Function

    ''' <summary>
    ''' True when another file of strFile's folder has its name without extension, as notes.png beside
    ''' notes.txt; PDFs, such as an earlier run's output, don't count. Such files' PDFs keep the extension.
    ''' </summary>
    Public Function SharesNameWithoutExtension(ByVal strFile As String) As Boolean
        ' The pattern "name.*" also matches strFile itself, so a count above 1 means at least one
        ' other non-PDF file. Example: notes.txt, notes.png and notes.pdf match 3 files, of which
        ' 2 are not PDFs, giving True; notes.txt with only notes.pdf counts 1, giving False. If
        ' strFile itself is absent, a single other file still gives False.
        Return System.IO.Directory.GetFiles(fncGetFolderPath(strFile), GetFileNameWithoutExtension(strFile) & ".*").Count(Function(f) Not IsPdfFile(f)) > 1
    End Function

    ''' <summary>
    ''' The name of strFile's PDF without ".pdf": the file's name without extension, with it when
    ''' another file shares that name.
    ''' </summary>
    Public Function PdfNameOf(ByVal strFile As String) As String
        ' Example: notes.txt beside notes.png gives "notes.txt", and notes.txt alone gives
        ' "notes".
        Return If(SharesNameWithoutExtension(strFile), fncGetFileName(strFile), GetFileNameWithoutExtension(strFile))
    End Function

    ''' <summary>
    ''' Builds the full output path. The base name is the name without extension, or the full file
    ''' name when SharesNameWithoutExtension holds (scheme 1 keeps the extension in any case).
    ''' strParentFolderNamePrefix is prepended, the scheme decides where the date goes, and the
    ''' folder defaults to the source's own folder. Example: C:\in\notes.txt, prefix "Sub_", scheme
    ''' 4, no destination gives C:\in\ then the formatted creation time then "_Sub_notes", which is
    ''' passed to GetFinalPdfOutputFile.
    ''' </summary>
    Public Function GetOutputFileName(ByVal strSourceFile As String, Optional strDestinationFolder As String = "", Optional strParentFolderNamePrefix As String = "") As String
10:     On Error GoTo ErrorHandler
20:     Dim strOutputFile As String = ""
30:     Dim strFileName As String = ""
40:     Dim strFileExtension As String = ""
50:     Dim dteFileCreationDate As Date
60:     Dim strOutputFolder As String = ""

        'Get Source File Name without extension

70:     strFileName = GetFileNameWithoutExtension(strSourceFile)
        ' A file that shares its name without extension with another keeps the extension, as the zip
        ' entries do: notes.txt and notes.png give notes.txt.pdf and notes.png.pdf (scheme 1 keeps it anyway).
        If objGlobalSettings.intNamingScheme <> 1 AndAlso SharesNameWithoutExtension(strSourceFile) Then strFileName = fncGetFileName(strSourceFile)

        ' The prefix is added after the shared-name check, so that check uses the real file name.
        ' The prefix therefore sits after the date in schemes 4 and 5, and before name and
        ' extension in scheme 1.
        strFileName = strParentFolderNamePrefix & strFileName

80:     strFileExtension = GetExtensionNameWithoutDotFromFileName(strSourceFile)

        ' Errors from here are skipped, including a failing GetFinalPdfOutputFile, in which case
        ' the scheme path built below is returned unchanged.
        On Error Resume Next

90:     dteFileCreationDate = My.Computer.FileSystem.GetFileInfo(strSourceFile).CreationTime

100:    If strDestinationFolder = "" Then
110:        strOutputFolder = fncGetFolderPath(strSourceFile)
120:    Else
130:        strOutputFolder = strDestinationFolder
140:    End If

150:    Select Case objGlobalSettings.intNamingScheme
            ' Each case joins the folder and the name with one backslash. An intNamingScheme
            ' outside 0 to 5 leaves strOutputFile empty, and that empty string still goes to
            ' GetFinalPdfOutputFile.
            Case 0
160:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName
170:        Case 1
180:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "." & strFileExtension
190:        Case 2
200:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "_" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse)
210:        Case 3
220:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "_" & Now.ToString(objGlobalSettings.DateFormatToUse)
230:        Case 4
240:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
250:        Case 5
260:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & Now.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
270:    End Select

        ' For scheme 1 or a shared-name file, the path given here still carries the source
        ' extension, as in notes.txt; otherwise it has none.
        strOutputFile = GetFinalPdfOutputFile(strOutputFile)

280:    Return strOutputFile
290:    Exit Function
' Errors raised earlier, such as SharesNameWithoutExtension failing to read the folder, land here,
' and the function returns Nothing.
ErrorHandler:
300:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.GetOutputFileName")
    End Function

    ''' <summary>
    ''' Uses the same scheme cases as GetOutputFileName, but without a prefix or the shared-name
    ''' extension rule. A non-empty strDestinationFolder wins; otherwise the automation folder's
    ''' OutputFolder is used instead of the source's folder. The zip initializer passes
    ''' GetXSubFolderAuto's result as the destination when zip contents go into a subfolder.
    ''' </summary>
    Private Function GetOutputFileNameForAutoPDF(ByVal strSourceFile As String, objAutomationFolder As cAutomation, Optional strDestinationFolder As String = "") As String
10:     On Error GoTo ErrorHandler

20:     Dim strOutputFile As String = ""
30:     Dim strFileName As String = ""
40:     Dim strFileExtension As String = ""
50:     Dim dteFileCreationDate As Date
60:     Dim strOutputFolder As String = ""

        'Get Source File Name without extension
70:     strFileName = GetFileNameWithoutExtension(strSourceFile)

        'Get Source File Extension
80:     strFileExtension = GetExtensionNameWithoutDotFromFileName(strSourceFile)

        On Error Resume Next
        'get date information here because error trap was reset in previous step
90:     dteFileCreationDate = My.Computer.FileSystem.GetFileInfo(strSourceFile).CreationTime

100:    If strDestinationFolder <> "" Then
110:        strOutputFolder = strDestinationFolder
120:    Else
130:        strOutputFolder = objAutomationFolder.OutputFolder
140:    End If

150:    Select Case objGlobalSettings.intNamingScheme
            Case 0
160:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName
170:        Case 1
180:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "." & strFileExtension
190:        Case 2
200:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "_" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse)
210:        Case 3
220:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & strFileName & "_" & Now.ToString(objGlobalSettings.DateFormatToUse)
230:        Case 4
240:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
250:        Case 5
260:            strOutputFile = fncClearEndSlash(strOutputFolder) & "\" & Now.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
270:    End Select

        strOutputFile = GetFinalPdfOutputFile(strOutputFile)

280:    Return strOutputFile
290:    Exit Function
' Only errors raised before On Error Resume Next reach this handler; the function then returns
' Nothing.
ErrorHandler:
300:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.GetOutputFileNameForAutoPDF")
    End Function

    ''' <summary>
    ''' Same scheme logic as GetOutputFileNameOnly. The zip and TIFF initializers use it to name the
    ''' merged parent PDF after the archive or TIFF itself, for example "archive.zip" under scheme
    ''' 1.
    ''' </summary>
    Private Function GetOutputFileNameOnlyForAutoPDF(ByVal strSourceFile As String) As String
10:     On Error GoTo ErrorHandler
20:     Dim strOutputFile As String = ""
        Dim strFileName As String = ""
40:     Dim strFileExtension As String = ""
50:     Dim dteFileCreationDate As Date

        'Get Source File Name without extension
70:     strFileName = GetFileNameWithoutExtension(strSourceFile)
80:     strFileExtension = GetExtensionNameWithoutDotFromFileName(strSourceFile)

        On Error Resume Next
90:     dteFileCreationDate = My.Computer.FileSystem.GetFileInfo(strSourceFile).CreationTime

150:    Select Case objGlobalSettings.intNamingScheme
            Case 0
160:            strOutputFile = strFileName
170:        Case 1
180:            strOutputFile = strFileName & "." & strFileExtension
190:        Case 2
200:            strOutputFile = strFileName & "_" & dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse)
210:        Case 3
220:            strOutputFile = strFileName & "_" & Now.ToString(objGlobalSettings.DateFormatToUse)
230:        Case 4
240:            strOutputFile = dteFileCreationDate.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
250:        Case 5
260:            strOutputFile = Now.ToString(objGlobalSettings.DateFormatToUse) & "_" & strFileName
270:    End Select

280:    Return strOutputFile
290:    Exit Function
ErrorHandler:
300:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.GetOutputFileNameOnlyForAutoPDF")
    End Function

    ''' <summary>
    ''' Clears dicFiles, extracts the zip into a fresh temp subfolder and reads back how many
    ''' entries dicFiles then holds; with none, nothing else is set and strOutputFolder is left
    ''' unchanged. intZIPChoice 0 gives one PDF per entry, named by GetOutputFileNameForAutoPDF in
    ''' the automation folder or a per-zip subfolder. Any other choice builds ParentPDFPath from the
    ''' zip's own name and sends each entry to a temp file named after its full name plus
    ''' ".pdf.tmp", so notes.txt and notes.png stay distinct. Choices 1 and 2 set MergeAll or
    ''' Portfolio; other values leave the export mode as it was.
    ''' </summary>
    Private Function InitializeSingleZipConversionProcessAuto(ByVal strZipFile As String, ByRef strOutputFolder As String, ByVal intLocalPdfExport As enPDFExportMode, ByVal objAutomationFolder As cAutomation) As Boolean
10:     On Error GoTo ErrorHandler
20:     Dim strSourceFile As String = ""
30:     Dim strOutputFile As String = ""
40:     Dim strFileName As String = ""
        ' cFileInfo is a reference type, as the IsNot Nothing checks require, so setting
        ' OutputFile on the object fetched from dicFiles updates that dictionary entry in place.
        Dim objFileInfo As cFileInfo
70:     Dim blnContinue As Boolean = True
100:    Dim lngFileCount As Integer = 0
110:    Dim strParentOutputFolder As String = ""
130:    Dim strTempPDFFileFolder As String = ""
150:    Dim strZIPTempExtractFolder As String = ""

        'InitializePDFParameters
170:    PDFParameters.dicFiles.Clear()

        'Get Source File Name without extension
180:    strFileName = GetFileNameWithoutExtension(strZipFile)

190:    strZIPTempExtractFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())

200:    ExtractZipFile(strZipFile, strZIPTempExtractFolder, enPDFExportMode.None, False, intLocalPdfExport, False, "")

210:    lngFileCount = PDFParameters.dicFiles.Count

220:    If lngFileCount > 0 Then
            'if a zip file has been inserted to be converted to PDFs, then
            'the main purpose of converting is just all the documents inside the ZIP file
            'Automatically, QPDFMerger is only for normal FileToPDF process

            'setting mode to be 0 and allow setting  to override here.
            'Default should be all files into one pdf now.

230:        If objGlobalSettings.intZIPChoice = 0 Then
240:            PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF

250:            If objGlobalSettings.intZipFileToPDFSubfolder = 0 Then
260:                For Each strSourceFile In PDFParameters.dicFiles.Keys
270:                    strOutputFile = GetOutputFileNameForAutoPDF(strSourceFile, objAutomationFolder)
280:                    objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)
290:                    objFileInfo.OutputFile = strOutputFile
300:                Next

310:                strOutputFolder = objAutomationFolder.OutputFolder
320:            Else
330:                strParentOutputFolder = GetXSubFolderAuto(strZipFile, objAutomationFolder.OutputFolder)

340:                For Each strSourceFile In PDFParameters.dicFiles.Keys
350:                    strOutputFile = GetOutputFileNameForAutoPDF(strSourceFile, objAutomationFolder, strParentOutputFolder)
360:                    objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)
370:                    objFileInfo.OutputFile = strOutputFile
380:                Next

390:                strOutputFolder = strParentOutputFolder
400:            End If
410:        Else
420:            If objGlobalSettings.intZIPChoice = 1 Then
430:                PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
440:            ElseIf objGlobalSettings.intZIPChoice = 2 Then
450:                PDFParameters.PDFExportMode = enPDFExportMode.Portfolio
460:            End If

                'To avoid zip files merger all conflict. This is not for QPDFMerger execution.
                'This only for FileToPDF. The key variable is objGlobalSettings.intZIPChoice=2 and intLocalPdfExport=-1 for local call and not coming from QPDFMerger
470:            If objGlobalSettings.intZipFileToPDFSubfolder = 0 Then
480:                strParentOutputFolder = fncClearEndSlash(objAutomationFolder.OutputFolder)

                    'build the parent pdf path

                    'Output here
490:                strOutputFile = fncClearEndSlash(strParentOutputFolder) & "\" & EnsureOnePDFFileName(GetOutputFileNameOnlyForAutoPDF(strZipFile), 0)
500:                strOutputFile = GetFinalPdfOutputFile(strOutputFile)

510:                PDFParameters.ParentPDFPath = strOutputFile

520:                strTempPDFFileFolder = GetTempPDFSubFolder(strZIPTempExtractFolder)


530:                For Each strSourceFile In PDFParameters.dicFiles.Keys
540:                    strOutputFile = fncClearEndSlash(strTempPDFFileFolder) & "\" & fncGetFileName(strSourceFile) & ".pdf.tmp"
550:                    objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)

560:                    If objFileInfo IsNot Nothing Then
570:                        objFileInfo.OutputFile = strOutputFile
580:                    End If
590:                Next


600:                strOutputFolder = strParentOutputFolder

610:            Else

                    'a zip file is also one program setting for newly zipped files. By default, it should keep in the same folder with zip-target structure
620:                strParentOutputFolder = GetXSubFolderAuto(strZipFile, objAutomationFolder.OutputFolder)

                    'build the parent pdf path

                    'Output here
630:                strOutputFile = fncClearEndSlash(strParentOutputFolder) & "\" & EnsureOnePDFFileName(GetOutputFileNameOnlyForAutoPDF(strZipFile), 0)
640:                strOutputFile = GetFinalPdfOutputFile(strOutputFile)

650:                PDFParameters.ParentPDFPath = strOutputFile

660:                strTempPDFFileFolder = GetTempPDFSubFolder(strZIPTempExtractFolder)

670:                For Each strSourceFile In PDFParameters.dicFiles.Keys
680:                    strOutputFile = fncClearEndSlash(strTempPDFFileFolder) & "\" & fncGetFileName(strSourceFile) & ".pdf.tmp"
690:                    objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)

700:                    If objFileInfo IsNot Nothing Then
710:                        objFileInfo.OutputFile = strOutputFile
720:                    End If
730:                Next

740:                strOutputFolder = strParentOutputFolder

750:            End If
760:        End If
770:    End If

780:    If blnContinue = False Then
790:        If My.Computer.FileSystem.DirectoryExists(strZIPTempExtractFolder) Then
800:            DeleteFolderRobust(strZIPTempExtractFolder)
810:        End If
820:    End If

830:    Return blnContinue
840:    Exit Function
' On error the function returns False, and the temp extract folder is left on disk.
ErrorHandler:
850:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.InitializeSingleZipConversionProcessAuto")
    End Function


    ''' <summary>
    ''' Splits a multi-page TIFF into per-page files in a temp folder and adds each page, in
    ''' file-name order, to the cleared dicFiles. intTiFFChoice 0 gives one PDF per page in the
    ''' automation OutputFolder, named from the page file's name without applying the naming scheme.
    ''' Any other value merges: ParentPDFPath comes from the TIFF's own name through the scheme, and
    ''' each page goes to a ".pdf.tmp" file under GetTempPDFSubFolder. If the split folder is
    ''' missing or empty, dicFiles stays empty and strOutputFolder is not set.
    ''' </summary>
    Private Function InitializeSingleTIFFConversionProcessAuto(ByVal strTiffFile As String, ByRef strOutputFolder As String, ByVal objAutomationFolder As cAutomation) As String
10:     On Error GoTo ErrorHandler
20:     Dim strSourceFile As String = ""
30:     Dim strOutputFile As String = ""
40:     Dim strFileName As String = ""
        ' Reference type, so assigning OutputFile to the fetched object updates the entry stored
        ' in dicFiles.
        Dim objFileInfo As cFileInfo
70:     Dim blnContinue As Boolean = True
100:    Dim lngFileCount As Integer = 0
110:    Dim strParentOutputFolder As String = ""
120:    Dim strTempFileFolder As String = ""
        ' Filled only in the merge branch, with GetTempPDFSubFolder of the split-page folder.
        Dim strTempPDFFileFolder As String = ""
130:    Dim dirTempSplitTIFFFolder As DirectoryInfo = Nothing
140:    Dim filTempSplitTIFF As FileInfo = Nothing

        'InitializePDFParameters
170:    PDFParameters.dicFiles.Clear()

        'Get Source File Name without extension
180:    strFileName = GetFileNameWithoutExtension(strTiffFile)

190:    strParentOutputFolder = fncClearEndSlash(objAutomationFolder.OutputFolder)

200:    strTempFileFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())

210:    SplitMultiTIFF(strTiffFile, strTempFileFolder)

220:    If My.Computer.FileSystem.DirectoryExists(strTempFileFolder) Then
230:        dirTempSplitTIFFFolder = My.Computer.FileSystem.GetDirectoryInfo(strTempFileFolder)

240:        If dirTempSplitTIFFFolder IsNot Nothing Then

250:            For Each filTempSplitTIFF In dirTempSplitTIFFFolder.GetFiles.OrderBy(Function(f) f.Name)

260:                strSourceFile = filTempSplitTIFF.FullName
270:                objFileInfo = New cFileInfo
280:                objFileInfo.SourceFile = strSourceFile
                    ' Records the original TIFF's folder rather than the temp folder that holds
                    ' the page file.
                    objFileInfo.SourceFolder = fncClearEndSlash(fncGetFolderPath(strTiffFile))

                    'If all files, then use this method
290:                If Not PDFParameters.dicFiles.ContainsKey(objFileInfo.SourceFile) Then
                        ' dicFiles was cleared at the start and keys are full page paths, so the
                        ' guard matters only if a path repeats in the listing.
                        PDFParameters.dicFiles.Add(objFileInfo.SourceFile, objFileInfo)
                    End If
300:            Next
310:        End If

320:        dirTempSplitTIFFFolder = Nothing
330:    End If

340:    lngFileCount = PDFParameters.dicFiles.Count

350:    If lngFileCount > 0 Then
            'TiFF file to PDF is also individual files
360:        If objGlobalSettings.intTiFFChoice = 0 Then

                'Output here

370:            PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF

380:            For Each strSourceFile In PDFParameters.dicFiles.Keys
390:                strOutputFile = fncClearEndSlash(strParentOutputFolder) & "\" & GetFileNameWithoutExtension(strSourceFile)
400:                strOutputFile = GetFinalPdfOutputFile(strOutputFile)

410:                objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)

420:                objFileInfo.OutputFile = strOutputFile
430:            Next

440:            strOutputFolder = strParentOutputFolder

450:        Else

460:            PDFParameters.PDFExportMode = enPDFExportMode.MergeAll

                'build the parent pdf path
470:            strSourceFile = PDFParameters.dicFiles.First.Key

480:            strOutputFile = fncClearEndSlash(strParentOutputFolder) & "\" & EnsureOnePDFFileName(GetOutputFileNameOnlyForAutoPDF(strTiffFile), 0)
490:            strOutputFile = GetFinalPdfOutputFile(strOutputFile)

500:            PDFParameters.ParentPDFPath = strOutputFile

510:            strTempPDFFileFolder = GetTempPDFSubFolder(strTempFileFolder)

520:            For Each strSourceFile In PDFParameters.dicFiles.Keys
530:                strOutputFile = fncClearEndSlash(strTempPDFFileFolder) & "\" & GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
540:                objFileInfo = PDFParameters.dicFiles.Item(strSourceFile)
550:                If objFileInfo IsNot Nothing Then
560:                    objFileInfo.OutputFile = strOutputFile
570:                End If
580:            Next

590:            strOutputFolder = strParentOutputFolder

600:        End If
610:    End If

620:    If blnContinue = False Then
630:        If My.Computer.FileSystem.DirectoryExists(strTempFileFolder) Then
640:            DeleteFolderRobust(strTempFileFolder)
650:        End If
660:    End If

670:    Return blnContinue
680:    Exit Function
' On error the function returns its default value, and the temp split folder is not deleted.
ErrorHandler:
690:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.InitializeSingleTIFFConversionProcessAuto")
    End Function

End Module
