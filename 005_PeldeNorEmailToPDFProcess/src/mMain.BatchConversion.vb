' Runs one batch job read from an XML file in which each ConvertFile element describes one email:
' a count, a source document, a value handed to the RTF-to-Word conversion, an attachment folder
' and a caption. Each source is converted to PDF and then gets footers, embedded attachments and
' the password step, in the way set by the module-level export mode. Per-item results build up in
' newline-separated lists across the loop. After the loop those lists are merged into one PDF,
' appended to an existing PDF, or passed to the mail side through a temp index file and a message.
' Progress and cancellation go through the BackgroundWorker passed in. The export mode, attachment
' prefix and index-file variables are module state that this method both reads and overwrites.
Imports System.Xml
Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFHelper.mGlobal.enumStatus
Imports PeldeNor.EmailToPDFHelper.mGlobal
Imports PeldeNor.EmailToPDFHelper.mWordAutomation

Partial Module mMain

    ''' <summary>
    ''' strXMLPath is the job file, deleted at the end unless the run was cancelled. blnLocalForward
    ''' hands the results to a mail message instead of opening them. blnMergeItemsToPDF combines all
    ''' items into the single file named by PDFFilePath. blnAppendToExistingPDF adds them to that
    ''' existing file. The worker and its event args are used only for progress reports and the
    ''' cancel flag.
    ''' </summary>
    Public Sub ProcessMultipleConversionToPdfsXml(ByVal strXMLPath As String, _
                                                  ByVal blnLocalForward As Boolean, _
                                                  ByVal blnMergeItemsToPDF As Boolean, _
                                                  ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, _
                                                  ByRef e As System.ComponentModel.DoWorkEventArgs, _
                                                  Optional ByVal blnAppendToExistingPDF As Boolean = False)

        ' Without settings nothing runs and the job file is left on disk, because the delete at
        ' the end is never reached.
        If (objGlobalSettings Is Nothing) Then Exit Sub
        Dim intTotalItems As Integer = 0
        Dim intItemCounter As Integer = 0
        Dim strConvertFile As String = ""
        Dim strOutputFile As String = ""
        Dim intElementCount As Integer = 0
        Dim objXmlDoc As XmlDocument = Nothing
        Dim colNodes As XmlNodeList = Nothing
        Dim strConvertDoc2Merge As String = ""
        Dim strAttachmentList As String = ""
        Dim strRTFPDFList As String = ""
        Dim strEmailRTFList As String = ""
        ' Assigned and read only inside the merge branch after the loop, which sets it to an empty
        ' string before use.
        Dim retPDFCreated As String
        Dim strEmailHtmlList As String = ""
        Dim blnExportToPdf As Boolean = False
        Dim strPdfsToForward As String = ""
        Dim strEmailMsgClose As String = ""
        ' Starts True. Only local-forward mode can clear it, and only when
        ' intExcludeAttachmentPDFs is nonzero; that turns off the whole attachments and footer
        ' block for each item.
        Dim blnExportOriginalEmailRTFOnly As Boolean = True
        Dim strMsg As String
        ' Holds the item's child-2 text first, then the converted PDF path, then whatever the
        ' password step or a move to a sub folder returns. Later steps depend on it naming the
        ' current output file.
        Dim strConvertedDocPassword As String = ""
        Dim strRTFPdf2Merge As String = ""
        Dim strAttachmentsForPDFConverted As String = ""
        Dim strConvertDocTMPList As String = ""
        Dim strEmailMsg2PDF As String = ""
        Dim strOutputToSubFolderPath As String = ""
        Dim strAttachmentFilesToForward As String = ""
        Dim strErrMsg As String = ""

        ' Until a later On Error line changes it, any runtime error jumps to L1, which reports the
        ' error and ends the method without deleting the job file.
        On Error GoTo L1

        objXmlDoc = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities named inside the job
        ' file.
        objXmlDoc.XmlResolver = Nothing
        objXmlDoc.Load(strXMLPath)


        ' Only merge and append runs read an output path. In every other run strOutputFile stays
        ' empty, and that emptiness later decides whether attachment folders are deleted per item.
        If blnMergeItemsToPDF = True Or blnAppendToExistingPDF Then

            ' Any mode other than the four listed is replaced by
            ' OUTPUT_BOTH_ORIGINAL_EMAIL_AND_ATTACHMENTS. For example,
            ' OUTPUT_ACCORDING_TO_EMAIL_LEVEL with merge on becomes BOTH. The variable is
            ' module-level, so the change stays after this call returns.
            If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY And intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ORIGINAL_EMAIL And intChosenPDFExportFile <> enPDFExportMode.OUTPUT_INLINE_ATTACHMENTS_ONLY And intChosenPDFExportFile <> enPDFExportMode.APPEND_ATTACHMENTS_TO_EXISTING_PDF Then
                intChosenPDFExportFile = enPDFExportMode.OUTPUT_BOTH_ORIGINAL_EMAIL_AND_ATTACHMENTS
            End If
            colNodes = objXmlDoc.GetElementsByTagName("PDFFilePath")

            If Not colNodes Is Nothing Then
                If colNodes.Count > 0 Then
                    ' Only the first PDFFilePath element counts, and its path is the text of that
                    ' element's first child.
                    strOutputFile = colNodes.Item(0).ChildNodes.Item(0).InnerText

                    If strOutputFile <> "" Then
                        ' For example, "C:\Out\Report" becomes "C:\Out\Report.pdf", and in append
                        ' mode "C:\Out\Report.pdf.PASSWORD". The append branch after the loop
                        ' strips the suffix again before writing.
                        strOutputFile = strOutputFile + ".pdf"
                        If blnAppendToExistingPDF Then strOutputFile = strOutputFile + ".PASSWORD"
                    End If
                End If
            End If

        End If

        ' Each ConvertFile element is one email, and its children are read by position rather than
        ' by name.
        colNodes = objXmlDoc.GetElementsByTagName("ConvertFile")

        If Not colNodes Is Nothing Then

            intTotalItems = colNodes.Count

            If colNodes.Count > 0 Then

                ' Kept separately so the "of N" in progress messages stays fixed at the element
                ' count.
                Dim intTotalItemTextReport As Integer = intTotalItems
                If blnLocalForward = True Then
                    If objGlobalSettings.intExcludeAttachmentPDFs = 0 Then
                        blnExportOriginalEmailRTFOnly = True
                    Else
                        blnExportOriginalEmailRTFOnly = False
                    End If
                End If

                ' The loop walks indexes 0 to Count-1. intStartCount is reset for each item and
                ' only the attachments step fills it.
                Dim intStartCount As Integer = 0
                Dim intEndCount As Integer = intTotalItems - 1
                intItemCounter = 0

                Do While intItemCounter <= intEndCount

                    ' These lists are per item. strConvertFile and intElementCount are not
                    ' cleared, so a missing child leaves the previous item's value in them.
                    intStartCount = 0
                    strEmailRTFList = ""
                    strEmailHtmlList = ""
                    strEmailMsgClose = ""
                    strErrMsg = ""

                    ' Cancelling only leaves the loop. The merge or forward step below still runs
                    ' with the items collected so far; the job file is left to the progress window.
                    If BackgroundWorker1.CancellationPending Then
                        e.Cancel = True
                        Exit Do
                    Else
                        strAttachmentList = ""
                        strConvertedDocPassword = ""
                        ' For the third of ten items this gives "Emails : 3 of 10".
                        strMsg = "Emails : " & intItemCounter + 1 & " of " & intTotalItemTextReport


                        ' The first argument is the 1-based item number, not a percentage. The
                        ' receiver also gets the total, so it can scale the number itself.
                        BackgroundWorker1.ReportProgress(intItemCounter + 1, New mFileHandling.ControlWithText(strMsg, intTotalItemTextReport, False, ""))

                        ' Child order is 0 count, 1 source file, 2 conversion value, 3 attachment
                        ' folder, 4 caption. Under Resume Next, a missing child or a non-numeric
                        ' count skips that assignment and leaves the earlier value.
                        On Error Resume Next 'In case cannot locate XML note
                        intElementCount = CInt(colNodes.Item(intItemCounter).ChildNodes.Item(0).ChildNodes(0).InnerText)


                        On Error Resume Next 'In case cannot locate XML note
                        strConvertFile = colNodes.Item(intItemCounter).ChildNodes.Item(1).ChildNodes(0).InnerText
                        strConvertedDocPassword = Trim(colNodes.Item(intItemCounter).ChildNodes.Item(2).ChildNodes(0).InnerText)

                        strAttachmentList = colNodes.Item(intItemCounter).ChildNodes.Item(3).ChildNodes(0).InnerText


                        strEmailMsgClose = colNodes.Item(intItemCounter).ChildNodes.Item(4).ChildNodes(0).InnerText


                        ' Every item adds its attachment folder here, even an empty one. The merge
                        ' step after the loop walks this list to embed and then delete those
                        ' folders.
                        If strRTFPDFList = "" Then
                            strRTFPDFList = strAttachmentList
                        Else
                            strRTFPDFList = strRTFPDFList & vbNewLine & strAttachmentList
                        End If

                        ' strAttachmentPrefix is module state used when attachments are copied to
                        ' a sub folder. In merge or append runs it keeps whatever value it already
                        ' had.
                        If strOutputFile = "" Then strAttachmentPrefix = strEmailMsgClose

                        ' Any error left over from the positional reads is cleared so it cannot
                        ' surface later, and errors route to L1 again.
                        Err.Clear()

                        On Error GoTo L1

                        ' In inline-attachments-only mode the email body is never converted, and
                        ' only the attachment files are queued for the merge.
                        If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_INLINE_ATTACHMENTS_ONLY Then
                            ' A missing source file adds nothing to the lists for this item except
                            ' its attachment folder already recorded above.
                            If My.Computer.FileSystem.FileExists(strConvertFile) Then

                                ' If the main or child mode is OUTPUT_ORIGINAL_EMAIL, conversion
                                ' is skipped and the source path itself is queued in the Else
                                ' branch below.
                                If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ORIGINAL_EMAIL And intChosenPDFExportFileChild <> enPDFExportMode.OUTPUT_ORIGINAL_EMAIL Then

                                    ' An empty child-2 value skips conversion and all list
                                    ' building for the item, but the temp-file cleanup below still
                                    ' runs.
                                    If strConvertedDocPassword <> "" Then
                                        ' Direct export applies only in
                                        ' OUTPUT_ACCORDING_TO_EMAIL_LEVEL, without merge and with
                                        ' RTF-only export on. Nothing resets blnExportToPdf, so
                                        ' once set it stays True for every later item.
                                        If intChosenPDFExportFile = enPDFExportMode.OUTPUT_ACCORDING_TO_EMAIL_LEVEL Then
                                            If blnMergeItemsToPDF = False Then
                                                If blnExportOriginalEmailRTFOnly = True Then
                                                    blnExportToPdf = True
                                                End If
                                            End If
                                        End If


                                        ' The conversion returns the produced file's path, which
                                        ' replaces the input value. Later steps work on that path,
                                        ' and an empty or missing result flows on into them.
                                        strConvertedDocPassword = Trim(fncConvertRTF2WordDocuments(strConvertFile, strConvertedDocPassword, intElementCount, blnExportToPdf, False, 0, 0, False))

                                        ' The code waits one second only once, for the file to
                                        ' appear, and does not check again afterwards.
                                        If My.Computer.FileSystem.FileExists(strConvertedDocPassword) = False Then
                                            System.Threading.Thread.Sleep(1000)
                                        End If

                                        ' When int2PagesPDF is set, the converted PDF is cut down
                                        ' in place before footers and attachments are added.
                                        If objGlobalSettings.int2PagesPDF <> 0 Then
                                            Dim objPDFM2 As New PdfManipulation2
                                            objPDFM2.Only2Pages(strConvertedDocPassword, strErrMsg)
                                            objPDFM2 = Nothing
                                        End If

                                        ' And binds tighter than Or here. The test is true for any
                                        ' mode except attachments-only, sub-folder and append, or
                                        ' for attachments-only whose child mode is
                                        ' OUTPUT_ACCORDING_TO_EMAIL_LEVEL. Those cases go to the
                                        ' Else branch.
                                        If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY And _
                                        intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY_IN_SUB_FOLDER And _
                                        intChosenPDFExportFile <> enPDFExportMode.APPEND_ATTACHMENTS_TO_EXISTING_PDF Or _
                                        (intChosenPDFExportFile = enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY And intChosenPDFExportFileChild = enPDFExportMode.OUTPUT_ACCORDING_TO_EMAIL_LEVEL) Then

                                            If blnExportOriginalEmailRTFOnly = True Then
                                                If blnMergeItemsToPDF = False Then
                                                    ' The non-merge call passes the current sub-folder
                                                    ' path. The merge call passes True and an empty
                                                    ' path, so merged runs never target a sub folder.
                                                    ' The returned value is the attachments PDF path,
                                                    ' empty when none was made.
                                                    strEmailHtmlList = AttachmentsToPDF(strConvertedDocPassword, strAttachmentList, intElementCount, BackgroundWorker1, e, intItemCounter + 1, "", False, False, strEmailRTFList, False, intStartCount, strOutputToSubFolderPath)
                                                Else
                                                    strEmailHtmlList = AttachmentsToPDF(strConvertedDocPassword, strAttachmentList, intElementCount, BackgroundWorker1, e, intItemCounter + 1, "", False, False, strEmailRTFList, True, intStartCount, "")
                                                End If

                                                ' A bare ".PASSWORD" return names no real file, so
                                                ' it is treated as no attachments PDF.
                                                If strEmailHtmlList = ".PASSWORD" Then strEmailHtmlList = ""

                                                ' In direct export, the converted PDF gets its
                                                ' footer, then unsupported attachments, then the
                                                ' password step with True as its second argument, in
                                                ' that order.
                                                If blnExportToPdf = True Then
                                                    If strConvertedDocPassword <> "" Then
                                                        AddPageNumberAndFooterCaption(strConvertedDocPassword, False, strErrMsg)
                                                        EmbedUnsupportedAttachmentsToPdf(strAttachmentList, strConvertedDocPassword, strErrMsg)
                                                        strConvertedDocPassword = ProcessPasswordAction(strConvertedDocPassword, True, strErrMsg)
                                                    End If
                                                Else

                                                    ' Footers and the password step run here only for
                                                    ' BOTH without merge, or for the embed-into-original
                                                    ' mode. Other modes leave the converted PDF
                                                    ' unfinished until a later step.
                                                    If (intChosenPDFExportFile = enPDFExportMode.OUTPUT_BOTH_ORIGINAL_EMAIL_AND_ATTACHMENTS And blnMergeItemsToPDF = False) Or intChosenPDFExportFile = enPDFExportMode.OUTPUT_ONLY_ATTACHMENTS_AND_EMBED_IT_TO_ORIGINAL_EMAIL Then
                                                        AddPageNumberAndFooterCaption(strConvertedDocPassword, False, strErrMsg)
                                                        ' In embed-into-original mode with an existing
                                                        ' attachments PDF, the attachments go into that file
                                                        ' below instead of into the email PDF.
                                                        If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ONLY_ATTACHMENTS_AND_EMBED_IT_TO_ORIGINAL_EMAIL Or My.Computer.FileSystem.FileExists(strEmailHtmlList) = False Then
                                                            EmbedUnsupportedAttachmentsToPdf(strAttachmentList, strConvertedDocPassword, strErrMsg)
                                                        End If
                                                        strConvertedDocPassword = ProcessPasswordAction(strConvertedDocPassword, False, strErrMsg)
                                                    End If

                                                    ' The attachments PDF gets the same footer, embed
                                                    ' and password treatment as the email PDF, with an
                                                    ' empty string in the error-message slot.
                                                    If intChosenPDFExportFile = enPDFExportMode.OUTPUT_ONLY_ATTACHMENTS_AND_EMBED_IT_TO_ORIGINAL_EMAIL Then
                                                        If strEmailHtmlList <> "" Then
                                                            If My.Computer.FileSystem.FileExists(strEmailHtmlList) Then
                                                                AddPageNumberAndFooterCaption(strEmailHtmlList, False, "")
                                                                EmbedUnsupportedAttachmentsToPdf(strAttachmentList, strEmailHtmlList, "")
                                                                strEmailHtmlList = ProcessPasswordAction(strEmailHtmlList, False, "")
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' Records one attachment count per item,
                                                ' newline-separated, in item order. For example,
                                                ' items with 2 and 0 attachments give "2" and "0" on
                                                ' two lines. The attachments-only merge reads these
                                                ' counts.
                                                If strAttachmentsForPDFConverted = "" Then
                                                    strAttachmentsForPDFConverted = CStr(intStartCount)
                                                Else
                                                    strAttachmentsForPDFConverted = strAttachmentsForPDFConverted & vbNewLine & CStr(intStartCount)
                                                End If

                                            End If

                                            ' The converted PDF moves to the sub folder only when
                                            ' not forwarding and not exporting directly, with both
                                            ' sub-folder settings on and a sub-folder path that
                                            ' was set earlier and exists.
                                            If blnLocalForward = False And blnExportToPdf = False Then
                                                'Check intOutputToSubFolder is ON
                                                If objGlobalSettings.intOutputToSubFolder <> 0 And objGlobalSettings.intOutputEmailPDFToSubFolder <> 0 Then
                                                    'Check strOutputToSubFolderPath is not empty
                                                    If strOutputToSubFolderPath <> "" Then
                                                        'Check strOutputToSubFolderPath is exists
                                                        If My.Computer.FileSystem.DirectoryExists(strOutputToSubFolderPath) = True Then

                                                            'Check strConvertedDocPassword is not empty
                                                            If strConvertedDocPassword <> "" Then
                                                                'if all those is true, lets move the PDF file to output sub folder

                                                                Dim strNewFilePath As String = ""
                                                                ' The new path keeps the file name and swaps the
                                                                ' folder, and it is then shortened by
                                                                ' GetTruncatedFullFilePath.
                                                                strNewFilePath = fncClearEndSlash(strOutputToSubFolderPath) & "\" & fncGetFileName(strConvertedDocPassword)

                                                                strNewFilePath = Trim(GetTruncatedFullFilePath(strNewFilePath))

                                                                If strNewFilePath <> "" Then
                                                                    If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                                                                        ' An existing file with the target name gets a
                                                                        ' non-overwriting alternative name instead.
                                                                        strNewFilePath = GetFileNamePathWithoutOverwriting(strNewFilePath)
                                                                    End If

                                                                    ' Windows paths ignore case, so a lower-case
                                                                    ' comparison stops a file being moved onto itself.
                                                                    If LCase(strConvertedDocPassword) <> LCase(strNewFilePath) Then
                                                                        My.Computer.FileSystem.MoveFile(strConvertedDocPassword, strNewFilePath)
                                                                        strConvertedDocPassword = strNewFilePath

                                                                    End If
                                                                End If

                                                            End If

                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Else
                                            ' Reached for attachments-only whose child mode is not
                                            ' per-email-level, for sub-folder mode, and for append
                                            ' mode.
                                            If intChosenPDFExportFile = enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY Then

                                                If strConvertedDocPassword <> "" Then

                                                    Dim strAttachmentInfo() As String
                                                    Dim intLoopCount As Integer


                                                    intLoopCount = 0
                                                    ' GetAttachmentsInfo returns the attachment file
                                                    ' paths. intLoopCount is recorded as it stands after
                                                    ' the call, as this item's attachment count.
                                                    strAttachmentInfo = GetAttachmentsInfo(strAttachmentList, intLoopCount)

                                                    If strAttachmentsForPDFConverted = "" Then
                                                        strAttachmentsForPDFConverted = CStr(intLoopCount)
                                                    Else
                                                        strAttachmentsForPDFConverted = strAttachmentsForPDFConverted & vbNewLine & CStr(intLoopCount)
                                                    End If


                                                    ' This list of converted PDFs is what the
                                                    ' attachments-only merge embeds when the child mode
                                                    ' is also attachments-only.
                                                    If strConvertDocTMPList = "" Then
                                                        strConvertDocTMPList = strConvertedDocPassword
                                                    Else
                                                        strConvertDocTMPList = strConvertDocTMPList & vbNewLine & strConvertedDocPassword
                                                    End If

                                                    AddPageNumberAndFooterCaption(strConvertedDocPassword, False, strErrMsg)
                                                    If strAttachmentInfo.Count > 0 Then
                                                        ' The item's attachments go into its own PDF as file
                                                        ' attachments, but only when there are any.
                                                        EmbedAttachmentToExistingPdfFile(strConvertedDocPassword, strAttachmentInfo, "", intTotalItemTextReport, "", strErrMsg, False)
                                                    End If
                                                    ' Here the mode is always attachments-only, so the
                                                    ' first test is false and the password step runs
                                                    ' only without merge. Merged output gets its
                                                    ' password after the merge instead.
                                                    If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY Or blnMergeItemsToPDF = False Then
                                                        strConvertedDocPassword = ProcessPasswordAction(strConvertedDocPassword, False, strErrMsg)
                                                    End If
                                                End If

                                            ElseIf intChosenPDFExportFile = enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY_IN_SUB_FOLDER Then

                                                If strConvertedDocPassword <> "" Then

                                                    Dim strOutputFolder As String = ""
                                                    ' The sub folder is made next to the converted PDF,
                                                    ' inside the same parent folder.
                                                    strOutputFolder = fncGetFolderPath(strConvertedDocPassword)
                                                    Dim strAttachmentInfo() As String
                                                    Dim strRow As String
                                                    Dim intLoopCount As Integer

                                                    intLoopCount = 0
                                                    strAttachmentInfo = GetAttachmentsInfo(strAttachmentList, intLoopCount)

                                                    'copy attachments to sub folder
                                                    If blnLocalForward = False Then
                                                        'for OUTPUT ONLY but not forward as email
                                                        If objGlobalSettings.intOutputToSubFolder <> 0 Then
                                                            Dim strSubFolderNamePath As String = ""
                                                            Dim strSubFolderName As String = ""

                                                            ' The sub-folder name comes from
                                                            ' GetFileNameWithoutExtension applied to
                                                            ' GetFolderNameFromPath of the converted PDF.
                                                            strSubFolderName = GetFileNameWithoutExtension(GetFolderNameFromPath(strConvertedDocPassword))
                                                            strSubFolderNamePath = fncClearEndSlash(strOutputFolder) & "\" & strSubFolderName

                                                            If objGlobalSettings.intOutputEmailPDFToSubFolder <> 0 Then
                                                                ' Truncation leaves room for the suffix: five
                                                                ' characters for "_PDFs" and twelve for
                                                                ' "_Attachments".
                                                                strSubFolderNamePath = GetTruncatedFullFolderPath(strSubFolderNamePath, Len("_PDFs"))
                                                                strOutputFolder = fncClearEndSlash(strSubFolderNamePath) & "_PDFs"
                                                            Else
                                                                strSubFolderNamePath = GetTruncatedFullFolderPath(strSubFolderNamePath, Len("_Attachments"))

                                                                strOutputFolder = fncClearEndSlash(strSubFolderNamePath) & "_Attachments"
                                                            End If

                                                            ' This value carries over to later items: the move
                                                            ' above and the AttachmentsToPDF call read it.
                                                            strOutputToSubFolderPath = strOutputFolder

                                                        End If

                                                        ' Attachment copies are named using the module-level
                                                        ' prefix set from the caption earlier in the loop.
                                                        CopyAttachmentsToDestinationFolder(strOutputFolder, strAttachmentInfo, strAttachmentPrefix)
                                                    Else
                                                        'for local forward mode
                                                        For Each strRow In strAttachmentInfo
                                                            ' When forwarding, attachment file paths are
                                                            ' collected instead of copied, and they are sent
                                                            ' after the loop with the PDFs.
                                                            If strAttachmentFilesToForward = "" Then
                                                                strAttachmentFilesToForward = strRow
                                                            Else
                                                                strAttachmentFilesToForward = strAttachmentFilesToForward & vbNewLine & strRow
                                                            End If
                                                        Next


                                                    End If

                                                    ' Footer and password are applied before the move,
                                                    ' so the file that lands in the sub folder is
                                                    ' already finished.
                                                    AddPageNumberAndFooterCaption(strConvertedDocPassword, False, strErrMsg)
                                                    strConvertedDocPassword = ProcessPasswordAction(strConvertedDocPassword, False, strErrMsg)
                                                    If blnLocalForward = False Then

                                                        'Check intOutputToSubFolder is ON
                                                        If objGlobalSettings.intOutputToSubFolder <> 0 And objGlobalSettings.intOutputEmailPDFToSubFolder <> 0 Then
                                                            'Check strOutputToSubFolderPath is not empty
                                                            If strOutputToSubFolderPath <> "" Then
                                                                'Check strOutputToSubFolderPath is exists
                                                                If My.Computer.FileSystem.DirectoryExists(strOutputToSubFolderPath) = True Then
                                                                    'if all those is true, lets move the PDF file to output sub folder

                                                                    Dim strNewFilePath As String = ""
                                                                    strNewFilePath = fncClearEndSlash(strOutputToSubFolderPath) & "\" & fncGetFileName(strConvertedDocPassword)

                                                                    strNewFilePath = GetTruncatedFullFilePath(strNewFilePath)
                                                                    If My.Computer.FileSystem.FileExists(strNewFilePath) Then
                                                                        ' Collisions here follow the overwrite policy,
                                                                        ' unlike the non-overwriting rename used for the
                                                                        ' other move above.
                                                                        strNewFilePath = GetFileNamePathAfterOverwritePolicy(strNewFilePath)
                                                                    End If

                                                                    ' Unlike the other move, this one has no same-path
                                                                    ' check.
                                                                    My.Computer.FileSystem.MoveFile(strConvertedDocPassword, strNewFilePath)
                                                                    strConvertedDocPassword = strNewFilePath
                                                                End If
                                                            End If
                                                        End If

                                                    End If

                                                End If
                                            Else
                                                ' The empty Then branch leaves append-mode
                                                ' attachments to the step after the merge, which
                                                ' embeds each folder's contents.
                                                If blnAppendToExistingPDF And intChosenPDFExportFile = enPDFExportMode.APPEND_ATTACHMENTS_TO_EXISTING_PDF Then
                                                Else
                                                    EmbedUnsupportedAttachmentsToPdf(strAttachmentList, strConvertedDocPassword, strErrMsg)
                                                End If
                                            End If
                                        End If

                                        ' Captions are collected for every converted item. The
                                        ' attachments-only merge uses them to label the embedded
                                        ' files.
                                        If strEmailMsg2PDF = "" Then
                                            strEmailMsg2PDF = strEmailMsgClose
                                        Else
                                            strEmailMsg2PDF = strEmailMsg2PDF & vbNewLine & strEmailMsgClose
                                        End If

                                        ' In forward mode without merge, each item adds its
                                        ' attachments PDF and then its converted PDF. An empty
                                        ' path still adds a line.
                                        If blnLocalForward = True And blnMergeItemsToPDF = False Then

                                            ' Per-email-level mode forwards only the converted
                                            ' PDF.
                                            If intChosenPDFExportFile <> enPDFExportMode.OUTPUT_ACCORDING_TO_EMAIL_LEVEL Then
                                                If strPdfsToForward = "" Then
                                                    strPdfsToForward = strEmailHtmlList
                                                Else
                                                    strPdfsToForward = strPdfsToForward & vbNewLine & strEmailHtmlList
                                                End If

                                            End If

                                            If strPdfsToForward = "" Then
                                                strPdfsToForward = strConvertedDocPassword
                                            Else
                                                strPdfsToForward = strPdfsToForward & vbNewLine & strConvertedDocPassword
                                            End If
                                        Else
                                            ' When merging, the result depends on the child mode.
                                            ' Per-email-level adds one line per item. Other modes
                                            ' add two lines: the converted PDF, then the
                                            ' attachments PDF, which may be an empty line.
                                            If blnMergeItemsToPDF = True Then
                                                If intChosenPDFExportFileChild = enPDFExportMode.OUTPUT_ACCORDING_TO_EMAIL_LEVEL Then
                                                    If strConvertDoc2Merge = "" Then
                                                        strConvertDoc2Merge = strConvertedDocPassword
                                                    Else
                                                        strConvertDoc2Merge = strConvertDoc2Merge & vbNewLine & strConvertedDocPassword
                                                    End If

                                                Else
                                                    If strConvertDoc2Merge = "" Then
                                                        strConvertDoc2Merge = strConvertedDocPassword & vbNewLine & strEmailHtmlList
                                                    Else
                                                        strConvertDoc2Merge = strConvertDoc2Merge & vbNewLine & strConvertedDocPassword & vbNewLine & strEmailHtmlList
                                                    End If
                                                End If

                                                ' Each item adds its caption and then
                                                ' strEmailRTFList, as it stands after
                                                ' AttachmentsToPDF, so captions line up with the
                                                ' merge list.
                                                If strRTFPdf2Merge = "" Then
                                                    strRTFPdf2Merge = strEmailMsgClose & vbNewLine & strEmailRTFList
                                                Else
                                                    strRTFPdf2Merge = strRTFPdf2Merge & vbNewLine & strEmailMsgClose & vbNewLine & strEmailRTFList
                                                End If

                                            Else

                                                ' In append mode without merge, one file and one
                                                ' caption are added per item. The append branch
                                                ' after the loop embeds them into the existing PDF.
                                                If blnAppendToExistingPDF Then
                                                    If strConvertDoc2Merge = "" Then
                                                        strConvertDoc2Merge = strConvertedDocPassword
                                                    Else
                                                        strConvertDoc2Merge = strConvertDoc2Merge & vbNewLine & strConvertedDocPassword
                                                    End If

                                                    If strRTFPdf2Merge = "" Then
                                                        strRTFPdf2Merge = strEmailMsgClose
                                                    Else
                                                        strRTFPdf2Merge = strRTFPdf2Merge & vbNewLine & strEmailMsgClose
                                                    End If

                                                End If
                                            End If
                                        End If

                                    End If

                                    'delete any temp document file located in WindowsTempEpo folder
                                    subDeleteTempFilesFolder(strConvertFile)

                                    ' blnForward is module state. In sub-folder mode with
                                    ' forwarding, the attachment folder is kept because its files
                                    ' are listed for forwarding.
                                    If intChosenPDFExportFile = enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY_IN_SUB_FOLDER And blnForward = True Then
                                        'do nothing
                                    Else
                                        ' With an output file the folders are kept, because the
                                        ' merge and append steps after the loop still need them
                                        ' and delete them themselves.
                                        If strOutputFile = "" Then
                                            On Error Resume Next
                                            'remove /str_SourcePath passed
                                            If My.Computer.FileSystem.DirectoryExists(strAttachmentList) Then
                                                ' The folder is deleted permanently. Failures are
                                                ' ignored under Resume Next, and then errors route
                                                ' to L1 again.
                                                My.Computer.FileSystem.DeleteDirectory(strAttachmentList, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                                            End If

                                            Err.Clear()
                                            On Error GoTo L1
                                        End If
                                    End If

                                Else
                                    ' Original-email mode queues the source file unconverted,
                                    ' along with its caption. Unlike the converted branches, the
                                    ' counts list here gets the attachment folder path rather than
                                    ' a number.
                                    If strConvertDoc2Merge = "" Then
                                        strConvertDoc2Merge = strConvertFile
                                    Else
                                        strConvertDoc2Merge = strConvertDoc2Merge & vbNewLine & strConvertFile
                                    End If

                                    If strRTFPdf2Merge = "" Then
                                        strRTFPdf2Merge = strEmailMsgClose
                                    Else
                                        strRTFPdf2Merge = strRTFPdf2Merge & vbNewLine & strEmailMsgClose
                                    End If

                                    If strEmailMsg2PDF = "" Then
                                        strEmailMsg2PDF = strEmailMsgClose
                                    Else
                                        strEmailMsg2PDF = strEmailMsg2PDF & vbNewLine & strEmailMsgClose
                                    End If

                                    If strAttachmentsForPDFConverted = "" Then
                                        strAttachmentsForPDFConverted = strAttachmentList
                                    Else
                                        strAttachmentsForPDFConverted = strAttachmentsForPDFConverted & vbNewLine & strAttachmentList
                                    End If

                                End If
                            End If
                        Else
                            ' Inline-only mode queues each attachment file for the merge directly.
                            ' A missing folder adds nothing.
                            If strAttachmentList <> "" Then
                                If My.Computer.FileSystem.DirectoryExists(strAttachmentList) Then
                                    Dim strAttachmentInfo() As String
                                    Dim intLoopCount As Integer
                                    Dim strAttachments As String

                                    intLoopCount = 0
                                    strAttachmentInfo = GetAttachmentsInfo(strAttachmentList, intLoopCount)
                                    ' Join gives the same newline-separated form as the other
                                    ' lists, so the merge list stays flat.
                                    strAttachments = Join(strAttachmentInfo, vbNewLine)

                                    If strAttachments <> "" Then
                                        If strConvertDoc2Merge = "" Then
                                            strConvertDoc2Merge = strAttachments
                                        Else
                                            strConvertDoc2Merge = strConvertDoc2Merge & vbNewLine & strAttachments
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' Cancelling leaves the loop before this point, so the counter reflects only
                    ' the items that were started.
                    intItemCounter = intItemCounter + 1

                Loop


                ' The merge step runs only when an output path was read from the job file. Without
                ' one, merge mode ends with no output.
                If blnMergeItemsToPDF = True Then

                    If strOutputFile <> "" Then
                        retPDFCreated = ""
                        If intChosenPDFExportFile = enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY Then

                            ' The embed list is the converted PDFs kept earlier only when the
                            ' child mode is also attachments-only. Otherwise it is the general
                            ' merge list.
                            If intChosenPDFExportFileChild <> enPDFExportMode.OUTPUT_ATTACHMENTS_ONLY Then
                                strConvertDocTMPList = strConvertDoc2Merge
                            End If

                            Dim strCreatedOn As String

                            ' FormatDateTime with the long date and long time formats gives a
                            ' caption in the machine's regional format.
                            strCreatedOn = "Created on " & FormatDateTime(Now, DateFormat.LongDate) & " " & FormatDateTime(Now, DateFormat.LongTime)

                            ' Split of an empty string returns one empty element, so this count
                            ' check passes even when nothing was collected.
                            Dim strSplitedRecord() As String = Split(strConvertDocTMPList, vbNewLine)

                            If strSplitedRecord.Count > 0 Then

                                Dim objPDFM2 As New PdfManipulation2
                                ' The blank PDF carries only the creation caption. Each listed
                                ' file is then embedded into it as an attachment, with the
                                ' captions and per-item counts.
                                objPDFM2.CreateBlankPdf(strOutputFile, strCreatedOn)
                                AddPageNumberAndFooterCaption(strOutputFile, blnAppendToExistingPDF, strErrMsg)

                                'Start join the attachments to one PDF file (strOutputFile)
                                retPDFCreated = EmbedAttachmentToExistingPdfFile(strOutputFile, strSplitedRecord, strEmailMsg2PDF, intTotalItemTextReport, strAttachmentsForPDFConverted, strErrMsg, False)
                                Dim strDeletefile As String

                                ' Each embedded source file is deleted after embedding. Resume
                                ' Next stays in force for the rest of the method, so later errors
                                ' here no longer reach L1.
                                For Each strDeletefile In strSplitedRecord
                                    On Error Resume Next
                                    My.Computer.FileSystem.DeleteFile(strDeletefile)
                                    Err.Clear()

                                Next

                            End If

                        Else
                            Dim strProcessPDF2Merge As String = ""
                            Dim intSplitErr As Integer

                            ' intSplitErr takes the email-at-end setting, and append mode forces
                            ' it to 0. In append mode "Original Content" becomes the first
                            ' caption, which puts one extra caption ahead of the item captions.
                            intSplitErr = objGlobalSettings.intEmailAtEnd
                            If blnAppendToExistingPDF Then
                                intSplitErr = 0
                                If strRTFPdf2Merge <> "" Then
                                    strRTFPdf2Merge = "Original Content" & vbNewLine & strRTFPdf2Merge
                                End If

                            End If

                            ' The merger takes one pipe-delimited string: files, captions, output,
                            ' the intSplitErr value, 0, append flag, append option, and a trailing
                            ' pipe. CInt(True) in Visual Basic is -1, so the append field is "-1"
                            ' or "0".
                            strProcessPDF2Merge = EncodeFriendlyCommandParameter(strConvertDoc2Merge) & "|" & _
                                                    EncodeFriendlyCommandParameter(strRTFPdf2Merge) & "|" & _
                                                    EncodeFriendlyCommandParameter(strOutputFile) & "|" & _
                                                    intSplitErr & "|0|" & _
                                                    CInt(blnAppendToExistingPDF) & "|" & _
                                                    objGlobalSettings.intAppendPDFOption & "|"


                            ' The merger returns the created file path, or an empty string, in
                            ' which case footers and folder embedding are skipped.
                            retPDFCreated = PerformPDFMerger(strProcessPDF2Merge, strErrMsg)

                            If retPDFCreated <> "" Then
                                AddPageNumberAndFooterCaption(retPDFCreated, blnAppendToExistingPDF, strErrMsg)

                                ' In append mode, each attachment folder's files are embedded into
                                ' the result. That call returns the new path, which replaces
                                ' retPDFCreated before the next folder.
                                If intChosenPDFExportFile = enPDFExportMode.APPEND_ATTACHMENTS_TO_EXISTING_PDF And blnAppendToExistingPDF = True Then
                                    Dim strAttFolder As Object
                                    Dim temp As Object

                                    strAttFolder = Split(strRTFPDFList, vbNewLine)

                                    For Each temp In strAttFolder
                                        On Error Resume Next
                                        If My.Computer.FileSystem.DirectoryExists(temp) Then
                                            ' Each folder is deleted right after its files are
                                            ' embedded. Errors are ignored under Resume Next.
                                            retPDFCreated = EmbedAttachmentsFromFolderToPdf(temp, retPDFCreated, strErrMsg, False)
                                            My.Computer.FileSystem.DeleteDirectory(temp, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                                        End If
                                        Err.Clear()
                                    Next


                                Else

                                    Dim strDocx As Object
                                    Dim temp As Object

                                    strDocx = Split(strRTFPDFList, vbNewLine)

                                    For Each temp In strDocx
                                        On Error Resume Next
                                        If My.Computer.FileSystem.DirectoryExists(temp) Then
                                            ' Other modes embed only unsupported attachment types
                                            ' from each folder, then delete the folder.
                                            EmbedUnsupportedAttachmentsToPdf(temp, retPDFCreated, strErrMsg)
                                            My.Computer.FileSystem.DeleteDirectory(temp, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                                        End If
                                        Err.Clear()
                                    Next


                                End If


                            End If
                        End If

                        If retPDFCreated <> "" Then
                            ' The password step runs once, on the final merged file, after all
                            ' embedding is done.
                            retPDFCreated = ProcessPasswordAction(retPDFCreated, False, strErrMsg)
                        End If

                        If blnLocalForward = True Then
                            Dim strComm As String = ""

                            ' The index file holds the merged PDF path followed by a pipe.
                            ' strXMLIndexContent and strXMLIndexFile are module state the mail
                            ' side uses to find it.
                            strXMLIndexContent = retPDFCreated & "|"

                            ' The index file gets a random seven-character name in the temp
                            ' folder, so concurrent jobs do not overwrite each other's index.
                            strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

                            My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)
                            strComm = "ATTACH_PDFS_TO_FORWARD_MAIL" & "|" & strXMLIndexFile & "|"
                            ' The message names the index file, and the mail side attaches the
                            ' listed PDF to the forwarded mail.
                            subSendMessage(strComm)
                        Else
                            ' Opening the folder and the file are separate settings, and both can
                            ' be on. Launch failures are ignored.
                            If objGlobalSettings.intOpenOutputFolder <> 0 Then
                                'Open Pdf folder after conversion is completed
                                Dim srtFolderPath As String = ""
                                srtFolderPath = fncGetFolderPath(retPDFCreated)

                                If My.Computer.FileSystem.DirectoryExists(srtFolderPath) Then
                                    On Error Resume Next
                                    Process.Start(srtFolderPath)
                                    Err.Clear()
                                End If
                            End If

                            'Open Pdf file after conversion is completed
                            If objGlobalSettings.intOpenOutputFile <> 0 Then
                                Dim strOutputPDFFilePath As String = ""
                                strOutputPDFFilePath = retPDFCreated
                                If My.Computer.FileSystem.FileExists(strOutputPDFFilePath) Then
                                    On Error Resume Next
                                    Process.Start(strOutputPDFFilePath)
                                    Err.Clear()
                                End If
                            End If


                        End If

                    End If

                Else

                    If blnLocalForward = True Then

                        ' Nothing is sent unless at least one PDF was collected, even when
                        ' sub-folder attachment files were.
                        If strPdfsToForward <> "" Then

                            If strPdfsToForward = "" Then
                                strPdfsToForward = strAttachmentFilesToForward
                            Else
                                ' Attachment files gathered in sub-folder mode follow the PDFs
                                ' after a newline, so both kinds go into one new mail.
                                strPdfsToForward = strPdfsToForward & vbNewLine & strAttachmentFilesToForward
                            End If

                            strXMLIndexContent = strPdfsToForward

                            strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

                            My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)
                            Dim strComm As String = "ATTACH_FILES_TO_NEW_MAIL" & "|" & strXMLIndexFile & "|"
                            subSendMessage(strComm)
                        End If
                    Else

                        ' This branch is append mode without merge. It embeds every converted file
                        ' into the existing PDF, and runs only when something was queued.
                        If blnAppendToExistingPDF Then
                            If strConvertDoc2Merge <> "" Then

                                ' The suffix added when the path was read is removed. For example,
                                ' "Report.pdf.PASSWORD" becomes "Report.pdf".
                                strOutputFile = Replace(strOutputFile, ".pdf.PASSWORD", ".pdf")
                                strOutputFile = Replace(strOutputFile, ".pdf.tmp.PASSWORD", ".pdf.tmp")


                                ' Will use the strOutputFile as temp file
                                'Then will embed strFileAttachments to strOutputFile
                                'After completed embed, will replace the strOutputFile content to strConvertedDocPassword

                                Dim strRTFImageFiles() As String

                                ' When intAppendPDFOption is set, the existing PDF is copied to a
                                ' non-overwriting name and the copy is appended to instead,
                                ' leaving the original untouched.
                                If objGlobalSettings.intAppendPDFOption <> 0 Then
                                    Dim strOutputFileP As String = ""
                                    strOutputFileP = GetFileNamePathWithoutOverwriting(strOutputFile)
                                    If My.Computer.FileSystem.FileExists(strOutputFile) Then
                                        SafeFileCopy(strOutputFile, strOutputFileP)
                                        If My.Computer.FileSystem.FileExists(strOutputFileP) Then
                                            strOutputFile = strOutputFileP
                                        End If
                                    End If
                                End If


                                ' True tells the footer step the file is being appended to.
                                AddPageNumberAndFooterCaption(strOutputFile, True, strErrMsg)

                                'Start join the attachments to one PDF file (strOutputFile)

                                strRTFImageFiles = Split(strConvertDoc2Merge, vbNewLine)

                                ' The returned path replaces strOutputFile, and the password step
                                ' runs only if that file exists.
                                strOutputFile = EmbedAttachmentToExistingPdfFile(strOutputFile, strRTFImageFiles, strRTFPdf2Merge, 1, "", "", False)
                                If My.Computer.FileSystem.FileExists(strOutputFile) Then
                                    strConvertedDocPassword = ProcessPasswordAction(strOutputFile, False, strErrMsg)
                                End If
                                On Error Resume Next
                                ' strAttachmentList holds only the last item's folder. Earlier
                                ' items' folders are not deleted here.
                                If My.Computer.FileSystem.DirectoryExists(strAttachmentList) Then
                                    My.Computer.FileSystem.DeleteDirectory(strAttachmentList, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
                                End If


                                ' The converted files embedded into the existing PDF are deleted
                                ' one by one. A failed delete is skipped.
                                If strRTFImageFiles.Count > 0 Then
                                    For Each temp As String In strRTFImageFiles
                                        If My.Computer.FileSystem.FileExists(temp) Then
                                            On Error Resume Next
                                            My.Computer.FileSystem.DeleteFile(temp)
                                            Err.Clear()
                                        End If

                                    Next
                                End If

                                Err.Clear()
                            End If

                        Else

                            ' Without append, no file is opened. Only the folder of the last
                            ' converted document is opened, when that setting is on.
                            If objGlobalSettings.intOpenOutputFolder <> 0 Then
                                'Open Pdf folder after conversion is completed
                                Dim srtFolderPath As String = ""

                                srtFolderPath = fncGetFolderPath(strConvertedDocPassword)
                                If My.Computer.FileSystem.DirectoryExists(srtFolderPath) Then
                                    Process.Start(srtFolderPath)
                                End If
                            End If
                        End If

                    End If

                End If

            End If

        End If

        'Set xmlDocument handle to nothing
        objXmlDoc = Nothing
        ' Both the document and the node list are released before the job file is deleted.
        colNodes = Nothing

        On Error Resume Next
        ' The job file is deleted after completion. A failure to delete is ignored. After a
        ' cancel the progress window deletes it, with the files it lists, once this ends.
        If Not e.Cancel Then My.Computer.FileSystem.DeleteFile(strXMLPath)
        Err.Clear()

        Exit Sub


L1:     'Error handling routine

        ' Reports the error number, description and Erl with this method's name, then ends the
        ' method. The job file and temp folders are left in place on this path.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ProcessMultipleConversionToPdfsXml")


    End Sub

End Module
