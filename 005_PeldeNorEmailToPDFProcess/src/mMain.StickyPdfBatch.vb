Imports PeldeNor.EmailToPDFHelper.mGlobal
Imports System.Runtime.InteropServices
Imports PeldeNor.EmailToPDFHelper.mErrorHandling
Imports PeldeNor.EmailToPDFHelper.mExcel
Imports PeldeNor.EmailToPDFHelper.mEmails
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports PeldeNor.EmailToPDFHelper.mMsg
Imports PeldeNor.EmailToPDFHelper.mProgressBar
Imports System.IO
Imports PeldeNor.EmailToPDFHelper.mSettings
Imports PeldeNor.EmailToPDFHelper.mPowerPoint
Imports PeldeNor.EmailToPDFHelper.mWordAutomation
Imports PeldeNor.EmailToPDFHelper.mIText
Imports PeldeNor.EmailToPDFHelper.mSelectPDF
Imports PeldeNor.EmailToPDFHelper.mInterProcess
Imports SelectPdf
Imports System.Xml
Imports PeldeNor.EmailToPDFHelper

Partial Module mMain

    'Converts all attachments of selected emails into pdf (STICKY FILE)
    'When converting to sticky, the converted file will embed the attachment (insert the attachment as embedded file(s))
    'Remember to override the attachments after the conversion
    Public Sub ProcessMultipleConversionToPdfEmbedXml(strXMLPath As String, ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker, ByRef e As System.ComponentModel.DoWorkEventArgs)

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim strStickyFile As String = ""

        Dim strExportFile As String = ""
        Dim strRootFolder As String
        Dim strFullFolderRootPath As String
        Dim objXmlDoc As XmlDocument = Nothing
        Dim objNodes As XmlNodeList = Nothing
        Dim NAME_OF_XML_NODE As String = ""
        Dim strEmailPath As String = ""
        Dim strFullPath As String = ""
        Dim strFileNameMapiMail As String = ""
        Dim strBodyPop3Mail As String = ""
        Dim blnHasError As Boolean
        Dim strNewAttachmentPath As String
        Dim strTotalMessage As String
        Dim lngTotalItems As Integer = 0
        Dim strOutput As String = ""

        On Error GoTo EXPORT_ERROR

        objXmlDoc = New XmlDocument()
        objXmlDoc.Load(strXMLPath)
        objNodes = objXmlDoc.GetElementsByTagName("ConvertFile")

        If objNodes Is Nothing = False Then

            i = objNodes.Count
            If objNodes.Count > 0 Then

                lngTotalItems = i

                For j = 0 To i - 1
                    ' Reset per e-mail so values from the previous e-mail never carry over.
                    strEmailSubjectFromAddin = ""
                    strOutput = ""
                    strNewAttachmentPath = ""
                    ' Cancel is checked once per e-mail before it starts, so an e-mail already
                    ' being converted always finishes.
                    If BackgroundWorker1.CancellationPending Then
                        e.Cancel = True
                        Exit For
                    Else
                        ' Perform a time consuming operation and report progress.
                        strTotalMessage = "Emails" & " (" & j + 1 & " of " & lngTotalItems & ")"
                        ' The first argument is the item number, not a percentage.
                        BackgroundWorker1.ReportProgress(j + 1, New mFileHandling.ControlWithText(strTotalMessage, lngTotalItems, False, ""))

                        strExportFile = ""
                        strEmailPath = ""

                        ' The For bound was fixed when the loop started, so reusing i here does
                        ' not change how many nodes are visited; lngTotalItems keeps the real
                        ' total for progress.
                        i = objNodes.Item(j).ChildNodes.Item(0).ChildNodes(0).InnerText
                        ' Failures while reading or converting this item reach EXPORT_ERROR; an
                        ' empty element, such as the folder of a mail without attachments, reads "".
                        On Error GoTo EXPORT_ERROR

                        strEmailPath = objNodes.Item(j).ChildNodes.Item(1).InnerText


                        strRootFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\"

                        'Cut short the path if it is more than 250 chars
                        'the aim is to make a total file path less than 259!
                        strRootFolder = GetTruncatedFullFolderPath(strRootFolder, 0)

                        If My.Computer.FileSystem.DirectoryExists(strRootFolder) = False Then
                            On Error Resume Next
                            My.Computer.FileSystem.CreateDirectory(strRootFolder)
                            If Err.Number <> 0 Then
                                Err.Clear()
                                ' Leaving here skips the job file deletion below, so the job file
                                ' stays on disk.
                                Exit Sub
                            End If
                        End If


                        On Error GoTo EXPORT_ERROR
                        ' Child positions are fixed: 1 RTF message path, 2 MAPI file name, 3 POP3
                        ' body, 4 attachment path, 5 subject.
                        strFullPath = objNodes.Item(j).ChildNodes.Item(4).InnerText
                        strEmailSubjectFromAddin = objNodes.Item(j).ChildNodes.Item(5).InnerText

                        strFileNameMapiMail = objNodes.Item(j).ChildNodes.Item(2).InnerText
                        strBodyPop3Mail = objNodes.Item(j).ChildNodes.Item(3).InnerText

                        'convert RTF to word "AssociatedStickyFile"
                        If intChosenPDFStickyFile = enPDFExportMode.ExportToEmbeddedWord Then
                            strStickyFile = fncClearEndSlash(strRootFolder) & "\" & GetValidNameEmbeddedPDF(enPDFExportMode.ExportToEmbeddedWord, "")
                            strStickyFile = fncConvertRTF2WordDocuments(strEmailPath, strStickyFile, typExportToFile.ConversionToDocX, False, False, 0.0F, 0.0F, False)
                        End If


                        strNewAttachmentPath = ConvertAttachmentsToStickyPDF(strFullPath, strRootFolder, strStickyFile, strFileNameMapiMail, strBodyPop3Mail, BackgroundWorker1, e, j + 1, strOutput)

                        If intChosenPDFStickyFile = enPDFExportMode.SaveAsSingleFile Then

                            ' Pipe-delimited record; the file lists are encoded as command
                            ' parameters, so a "|" in a file name does not shift the later fields.
                            strXMLIndexContent = EncodeFriendlyCommandParameter(strNewAttachmentPath) & "|" & strFileNameMapiMail & "|" & strBodyPop3Mail & "|" & EncodeFriendlyCommandParameter(strOutput) & "|1|"

                            ' Each e-mail gets its own randomly named index file, so several
                            ' records never share one file.
                            strXMLIndexFile = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"

                            My.Computer.FileSystem.WriteAllText(strXMLIndexFile, strXMLIndexContent, False)
                            'done through the same way when attachment have been converted
                            Dim strMessage As String
                            ' The add-in receives only the index file path; the record itself is
                            ' read from that file.
                            strMessage = "ATTACH_FILES_TO_ORIGINAL_MAIL" & "|" & strXMLIndexFile & "|"
                            subSendMessage(strMessage)
                        End If
                    End If
                Next j


            End If


        End If

        objXmlDoc = Nothing
        objNodes = Nothing
        On Error Resume Next
        ' The job file is deleted after the loop ends normally, so the same job is not processed
        ' twice. After a cancel the progress window deletes it, with the files it lists.
        If Not e.Cancel Then My.Computer.FileSystem.DeleteFile(strXMLPath)
        Err.Clear()


Exit Sub

EXPORT_ERROR:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ProcessMultipleConversionToPdfEmbedXml")
        End Sub


    Private Sub WriteLogs(strLogs As String)

        On Error GoTo ERROR_LABEL

        Dim strFileName As String = ""

        strFileName = FormatDateTime(Now, DateFormat.ShortDate) & "_" & FormatDateTime(Now, DateFormat.LongTime) & _
                            "_" & ".txt"
        ' Date and time separators such as "/" and ":" are not allowed in file names; the name has
        ' no folder, so it lands in the current directory.
        strFileName = Replace(Replace(strFileName, "/", "-"), ":", "-")
        My.Computer.FileSystem.WriteAllText(strFileName, strLogs, False)

        Exit Sub
ERROR_LABEL:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.WriteLogs")
    End Sub

    Public Enum ePdfMode
        eSave
        eForward
        eAppend
        eConverted
        eEmbed
    End Enum

    Public Enum eBatchMode
        ''' <summary>
        ''' Later members follow on from 1, so eSinglePDFEmbed is 5.
        ''' </summary>
        eBatchPDF = 1
        eSinglePDF
        eConvertAttachmentToPdf
        eBatchPDFEmbed
        eSinglePDFEmbed
    End Enum

End Module
