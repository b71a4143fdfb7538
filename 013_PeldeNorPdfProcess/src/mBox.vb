''' <summary>
''' Converts e-mail files to PDF: a mail (.msg or .eml) is saved as an HTML page with its headers
''' through Redemption, and Word converts the page. An mbox file holds many mails, one after another,
''' each starting with a "From " line.
''' </summary>
Public Module mBox

    Public Function ConvertEmlFileToPdf(strEmlFile As String, strPdfFile As String) As String
        Return ConvertMsgFileToPdf(strEmlFile, strPdfFile)
    End Function

    ''' <summary>
    ''' Returns the PDF written, "" when the mail couldn't be read.
    ''' </summary>
    Public Function ConvertMsgFileToPdf(strMsgFile As String, strPdfFile As String) As String
10:     On Error GoTo ErrorHandler
        Const olHTML As Integer = 5
20:     Dim strHtmlFile As String = fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\" & GetFileNameWithoutExtension(strMsgFile) & ".htm"
30:     CreateObject("Redemption.RDOSession").GetMessageFromMsgFile(strMsgFile).SaveAs(strHtmlFile, olHTML)
40:     Return WordAppToPdf(strHtmlFile, strPdfFile, False, 0, 0)
ErrorHandler:
50:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mBox.ConvertMsgFileToPdf")
        Return ""
    End Function

    ''' <summary>
    ''' Converts each mail of the mbox file to a PDF named after strPdfFile with its number, and
    ''' returns their paths, one a line. The mails that couldn't be converted are added to
    ''' strNotSupportedFiles.
    ''' </summary>
    Public Function ConvertMboxToPdf(strMboxFile As String, strPdfFile As String, blnMergeWithMultipleFiles As Boolean, Optional ByRef strNotSupportedFiles As String = "") As String
10:     On Error GoTo ErrorHandler
20:     Dim strFolder As String = fncClearEndSlash(GetWindowsTempEpoSubFolder())
30:     Dim strMails() As String = Split(vbLf & File.ReadAllText(strMboxFile), vbLf & "From ")
40:     Dim strEmlFile As String
50:     Dim strMailPdf As String
60:     Dim strResult As String = ""

70:     For intMail As Integer = 1 To strMails.Length - 1
80:         strEmlFile = strFolder & "\" & GetFileNameWithoutExtension(strMboxFile) & " (" & intMail & ").eml"
90:         File.WriteAllText(strEmlFile, Mid(strMails(intMail), InStr(strMails(intMail), vbLf) + 1))
100:        strMailPdf = ConvertEmlFileToPdf(strEmlFile, Replace(strPdfFile, ".pdf", " (" & intMail & ").pdf", , , CompareMethod.Text))
110:        If strMailPdf <> "" Then
120:            strResult &= IIf(strResult = "", "", vbNewLine) & strMailPdf
130:        Else
140:            strNotSupportedFiles &= IIf(strNotSupportedFiles = "", "", vbNewLine) & strEmlFile
150:        End If
160:    Next
170:    Return strResult
ErrorHandler:
180:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mBox.ConvertMboxToPdf")
        Return ""
    End Function
End Module
