' Converts a queued set of source files to PDF and then finishes the results according to
' PDFParameters.PDFExportMode. ToPDF walks PDFParameters.dicFiles on a BackgroundWorker thread. It
' converts supported files with FileToPDF, turns attachment folders into PDFs with FolderToPDF,
' and gathers every output path, label and folder into newline-joined strings that later steps
' Split again. In per-file mode each output gets password processing. In MergeAll mode the
' gathered PDFs are merged into one file at ParentPDFPath, optionally after a page-choosing dialog
' shown on the UI thread. In Portfolio mode nothing is converted; the helpers
' RenameOutputTmpToPdf, GetUnsupportedAttachmentsInfo and EmbedUnsupportedAttachmentsToPdf handle
' renaming and embedding files that can't be converted.
Option Explicit On
Option Infer Off
Option Compare Binary

Imports System.ComponentModel
Imports PeldeNor.PdfHelper.mSettings
Imports PeldeNor.PdfHelper.mGlobal
Imports PeldeNor.PdfHelper.mFileHandling
Imports PeldeNor.PdfHelper.mStringHandling
Imports GemBox.Pdf
Imports GemBox.Document
Imports PeldeNor.PdfHelper
Imports PeldeNor.PDFHelper.mAttachFilesToEmail
Imports PeldeNor.PdfHelper.mWordAutomation
Imports PeldeNor.PdfHelper.mFileExtension
Imports PeldeNor.PdfHelper.mErrorHandling
Imports GemBox.Pdf.Content
Imports System.IO


Partial Public Module mMain

#Region "Convert Files To PDF"

    ''' <summary>
    ''' Returns the final path of a converted file. A name ending in ".pdf.tmp" (any case) is
    ''' renamed to the path GetFilePathWithoutExtensionGeneric gives. Any other name not ending in
    ''' ".pdf" gets ".pdf" appended, so C:\out\a.docx becomes C:\out\a.docx.pdf. A missing file or a
    ''' name already ending in ".pdf" comes back unchanged.
    ''' </summary>
    Function RenameOutputTmpToPdf(ByVal strTempPath As String) As String

        ' If anything fails, the handler at L1 runs and the function ends without a Return, so the
        ' caller gets Nothing instead of a path.
        On Error GoTo L1

        Dim strDestination As String = strTempPath
        Dim strOutputFolder As String = ""
        Dim strBaseFileName As String = ""
        Dim strFinalDestinationFileName As String = ""

        If My.Computer.FileSystem.FileExists(strTempPath) Then

            'Need to rename this file to .pdf from .pdf.tmp in case the name includes .pdf.tmp
            If Right(LCase(strTempPath), 8) = ".pdf.tmp" Then
                ' RenameFile accepts only a bare new name, not a path, so both the full target
                ' path (for the existence check) and its file name are kept.
                strFinalDestinationFileName = GetFilePathWithoutExtensionGeneric(strTempPath)
                strBaseFileName = fncGetFileName(strFinalDestinationFileName)
                If My.Computer.FileSystem.FileExists(strFinalDestinationFileName) Then
                    ' A failed delete is ignored here so the rename is still tried; if the old
                    ' file is still there, RenameFile raises and control jumps to L1.
                    On Error Resume Next
                    SafeFileDelete(strFinalDestinationFileName)
                    Err.Clear()
                    On Error GoTo L1
                End If
                If My.Computer.FileSystem.FileExists(strTempPath) Then
                    My.Computer.FileSystem.RenameFile(strTempPath, strBaseFileName)
                    strOutputFolder = fncGetFolderPath(strTempPath)
                    ' RenameFile does not return the new location, so the destination is rebuilt
                    ' from the original folder plus the new name.
                    strDestination = fncClearEndSlash(strOutputFolder) & "\" & strBaseFileName
                End If

            ElseIf Right(LCase(strTempPath), 4) <> ".pdf" Then
                'Need to rename this file to name.pdf in case the file does not end with .pdf
                strBaseFileName = fncGetFileName(strTempPath) & ".pdf"
                ' Example: C:\out\scan.tif gives base name scan.tif.pdf and target
                ' C:\out\scan.tif.pdf; any file already at that target is removed first.
                strFinalDestinationFileName = strTempPath & ".pdf"
                If My.Computer.FileSystem.FileExists(strFinalDestinationFileName) Then
                    On Error Resume Next
                    SafeFileDelete(strFinalDestinationFileName)
                    Err.Clear()
                    On Error GoTo L1
                End If
                If My.Computer.FileSystem.FileExists(strTempPath) Then
                    My.Computer.FileSystem.RenameFile(strTempPath, strBaseFileName)
                    strOutputFolder = fncGetFolderPath(strTempPath)
                    strDestination = fncClearEndSlash(strOutputFolder) & "\" & strBaseFileName
                End If
            End If
        End If

        Return strDestination

        Exit Function
L1:
        ' The report includes both the input path and the computed name, so a failed rename can be
        ' traced to the file involved.
        subGlobalErrorHandler(Err.Description & vbCrLf & "Outputfile=" & strTempPath & vbCrLf & "strFinalPDFName=" & strBaseFileName, Err.Number, Erl, "FileToPDFMain.RenameOutputTmpToPdf")
    End Function

    ''' <summary>
    ''' Does nothing unless the intEmbedUnsupportedFilesInOriginalFormat setting is nonzero.
    ''' Otherwise it lists the folder's unconvertible files and embeds them unchanged into the
    ''' finished PDF, passing correctPassword through to the merger call.
    ''' </summary>
    Private Sub EmbedUnsupportedAttachmentsToPdf(strAttachmentsTempFolderPath As String, OriginDestinationFile As String, Optional ByRef correctPassword As String = "")

        Dim arrUnsupportedfiles() As String
        If objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat Then
            arrUnsupportedfiles = GetUnsupportedAttachmentsInfo(strAttachmentsTempFolderPath)
            mPDFMerger.EmbedAttachmentToExistingPdfFile(OriginDestinationFile, arrUnsupportedfiles, "", "", correctPassword, False, "")
        End If

    End Sub

    ''' <summary>
    ''' Declared with no return type, so it returns Object; callers receive a String array of full
    ''' paths. Only the folder's top-level files are checked, because GetFiles is called without a
    ''' search option.
    ''' </summary>
    Function GetUnsupportedAttachmentsInfo(strAttachmentFolderPath As String)

        ' On an error the function returns Nothing, not an array.
        On Error GoTo L0

        Dim strOutput As String = ""

        If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then
            Dim DirInfo As DirectoryInfo

            DirInfo = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

            If Not DirInfo Is Nothing Then
                Dim numberOfFiles As Integer = DirInfo.GetFiles().Count
                Dim fi As FileInfo
                For Each fi In DirInfo.GetFiles
                    ' Files whose names contain "Untitled Attachment" are skipped; with Option
                    ' Compare Binary this InStr match is case-sensitive.
                    If InStr(fi.Name, "Untitled Attachment") = 0 Then
                        ' Only files that IsSupportedSourceFileFormat rejects are listed, since
                        ' supported ones are expected to be converted instead.
                        If Not IsSupportedSourceFileFormat(fi.Name) Then
                            If strOutput = "" Then
                                strOutput = fi.FullName
                            Else
                                strOutput = strOutput & vbNewLine & fi.FullName
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' When nothing qualifies or the folder is missing, Split of an empty string yields a
        ' one-element array holding "", not an empty array.
        Return Split(strOutput, vbNewLine)

        Exit Function
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.GetUnsupportedAttachmentsInfo")
    End Function


    ''' <summary>
    ''' Runs on the worker thread, reporting progress and honouring cancellation through
    ''' BackgroundWorker1 and e. Labels, output paths, cover-note entries and extracted folders
    ''' build up in parallel newline lists as the loop runs.
    ''' </summary>
    Sub ToPDF(ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs, lbl As Label)

        On Error GoTo L0

        Dim o As cFileInfo

        Dim strMergedZIPFileName As String = ""
        Dim CurrentPDFName As String = ""
        Dim attachmentPDFfile As String = ""
        Dim bln_MergeZIP As Boolean
        Dim strSourcesTXT As String = ""
        Dim sourceFolderPDFPath As String = ""
        Dim strZipFolderPath As String = ""
        Dim strZIPMergeFileName As String = ""
        Dim strPDFMergerOutputFolder As String = ""
        Dim blnPDFMergerNoZip As Boolean = False
        Dim intPDFOptions As enPDFExportMode
        'Variables for files before the merge process
        Dim blnExtractZIP As Boolean
        Dim blnConverTiff As Boolean
        Dim blnAttachToEmailMain As Boolean
        Dim sourceFileName As String = ""
        Dim password As String = ""
        Dim strPortfolioFileNames As String = ""
        Dim blnInputAttachmentFolder As Boolean = False
        Dim blnFileForPDFMerger As Boolean = False
        Dim ZIPFolder As String
        Dim arrOutputFiles() As String

        ' The email flag is read once here; when it is set, the folder used for emailing per-file
        ' outputs stays empty.
        blnAttachToEmailMain = PDFParameters.AttachToEmail

        strMergedZIPFileName = ""
        ' In MergeAll mode the per-file lists are not reset inside the loop, so outputs from every
        ' source collect into one list for the merger.
        If PDFParameters.PDFExportMode = enPDFExportMode.MergeAll Then
            blnPDFMergerNoZip = True

            ' Only in MergeAll mode does blnChoosePages lead to the page-choosing dialog after the
            ' loop.
            blnFileForPDFMerger = PDFParameters.blnChoosePages

        ElseIf PDFParameters.PDFExportMode = enPDFExportMode.Portfolio Then
            ' In ELREVAN mode no file is converted. A cover note is written at ParentPDFPath,
            ' every source is embedded into it unchanged, and the sub returns, so the output
            ' folder is never opened.
            strPDFMergerOutputFolder = PDFParameters.ParentPDFPath
            ' Two parallel lists are built in dictionary order: full source paths, and display
            ' names made of ParentFolderPrefix plus the name without extension. Line i of each
            ' list refers to the same file.
            Dim strFilePaths As String = ""
            For Each o In PDFParameters.dicFiles.Values
                If strFilePaths = "" Then
                    strFilePaths = o.SourceFile
                Else
                    strFilePaths = strFilePaths & vbNewLine & o.SourceFile
                End If

                If Not strPortfolioFileNames = "" Then
                    strPortfolioFileNames = strPortfolioFileNames & vbNewLine & o.ParentFolderPrefix & GetFileNameWithoutExtension(o.SourceFile)
                Else
                    strPortfolioFileNames = o.ParentFolderPrefix & GetFileNameWithoutExtension(o.SourceFile)
                End If
            Next

            arrOutputFiles = Split(strFilePaths, vbNewLine)

            If Not PDFParameters.ZipFileName = "" Then
                strMergedZIPFileName = PDFParameters.ZipFileName
            End If

            ' The cover note must exist at ParentPDFPath before the sources can be embedded into
            ' it. The embed call's return value is then treated as the finished file's path.
            WriteCoverNotePdfPortfolio(PDFParameters.ParentPDFPath, strMergedZIPFileName, arrOutputFiles, strPortfolioFileNames)
            ZIPFolder = ""
            ZIPFolder = mPDFMerger.EmbedAttachmentToExistingPdfFile(strPDFMergerOutputFolder, arrOutputFiles, strPortfolioFileNames, "", "", False, "")

            ' Password handling and emailing run only if the embedding produced a file that
            ' exists.
            If My.Computer.FileSystem.FileExists(ZIPFolder) Then
                ProcessPasswordAction(ZIPFolder, True, "")
                If PDFParameters.AttachToEmail Then
                    mAttachFilesToEmail.AttachPDFsToMail(ZIPFolder)
                End If
            End If
            Exit Sub
        End If

        Dim sourcePDFPath As String = ""
        Dim fileCounter As Integer = 0
        Dim CurrentZipFolderPath As String = ""
        Dim strExtractedFolder As String = ""
        Dim strIncludedFilesInCoverNote As String = ""

        For Each o In PDFParameters.dicFiles.Values

            'Primary Variables
            intPDFOptions = -1
            fileCounter = fileCounter + 1
            bln_MergeZIP = False
            attachmentPDFfile = ""
            CurrentPDFName = ""
            password = ""
            blnInputAttachmentFolder = False

            ' In per-file mode both accumulators start empty for each source, so the
            ' post-processing at the loop's end sees only this file's outputs.
            If Not blnPDFMergerNoZip Then
                strZipFolderPath = ""
            End If

            If Not blnPDFMergerNoZip Then
                strZIPMergeFileName = ""
            End If

            'Option to cancel out from the global form
            If BackgroundWorker1.CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            'Source Files' Path and Output Files' FullPath
            sourceFileName = o.SourceFile
            CurrentPDFName = o.OutputFile

            'Source Files' FileName (ONLY)
            sourceFileName = fncGetFileName(sourceFileName)

            'Special Case: Folder PDF Names (eg 'Folder Name---file.doc')
            If o.IsFolderPdf Then
                Dim foldernameOnTheFile As String = ""
                foldernameOnTheFile = GetContentBeforePhraseRev(GetFileNameWithoutExtension(CurrentPDFName), "---")
                If foldernameOnTheFile <> "" Then foldernameOnTheFile = foldernameOnTheFile & "---"
                sourceFileName = foldernameOnTheFile & sourceFileName
            End If

            ' Example label: "3 of 10 (" followed by the shortened name and ")". The dictionary
            ' count is also passed so the progress form can scale its bar.
            Dim txt As String = fileCounter & " of " & PDFParameters.dicFiles.Count & " (" & GetFileName30characters(sourceFileName) & ")"
            BackgroundWorker1.ReportProgress(fileCounter, New ControlWithText(txt, PDFParameters.dicFiles.Count, False))
            sourcePDFPath = fncGetFolderPath(CurrentPDFName)

            blnExtractZIP = IsZipFile(o.SourceFile)
            blnConverTiff = IsTiffFile(o.SourceFile)

            If Not blnAttachToEmailMain Then

                If Not blnPDFMergerNoZip Then
                    sourceFolderPDFPath = fncGetFolderPath(CurrentPDFName)
                    If blnExtractZIP Then 'Change only for zip files
                        ' -- Special Case Freedom of Information Update --
                        If objGlobalSettings.intZipFileToPDFSubfolder Then
                            sourceFolderPDFPath = fncGetFolderPath(CurrentPDFName)
                        End If
                    End If
                Else
                    sourceFolderPDFPath = ""
                End If
            Else
                sourceFolderPDFPath = ""
            End If

            If Not blnPDFMergerNoZip Then
                If blnExtractZIP Then
                    ' intZIPChoice 1 merges a zip's converted contents; 2 sets intPDFOptions to 2
                    ' so the extracted files are embedded instead. A nonzero intTiFFChoice merges
                    ' TIFF pages, and a TIFF with an attachments folder skips direct conversion
                    ' below.
                    If objGlobalSettings.intZIPChoice = 1 Then
                        bln_MergeZIP = True
                    ElseIf objGlobalSettings.intZIPChoice = 2 Then
                        intPDFOptions = 2
                    End If
                ElseIf blnConverTiff Then
                    bln_MergeZIP = objGlobalSettings.intTiFFChoice <> 0

                    'Change attachments from tiff file if they exist
                    If o.AttachmentsFolder <> "" Then blnInputAttachmentFolder = True
                End If
            End If

            ' Zip files and TIFFs with attachment folders skip direct conversion; their PDFs come
            ' from the attachments branch further down.
            If blnExtractZIP = False And blnInputAttachmentFolder = False Then
                If CurrentPDFName <> "" Then
                    If IsSupportedSourceFileFormat(o.SourceFile) Then
                        Dim includedFileName As String = ""
                        ' FileToPDF returns the output path, or "" when nothing was produced. Only
                        ' on success are the included name and the source label added to their
                        ' lists.
                        CurrentPDFName = FileToPDF(o.SourceFile, CurrentPDFName, False, blnPDFMergerNoZip, includedFileName)
                        If CurrentPDFName <> "" Then
                            If strIncludedFilesInCoverNote = "" Then
                                strIncludedFilesInCoverNote = includedFileName
                            Else
                                strIncludedFilesInCoverNote = strIncludedFilesInCoverNote & vbNewLine & includedFileName
                            End If
                            ' strZIPMergeFileName holds one label per converted PDF, in the same
                            ' order as the paths; the merger uses it for names.
                            If sourceFileName <> "" Then
                                If strZIPMergeFileName = "" Then
                                    strZIPMergeFileName = sourceFileName
                                Else
                                    strZIPMergeFileName = strZIPMergeFileName & vbNewLine & sourceFileName
                                End If
                            End If
                        End If
                    Else
                        ' For an unconvertible file under these two action types in per-file mode,
                        ' a cover-note PDF is written at the planned output path and the original
                        ' is embedded into it.
                        If ActionType = enActionType.Convert3 Or ActionType = enActionType.ConvertToPDFWithSOffice Then
                            Dim arrZipAttachment As String() = Split(o.SourceFile, vbNewLine)
                            If Not blnPDFMergerNoZip Then
                                WriteCoverNotePdfPortfolio(CurrentPDFName, o.SourceFile, arrZipAttachment, "")
                                If arrZipAttachment.Count > 0 Then
                                    mPDFMerger.EmbedAttachmentToExistingPdfFile(CurrentPDFName, arrZipAttachment, "", "", "", False, "")
                                End If
                            End If
                        End If
                        ' The source path goes on the cover-note list either way; in MergeAll mode
                        ' that list is embedded into the merged PDF after the merge.
                        If strIncludedFilesInCoverNote = "" Then
                            strIncludedFilesInCoverNote = o.SourceFile
                        Else
                            strIncludedFilesInCoverNote = strIncludedFilesInCoverNote & vbNewLine & o.SourceFile
                        End If
                    End If
                End If
            End If

            If Not o.AttachmentsFolder = "" Then
                If Not intPDFOptions = 2 Then
                    ' Extracted folders are remembered so their unconvertible files can be
                    ' embedded into the merged PDF once the merge succeeds.
                    If strExtractedFolder = "" Then
                        strExtractedFolder = o.AttachmentsFolder
                    Else
                        strExtractedFolder = strExtractedFolder & vbNewLine & o.AttachmentsFolder
                    End If

                    ' When a per-file merge is wanted, the folder path is cleared before
                    ' FolderToPDF runs, and the folder is then left out of the email list.
                    Dim mergeAttachLater As Boolean = Not blnPDFMergerNoZip And bln_MergeZIP
                    If mergeAttachLater Then sourceFolderPDFPath = ""
                    attachmentPDFfile = FolderToPDF(BackgroundWorker1, e, lbl, o.AttachmentsFolder, mergeAttachLater, sourceFolderPDFPath, CurrentPDFName, blnExtractZIP, False, False, strZIPMergeFileName, "")

                    If Not mergeAttachLater = True Then
                        If strSourcesTXT = "" Then
                            strSourcesTXT = sourceFolderPDFPath
                        Else
                            strSourcesTXT = strSourcesTXT & vbNewLine & sourceFolderPDFPath
                        End If
                    End If
                Else
                    ' Option 2: no conversion happens, and the attachments are embedded unchanged
                    ' into CurrentPDFName. A zip never went through FileToPDF, so its cover note
                    ' is written first to create that PDF.
                    Dim attachmentArrayInfo() As String
                    Dim level As Integer = 0
                    attachmentArrayInfo = GetAttachmentsInfo(o.AttachmentsFolder, level, o.SourceFile)
                    If blnExtractZIP Then WriteCoverNotePdfPortfolio(CurrentPDFName, o.SourceFile, attachmentArrayInfo, "")
                    If attachmentArrayInfo.Count > 0 Then mPDFMerger.EmbedAttachmentToExistingPdfFile(CurrentPDFName, attachmentArrayInfo, "", "", "", False, "")
                End If

            End If

            If Not CurrentPDFName = "" Then

                ' The converted file is skipped when FolderToPDF returned the same path, so the
                ' list gets no duplicate. A value holding several lines is added as is; a single
                ' path is added only if it exists once ".PASSWORD" is removed, though the stored
                ' path keeps that marker.
                If Not CurrentPDFName = attachmentPDFfile Then
                    If InStr(CurrentPDFName, vbNewLine) > 0 Then
                        If strZipFolderPath = "" Then
                            strZipFolderPath = CurrentPDFName
                        Else
                            strZipFolderPath = strZipFolderPath & vbNewLine & CurrentPDFName
                        End If
                    Else
                        CurrentZipFolderPath = Replace(CurrentPDFName, ".PASSWORD", "")

                        If My.Computer.FileSystem.FileExists(CurrentZipFolderPath) Then
                            If strZipFolderPath = "" Then
                                strZipFolderPath = CurrentPDFName
                            Else
                                strZipFolderPath = strZipFolderPath & vbNewLine & CurrentPDFName
                            End If
                        End If
                    End If
                End If
            End If

            ' The attachment PDF is appended after the main output, and ProcessedPDFFiles is
            ' updated to the running list.
            If Not attachmentPDFfile = "" Then
                If strZipFolderPath = "" Then
                    strZipFolderPath = attachmentPDFfile
                Else
                    strZipFolderPath = strZipFolderPath & vbNewLine & attachmentPDFfile
                End If

                ProcessedPDFFiles = strZipFolderPath
            End If

            ' Per-file mode only: each output of this source gets password processing. Unsupported
            ' attachments are embedded only into the path equal to CurrentPDFName, and password
            ' starts empty for every path because the embed call can fill it.
            If Not blnPDFMergerNoZip Then
                Dim arrayProcessedFiles() As String

                arrayProcessedFiles = Split(strZipFolderPath, vbNewLine)

                For Each processedfile As String In arrayProcessedFiles
                    password = ""

                    'Check to see it actually contains attachments
                    If Not o.AttachmentsFolder = "" Then
                        If intPDFOptions <> 2 And CurrentPDFName = processedfile Then
                            EmbedUnsupportedAttachmentsToPdf(o.AttachmentsFolder, processedfile, password)
                        End If
                    End If

                    ProcessPasswordAction(processedfile, True, password)
                Next
            End If

        Next

        ' sourcePDFPath holds the folder of the last file processed in the loop, and it is placed
        ' first in the list used for emailing.
        If strSourcesTXT = "" Then
            strSourcesTXT = sourcePDFPath
        Else
            strSourcesTXT = sourcePDFPath & vbNewLine & strSourcesTXT
        End If

        If blnPDFMergerNoZip Then

            'Merge Pdfs into One
            Dim allExcelFiles As Boolean = False
            strPDFMergerOutputFolder = PDFParameters.ParentPDFPath
            If Not strPDFMergerOutputFolder = "" Then

                If blnFileForPDFMerger Then

                    ' Forms cannot be shown from the worker thread, so the dialog runs through
                    ' fProgress.Invoke. If the user does not confirm, the sub returns with nothing
                    ' merged and the output folder is not opened.
                    Dim frm As New frmChoosePages
                    frm.strPDFFiles = strZipFolderPath
                    frm.strSourceFiles = strZIPMergeFileName
                    Dim result As DialogResult = CType(fProgress.Invoke(New Func(Of frmChoosePages, DialogResult)(AddressOf ShowChoosePagesDialog), frm), DialogResult)

                    If result = DialogResult.OK Then

                        strZipFolderPath = frm.strPDFFiles
                        strZIPMergeFileName = frm.strSourceFiles
                    Else
                        Exit Sub
                    End If

                End If
                ' Any "|" characters are removed from the label list before the merger reads it.
                strZIPMergeFileName = Replace(strZIPMergeFileName, "|", "")

                ' The remaining steps run only when the merge reports success: embed unsupported
                ' attachments, add the cover-note files, apply password handling, then email. A
                ' cover note is written only if the merge left no file at the target.
                If mPDFMerger.PerformPDFMerger(strZipFolderPath, strZIPMergeFileName, strPDFMergerOutputFolder, allExcelFiles, False, "") Then
                    If Not strExtractedFolder = "" Then
                        Dim arrExtractedfolders() As String
                        arrExtractedfolders = Split(strExtractedFolder, vbNewLine)
                        For Each extractedFolder As String In arrExtractedfolders
                            EmbedUnsupportedAttachmentsToPdf(extractedFolder, strPDFMergerOutputFolder)
                        Next
                    End If
                    If Not strIncludedFilesInCoverNote = "" Then
                        Dim IncludedFilesInCoverNote() As String
                        IncludedFilesInCoverNote = Split(strIncludedFilesInCoverNote, vbNewLine)
                        If Not My.Computer.FileSystem.FileExists(strPDFMergerOutputFolder) Then WriteCoverNotePdfPortfolio(strPDFMergerOutputFolder, "", IncludedFilesInCoverNote, "")

                        mPDFMerger.EmbedAttachmentToExistingPdfFile(strPDFMergerOutputFolder, IncludedFilesInCoverNote, "", "", "", False, "")
                    End If
                    ProcessPasswordAction(strPDFMergerOutputFolder, True, "")
                    If PDFParameters.AttachToEmail Then
                        mAttachFilesToEmail.AttachPDFsToMail(strPDFMergerOutputFolder)
                    End If
                End If
            End If

        Else
            ' In per-file mode the gathered folder list, not single files, is handed to the email
            ' step.
            If PDFParameters.AttachToEmail Then
                If strSourcesTXT <> "" Then
                    mAttachFilesToEmail.AttachPDFsToMail(strSourcesTXT)
                End If
            End If
        End If

        ' The output folder is opened only when the run was not cancelled and that folder exists.
        If Not e.Cancel Then
            If Not PDFParameters.OutputFolderPath = "" Then
                If My.Computer.FileSystem.DirectoryExists(PDFParameters.OutputFolderPath) Then
                    ExecuteShell(PDFParameters.OutputFolderPath, "")
                End If
            End If
        End If

        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.ToPDF")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. The progress form stops being topmost first, so it
    ''' cannot cover the modal dialog.
    ''' </summary>
    Private Function ShowChoosePagesDialog(frm As frmChoosePages) As DialogResult
        fProgress.TopMost = False
        Return frm.ShowDialog()
    End Function

#End Region

End Module
