' Collects the files and folders named in a CrLf-separated list into one new Outlook mail item
' obtained through subGetOutlook and oua, then removes the sources that were attached. Each entry
' is normalized first, and for password-marked files GetFileNameWithoutRandomNumberSuffix supplies
' the attachment's display name. Attachment calls run under On Error Resume Next so that one
' failing file does not stop the rest; only errors outside those regions reach
' subGlobalErrorHandler.
Imports System.IO

Public Module mAttachFilesToEmail
    ''' <summary>
    ''' strFiles holds one path per line, separated by CrLf. A ".pdf.tmp" entry is looked up as
    ''' ".pdf", and ".PASSWORD" is stripped from the path before lookup. A file or folder is deleted
    ''' only once all of it was attached. The mail is shown only if at least one attachment was
    ''' added, otherwise it is deleted.
    ''' </summary>
    Public Sub AttachPDFsToMail(strFiles As String)
10:     On Error GoTo L0

        '• Objects
20:     Dim arrFiles 'Variant
30:     Dim strFile As String
40:     Dim lngCtr As Long
50:     Dim oDir As DirectoryInfo
60:     Dim oFile As FileInfo '+2.1.3
70:     Dim strTempAttachmentName As String = ""
        ' Decides whether a folder is deleted recursively after its files were attached; the
        ' single-file branch does not use it.
        Dim blnAllAttached As Boolean
        ' Holds the late-bound mail item from oua.CreateItem, so Attachments, Display and Delete
        ' are resolved at run time.
        Dim varCurAcc 'variant

80:     varCurAcc = Nothing

90:     Call subGetOutlook(6)
100:    If Not oua Is Nothing Then
110:        varCurAcc = oua.CreateItem(olMailItem)

120:        arrFiles = Split(strFiles, vbCrLf)

130:        For lngCtr = 0 To UBound(arrFiles)
140:            Call System.Windows.Forms.Application.DoEvents()

150:            strFile = arrFiles(lngCtr)

160:            strFile = Replace(strFile, ".pdf.tmp", ".pdf")

170:            strTempAttachmentName = ""
180:            If InStr(strFile, ".PASSWORD") > 0 Then
190:                strFile = Replace(strFile, ".PASSWORD", "")
200:                strTempAttachmentName = GetFileNameWithoutRandomNumberSuffix(fncGetFileName(strFile))
210:            End If

220:            If My.Computer.FileSystem.FileExists(strFile) Then
230:                On Error Resume Next

240:                If strTempAttachmentName = "" Then
250:                    varCurAcc.Attachments.Add(strFile)
260:                Else
270:                    varCurAcc.Attachments.Add(strFile, , , strTempAttachmentName)
280:                End If
290:                If Err.Number = 0 Then Call DeleteFileIOWithoutConfirmation(strFile)
300:                Call Err.Clear()
310:            ElseIf My.Computer.FileSystem.DirectoryExists(strFile) Then
320:                oDir = My.Computer.FileSystem.GetDirectoryInfo(strFile)
330:                If Not oDir Is Nothing Then
                    ' Reset for each folder so that a failed file in an earlier folder does not
                    ' keep this one; an empty folder stays True and is therefore deleted.
                    blnAllAttached = True
340:                    If oDir.GetFiles.Length > 0 Then
350:                        For Each oFile In oDir.GetFiles
360:                            On Error Resume Next
370:                            varCurAcc.Attachments.Add(oFile.FullName)
                            ' Checked right after Add because Resume Next continues past the
                            ' failure; the following Err.Clear keeps the next file's check from
                            ' seeing this error.
                            If Err.Number <> 0 Then blnAllAttached = False
                            Call Err.Clear()
380:                        Next
390:                    End If
400:                    On Error Resume Next
410:                    If blnAllAttached Then oDir.Delete(True)
420:                    Call Err.Clear()
430:                End If
440:                oDir = Nothing
450:            End If

460:        Next

470:        On Error GoTo L0

480:        If varCurAcc.Attachments.Count > 0 Then
490:            varCurAcc.Display()
500:        Else
510:            On Error Resume Next
520:            varCurAcc.Delete()
530:            Call Err.Clear()
540:        End If
550:        varCurAcc = Nothing
        Else
            'do nothing
560:    End If

570:    Exit Sub
' Reached only while On Error GoTo L0 is active, which is restored after the loop; it passes the
' Erl label of the failing statement to the global handler.
L0:
580:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPipes.AttachPDFsToMail")
    End Sub

    ''' <summary>
    ''' Example: "Report_123.pdf" gives "123" after the last underscore, which is numeric and three
    ''' characters long, so "_123" is removed and "Report.pdf" is returned; any other ending returns
    ''' the name unchanged. Replace removes every "_123" in the name, not only the last.
    ''' </summary>
    Private Function GetFileNameWithoutRandomNumberSuffix(ByVal strRawName As String) As String
10:     On Error GoTo L0

        'check if filename is _999.xxx then remove the _999 from the name

20:     Dim strName As String = strRawName
30:     Dim strNameWithoutExtension As String = ""
40:     Dim intPos As Integer
50:     Dim strEnding As String
70:     Dim strExtension As String = GetExtensionNameWithoutDotFromFileName(strRawName)

80:     strNameWithoutExtension = GetFileNameWithoutExtension(strRawName)

90:     intPos = InStrRev(strNameWithoutExtension, "_")
100:    strEnding = Right(strNameWithoutExtension, Len(strNameWithoutExtension) - intPos)

110:    If IsNumeric(strEnding) And Len(strEnding) = 3 Then
120:        strName = Replace(strNameWithoutExtension, "_" & strEnding, "")
130:        strName = strName & "." & strExtension
140:    End If

150:    GetFileNameWithoutRandomNumberSuffix = strName
160:    Exit Function
' After an error the result stays Nothing, which equals "" in the caller's comparison, so the file
' is attached under its own name.
L0:
170:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPipes.GetFileNameWithoutRandonNumberSuffix")

    End Function
End Module
