' Converts an email's attachment files to PDF and, depending on intChosenPDFStickyFile, returns
' them as separate PDFs, merges them into one PDF, or merges them with a PDF of the email itself.
' ProcessSinglePdfEmbedding prepares a temporary output folder and, in whole-email mode, converts
' the email body first. It then passes the attachments folder to ConvertAttachmentsToStickyPDF,
' which converts each supported file and builds CRLF-joined lists of paths, captions and names.
' GetValidNameEmbeddedPDF builds every output file name from the per-mode tag settings. Results
' leave through subSendMessage, either as a pipe-delimited index file or through PerformPDFMerger.
' Much of the shared state is module-level, including SourceFile, OriginDestinationFile,
' strXMLIndexFile, strXMLIndexContent and the chosen mode.
Imports PeldeNor.EmailToPDFHelper

Partial Module mMain

    ''' <summary>
    ''' Runs one email through conversion; only individual-files mode reports its result here,
    ''' because the other modes report from inside ConvertAttachmentsToStickyPDF. Trapped errors
    ''' jump to L1 and are logged, not rethrown.
    ''' </summary>
    Public Sub ProcessSinglePdfEmbedding(ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker,
                                        ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim strMainPDFEmbeddedResult As String
        Dim strResponseMessage As String
        Dim samPDFDestinationTempDownloadFolderPath As String

        On Error GoTo L1

        strMainPDFEmbeddedResult = ""
        strResponseMessage = ""
        samPDFDestinationTempDownloadFolderPath = fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\"

        samPDFDestinationTempDownloadFolderPath = GetTruncatedFullFolderPath(samPDFDestinationTempDownloadFolderPath, 0)

        ' If the temp folder cannot be created, the sub returns quietly: the error is cleared and
        ' neither the global handler nor any message is triggered, so nothing is converted.
        If My.Computer.FileSystem.DirectoryExists(samPDFDestinationTempDownloadFolderPath) = False Then
            On Error Resume Next
            My.Computer.FileSystem.CreateDirectory(samPDFDestinationTempDownloadFolderPath)
            If Err.Number <> 0 Then
                Err.Clear()
                Exit Sub
            End If
            ' Restores the L1 handler; without this, later failures would be silently skipped
            ' under Resume Next.
            On Error GoTo L1
        End If

        ' Only whole-email mode converts the email body (SourceFile) up front. The returned path
        ' replaces OriginDestinationFile, which is passed below as strEmailPDFFilePath so it can
        ' be renamed and merged with the attachments. Its base name comes from tag 3, or
        ' All_Attachments_and_Email when that tag is blank.
        If intChosenPDFStickyFile = mGlobal.enPDFExportMode.WholeEmailAndAttachmentsPDF Then
            OriginDestinationFile = fncClearEndSlash(samPDFDestinationTempDownloadFolderPath) & "\" & GetValidNameEmbeddedPDF(mGlobal.enPDFExportMode.WholeEmailAndAttachmentsPDF, "")
            OriginDestinationFile = fncConvertRTF2WordDocuments(SourceFile, OriginDestinationFile, typExportToFile.PDF, False, True, 0, 0, False)
        End If

        Dim strRawAttachments As String = ""
        ' strRawAttachments is ByRef and comes back as the CRLF list of attachment names that were
        ' converted or marked skipped; the 1 is the email number shown in the progress text.
        strMainPDFEmbeddedResult = ConvertAttachmentsToStickyPDF(strAttachmentsTempFolderPath, samPDFDestinationTempDownloadFolderPath, OriginDestinationFile, EmailEntryID, EmailStoreID, BackgroundWorker1, e, 1, strRawAttachments)

        If intChosenPDFStickyFile = mGlobal.enPDFExportMode.IndividualFilesConversionToPDF Then
            ' In individual mode the result is a CRLF list of per-attachment PDF paths. It is
            ' encoded and written with the entry and store IDs and the raw names into a
            ' pipe-delimited file named with 7 random characters plus .xml; only that file's path
            ' travels in the message.
            strXMLIndexContent = EncodeFriendlyCommandParameter(strMainPDFEmbeddedResult) & "|" & EmailEntryID & "|" & EmailStoreID & "|" & EncodeFriendlyCommandParameter(strRawAttachments) & "|0|"
            strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
            My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)

            strResponseMessage = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strXMLIndexFile & "|"
            subSendMessage(strResponseMessage)
        End If

        Exit Sub
' Reached only by a trapped error, which is logged under the DocumentProcess name; the sub then
' ends without sending any message.
L1:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ProcessSinglePdfEmbedding")

    End Sub

    ''' <summary>
    ''' Builds a base file name without extension. Individual mode joins trimmed tag 1 with the file
    ''' name, putting the tag first when intTagToEmbedPDFMode1 is 0 and after it otherwise; a blank
    ''' tag gives just the file name. The other two modes fall back to a fixed default when their
    ''' tag is blank and add the file name in parentheses, e.g. AllAttachmentsPDF with a blank tag 2
    ''' and "3" gives "All_Attachments(3)".
    ''' </summary>
    Private Function GetValidNameEmbeddedPDF(ByVal intEmbedType As mGlobal.enPDFExportMode, Optional ByVal strFileName As String = "") As String
        Dim strCustomTag As String

        On Error GoTo L0

        strCustomTag = ""
        Select Case intEmbedType
            Case Is = mGlobal.enPDFExportMode.IndividualFilesConversionToPDF
                strCustomTag = Trim(objGlobalSettings.strTagToEmbeddedPDF1)

                If strFileName <> "" Then
                    If objGlobalSettings.intTagToEmbedPDFMode1 = 0 Then
                        strCustomTag = strCustomTag & strFileName
                    Else
                        strCustomTag = strFileName & strCustomTag
                    End If
                End If

            Case Is = mGlobal.enPDFExportMode.AllAttachmentsPDF
                strCustomTag = Trim(objGlobalSettings.strTagToEmbeddedPDF2)
                If strCustomTag = "" Then
                    strCustomTag = "All_Attachments"
                End If
                If strFileName <> "" Then
                    strCustomTag = strCustomTag & "(" & strFileName & ")"
                End If

            Case Is = mGlobal.enPDFExportMode.WholeEmailAndAttachmentsPDF
                strCustomTag = Trim(objGlobalSettings.strTagToEmbeddedPDF3)
                If strCustomTag = "" Then
                    strCustomTag = "All_Attachments_and_Email"
                End If
                If strFileName <> "" Then
                    strCustomTag = strCustomTag & "(" & strFileName & ")"
                End If
        End Select

        ' Any other mode value returns an empty string. After a trapped error the function returns
        ' Nothing, because no value was assigned.
        Return strCustomTag

        Exit Function
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.GetValidNameEmbeddedPDF")

    End Function


    ''' <summary>
    ''' Walks every file in strAttachmentFolderPath and keeps three CRLF lists in step: PDF paths to
    ''' merge, "Attachment: name" captions, and raw names. strRawAttachments is only appended to,
    ''' never reset. By mode, it then returns the path list as is, copies a lone file, or builds a
    ''' merge request for PerformPDFMerger. It returns the resulting path string, or Nothing after a
    ''' trapped error.
    ''' </summary>
    Public Function ConvertAttachmentsToStickyPDF(ByVal strAttachmentFolderPath As String,
                                                  ByVal strDestinationFolderPath As String,
                                                  ByVal strEmailPDFFilePath As String,
                                                  ByVal EmailEntryID As String,
                                                  ByVal EmailStoreID As String,
                                                   ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker,
                                                   ByRef e As System.ComponentModel.DoWorkEventArgs,
                                                   intEmailCounter As Integer, ByRef strRawAttachments As String) As Object
        On Error GoTo L2
        Dim strSourceFilePathCopy As String = ""
        Dim strPDFMergedAttachmentsFilePath As String = ""
        Dim newTempFile As String = ""

        Dim attachmentFile As System.IO.FileInfo
        Dim attachmentFolder As System.IO.DirectoryInfo
        Dim blOutputSingleFile As Boolean = False
        Dim intEmbedCounter As Integer = 0
        Dim strResultFilePath As String = ""
        Dim strEmailBodyFileName As String = ""

        Dim SkippedFileCounter As Integer = 0
        Dim AttachmentProgressReportString As String = ""
        Dim SkipFile As Boolean = False

        Dim totalFiles As Integer = 0
        If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then
            attachmentFolder = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

            If attachmentFolder IsNot Nothing Then
                intEmbedCounter = 0
                totalFiles = attachmentFolder.GetFiles.Count

                For Each attachmentFile In attachmentFolder.GetFiles
                    SkipFile = False
                    strSourceFilePathCopy = ""

                    ' Despite its name, this counts every file visited, supported or not, and is
                    ' the 1-based position in the progress text, e.g. "Processing attachment to
                    ' Email 1 : 2 of 5".
                    SkippedFileCounter += 1

                    ' On cancellation the loop stops, but the function still goes on to name, copy
                    ' or merge whatever was collected before it.
                    If BackgroundWorker1.CancellationPending Then
                        e.Cancel = True
                        Exit For
                    Else
                        AttachmentProgressReportString = "Processing attachment to Email " & intEmailCounter & " : " & SkippedFileCounter & " of " & totalFiles

                        BackgroundWorker1.ReportProgress(SkippedFileCounter, New mFileHandling.ControlWithText(AttachmentProgressReportString, totalFiles, True, ""))

                        ' Files that fail the supported or exempted tests get no path and are left
                        ' out of all three lists.
                        If IsSupportedSourceFileFormat(attachmentFile.Name) = True And IsExemptedFileFormat(attachmentFile.Name) = False Then
                            If IsWordUnfriendlyFileFormat(attachmentFile.Name) = False Then
                                ' The target name is the individual-mode tag plus the base name
                                ' plus .pdf. If that file already exists, the base name with an
                                ' underscore and a GetRandom(111, 999) suffix is used instead,
                                ' without the tag.
                                strSourceFilePathCopy = fncClearEndSlash(strDestinationFolderPath) & "\" & GetValidNameEmbeddedPDF(mGlobal.enPDFExportMode.IndividualFilesConversionToPDF, GetFileNameWithoutExtension(attachmentFile.Name))
                                strSourceFilePathCopy = strSourceFilePathCopy & ".pdf"
                                If My.Computer.FileSystem.FileExists(strSourceFilePathCopy) = True Then
                                    strSourceFilePathCopy = fncClearEndSlash(strDestinationFolderPath) & "\" & GetFileNameWithoutExtension(attachmentFile.Name) & "_" & GetRandom(111, 999)
                                End If

                                ' Each converter's return value replaces the target path. If a
                                ' converter returns an empty string, the file is neither listed
                                ' nor merged.
                                If IsExcelDocs(attachmentFile.Name) = True Then
                                    strSourceFilePathCopy = fncConvertExcelDocumentsToPDF(attachmentFile.FullName, strSourceFilePathCopy, typExportToFile.wdFormatPDF, False)
                                ElseIf IsPowerPointDocs(attachmentFile.Name) = True Then
                                    strSourceFilePathCopy = fncConvertPowerPointDocumentsToPDF(attachmentFile.FullName, strSourceFilePathCopy, typExportToFile.wdFormatPDF, False)
                                ElseIf IsImageDocs(attachmentFile.Name) = True Then
                                    strSourceFilePathCopy = fncConvertImageToPDF(attachmentFile.Name, attachmentFile.FullName, strSourceFilePathCopy, False)
                                Else
                                    ' Wraps each style block, in any letter case and with or without
                                    ' attributes, in an HTML comment so the converter ignores it;
                                    ' comment markers inside it are dropped so the wrap stays matched.
                                    ' The attachment file is overwritten in place.
                                    If objGlobalSettings.intIgnoreStylesInHTMLAttachment <> 0 Then
                                        If IsHTMLDocs(attachmentFile.Name) = True Then

                                            Dim textFile As String = My.Computer.FileSystem.ReadAllText(attachmentFile.FullName)
                                            textFile = HideStyleBlocks(textFile)

                                            My.Computer.FileSystem.WriteAllText(attachmentFile.FullName, textFile, False)
                                        End If
                                    End If
                                    ' Any other supported, Word-friendly file goes through the
                                    ' Word-based converter; the fifth argument is False here but
                                    ' True for the email body in ProcessSinglePdfEmbedding.
                                    strSourceFilePathCopy = fncConvertRTF2WordDocuments(attachmentFile.FullName, strSourceFilePathCopy, typExportToFile.PDF, False, False, 0, 0, False)
                                End If
                            Else

                                ' For Word-unfriendly files, a PDF outside individual mode is used
                                ' by its own full path with ".PASSWORD" appended, so it joins the
                                ' merge list without conversion. In individual mode a PDF
                                ' attachment gets no path.
                                If LCase(GetExtensionNameWithoutDotFromFileName(attachmentFile.Name)) = "pdf" Then
                                    If intChosenPDFStickyFile <> mGlobal.enPDFExportMode.IndividualFilesConversionToPDF Then
                                        If intChosenPDFStickyFile = mGlobal.enPDFExportMode.IndividualFilesConversionToPDF Then
                                            strSourceFilePathCopy = fncClearEndSlash(strDestinationFolderPath) & "\" & attachmentFile.Name

                                            If My.Computer.FileSystem.FileExists(strSourceFilePathCopy) = True Then
                                                strSourceFilePathCopy = fncClearEndSlash(strDestinationFolderPath) & "\" & GetFileNameWithoutExtension(attachmentFile.Name) & "_" & GetRandom(111, 999) & ".pdf"
                                            End If

                                            On Error Resume Next
                                            strSourceFilePathCopy = mFileHandling.GetTruncatedFullFilePath(strSourceFilePathCopy)
                                            My.Computer.FileSystem.CopyFile(attachmentFile.FullName, strSourceFilePathCopy)
                                            If Err.Number <> 0 Then
                                                strSourceFilePathCopy = ""
                                            End If
                                            Err.Clear()

                                        Else
                                            strSourceFilePathCopy = attachmentFile.FullName

                                        End If
                                        strSourceFilePathCopy = strSourceFilePathCopy & ".PASSWORD"
                                    End If
                                ElseIf LCase(GetExtensionNameWithoutDotFromFileName(attachmentFile.Name)) = "zip" Then
                                    ' When the matching exclude setting is 0, a zip, msg or eml
                                    ' file is only marked SkipFile: it appears in the raw name
                                    ' list but gets no path and is not merged. Other
                                    ' Word-unfriendly types are dropped entirely.
                                    If objGlobalSettings.intExcludeZIPEmbed = 0 Then
                                        SkipFile = True
                                    End If
                                ElseIf LCase(GetExtensionNameWithoutDotFromFileName(attachmentFile.Name)) = "msg" Then
                                    If objGlobalSettings.intExcludeMSGEmbed = 0 Then
                                        SkipFile = True
                                    End If
                                ElseIf LCase(GetExtensionNameWithoutDotFromFileName(attachmentFile.Name)) = "eml" Then
                                    If objGlobalSettings.intExcludeEMLEmbed = 0 Then
                                        SkipFile = True
                                    End If

                                End If
                            End If


                            ' Raw names cover both converted and SkipFile-marked files, except
                            ' names containing " --- " or ".msg.htm".
                            If strSourceFilePathCopy <> "" Or SkipFile = True Then
                                If InStr(attachmentFile.Name, " --- ") = 0 And InStr(attachmentFile.Name, ".msg.htm") = 0 Then

                                    If strRawAttachments = "" Then
                                        strRawAttachments = attachmentFile.Name
                                    Else
                                        strRawAttachments = strRawAttachments & vbCrLf & attachmentFile.Name
                                    End If
                                End If
                            End If

                            If strSourceFilePathCopy <> "" Then
                                ' Footer, page numbers and password handling are applied per file
                                ' only in individual mode. ProcessPasswordAction's return value
                                ' replaces the path, so the list holds the processed file's path.
                                If intChosenPDFStickyFile = mGlobal.enPDFExportMode.IndividualFilesConversionToPDF And LCase(GetExtensionNameWithoutDotFromFileName(attachmentFile.Name)) <> "pdf" Then
                                    AddPageNumberAndFooterCaption(strSourceFilePathCopy, False, "")   '------------Header or Footer
                                    strSourceFilePathCopy = ProcessPasswordAction(strSourceFilePathCopy, False, "")
                                End If

                                ' Each converted file adds exactly one path, one "Attachment: "
                                ' caption and one to intEmbedCounter, keeping the lists aligned
                                ' for the merger.
                                If strPDFMergedAttachmentsFilePath = "" Then
                                    strPDFMergedAttachmentsFilePath = strSourceFilePathCopy
                                Else
                                    strPDFMergedAttachmentsFilePath = strPDFMergedAttachmentsFilePath & vbCrLf & strSourceFilePathCopy
                                End If

                                intEmbedCounter = intEmbedCounter + 1

                                If strEmailBodyFileName = "" Then
                                    strEmailBodyFileName = "Attachment: " & attachmentFile.Name
                                Else
                                    strEmailBodyFileName = strEmailBodyFileName & vbCrLf & "Attachment: " & attachmentFile.Name
                                End If
                            End If
                        End If
                    End If
                Next attachmentFile
            End If


            attachmentFolder = Nothing
        End If

        If intChosenPDFStickyFile = mGlobal.enPDFExportMode.AllAttachmentsPDF Then
            ' The all-attachments output is named from tag 2 and the count, e.g. 3 files and a
            ' blank tag give "All_Attachments(3).pdf". Any earlier file of that name is deleted
            ' first, and delete errors are ignored.
            newTempFile = fncClearEndSlash(strDestinationFolderPath) & "\" & GetValidNameEmbeddedPDF(mGlobal.enPDFExportMode.AllAttachmentsPDF, CStr(intEmbedCounter)) & ".pdf"

            On Error Resume Next
            If My.Computer.FileSystem.FileExists(newTempFile) = True Then My.Computer.FileSystem.DeleteFile(newTempFile)

            Err.Clear()
            On Error GoTo L2
            blOutputSingleFile = False
        ElseIf intChosenPDFStickyFile = mGlobal.enPDFExportMode.WholeEmailAndAttachmentsPDF Then
            ' The whole-email output is the email PDF's path without extension plus the count,
            ' e.g. 2 converted files append "(2).pdf". The email PDF itself is renamed to that
            ' name and is never placed in the path list; it is passed instead as the output path
            ' with blOutputSingleFile set.
            newTempFile = GetFilePathWithoutExtension(strEmailPDFFilePath, typExportToFile.wdFormatPDF) & "(" & intEmbedCounter & ").pdf"
            newTempFile = mFileHandling.GetTruncatedFullFilePath(newTempFile)

            SafeFileRename(strEmailPDFFilePath, mFileHandling.fncGetFileName(newTempFile))
            blOutputSingleFile = True

            Dim newAttachmentFileName As String = "Email: " & strEmailSubjectFromAddin
            ' The email caption goes last when intEmailAtEnd is nonzero and first otherwise; with
            ' no attachment captions, an empty entry is left beside it.
            If objGlobalSettings.intEmailAtEnd <> 0 Then
                strEmailBodyFileName = strEmailBodyFileName & vbCrLf & newAttachmentFileName
            Else
                strEmailBodyFileName = newAttachmentFileName & vbCrLf & strEmailBodyFileName
            End If
        End If

        If intChosenPDFStickyFile <> mGlobal.enPDFExportMode.IndividualFilesConversionToPDF Then
            ' With 0 or 1 converted file, nothing is merged. The single file is copied to the
            ' output name and the add-in is told directly. With no converted file nothing is
            ' copied or sent. Copy errors are ignored and the message is sent regardless.
            If intEmbedCounter <= 1 Then
                ' Only all-attachments mode takes this shortcut; in whole-email mode the path list
                ' stays intact and goes to the merger even for a single file. Clearing the list
                ' afterwards is what keeps the merge step below from also running. Unlike
                ' individual mode, this index file holds the plain, unencoded output path.
                If intChosenPDFStickyFile = mGlobal.enPDFExportMode.AllAttachmentsPDF And strPDFMergedAttachmentsFilePath <> "" Then
                    On Error Resume Next
                    newTempFile = mFileHandling.GetTruncatedFullFilePath(newTempFile)
                    My.Computer.FileSystem.CopyFile(strPDFMergedAttachmentsFilePath, newTempFile, True)
                    Err.Clear()
                    On Error GoTo L2
                    strPDFMergedAttachmentsFilePath = ""
                    strResultFilePath = newTempFile

                    Dim strAttachResponseMessage As String = ""

                    strXMLIndexContent = newTempFile & "|" & EmailEntryID & "|" & EmailStoreID & "|"
                    strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
                    My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)
                    strAttachResponseMessage = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strXMLIndexFile & "|"
                    subSendMessage(strAttachResponseMessage)
                End If
            End If

            If strPDFMergedAttachmentsFilePath <> "" Then
                Dim strResponseMessage As String = ""

                ' The merge request is a single pipe-delimited string. It holds the encoded path
                ' list, encoded captions, encoded output path, intEmailAtEnd, fixed fields, the
                ' single-output flag, the entry and store IDs, the encoded attachment folder and
                ' the raw names. CInt(True) is -1 in Visual Basic, so Math.Abs turns
                ' blOutputSingleFile into 1 or 0.
                strResponseMessage = EncodeFriendlyCommandParameter(strPDFMergedAttachmentsFilePath) & "|" &
                     EncodeFriendlyCommandParameter(strEmailBodyFileName) & "|" &
                     EncodeFriendlyCommandParameter(newTempFile) & "|" & objGlobalSettings.intEmailAtEnd & "|0|" & Math.Abs(CInt(blOutputSingleFile)) & "|0||" & EmailEntryID & "|" & EmailStoreID & "|1|" &
                     EncodeFriendlyCommandParameter(strAttachmentFolderPath) & "|" &
                     EncodeFriendlyCommandParameter(strRawAttachments) & "|"

                strResultFilePath = PerformPDFMerger(strResponseMessage, "")
            End If
        Else
            ' Individual mode returns the CRLF path list itself, which ProcessSinglePdfEmbedding
            ' encodes into its index file.
            strResultFilePath = strPDFMergedAttachmentsFilePath
        End If

        ' The result can be empty, e.g. in all-attachments mode with no converted file, since
        ' neither branch above sets it then.
        Return strResultFilePath

        Exit Function
L2:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ConvertAttachmentsToStickyPDF")

    End Function

#Region " Single Action "
    Public Sub ProcessMultipleConversionToPdfEmbed(ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker,
                                       ByRef e As System.ComponentModel.DoWorkEventArgs)
        'MultiFile PDF Embed
        On Error GoTo L0
        ' Multi-file embedding is handed entirely to ProcessMultipleConversionToPdfEmbedXml with
        ' the module-level SourceFile; this wrapper only adds the logging error handler.
        ProcessMultipleConversionToPdfEmbedXml(SourceFile, BackgroundWorker1, e)

        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ProcessMultipleConversionToPdfEmbed")
    End Sub
#End Region
End Module
