' Converts an attachment file or a folder of attachments to PDF, finishes the result, hands it
' back for attaching to the original mail, and removes the temporary files and folders afterwards.
' ProcessAttachmentToPdfConversion is the entry point: it reads the module-level SourceFile and
' sends the result through ConvertFolderToPdf, which in turn calls ProcessPasswordAction and the
' Is...Applied checks. A result is handed on by writing a "path|EmailEntryID|EmailStoreID|" line
' into a randomly named .xml file in the temp folder and sending an ATTACH_FILES_TO_ORIGINAL_MAIL
' message that names that file. Routines share module state such as SourceFile, WorkMode,
' intChosenPDFExportFile, strAttachmentsTempFolderPath and objGlobalSettings. Unexpected errors go
' to subGlobalErrorHandler with a routine tag, while file deletions run under On Error Resume Next
' so that one failure does not stop the cleanup.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Management
Imports PeldeNor.EmailToPDFHelper
Imports System.Runtime.InteropServices
Imports clsMsg = PeldeNor.EmailToPDFHelper.mEnumMessage
Imports System.Xml

Partial Module mMain

#Region "Declaration Zone"
#End Region
#Region "Document Email Process"
    ''' <summary>
    ''' Removes the temporary inputs of a run. What it removes depends on the module-level WorkMode:
    ''' the single source and its attachments folder, the attachment file or folder, or every email
    ''' and folder listed in the XML index at strXMLPath.
    ''' </summary>
    Public Sub DeleteTempFilesFolders(bMode As eBatchMode, strXMLPath As String)
        On Error GoTo PROC_ERR

        Select Case WorkMode
            Case eBatchMode.eSinglePDF

                '  Delete single email body temp  main file
                subDeleteTempFilesFolder(SourceFile)
                'Delete file folder 
                On Error Resume Next
                ' From here On Error Resume Next stays in force for the rest of the procedure, so
                ' a locked or missing path is skipped rather than sent to PROC_ERR.
                If My.Computer.FileSystem.DirectoryExists(strAttachmentsTempFolderPath) Then
                    My.Computer.FileSystem.DeleteDirectory(strAttachmentsTempFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                End If
                Err.Clear()
            Case eBatchMode.eConvertAttachmentToPdf
                ' SourceFile may name a file, in which case the file and its whole parent folder
                ' are removed, or a folder, which is removed directly.
                If My.Computer.FileSystem.FileExists(SourceFile) Then
                    Dim strFolderPath As String = ""
                    strFolderPath = mFileHandling.fncGetFolderPath(SourceFile)
                    ' Then Delete the PDF file
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteFile(SourceFile)
                    If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
                        My.Computer.FileSystem.DeleteDirectory(strFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    End If
                    Err.Clear()
                ElseIf My.Computer.FileSystem.DirectoryExists(SourceFile) Then
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteDirectory(SourceFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                    Err.Clear()
                End If
            ' Any other mode reads the batch index written for a multi-email run and cleans up
            ' each listed entry.
            Case Else
                Dim XMLDoc As XmlDocument = Nothing
                Dim XMLList As XmlNodeList = Nothing
                Dim intXMLNodeItemCount As Integer = 0
                Dim intXMLNodeCounter As Integer = 0
                Dim strSourceEmailFilePath As String = ""
                Dim strAttachmentsFolderPath As String = ""

                XMLDoc = New Xml.XmlDocument

                On Error Resume Next
                ' If the index is missing or malformed, the load error is swallowed and
                ' GetElementsByTagName finds no ConvertFile elements, so only the index deletion
                ' below is tried.
                XMLDoc.Load(strXMLPath)
                On Error Resume Next
                XMLList = XMLDoc.GetElementsByTagName("ConvertFile")
                Err.Clear()

                On Error Resume Next
                'You can also look at xmlList.Count
                If Not XMLList Is Nothing Then
                    intXMLNodeItemCount = XMLList.Count
                    If XMLList.Count > 0 Then

                        For intXMLNodeCounter = 0 To intXMLNodeItemCount - 1 Step 1
                            strSourceEmailFilePath = ""
                            strAttachmentsFolderPath = ""

                            On Error Resume Next
                            ' Each ConvertFile element is read by position: its second child holds
                            ' the email file path and its fourth child holds the attachments
                            ' folder. If a child is absent, the path stays "" and the delete calls
                            ' below do nothing.
                            strSourceEmailFilePath = XMLList.Item(intXMLNodeCounter).ChildNodes.Item(1).ChildNodes(0).InnerText
                            strAttachmentsFolderPath = XMLList.Item(intXMLNodeCounter).ChildNodes.Item(3).ChildNodes(0).InnerText
                            Err.Clear()

                            '  Delete single email body temp  main file
                            subDeleteTempFilesFolder(strSourceEmailFilePath)
                            'Delete file folder 
                            On Error Resume Next
                            If My.Computer.FileSystem.DirectoryExists(strAttachmentsFolderPath) Then
                                My.Computer.FileSystem.DeleteDirectory(strAttachmentsFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                            End If
                            Err.Clear()

                        Next
                    End If
                End If

                ' The index file is removed last, after every entry it lists has been cleaned up.
                XMLDoc = Nothing
                XMLList = Nothing
                If My.Computer.FileSystem.FileExists(strXMLPath) Then
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteFile(strXMLPath)
                    Err.Clear()
                End If
        End Select
PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.DeleteTempFilesFolders")
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Shuts down the automation objects and sessions the conversion uses. Because Resume Next is
    ''' set at once, each shutdown step runs even when an earlier one fails.
    ''' </summary>
    Public Sub subEnd()
        On Error GoTo PROC_ERR

        'Clear object memory 
        On Error Resume Next
        Call subKillOutlookObjects()
        frmOutlookAlert.Close()
        frmOutlookAlert = Nothing

        Call subShutdownRdoSession(True)
        Call ShutdownWord()
        Call ShutdownPowerPoint()
        Call ShutdownExcel()
        'Shut down all other application 

        Err.Clear()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.Terminate")
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' Finishes a converted PDF. It optionally compresses the file, protects or signs it when
    ''' security settings ask for that, and renames the temporary output to its final name. It
    ''' returns the final path, or the input path when no renamed file exists.
    ''' </summary>
    Public Function ProcessPasswordAction(ByVal strOutputPDFFile As String, Optional ByVal blnDeleteTempFile As Boolean = True, Optional ByRef SuccessPassword As String = "") As String
        On Error GoTo PROC_ERR

        Dim strOutputPath As String = ""
        Dim blnIsPdfPasswordApplied As Boolean = False

        'Remove PASSWORD if exist in file name 

        strOutputPDFFile = Replace(strOutputPDFFile, ".PASSWORD", "")

        ' The ".PASSWORD" marker has already been removed from the name at this point; for example
        ' "a.PASSWORD.pdf" becomes "a.pdf". Replace is case-sensitive here. If no such file
        ' exists, the function exits and returns Nothing.
        If My.Computer.FileSystem.FileExists(strOutputPDFFile) = False Then
            Exit Function
        End If

        ' Compression runs before protection, so the protected copy is made from the compressed
        ' file. SuccessPassword is passed ByRef to both steps.
        If objGlobalSettings.intApplyPdfCompression = enApplyPdfCompression.CompressPdfFile Then
            ApplyCompressionToPdf(strOutputPDFFile, SuccessPassword)
        End If
        If IsPasswordApplied() = True Or IsSignatureApplied() = True Then
            'Rename Temp Generated File to PDF 
            Dim strNewPdfFilePath As String = ""
            ' The protected copy is written next to the source under the same path without its
            ' extension. That copy, not the source, is then renamed to the output name.
            strNewPdfFilePath = GetFilePathWithoutExtensionGeneric(strOutputPDFFile)
            blnIsPdfPasswordApplied = ApplyPassword(strOutputPDFFile, strNewPdfFilePath, SuccessPassword)
            If blnIsPdfPasswordApplied = True Then
                strOutputPath = RenameOutputTmpToPdf(strNewPdfFilePath)
                On Error Resume Next
                If blnDeleteTempFile Then
                    My.Computer.FileSystem.DeleteFile(strOutputPDFFile)
                End If
                Err.Clear()
            Else
                ' If protection fails, the unprotected file is renamed instead, so a PDF is still
                ' delivered.
                strOutputPath = RenameOutputTmpToPdf(strOutputPDFFile)
            End If
        Else
            strOutputPath = RenameOutputTmpToPdf(strOutputPDFFile)
        End If
        ' Falls back to the stripped input path when the rename did not produce an existing file.
        If My.Computer.FileSystem.FileExists(strOutputPath) = False Then
            strOutputPath = strOutputPDFFile
        End If
        Return strOutputPath
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ProcessPasswordAction")
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Returns True only for an image watermark with a non-empty path, or a text watermark whose
    ''' lines still contain text after they are joined and trimmed. Every other case falls through
    ''' to the default of False.
    ''' </summary>
    Public Function IsWatermarkApplied() As Boolean
        On Error GoTo PROC_ERR


        If PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Image Then
            If Not PDFWatermark.WatermarkImagePath = "" Then
                Return True
            End If
        End If
        If PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Text Then
            If Not PDFWatermark.watermarkText Is Nothing Then
                Dim strWaterMarkContent As String = ""
                ' Lines are joined with line breaks before trimming. For example, {"Draft", ""}
                ' still counts as text, while a single entry of "   " trims to "" and does not.
                strWaterMarkContent = Trim(String.Join(vbNewLine, PDFWatermark.watermarkText))
                If Not strWaterMarkContent = "" Then
                    Return True
                End If
            End If
        End If

PROC_EXIT:
        Exit Function

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsWatermarkApplied")
        Resume PROC_EXIT
    End Function
    ''' <summary>
    ''' A signature counts as requested only when both the signature file path and its password are
    ''' non-blank after trimming.
    ''' </summary>
    Public Function IsSignatureApplied() As Boolean
        On Error GoTo PROC_ERR

        Dim blnIsSignatureApplied As Boolean = False
        If Not Trim(objGlobalSettings.strSignaturePath) = "" And Not Trim(objGlobalSettings.strSignaturePassword) = "" Then
            blnIsSignatureApplied = True
        End If
        Return blnIsSignatureApplied
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsSignatureApplied")
        Resume PROC_EXIT
    End Function
    ''' <summary>
    ''' True when the open password or the permissions password is both enabled and non-empty. An
    ''' enabled flag with an empty password does not count, and the result then stays False.
    ''' </summary>
    Public Function IsPasswordApplied() As Boolean
        On Error GoTo PROC_ERR


        If PDFSecurity.blnOpenPassword = True Then
            If Not PDFSecurity.strOpenPassword = "" Then
                Return True
            End If
        End If

        If PDFSecurity.blnPermissionsPassword = True Then
            If Not PDFSecurity.strPermissionsPassword = "" Then
                Return True
            End If
        End If
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsPasswordApplied")
        Resume PROC_EXIT

    End Function


    ''' <summary>
    ''' Converts SourceFile to PDF and asks the host process to attach the result to the original
    ''' email. A file is converted on its own, while a folder goes through ConvertFolderToPdf with
    ''' the export mode applied. The temporary input is deleted in both cases, and nothing happens
    ''' when SourceFile does not exist.
    ''' </summary>
    Public Sub ProcessAttachmentToPdfConversion(ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs)

        On Error GoTo PROC_ERR


        Dim strProcessedFile As String = ""
        Dim objIsolatedSourceFile As System.IO.FileInfo = Nothing
        Dim strFolderPath As String = ""
        Dim blnPdfAttachmentCreated As Boolean = True
        Dim strInterProcessOutput As String = ""

        If My.Computer.FileSystem.FileExists(SourceFile) Then

            objIsolatedSourceFile = My.Computer.FileSystem.GetFileInfo(SourceFile)

            ' An empty destination is passed on to ConvertToPdf; the message below is sent only if
            ' the returned path exists.
            strProcessedFile = ConvertToPdf(objIsolatedSourceFile, "")

            If My.Computer.FileSystem.FileExists(strProcessedFile) Then

                ' Index format: encoded output path, EmailEntryID and EmailStoreID, each followed
                ' by "|". The receiving side uses these values to find the original mail.
                strXMLIndexContent = EncodeFriendlyCommandParameter(strProcessedFile) & "|" & EmailEntryID & "|" & EmailStoreID & "|"

                ' The index gets a random seven-character name in the temp folder, and that name
                ' is the only thing the message itself carries.
                strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

                My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)

                strInterProcessOutput = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strXMLIndexFile & "|"
                subSendMessage(strInterProcessOutput)

            End If

            objIsolatedSourceFile = Nothing
            ' The folder is captured before the source file is deleted, so that the now-empty
            ' containing folder can be removed as well.
            strFolderPath = mFileHandling.fncGetFolderPath(SourceFile)
            'Delete tmp file and folder 
            On Error Resume Next
            My.Computer.FileSystem.DeleteFile(SourceFile)
            If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
                My.Computer.FileSystem.DeleteDirectory(strFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            End If
            Err.Clear()

        ElseIf My.Computer.FileSystem.DirectoryExists(SourceFile) Then

            ' Stores the folder in shared state, so that DeleteTempFilesFolders can also find it
            ' in single-PDF mode.
            strAttachmentsTempFolderPath = SourceFile
            Dim strResultFile As String = ""
            ' Each run gets its own random output folder ending in "\". ConvertFolderToPdf writes
            ' its converted and merged PDFs there.
            Dim strEmailStorageFolder As String = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & "\"
            If Not My.Computer.FileSystem.DirectoryExists(strEmailStorageFolder) Then
                My.Computer.FileSystem.CreateDirectory(strEmailStorageFolder)
            End If
            ' The value 1 is the email number shown in progress text, because only one email's
            ' attachments are handled here.
            strResultFile = ConvertFolderToPdf(strAttachmentsTempFolderPath, strEmailStorageFolder, AttachmentFileName, BackgroundWorker1, e, 1)

            ' In per-email-in-folder mode, the index points at the output folder itself, and that
            ' path is not encoded. The other modes need one existing result file, and without it
            ' no message is sent.
            If intChosenPDFExportFile = enPDFExportMode.CreatePDFPerEmailInfolder Then
                strXMLIndexContent = strEmailStorageFolder & "|" & EmailEntryID & "|" & EmailStoreID & "|"
            Else
                If My.Computer.FileSystem.FileExists(strResultFile) Then
                    strXMLIndexContent = EncodeFriendlyCommandParameter(strResultFile) & "|" & EmailEntryID & "|" & EmailStoreID & "|"
                Else
                    blnPdfAttachmentCreated = False
                End If
            End If

            If blnPdfAttachmentCreated Then
                strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

                My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)

                strInterProcessOutput = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strXMLIndexFile & "|"
                subSendMessage(strInterProcessOutput)
            End If
            'Delete attachment folder 

            On Error Resume Next
            ' The attachments folder is deleted whether or not a PDF was produced.
            My.Computer.FileSystem.DeleteDirectory(strAttachmentsTempFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            Err.Clear()
        End If


PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ProcessAttachmentToPdfConversion")
        Resume PROC_EXIT
    End Sub
    ''' <summary>
    ''' Converts the files named in the folder's ReorderList.txt, in that file's order, and combines
    ''' them according to intChosenPDFExportFile. The result is a single merged PDF, a copied PDF, a
    ''' host PDF with the other files embedded, or the list of converted PDFs. It returns the final
    ''' path after the footer and security steps.
    ''' </summary>
    Public Function ConvertFolderToPdf(strAttachmentFolderPath As String, _
         strDestinationFolderPath As String, ByVal AttachmentFileName As String, _
         ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs, intEmailCounter As Integer)

        On Error GoTo PROC_ERR

        Dim strReturnFile As String = ""
        Dim strProcessingFiles As String = ""
        Dim strMergableFiles As String = ""
        Dim strOutputPDFFile As String = ""
        Dim strFinalOutputFile As String = ""
        Dim blnProtectIndividualNewDoc As Boolean = False
        Dim intReturnFilesCount As Integer = 0

        Dim objDirectoryInfo As System.IO.DirectoryInfo
        Dim objFileInfo As System.IO.FileInfo
        Dim intAttachmentCount As Integer = 0
        Dim intFileCounter As Integer = 0
        Dim strProcessText As String = ""
        Dim strMergableFilesTmp As String = ""
        Dim blnIsPresentation As Boolean = False
        Dim strTmp As String = ""
        Dim objReturnFileList As New cSingleList
        Dim strMergableFilesInfo As String = ""


        If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then

            ' ReorderList.txt holds one full path per line and sets the processing order. When it
            ' yields no entries, no file is converted.
            Dim strReorderFilePath = fncClearEndSlash(strAttachmentFolderPath) & "\ReorderList.txt"
            If My.Computer.FileSystem.FileExists(strReorderFilePath) Then
                strMergableFilesInfo = My.Computer.FileSystem.ReadAllText(strReorderFilePath)
                objReturnFileList.FromString(strMergableFilesInfo, vbNewLine)
            End If

            ' A zip source changes the captions: every file is captioned by its bare name, and no
            ' "Email:" caption is added.
            If strSourceExtension = "zip" Then
                blnIsPresentation = True
            End If

            objDirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)
            If Not objDirectoryInfo Is Nothing Then
                intReturnFilesCount = 0
                If objReturnFileList.dicList.Count > 0 Then
                    intAttachmentCount = objReturnFileList.dicList.Count
                    For Each kvp As String In objReturnFileList.dicList.Values
                        objFileInfo = My.Computer.FileSystem.GetFileInfo(kvp)
                        If Not objFileInfo Is Nothing Then
                            intFileCounter = intFileCounter + 1
                            ' A cancellation request marks the worker's DoWork result as cancelled
                            ' and stops the loop. Files converted so far still go through the
                            ' steps below.
                            If BackgroundWorker1.CancellationPending Then
                                e.Cancel = True
                                Exit For
                            Else
                                ''--------------------Report the Working progress------------------------
                                strProcessText = "Processing attachments of Email " & intEmailCounter & " : " & intFileCounter & " of " & intAttachmentCount
                                ' Progress text example: the second of five files of email 1 reads
                                ' "Processing attachments of Email 1 : 2 of 5".
                                BackgroundWorker1.ReportProgress(intFileCounter, New ControlWithText(strProcessText, intAttachmentCount, True, ""))
                                ''--------------------------------------------------------------------------
                                If intFileCounter > 1 And intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
                                    ' In embed mode every file after the first is only gathered
                                    ' here as a newline-separated path list, without conversion.
                                    ' The first file's PDF will carry these files as embedded
                                    ' attachments.
                                    If strMergableFilesTmp = "" Then
                                        strMergableFilesTmp = objFileInfo.FullName
                                    Else
                                        strMergableFilesTmp = strMergableFilesTmp & vbNewLine & objFileInfo.FullName
                                    End If
                                Else
                                    ' Each converted PDF path is added to a newline-separated
                                    ' list, which later feeds the merger.
                                    strReturnFile = ConvertToPdf(objFileInfo, strDestinationFolderPath)
                                    If Not strReturnFile = "" Then
                                        If strProcessingFiles = "" Then
                                            strProcessingFiles = strReturnFile
                                        Else
                                            strProcessingFiles = strProcessingFiles & vbNewLine & strReturnFile
                                        End If
                                        intReturnFilesCount = intReturnFilesCount + 1
                                        ' Outside zip sources, the first converted file gets no
                                        ' caption and later files get "Attachment: name". For
                                        ' example, with three successful files this gives two
                                        ' captions here, and per-email mode adds the third.
                                        If blnIsPresentation = False Then
                                            If intFileCounter > 1 Then
                                                If strMergableFiles = "" Then
                                                    strMergableFiles = "Attachment: " & objFileInfo.Name
                                                Else
                                                    strMergableFiles = strMergableFiles & vbNewLine & "Attachment: " & objFileInfo.Name
                                                End If
                                            End If
                                        Else
                                            If strMergableFiles = "" Then
                                                strMergableFiles = objFileInfo.Name
                                            Else
                                                strMergableFiles = strMergableFiles & vbNewLine & objFileInfo.Name
                                            End If
                                        End If

                                    End If
                                End If

                                If intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
                                    ' The first file's PDF becomes the host for embedding and, in
                                    ' embed mode, the final output.
                                    If intFileCounter = 1 Then
                                        strTmp = strReturnFile
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
                        'Process files to be embeded
                        Dim strConCatArray As String() = Split(strMergableFilesTmp, vbNewLine)
                        ' The host gets its footer before the other files are embedded, which is
                        ' why the footer step at the end skips embed mode.
                        AddPageNumberAndFooterCaption(strTmp, False, "")
                        EmbedAttachmentToExistingPdfFile(strTmp, strConCatArray, "", 1, "", "", False)
                    End If
                End If
                objDirectoryInfo = Nothing
            End If
        End If
        ' Combine mode deletes any earlier output of the same name first, so a stale file is never
        ' returned if the copy or merge fails.
        If intChosenPDFExportFile = enPDFExportMode.CombineAllInOnePDF Then
            strOutputPDFFile = fncClearEndSlash(strDestinationFolderPath) & "\" & AttachmentFileName & ".pdf"
            SafeFileDelete(strOutputPDFFile)
            blnProtectIndividualNewDoc = False
            strFinalOutputFile = strOutputPDFFile
        ElseIf intChosenPDFExportFile = enPDFExportMode.CreatePDFPerEmail Then
            ' Per-email mode adds the "Email: name" caption after the attachment captions when
            ' intEmailAtEnd is non-zero, and before them otherwise.
            strOutputPDFFile = fncClearEndSlash(strDestinationFolderPath) & "\" & AttachmentFileName & ".pdf"
            blnProtectIndividualNewDoc = False

            If Not blnIsPresentation Then
                Dim strTempMergableFilesCaption As String = "Email: " & AttachmentFileName
                If Not objGlobalSettings.intEmailAtEnd = 0 Then
                    strMergableFiles = strMergableFiles & vbNewLine & strTempMergableFilesCaption
                Else
                    strMergableFiles = strTempMergableFilesCaption & vbNewLine & strMergableFiles
                End If
            End If
            strFinalOutputFile = strOutputPDFFile
        ElseIf intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
            ' Embed mode returns the host PDF that the gathered files were embedded into.
            strFinalOutputFile = strTmp
        End If

        If Not intChosenPDFExportFile = enPDFExportMode.CreatePDFPerEmailInfolder And Not intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
            ' In combine mode, a single converted file is copied to the output name rather than
            ' merged. Clearing the list afterwards skips the merge.
            If intReturnFilesCount <= 1 Then

                If intChosenPDFExportFile = enPDFExportMode.CombineAllInOnePDF Then
                    ' The copy is made from the path with ".PASSWORD" removed, which matches the
                    ' name ProcessPasswordAction uses.
                    strProcessingFiles = Replace(strProcessingFiles, ".PASSWORD", "")
                    strOutputPDFFile = GetTruncatedFullFilePath(strOutputPDFFile)
                    SafeFileCopy(strProcessingFiles, strOutputPDFFile)
                    strProcessingFiles = ""
                    strFinalOutputFile = strOutputPDFFile
                End If
            End If
            If Not strProcessingFiles = "" Then
                'Merge files 
                Dim strMergableInfo As String = ""

                ' Merge request fields are separated by "|" in this order: encoded files, encoded
                ' captions, encoded output path, intEmailAtEnd, 0, protect flag, then 0 and an
                ' empty field. CInt(True) is -1, so Math.Abs turns a True flag into 1, while False
                ' gives 0.
                strMergableInfo = EncodeFriendlyCommandParameter(strProcessingFiles) & "|" & _
                    EncodeFriendlyCommandParameter(strMergableFiles) & "|" & _
                    EncodeFriendlyCommandParameter(strOutputPDFFile) & "|" & _
                    objGlobalSettings.intEmailAtEnd & "|" & _
                    "0|" & _
                    Math.Abs(CInt(blnProtectIndividualNewDoc)) & "|0||"

                strFinalOutputFile = PerformPDFMerger(strMergableInfo, "")
            End If

        Else
            ' In per-email-in-folder and embed modes no merge runs. The return value is the
            ' converted list, which in embed mode holds only the host.
            strFinalOutputFile = strProcessingFiles
        End If
        ' The footer and the password step run only when the return value names one existing file.
        If My.Computer.FileSystem.FileExists(strFinalOutputFile) Then
            If Not intChosenPDFExportFile = enPDFExportMode.EmbedAttachmentsInOnePDF Then
                AddPageNumberAndFooterCaption(strFinalOutputFile, False, "")
            End If
            ' True removes the unprotected PDF once the protected one is written.
            strFinalOutputFile = ProcessPasswordAction(strFinalOutputFile, True, "")
        End If
        ' The return value has no declared type, so with Option Strict Off it is returned as
        ' Object holding the path string.
        Return strFinalOutputFile
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ConvertFolderToPdf")
        Resume PROC_EXIT
    End Function


#End Region

End Module
