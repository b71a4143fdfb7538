''' <summary>
''' The add-in's hidden window: it holds the file dialogs of the add-in and receives the messages
''' of the email process (mInterProcess.subSendMessage, one text per connection) on the pipe
''' PIPE_NAME, which it handles on Outlook's thread.
''' </summary>
Public Class frmPopupMessage

    Public Sub New()
        InitializeComponent()
        ' The window is never shown; its handle lets the listener pass each message on.
        CreateHandle()
        Dim objListener As New Threading.Thread(AddressOf ListenForMessages) With {.IsBackground = True}
        objListener.Start()
    End Sub

    ''' <summary>
    ''' The next instance of the pipe is made as soon as a sender connects, before its message is
    ''' read, so a sender that comes meanwhile waits for it instead of being lost.
    ''' </summary>
    Private Sub ListenForMessages()
        Dim objNext As NamedPipeServerStream = Nothing
        Do
            Try
                Using objPipe As NamedPipeServerStream = If(objNext, New NamedPipeServerStream(PIPE_NAME, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances))
                    objNext = Nothing
                    objPipe.WaitForConnection()
                    objNext = New NamedPipeServerStream(PIPE_NAME, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances)
                    Using objReader As New StreamReader(objPipe)
                        BeginInvoke(New Action(Of String)(AddressOf ProcessMessage), objReader.ReadToEnd())
                    End Using
                End Using
            Catch ex As IOException
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' DOC_GENERATED|format|file| and PDF_GENERATED|file| tell what was saved. The ATTACH_ messages
    ''' name an index file of "|"-joined fields: to forward, the PDF, its attachment PDFs (one a line)
    ''' and maybe the subject, EntryID and StoreID of the mail; for a new mail, files one a line; for
    ''' the original mail, its files (one a line, encoded as command parameters), EntryID, StoreID,
    ''' and the flag that the files are removed once attached in the fifth field. UPDATE_SETTINGS
    ''' follows saved settings. Any other text is shown to the user.
    ''' </summary>
    Private Sub ProcessMessage(ByVal strMessage As String)
10:     On Error GoTo L0
20:     Dim arrParams() As String = Split(strMessage, "|")
30:     Select Case arrParams(0)
            Case "DOC_GENERATED"
40:             If objGlobalSettings.HidePopupMessage = 0 Then PopupMessage("The " & arrParams(1) & " document was saved:" & vbNewLine & arrParams(2))
            Case "PDF_GENERATED"
50:             If objGlobalSettings.HidePopupMessage = 0 Then PopupMessage("The PDF was saved:" & vbNewLine & arrParams(1))
            Case "ATTACH_PDFS_TO_FORWARD_MAIL"
60:             Dim arrIndex() As String = Split(ReadIndexFile(arrParams(1)) & "|||", "|")
70:             NewMailWithFiles(arrIndex(0) & vbNewLine & arrIndex(1), IIf(arrIndex(2) <> "", "FW: " & arrIndex(2), GetFileNameWithoutExtension(arrIndex(0))))
            Case "ATTACH_FILES_TO_NEW_MAIL"
80:             NewMailWithFiles(ReadIndexFile(arrParams(1)), "")
            Case "ATTACH_FILES_TO_ORIGINAL_MAIL"
90:             AttachFilesToOriginalMail(Split(ReadIndexFile(arrParams(1)) & "|||||", "|"))
            Case "UPDATE_SETTINGS"
100:            objGlobalSettings.ReadSettings()
110:            DEOAddinModule.CurrentInstance.UpdateWatermarkComboBox()
120:            RefreshMonitorMailFolders()
            Case Else
130:            If strMessage <> "" Then PopupMessage(strMessage)
        End Select
140:    Exit Sub
L0:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPopupMessage.ProcessMessage")
    End Sub

    ''' <summary>
    ''' The text of an index file of the process, which is removed once read.
    ''' </summary>
    Private Function ReadIndexFile(ByVal strIndexFile As String) As String
        ReadIndexFile = File.ReadAllText(strIndexFile)
        SafeFileDelete(strIndexFile)
    End Function

    ''' <summary>
    ''' A new mail with the existing files of strFiles (one a line) attached, shown to the user.
    ''' </summary>
    Private Sub NewMailWithFiles(ByVal strFiles As String, ByVal strSubject As String)
        Dim ouiMail As Object = oua.CreateItem(olMailItem)
        For Each strFile As String In Split(Replace(strFiles, vbCr, ""), vbLf)
            If strFile <> "" AndAlso File.Exists(strFile) Then ouiMail.Attachments.Add(strFile)
        Next
        ouiMail.Subject = strSubject
        ouiMail.Display()
    End Sub

    Private Sub AttachFilesToOriginalMail(ByVal arrIndex() As String)
        Dim ouiItem As Object = ounCurrNameSpace.GetItemFromID(arrIndex(1), arrIndex(2))
        Dim lstFiles As New List(Of String)
        For Each strFile As String In Split(Replace(DecodeFriendlyCommandParameter(arrIndex(0)), vbCr, ""), vbLf)
            If strFile <> "" AndAlso File.Exists(strFile) Then
                ouiItem.Attachments.Add(strFile, 1, , CONST_STICKY_PDF_DISPLAY_NAME & fncGetFileName(strFile))
                lstFiles.Add(strFile)
            End If
        Next
        ouiItem.Save()
        If fNZ(arrIndex(4), VariantType.Integer) <> 0 Then lstFiles.ForEach(Sub(strFile) SafeFileDelete(strFile))
    End Sub
End Class
