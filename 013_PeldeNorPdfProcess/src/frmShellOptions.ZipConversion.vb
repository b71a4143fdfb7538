' Unpacks one ZIP archive into a temporary folder and prepares the shared conversion list for it.
' Each supported file found at the top level of that folder becomes a cFileInfo entry in
' mSettings.PDFParameters.dicFiles. The checked radio option then sets the export mode, each
' entry's output path, the merged or attachment path in ParentPDFPath, and the folder handed back
' to the caller. The list is cleared on every call, so it must be consumed before the next archive
' is prepared.
Imports PeldeNor.PdfHelper

Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

#Region "1. WHAT'S THIS FORM ABOUT?"
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' This file is part of the windows form called "frmShellOptions"
    ' ------------------------------------------------------------------------------------------------------------------------------------------------------------
#End Region

    ''' <summary>
    ''' Returns True once outputs are assigned, and also when the archive yields no supported file
    ''' (dicFiles stays empty, strOutputFolder is left as passed). Returns False when a folder or
    ''' save dialog is cancelled, or on any runtime error; in both cases the extraction folder is
    ''' deleted.
    ''' </summary>
    Private Function InitializeSingleZipConversionProcess(ByVal strZipFile As String, ByRef strOutputFolder As String) As Boolean
10:     On Error GoTo Err_Handler

20:     Dim strTempFile As String = ""
30:     Dim strTempFolder As String = ""
40:     Dim strTempZipFolder As String = ""
50:     Dim strTempFileNoExt As String = ""
60:     Dim fileInfo As mSettings.cFileInfo
70:     Dim b_Result As Boolean = True

90:     Const strPROCEDURE As String = "frmShellOptions.InitializeSingleZipConversionProcess"
100:    Dim numFiles As Integer = 0
110:    Dim strCustomFolder As String = ""
120:    Dim strFile As String = ""
130:    Dim dir As System.IO.DirectoryInfo = Nothing
140:    Dim file As System.IO.FileInfo = Nothing
150:    Dim strSourceFolder As String = ""
160:    Dim strTempOutputFolder As String = ""

190:    mSettings.PDFParameters.dicFiles.Clear()

        ' 30/10/2020 See ticket #29657 - Provide output ZIP file name same as input
200:    strTempFileNoExt = mFileHandling.GetFileNameWithoutExtension(strZipFile)
210:    strSourceFolder = mFileHandling.fncGetFolderPath(strZipFile)

220:    strTempZipFolder = fncClearEndSlash(mFileHandling.GetWindowsTempEpoSubFolder())

        ' Any global ZIP choice other than IndividualPDF is passed to the extractor as MergeAll.
        ' This mode only steers extraction; the conversion mode is set again below from the
        ' checked option.
        Dim en_exportMode As mGlobal.enPDFExportMode
230:    If mGlobal.objGlobalSettings.intZIPChoice = mGlobal.enPDFExportMode.IndividualPDF Then
240:        en_exportMode = mGlobal.enPDFExportMode.IndividualPDF
250:    Else
260:        en_exportMode = mGlobal.enPDFExportMode.MergeAll
270:    End If

280:    mMsgEml.ExtractZipFile(strZipFile, strTempZipFolder, en_exportMode, False, mGlobal.enPDFExportMode.None, False, "")

290:    If My.Computer.FileSystem.DirectoryExists(strTempZipFolder) Then
300:        dir = My.Computer.FileSystem.GetDirectoryInfo(strTempZipFolder)
310:        If dir IsNot Nothing Then
320:            For Each file In dir.GetFiles
330:                strTempFile = file.FullName
340:                If mFileExtension.IsFileExtensionSupported(strTempFile) Then
350:                    fileInfo = New mSettings.cFileInfo
360:                    fileInfo.SourceFile = strTempFile
                        ' SourceFolder holds the archive's folder, not the temporary folder where
                        ' SourceFile lives. For example, with D:\In\Docs.zip and the separate
                        ' same-folder option, an extracted Report.docx gets the output
                        ' D:\In\Report.pdf.tmp. Files that differ only by extension keep it:
                        ' Report.docx and Report.txt give Report.docx.pdf.tmp and Report.txt.pdf.tmp.
                        fileInfo.SourceFolder = fncClearEndSlash(mFileHandling.fncGetFolderPath(strZipFile))
                        ' Guards Add, which throws on a duplicate key.
                        If Not mSettings.PDFParameters.dicFiles.ContainsKey(fileInfo.SourceFile) Then
370:                        mSettings.PDFParameters.dicFiles.Add(fileInfo.SourceFile, fileInfo)
                        End If
380:                End If
390:            Next
400:        End If
410:        dir = Nothing
420:    End If

430:    numFiles = mSettings.PDFParameters.dicFiles.Count

440:    If numFiles > 0 Then

            ' 16/10/2020 Separate (supported file) => One (txt) PDF => Same Folder
450:        If optMultipleSeparatePDFSameFolderZIP.Checked Then

460:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

470:            For Each strFile In mSettings.PDFParameters.dicFiles.Keys
480:                strTempFile = fncClearEndSlash(strSourceFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(strFile) & ".pdf.tmp"
                    ' Counts every file in the extraction folder whose name starts with the base
                    ' name and a dot, including files with unsupported extensions. So Report.docx
                    ' beside an unsupported Report.xyz still keeps its extension in the output
                    ' name.
                    If System.IO.Directory.GetFiles(strTempZipFolder, mFileHandling.GetFileNameWithoutExtension(strFile) & ".*").Length > 1 Then strTempFile = fncClearEndSlash(strSourceFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
490:                fileInfo = mSettings.PDFParameters.dicFiles(strFile)
500:                fileInfo.OutputFile = strTempFile
510:            Next

520:            strOutputFolder = strSourceFolder

                ' 16/10/2020 Separate (supported file) => One (txt) PDF => XSubFolder
530:        ElseIf optMultipleSeparateXSubFolderZIP.Checked Then

540:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
550:            strTempFolder = mFileHandling.GetXSubFolder(strZipFile)

560:            For Each strFile In mSettings.PDFParameters.dicFiles.Keys
570:                strTempFileNoExt = mFileHandling.GetFileNameWithoutExtension(strFile)
580:                strTempFile = fncClearEndSlash(strTempFolder) & "\" & strTempFileNoExt & ".pdf.tmp"
                    ' Same naming rule as the same-folder option, but the outputs go to the folder
                    ' GetXSubFolder derives from the archive path. strTempFileNoExt is overwritten
                    ' here, losing the archive's base name for the rest of the call.
                    If System.IO.Directory.GetFiles(strTempZipFolder, mFileHandling.GetFileNameWithoutExtension(strFile) & ".*").Length > 1 Then strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
590:                fileInfo = mSettings.PDFParameters.dicFiles(strFile)
600:                fileInfo.OutputFile = strTempFile
610:            Next

620:            strOutputFolder = strTempFolder

                ' 16/10/2020 Separate (supported file) => One (txt) PDF => Custom Folder
630:        ElseIf optMultipleSeparateCustomFolderZIP.Checked Then

640:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

660:            FBD.Description = "Choose a folder to which the PDF files will be saved to"
670:            If mSettings.objUISettings.ZipFile_CustomFolder <> "" Then
680:                If My.Computer.FileSystem.DirectoryExists(mSettings.objUISettings.ZipFile_CustomFolder) Then
690:                    FBD.SelectedPath = mSettings.objUISettings.ZipFile_CustomFolder
700:                End If
710:            End If

720:            FBD.ShowNewFolderButton = True
730:            Dim res = FBD.ShowDialog

740:            If res = Windows.Forms.DialogResult.OK Then
750:                strTempFolder = FBD.SelectedPath
760:                For Each strFile In mSettings.PDFParameters.dicFiles.Keys
770:                    strTempFileNoExt = mFileHandling.GetFileNameWithoutExtension(strFile)
780:                    strTempFile = fncClearEndSlash(strTempFolder) & "\" & strTempFileNoExt & ".pdf.tmp"
                        ' Reached only when the dialog returns OK. The stored custom folder is
                        ' preselected only if it still exists. A cancel leaves the outputs
                        ' unassigned and sets b_Result to False, so the extraction folder is
                        ' removed before returning.
                        If System.IO.Directory.GetFiles(strTempZipFolder, mFileHandling.GetFileNameWithoutExtension(strFile) & ".*").Length > 1 Then strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
790:                    fileInfo = mSettings.PDFParameters.dicFiles(strFile)
800:                    fileInfo.OutputFile = strTempFile
810:                Next
820:                strOutputFolder = strTempFolder
830:            Else
840:                b_Result = False
850:            End If

                ' 16/10/2020 Separate (supported file) => One (txt) PDF => Email Attachment
860:        ElseIf optMultipleSeparateEmailAttachmentZIP.Checked Then

870:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

880:            mSettings.PDFParameters.AttachToEmail = True
890:            strTempFolder = mFileHandling.GetTempPDFSubFolder(strTempZipFolder)
900:            mSettings.PDFParameters.ParentPDFPath = strTempFolder

910:            For Each strFile In mSettings.PDFParameters.dicFiles.Keys
920:                strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(strFile) & ".pdf.tmp"
                    ' The PDFs go to a subfolder inside the extraction folder, and ParentPDFPath
                    ' receives that folder rather than a file. strOutputFolder is returned empty
                    ' because nothing is written beside the archive.
                    If System.IO.Directory.GetFiles(strTempZipFolder, mFileHandling.GetFileNameWithoutExtension(strFile) & ".*").Length > 1 Then strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
930:                fileInfo = mSettings.PDFParameters.dicFiles(strFile)
940:                fileInfo.OutputFile = strTempFile
950:            Next

960:            strOutputFolder = ""

970:        ElseIf optMultipleOnePDFSameFolderZIP.Checked Then

                ' 16/10/2020 New Option: "Separate (supported file) => One PDF => Same Folder"
980:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
990:            Dim firstEntry As KeyValuePair(Of String, mSettings.cFileInfo) = mSettings.PDFParameters.dicFiles.First
                ' dicFiles is known to hold at least one entry here because numFiles > 0, so First
                ' does not throw. The loop below overwrites strFile.
                strFile = firstEntry.Key
1000:           strTempFolder = fncClearEndSlash(strSourceFolder)
1010:           strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameZIP.Text, 0)
                ' The resulting path becomes ParentPDFPath, the merged target beside the archive.
                ' The per-file PDFs go to a temporary subfolder and always keep the source
                ' extension, e.g. Report.docx gives <tmp>\Report.docx.pdf.tmp, so no
                ' name-collision check is needed.
                strTempFile = GetFinalPdfOutputFile(strTempFile)
1020:           mSettings.PDFParameters.ParentPDFPath = strTempFile

1030:           strTempOutputFolder = mFileHandling.GetTempPDFSubFolder(strTempZipFolder)

1040:           For Each strFile In mSettings.PDFParameters.dicFiles.Keys
1050:               strTempFile = fncClearEndSlash(strTempOutputFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
1060:               fileInfo = mSettings.PDFParameters.dicFiles(strFile)
1070:               If fileInfo IsNot Nothing Then
1080:                   fileInfo.OutputFile = strTempFile
1090:               End If
1100:           Next

1110:           strOutputFolder = strTempFolder

1120:       ElseIf optMultipleOnePDFXSubfolderZIP.Checked Then

                ' 16/10/2020 New Option: "Separate (supported file) => One PDF => XSubFolder"
1130:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
1140:           Dim firstEntry As KeyValuePair(Of String, mSettings.cFileInfo) = mSettings.PDFParameters.dicFiles.First
                ' Same as the merged same-folder option, except that the merged file's folder
                ' comes from GetXSubFolder of the archive path.
                strFile = firstEntry.Key
1150:           strTempFolder = mFileHandling.GetXSubFolder(strZipFile)
1160:           strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameZIP.Text, 0)
                ' The merged target goes into ParentPDFPath, and that subfolder is returned as
                ' strOutputFolder.
                strTempFile = GetFinalPdfOutputFile(strTempFile)
1170:           mSettings.PDFParameters.ParentPDFPath = strTempFile

1180:           strTempOutputFolder = mFileHandling.GetTempPDFSubFolder(strTempZipFolder)

1190:           For Each strFile In mSettings.PDFParameters.dicFiles.Keys
1200:               strTempFile = fncClearEndSlash(strTempOutputFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
1210:               fileInfo = mSettings.PDFParameters.dicFiles(strFile)
1220:               If fileInfo IsNot Nothing Then
1230:                   fileInfo.OutputFile = strTempFile
1240:               End If
1250:           Next

1260:           strOutputFolder = strTempFolder

1270:       ElseIf optMultipleOnePDFCustomFolderZIP.Checked Then

                ' 16/10/2020 New Option: "Separate (supported file) => One PDF => Custom Folder"
1280:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll

1290:           SFD.Filter = "PDF files (*.pdf)|*.pdf"
1300:           SFD.FileName = strTempFileNoExt

1310:           If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then

1320:               strTempFile = SFD.FileName
                    ' The dialog's suggested name is the archive's base name from the start of the
                    ' method, e.g. Docs for D:\In\Docs.zip. Only the file-name part of the chosen
                    ' path goes through EnsureOnePDFFileName; the chosen folder is kept as is.
                    strTempFile = fncClearEndSlash(mFileHandling.fncGetFolderPath(strTempFile)) & "\" & mFileHandling.EnsureOnePDFFileName(mFileHandling.fncGetFileName(strTempFile), 0)
                    ' The merged target sets ParentPDFPath, and its folder becomes
                    ' strOutputFolder. The per-file PDFs use a separate variable so this path is
                    ' not overwritten by the loop.
                    strTempFile = GetFinalPdfOutputFile(strTempFile)
1330:               mSettings.PDFParameters.ParentPDFPath = strTempFile

1340:               Dim strTempOutputFile As String = ""
1350:               strTempOutputFolder = mFileHandling.GetTempPDFSubFolder(strTempZipFolder)

1360:               For Each strFile In mSettings.PDFParameters.dicFiles.Keys
1370:                   strTempOutputFile = fncClearEndSlash(strTempOutputFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
1380:                   fileInfo = mSettings.PDFParameters.dicFiles(strFile)
1390:                   If fileInfo IsNot Nothing Then
1400:                       fileInfo.OutputFile = strTempOutputFile
1410:                   End If
1420:               Next

1430:               strOutputFolder = mFileHandling.fncGetFolderPath(strTempFile)
1440:           Else
1450:               b_Result = False
1460:           End If

1470:       ElseIf optMultipleOnePDFEmailAttachmentZIP.Checked Then

                ' 16/10/2020 New Option: "Separate (supported file) => One PDF => Email Attachment"
1480:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
1490:           mSettings.PDFParameters.AttachToEmail = True

1500:           strTempFolder = mFileHandling.GetTempPDFSubFolder(strTempZipFolder)
1510:           strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameZIP.Text, 0)
                ' The merged file and the per-file PDFs share one temporary subfolder of the
                ' extraction folder. strOutputFolder is returned empty, as in the
                ' separate-attachment option.
                strTempFile = GetFinalPdfOutputFile(strTempFile)
1520:           mSettings.PDFParameters.ParentPDFPath = strTempFile

1530:           For Each strFile In mSettings.PDFParameters.dicFiles.Keys
1540:               strTempFile = fncClearEndSlash(strTempFolder) & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf.tmp"
1550:               fileInfo = mSettings.PDFParameters.dicFiles(strFile)
1560:               If fileInfo IsNot Nothing Then
1570:                   fileInfo.OutputFile = strTempFile
1580:               End If
1590:           Next

1600:           strOutputFolder = ""

1610:       End If
1620:   End If

1630:   If Not b_Result Then
1640:       If My.Computer.FileSystem.DirectoryExists(strTempZipFolder) Then
1650:           mFileHandling.DeleteFolderRobust(strTempZipFolder)
1660:       End If
1670:   End If

1680:   Return b_Result

' Logs the error with Erl(), which reports the numeric line label that failed. It then removes the
' extraction folder so no partial extraction is left behind.
Err_Handler:
1700:   mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), strPROCEDURE)
1710:   If My.Computer.FileSystem.DirectoryExists(strTempZipFolder) Then
1720:       mFileHandling.DeleteFolderRobust(strTempZipFolder)
1730:   End If
        ' No Return has run on this path, so the function yields the Boolean default, False.
        Exit Function

    End Function

End Class
