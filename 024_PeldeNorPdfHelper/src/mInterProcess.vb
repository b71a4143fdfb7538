''' <summary>
''' Messages from a tool to the running program of the product, which listens on the named pipe
''' PIPE_NAME of mGlobal.
''' </summary>
Public Module mInterProcess

    ''' <summary>
    ''' Sends strMessage as one UTF-8 text. Without a listener the message is dropped.
    ''' </summary>
    Public Sub subSendMessage(ByVal strMessage As String)
        Try
            Using objPipe As New NamedPipeClientStream(".", PIPE_NAME, PipeDirection.Out)
                objPipe.Connect(2000)
                Using objWriter As New StreamWriter(objPipe)
                    objWriter.Write(strMessage)
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is TimeoutException Or TypeOf ex Is IOException
        End Try
    End Sub

    ''' <summary>
    ''' True while the PDF automation program runs. Under Mono every program's process bears mono's
    ''' name, so there the command line tells.
    ''' </summary>
    Public Function IsPdfAutomationProcessRunning() As Boolean
        If Process.GetProcessesByName("PeldeNor.PdfAutomation").Length > 0 Then Return True
        Return Process.GetProcesses().Any(Function(p) ReadCommandLine(p.Id).Contains("PeldeNor.PdfAutomation.exe"))
    End Function

    ''' <summary>
    ''' The command line of a process where the system lists it (/proc), else "".
    ''' </summary>
    Private Function ReadCommandLine(ByVal intProcessId As Integer) As String
        Try
            Return File.ReadAllText("/proc/" & intProcessId & "/cmdline")
        Catch ex As Exception When TypeOf ex Is IOException Or TypeOf ex Is UnauthorizedAccessException
            Return ""
        End Try
    End Function
End Module
