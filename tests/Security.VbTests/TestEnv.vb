''' <summary>Where the checkout, the shared output folder and a fresh scratch folder lie, and how a built program is run.</summary>
Public Module TestEnv
    Public ReadOnly Root As String = FindRoot()

    Public ReadOnly Property Bin As String
        Get
            Return IO.Path.Combine(Root, "bin")
        End Get
    End Property

    Private Function FindRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do While dir IsNot Nothing AndAlso Not IO.File.Exists(IO.Path.Combine(dir, "Security.sln"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        If dir Is Nothing Then Throw New InvalidOperationException("Security.sln not found above the test assembly")
        Return dir
    End Function

    Public Function NewTempDir() As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "security-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private ReadOnly objPorts As New Random()

    ''' <summary>
    ''' A free port below the system's ephemeral range (32768 and up), which the system hands to
    ''' outgoing connections and to other programs' port-0 listeners, so none of them takes the port
    ''' before the stand-in server binds it.
    ''' </summary>
    Public Function FreePort() As Integer
        Do
            Dim intPort As Integer
            SyncLock objPorts
                intPort = objPorts.Next(20000, 32768)
            End SyncLock
            Try
                Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, intPort)
                listener.Start()
                listener.Stop()
                Return intPort
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
    End Function

    ''' <summary>Starts a stand-in server of stubs/servers and returns it once it listens on the port.</summary>
    Public Function StartServer(script As String, arguments As String, port As Integer) As Process
        Dim server = Process.Start(New ProcessStartInfo("python3", """" & IO.Path.Combine(Root, "stubs", "servers", script) & """ " & arguments) With {.UseShellExecute = False})
        For i = 1 To 100
            Try
                Using New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return server
    End Function

    ''' <summary>
    ''' Puts an xdg-open first on the PATH of this process and of the programs it starts from now on:
    ''' it opens nothing, but writes each path it is given into the file returned.
    ''' </summary>
    Public Function RecordOpened() As String
        Dim dir = NewTempDir()
        IO.File.WriteAllText(IO.Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & IO.Path.Combine(dir, "opened.txt") & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(dir, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return IO.Path.Combine(dir, "opened.txt")
    End Function

    ''' <summary>Saves a value under HKEY_CURRENT_USER from a Mono process of its own, as another program does.</summary>
    Public Sub SaveFromAnotherProcess(key As String, name As String, value As String)
        Dim script = IO.Path.Combine(NewTempDir(), "save.cs")
        IO.File.WriteAllText(script, "Microsoft.Win32.Registry.SetValue(@""HKEY_CURRENT_USER\" & key & """, """ & name & """, """ & value & """);")
        Using p = Process.Start(New ProcessStartInfo("csharp", """" & script & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>Runs a program of bin/ under Mono and returns its exit code and output.</summary>
    Public Function Run(program As String, arguments As String, Optional timeoutMs As Integer = 120000, Optional workDir As String = Nothing) As Tuple(Of Integer, String)
        Dim exe = IO.Path.Combine(Bin, program)
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True,
            .WorkingDirectory = If(workDir, Bin)}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim result As Tuple(Of Integer, String)
        Dim attempt As Integer = 0
        ' On a busy machine Mono's WinForms now and then can't open the X display, and the program (or
        ' one it started) ends at once; it is then run again.
        Do
            attempt += 1
            Using p = Process.Start(psi)
                Dim err = p.StandardError.ReadToEndAsync()
                Dim output = p.StandardOutput.ReadToEndAsync()
                If Not p.WaitForExit(timeoutMs) Then p.Kill() : Throw New TimeoutException(program & " " & arguments)
                If Not Threading.Tasks.Task.WaitAll({output, err}, timeoutMs) Then Throw New TimeoutException(program & " " & arguments & ": a program it started still holds its output open")
                result = Tuple.Create(p.ExitCode, output.Result & err.Result)
            End Using
        Loop While attempt < 3 AndAlso result.Item1 <> 0 AndAlso result.Item2.Contains("Could not open display")
        Return result
    End Function
End Module
