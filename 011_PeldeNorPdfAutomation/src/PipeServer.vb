''' <summary>
''' Listens on the named pipe for the messages of the PDF tools (mInterProcess.subSendMessage) and
''' shows each one in a balloon of the tray icon. UPDATE_SETTINGS, sent when the settings are saved,
''' restarts a running automation on the new folders.
''' </summary>
Public Class PipeServer
    Public Shared pipeName As String
    Public Shared owner As frmSilentClient

    ''' <summary>
    ''' Listens on its own thread while the owner window lives.
    ''' </summary>
    Public Shared Sub createPipeServer()
        Do Until owner.IsDisposed
            Try
                Using objPipe As New NamedPipeServerStream(pipeName, PipeDirection.In)
                    objPipe.WaitForConnection()
                    Using objReader As New StreamReader(objPipe)
                        Dim strMessage As String = objReader.ReadToEnd()
                        If Not owner.IsDisposed Then owner.Invoke(Sub() ShowMessage(strMessage))
                    End Using
                End Using
            Catch ex As IOException
                ' The pipe is taken or the sender went away: listen again a moment later.
                Threading.Thread.Sleep(1000)
            End Try
        Loop
    End Sub

    Private Shared Sub ShowMessage(ByVal strMessage As String)
        If strMessage = "UPDATE_SETTINGS" Then
            If IsAutomationRunning() Then subMain()
        ElseIf strMessage <> "" Then
            owner.ShowMessage(strMessage)
        End If
    End Sub
End Class
