' Opens single PDFs in the unlock, embed, split and organize tools, and walks folders to queue
' files for conversion. Each tool routine first refreshes the license and stops when
' mLicense.blnEval is False, then hands the file to a GemBox document or a dialog form.
' ScanFolderForFiles recurses through a folder tree and calls InitDirectoryFile for each accepted
' file. Each accepted file becomes a cFileInfo entry in mSettings.PDFParameters.dicFiles, keyed by
' source path. CreateFolderHeadingPage can add an HTML title page for each folder.
' mSettings.ActionType, PDFParameters and objGlobalSettings must be set before scanning, because
' every branch reads them.
Imports GemBox.Pdf
Imports GemBox.Pdf.Forms

Imports System.IO

Imports PeldeNor.PdfHelper
Partial Public Module mMain

    ''' <summary>
    ''' Removes the password encryption from a PDF and saves it again. If TryPasswordProtectedPDF
    ''' succeeds with an empty password, the file is reported as already unlocked and left
    ''' unchanged. response starts as Yes, so a document with no signature fields is saved over the
    ''' original without a prompt. When signature fields exist, each is cleared and removed from the
    ''' form before saving. Yes overwrites the original, No writes to a path from
    ''' GetFileNamePathWithoutOverwriting, and Cancel skips saving.
    ''' </summary>
    Private Sub OpenUnlockPdf(strPdfFile As String)
10:     On Error GoTo L0

20:     Call mLicense.subGetLicense(True)
30:     If mLicense.blnEval = False Then Exit Sub

40:     Dim response As MsgBoxResult = MsgBoxResult.Yes


50:     Dim strError As String = ""
60:     Dim strPassword As String = ""
70:     Dim objPdfDocument As PdfDocument = Nothing
80:     If Not TryPasswordProtectedPDF(objPdfDocument, strPdfFile, strPassword, False) Then
90:         If strError <> "" Then mInterProcess.subSendMessage(strError)
100:    Else
120:        If strPassword = "" Then
130:            Dim strMsg As String = mFileHandling.fncGetFileName(strPdfFile) & " is already unlocked!"
140:            DisplayMessageInfo(strMsg)
150:        Else

180:            Dim signatureFields = objPdfDocument.Form.Fields.Where(Function(f) f.FieldType = PdfFieldType.Signature) _
                    .Cast(Of PdfSignatureField).ToList()


190:            If signatureFields.Count > 0 Then
200:                response = MsgBox(mFileHandling.fncGetFileName(strPdfFile) & " contains a digital signature." & vbCrLf &
                       "To unlock this PDF permanently, the digital signature will have to be removed too." & vbCrLf & vbCrLf &
                       "To continue," & vbCrLf &
                       "Click 'Yes' to unlock the original PDF." & vbCrLf &
                       "Click 'No' to save the unlock PDF to a new file." & vbCrLf &
                       "Click 'Cancel' to cancel this action",
                       vbOKCancel + vbAbortRetryIgnore + MsgBoxStyle.Information, mGlobal.TOOLBARNAME)
210:                For i As Integer = 0 To signatureFields.Count - 1
230:                    signatureFields(i).Value = Nothing
250:                    objPdfDocument.Form.Fields.Remove(signatureFields(i))
270:                Next i

280:            End If


290:            objPdfDocument.SaveOptions.Encryption = Nothing


300:            If response = MsgBoxResult.Yes Then
310:                objPdfDocument.Save()
320:            ElseIf response = MsgBoxResult.No Then
330:                Dim strUnLockPdf As String = ""
340:                strUnLockPdf = mFileHandling.GetFileNamePathWithoutOverwriting(strPdfFile)

350:                objPdfDocument.Save(strUnLockPdf)
360:            End If


370:            If response <> MsgBoxResult.Cancel Then
380:                Dim strMsg As String = mFileHandling.fncGetFileName(strPdfFile) & " is successfully unlocked"
                    ' Reached for both Yes and No, so the message names the source file even when
                    ' the unlocked copy went to a new path.
                    DisplayMessageInfo(strMsg)
390:            End If
            End If
        End If


400:    If Not objPdfDocument Is Nothing Then
410:        objPdfDocument.Close()
420:    End If
430:    objPdfDocument = Nothing
440:    Exit Sub
' Statements carry numeric labels so that Erl() can report the failing label to the global handler
' together with the routine name.
L0:
450:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenUnlockPdf")
        ' The document may have been opened before the failure, so it is closed here as well as on
        ' the normal exit path.
        If Not objPdfDocument Is Nothing Then objPdfDocument.Close()
        ' Clearing the reference mirrors the normal exit, so no path leaves the document reachable
        ' from this routine.
        objPdfDocument = Nothing
    End Sub

    ''' <summary>
    ''' Opens the PDF in the attachment-embedding form and shows it modally, but only if the form
    ''' reports that it loaded the file. The form is closed either way after the dialog returns or
    ''' after a failed load.
    ''' </summary>
    Private Sub OpenEmbedPdf(strPdfFile As String)
10:     On Error GoTo L0

20:     Call mLicense.subGetLicense(True)
30:     If mLicense.blnEval = False Then Exit Sub

40:     Dim objAttachment = New frmEmbedFiles()
50:     If objAttachment.OpenPdfFile(strPdfFile) = True Then
60:         objAttachment.ShowDialog()
70:     End If
80:     objAttachment.Close()
90:     objAttachment = Nothing

100:    Exit Sub
' A failure is only logged, so the caller gets no signal that the dialog never appeared.
L0:
110:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenEmbedPdf")
    End Sub

    ''' <summary>
    ''' Shows the split dialog only for PDFs that OpenPdfFile loads and that report more than one
    ''' page through intMaxPage. For example, a file with intMaxPage = 1 gets the information
    ''' message and no dialog. Unlike the other tool routines, the form is not closed here, only
    ''' released.
    ''' </summary>
    Private Sub OpenSplitPdf(strPdfFile As String)
10:     On Error GoTo L0

20:     Call mLicense.subGetLicense(True)
30:     If mLicense.blnEval = False Then Exit Sub

40:     Dim objSplit = New frmPdfSplit()
50:     Dim intMaxPage As Integer = 0
60:     If objSplit.OpenPdfFile(strPdfFile, intMaxPage) = True Then

70:         If intMaxPage > 1 Then
80:             objSplit.ShowDialog()
90:         Else
100:            Dim strMsg As String = "PDF file should contain more than 1 page for split feature to work."
                ' Covers a loaded one-page file and also any case where intMaxPage stays at its
                ' initial 0.
                DisplayMessageInfo(strMsg)
110:        End If
120:    End If
130:    objSplit = Nothing

140:    Exit Sub
' Errors from loading the file or from the dialog are logged under the routine name.
L0:
150:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenSplitPdf")
    End Sub

    ''' <summary>
    ''' Same open-then-show pattern as OpenEmbedPdf, using the page editing form. The form is closed
    ''' whether or not the load succeeded.
    ''' </summary>
    Private Sub OpenOrganizePdf(strPdfFile As String)
10:     On Error GoTo L0

20:     Call mLicense.subGetLicense(True)
30:     If mLicense.blnEval = False Then Exit Sub

40:     Dim objEditPdf = New frmEditPdf()
50:     If objEditPdf.OpenPdfFile(strPdfFile) = True Then
60:         objEditPdf.ShowDialog()
70:     End If
80:     objEditPdf.Close()
90:     objEditPdf = Nothing

100:    Exit Sub
' Logs and returns; nothing is shown to the user beyond what the global handler does.
L0:
110:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenOrganizePdf")
    End Sub

    ''' <summary>
    ''' Writes an HTML title page for one folder and returns its path, which ends in FolderName
    ''' &amp; ".folder". The page lists the folder's direct files in three groups: files whose
    ''' extension is supported (pages), banned extensions (not included), and all others
    ''' (attachments). After these comes a list of the immediate subfolders with their direct file
    ''' counts. A group with no entries is omitted entirely, heading included. The section order in
    ''' the HTML is pages, attachments, unsupported, sub-folders, which differs from the order in
    ''' which the groups are collected.
    ''' </summary>
    Private Function CreateFolderHeadingPage(FolderName As String, objParentFolder As DirectoryInfo) As String
10:     On Error GoTo L0

20:     Dim strFolderTempPath As String = fncClearEndSlash(mFileHandling.fncGetTempPath())
        ' Hard-coded Windows separator used both here and when the page file name is built.
        Dim strWindowsSlash As String = "\"
        ' Each call creates a new random subfolder under temp, so two folders with the same
        ' prefixed name still get separate page files.
        Dim intRandomStringLength As Integer = 6
        ' The random name only keeps output locations apart; nothing later looks this folder up
        ' again by name.
        Dim strRandomString As String = mFileHandling.GenerateRandomString(intRandomStringLength)
        ' For example, a temp path of "C:\Temp\" and a random string "abc123" give
        ' "C:\Temp\abc123\". The trailing backslash is stripped again before the page file name is
        ' appended.
        Dim strFolderTempPathRandom As String = strFolderTempPath & strWindowsSlash & strRandomString & "\"
30:     If Not My.Computer.FileSystem.DirectoryExists(strFolderTempPathRandom) Then
40:         My.Computer.FileSystem.CreateDirectory(strFolderTempPathRandom)
50:     End If

60:     Dim strFiles As String = ""
70:     Dim strBannedFiles As String = ""
80:     Dim strEmbeddedFiles As String = ""
90:     Dim strSubFolders As String = ""

110:    For Each objFile As FileInfo In objParentFolder.GetFiles()
120:        If IsFileExtensionSupported(objFile.FullName) = True Then
130:            strFiles &= vbCrLf & "<tr><td><p><font size='3'>" & objFile.Name & "</font></td></tr>"
140:        ElseIf IsBannedFileExtension(objFile.FullName) = True Then
150:            strBannedFiles &= vbCrLf & "<tr><td><p><font size='3'>" & objFile.Name & "</font></td></tr>"
160:        Else
170:            strEmbeddedFiles &= vbCrLf & "<tr><td><p><font size='3'>" & objFile.Name & "</font></td></tr>"
180:        End If
190:    Next

200:    Dim intFileCount As Integer = 0
220:    For Each objFolder As DirectoryInfo In objParentFolder.GetDirectories()
230:        intFileCount = objFolder.GetFiles().Count()
240:        If intFileCount > 0 Then
250:            strSubFolders &= vbCrLf & "<tr><td><p><font size='3'>" & objFolder.Name & " (" & intFileCount & ")</font></td></tr>"
260:        End If
270:    Next

280:    If strFiles <> "" Then
290:        strFiles = "<tr><td><p><b><font size='3'>Files included as Pages</font></b></td></tr>" & strFiles & "<tr><td>&nbsp;</td></tr>"
300:    End If

310:    If strBannedFiles <> "" Then
320:        strBannedFiles = "<tr><td><p><b><font size='3'>Files not supported for inclusion</font></b></td></tr>" & strBannedFiles & "<tr><td>&nbsp;</td></tr>"
330:    End If

340:    If strEmbeddedFiles <> "" Then
350:        strEmbeddedFiles = "<tr><td><p><b><font size='3'>Files Embedded as Attachments</font></b></td></tr>" & strEmbeddedFiles & "<tr><td>&nbsp;</td></tr>"
360:    End If

370:    If strSubFolders <> "" Then
380:        strSubFolders = "<tr><td><p><b><font size='3'>Sub-Folders</font></b></td></tr>" & strSubFolders & "<tr><td>&nbsp;</td></tr>"
390:    End If

400:    Dim strFolderPagePath As String = fncClearEndSlash(strFolderTempPathRandom) & strWindowsSlash & FolderName & ".folder"
410:    Dim strHTML As String = "<html><head><title>" & FolderName & "</title></head>" &
                    "<body><table border='0' width='100%' height='100%' cellspacing='0' cellpadding='0'>" &
                    "<tr><td><p align='center'><b><font size='5'>Folder: " & FolderName & "</font></b></td></tr>"

420:    strHTML &= strFiles
430:    strHTML &= strEmbeddedFiles
440:    strHTML &= strBannedFiles
450:    strHTML &= strSubFolders
460:    strHTML &= "</table></body></html>"

470:    My.Computer.FileSystem.WriteAllText(strFolderPagePath, strHTML, False)

480:    Return strFolderPagePath
' After logging, the function falls through and returns its default value, Nothing, instead of a
' page path.
L0:
500:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.CreateFolderHeadingPage")
    End Function

    ''' <summary>
    ''' Recursively queues files from objParentFolder and, when subfolders are enabled, from its
    ''' descendants. A title page is queued ahead of a folder's files when the title-page setting is
    ''' on, the action is PdfCombine and the export mode is MergeAll. The folder name prefix grows
    ''' whenever the setting is on and the action is PdfCombine. For example, root "A" with child
    ''' "B" gives a page named "A", then a page named "A---B", and files in B carry prefix
    ''' "A---B---". Banned extensions are always skipped; in portfolio output every other file is
    ''' taken, otherwise only supported extensions. In PdfQuick, PDFs are skipped. Duplicate source
    ''' paths keep their first entry.
    ''' </summary>
    Public Sub ScanFolderForFiles(objParentFolder As DirectoryInfo, strTempOutputFolder As String, Optional strPreviousFolderNamePrefix As String = "")
10:     On Error GoTo L0

        ' Loop variable for the subfolder pass, declared here so it can be cleared after the loop.
        Dim folders As DirectoryInfo
90:     Dim strParentFolderNamePrefix As String = strPreviousFolderNamePrefix

100:    If mGlobal.objGlobalSettings.intInsertFolderTitlePage Then
110:        If mSettings.ActionType = mSettings.enActionType.PdfCombine Then
120:            If mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll Then

130:                Dim objFileInfo = New mSettings.cFileInfo()
140:                objFileInfo.SourceFile = CreateFolderHeadingPage(strParentFolderNamePrefix & objParentFolder.Name, objParentFolder)
150:                objFileInfo.OutputFile = mFileHandling.GetFilePathWithoutExtension(objFileInfo.SourceFile) & ".pdf.tmp"

160:                If mSettings.PDFParameters.dicFiles.ContainsKey(objFileInfo.SourceFile) = False Then mSettings.PDFParameters.dicFiles.Add(objFileInfo.SourceFile, objFileInfo)

170:            ElseIf mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.Portfolio Then

180:            End If

190:            strParentFolderNamePrefix = strParentFolderNamePrefix & objParentFolder.Name & "---"
200:        End If

210:    End If


220:    For Each files As FileInfo In objParentFolder.GetFiles()
230:        Dim blnScanFile As Boolean = False
240:        Dim strSourceFile As String = files.FullName
250:        If Not IsBannedFileExtension(strSourceFile) Then
260:            Dim blnPortfolioOutput As Boolean = IsPortFolioOutput()
270:            If blnPortfolioOutput = False Then blnPortfolioOutput = IsFileExtensionSupported(strSourceFile)
300:            If blnPortfolioOutput Then
310:                If mSettings.ActionType = mSettings.enActionType.PdfQuick And IsPdfFile(strSourceFile) Then blnScanFile = True

320:                If Not blnScanFile Then
330:                    Dim FileInfo = New mSettings.cFileInfo()
340:                    FileInfo.SourceFile = strSourceFile
                        ' Trailing slash removed so the stored folder has the same form as other
                        ' paths built with fncClearEndSlash.
                        FileInfo.SourceFolder = fncClearEndSlash(mFileHandling.fncGetFolderPath(strSourceFile))
350:                    If strParentFolderNamePrefix <> "" Then
360:                        FileInfo.IsFolderPdf = True
370:                        FileInfo.ParentFolderPrefix = strParentFolderNamePrefix
380:                    End If

390:                    Call InitDirectoryFile(strSourceFile, FileInfo, strTempOutputFolder, strParentFolderNamePrefix)

400:                    If mSettings.PDFParameters.dicFiles.ContainsKey(FileInfo.SourceFile) = False Then mSettings.PDFParameters.dicFiles.Add(FileInfo.SourceFile, FileInfo)
410:                End If
420:            End If
430:        End If
440:    Next

450:    If mGlobal.objGlobalSettings.intIncludeSubFolders Then
460:        Dim strTempSubFolder As String = strTempOutputFolder
470:        For Each folders In objParentFolder.GetDirectories()
480:            If mSettings.ActionType = mSettings.enActionType.PdfAppend Or mSettings.ActionType = mSettings.enActionType.PdfCombine Then
490:                If mSettings.PDFParameters.PDFExportMode <> mGlobal.enPDFExportMode.Portfolio Then
500:                    strTempSubFolder = fncClearEndSlash(strTempOutputFolder) & "\" & folders.Name
510:                    If My.Computer.FileSystem.DirectoryExists(strTempSubFolder) = False Then
520:                        My.Computer.FileSystem.CreateDirectory(strTempSubFolder)
530:                    End If
540:                End If
550:            End If

560:            ScanFolderForFiles(folders, strTempSubFolder, strParentFolderNamePrefix)
570:        Next

580:    End If

590:    folders = Nothing

600:    Exit Sub
' A failure on one folder stops the scan of that folder and its remaining subfolders. Entries
' already added to dicFiles stay queued.
L0:
610:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ScanFolderForFiles")
    End Sub

    ''' <summary>
    ''' Turns an output path into the temporary ".pdf.tmp" name used while the PDF is being written,
    ''' after the overwrite policy has chosen the final name. Tracing the first steps:
    ''' "report.pdf.tmp" loses its 8-character suffix to become "report", then gets ".pdf".
    ''' "report.docx" does not end in ".pdf", so it becomes "report.docx.pdf". The policy sees a
    ''' name ending in ".pdf", and ".pdf.tmp" replaces the extension of whatever it returns.
    ''' </summary>
    Public Function GetFinalPdfOutputFile(strOutputFile As String) As String
10:     On Error GoTo L0

20:     Dim str As String = strOutputFile
30:     If Right(str, 8) = ".pdf.tmp" Then str = Left(str, Len(str) - 8)
60:     If Right(str, 4) <> ".pdf" Then str = str & ".pdf"
90:     str = mStringHandling.GetFileNamePathAfterOverwritePolicy(str)
100:    str = mFileHandling.GetFilePathWithoutExtension(str) & ".pdf.tmp"

110:    GetFinalPdfOutputFile = str
120:    Exit Function
' On failure the function returns Nothing after logging, so callers get no path.
L0:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.GetFinalPdfOutputFile")
    End Function

    ''' <summary>
    ''' Fills OutputFile and, in most branches, AttachmentsFolder on a cFileInfo according to the
    ''' current action type. PdfAppend and PdfCombine write into the mirrored temp folder unless the
    ''' export mode is Portfolio. PdfEmail acts only for email choices 0 and 1, and passes
    ''' strOutputFolder, which that branch leaves empty, as the folder. Action types not handled
    ''' here leave FileInfo unchanged. The caller still adds the entry to dicFiles.
    ''' </summary>
    Private Sub InitDirectoryFile(strSourceFile As String, ByRef FileInfo As mSettings.cFileInfo, strTempFolder As String, Optional strParentFolderNamePrefix As String = "")
10:     On Error GoTo L0

        ' Per-file export mode passed to the extraction helpers alongside the global
        ' PDFParameters.PDFExportMode. For example, in PdfQuick a ZIP file with ZIP choice 2 is
        ' marked Portfolio, and a TIFF file with TIFF choice 0 becomes IndividualPDF.
        Dim enPdfExportMode As mGlobal.enPDFExportMode

40:     Dim strOutputFile As String = ""
50:     Dim strSubFolder As String = ""
70:     Dim strAttachmentFolder As String = ""
        ' Automation settings are found by the source file's folder, and their OutputFolder
        ' decides where the converted file goes.
        Dim objAutomation As cAutomation
90:     Dim strOutputFolder As String = ""
100:    Dim strConvertedWordTempFilePath As String = ""
110:    Dim blnIsMultiPage As Boolean = False


120:    If mSettings.ActionType = mSettings.enActionType.PdfQuick Then
130:        enPdfExportMode = mGlobal.enPDFExportMode.None
150:        strOutputFile = GetOutputFileName(strSourceFile, "", strParentFolderNamePrefix)

160:        If IsTiffFile(strSourceFile) Then
170:            If mGlobal.objGlobalSettings.intTiFFChoice = 0 Then
180:                enPdfExportMode = mGlobal.enPDFExportMode.IndividualPDF
190:                blnIsMultiPage = IsTIFFMultiPage(strSourceFile, intMultiPagesCount)
200:                If blnIsMultiPage = True Then
210:                    strAttachmentFolder = fncClearEndSlash(mFileHandling.GetWindowsTempEpoSubFolder())
220:                    Call SplitMultiTIFF(strSourceFile, strAttachmentFolder)
230:                    FileInfo.AttachmentsFolder = strAttachmentFolder
240:                End If
250:            Else
260:                enPdfExportMode = mGlobal.enPDFExportMode.MergeAll
270:            End If
280:            FileInfo.OutputFile = strOutputFile

290:        Else
300:            If IsZipFile(strSourceFile) Then
310:                If mGlobal.objGlobalSettings.intZipFileToPDFSubfolder Then
320:                    strSubFolder = mFileHandling.GetXSubFolder(strSourceFile)
330:                    strOutputFile = GetOutputFileName(strSourceFile, fncClearEndSlash(strSubFolder), strParentFolderNamePrefix)
340:                End If
350:                If mGlobal.objGlobalSettings.intZIPChoice = 2 Then
360:                    enPdfExportMode = mGlobal.enPDFExportMode.Portfolio
370:                End If
470:                FileInfo.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, PDFParameters.PDFExportMode, enPdfExportMode, True, "")
450:            End If
460:            FileInfo.OutputFile = strOutputFile

510:        End If

520:    ElseIf mSettings.ActionType = mSettings.enActionType.PdfAutomation Then

530:        enPdfExportMode = mGlobal.enPDFExportMode.None

540:        Dim strOutputFileName = mFileHandling.fncGetFileName(strSourceFile)
550:        Dim strSourceFolder = fncClearEndSlash(mFileHandling.fncGetFolderPath(strSourceFile))
            ' The key is the folder path with its trailing slash removed, so it must match that
            ' form of the keys in dicList.
            Dim key As String = strSourceFolder
560:        If mGlobal.objGlobalSettings.objAutomationList.dicList.ContainsKey(key) = False Then
                ' A file in a folder with no automation entry leaves this routine with FileInfo
                ' untouched, yet the caller still adds it to dicFiles.
                Exit Sub
            Else
570:            objAutomation = mGlobal.objGlobalSettings.objAutomationList.dicList.Item(key)
            End If

580:        strOutputFolder = objAutomation.OutputFolder
600:        strOutputFile = GetOutputFileName(strSourceFile, strOutputFolder, strParentFolderNamePrefix)

610:        If IsZipFile(strSourceFile) Then
620:            If mGlobal.objGlobalSettings.intZipFileToPDFSubfolder Then
630:                strSubFolder = mFileHandling.GetXSubFolder(strSourceFile)
640:                strOutputFile = GetOutputFileName(strSourceFile, fncClearEndSlash(strSubFolder), strParentFolderNamePrefix)
650:            End If
660:            If mGlobal.objGlobalSettings.intZIPChoice = 2 Then
670:                enPdfExportMode = mGlobal.enPDFExportMode.Portfolio
680:            End If

690:        ElseIf (IsMsgFile(strSourceFile) Or IsEmlFile(strSourceFile)) Then
730:            If mGlobal.objGlobalSettings.intMSGChoice = 2 Then
740:                enPdfExportMode = mGlobal.enPDFExportMode.Portfolio
750:            End If

760:        End If
770:        FileInfo.OutputFile = strOutputFile
780:        FileInfo.AttachmentsFolder = ExtractFilesFromZIP2(strSourceFile, PDFParameters.PDFExportMode, enPdfExportMode, False, True)

820:    ElseIf mSettings.ActionType = mSettings.enActionType.PdfAppend Then
830:        If Not mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.Portfolio Then
850:            strOutputFile = GetOutputFileName(strSourceFile, fncClearEndSlash(strTempFolder), strParentFolderNamePrefix)
910:            FileInfo.OutputFile = strOutputFile
920:            FileInfo.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, mGlobal.enPDFExportMode.MergeAll, mGlobal.enPDFExportMode.None, True)
960:        End If

970:    ElseIf mSettings.ActionType = mSettings.enActionType.PdfEmail Then

980:        If mGlobal.objGlobalSettings.intEmailChoice = 0 Or mGlobal.objGlobalSettings.intEmailChoice = 1 Then
1000:           strOutputFile = GetOutputFileName(strSourceFile, fncClearEndSlash(strOutputFolder), strParentFolderNamePrefix)

1060:           FileInfo.OutputFile = strOutputFile
1070:           FileInfo.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, True)

1110:       End If

1120:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfCombine Then
1130:       If mSettings.PDFParameters.PDFExportMode <> mGlobal.enPDFExportMode.Portfolio Then
1150:           strOutputFile = GetOutputFileName(strSourceFile, fncClearEndSlash(strTempFolder), strParentFolderNamePrefix)

1160:           If Not FileInfo Is Nothing Then
1220:               FileInfo.OutputFile = strOutputFile
1230:               FileInfo.AttachmentsFolder = ExtractFilesFromZIP(strSourceFile, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, True, strParentFolderNamePrefix)
1270:           End If
1280:       End If
1290:   End If

1300:   Exit Sub
' An error in any branch leaves FileInfo partly filled; only the fields set before the failure are
' present.
L0:
1310:   Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.InitDirectoryFile")
    End Sub

    ''' <summary>
    ''' Shows the license form modally and then disposes of it, tolerating any error while closing.
    ''' </summary>
    Private Sub ShowLicenseForm()
        ' This handler covers only the license refresh and the dialog. It is replaced by Resume
        ' Next before the form is closed.
        On Error GoTo L0
        ' Declared before the first statement so the Resume Next cleanup can refer to it even if
        ' the dialog fails.
        Dim objForm As fLicense

        ' Refreshes license state with False, where the tool routines pass True, and then shows
        ' the form whatever the result.
        Call mLicense.subGetLicense(False)

20:     objForm = New fLicense()
30:     objForm.ShowDialog()

40:     On Error Resume Next
50:     objForm.Close()
60:     objForm = Nothing
70:     Err.Clear()

2740:   Exit Sub
' Only failures raised before the Resume Next switch reach this handler.
L0:
2750:   Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ShowLicenseForm")
    End Sub
End Module
