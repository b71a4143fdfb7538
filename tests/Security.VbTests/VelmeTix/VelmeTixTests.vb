Namespace VelmeTix
    ''' <summary>
    ''' VelmeTix.exe run from an install folder of its own: version.txt, bin/app.ini (U1/P1 encrypted as
    ''' the code decrypts them), bin/MoSignature.exe, against stubs/servers/update.py serving version 2.
    ''' </summary>
    Public Class VelmeTixTests
        Private Shared ReadOnly Files As String() = {"VelmeTix.exe", "VelmeTix.exe.config", "DotNetZip.dll", "System.Resources.Extensions.dll",
            "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}

        Private Shared Function NewInstall(localVersion As String, port As Integer, withProgram As Boolean) As String
            Dim folder = TestEnv.NewTempDir()
            For Each name In Files
                IO.File.Copy(IO.Path.Combine(TestEnv.Bin, name), IO.Path.Combine(folder, name))
            Next
            IO.Directory.CreateDirectory(IO.Path.Combine(folder, "bin"))
            If withProgram Then IO.File.Copy(IO.Path.Combine(TestEnv.Bin, "MoSignature.exe"), IO.Path.Combine(folder, "bin", "MoSignature.exe"))
            IO.File.WriteAllText(IO.Path.Combine(folder, "version.txt"), localVersion)
            IO.File.WriteAllText(IO.Path.Combine(folder, "bin", "notes.txt"), "old")
            IO.File.WriteAllText(IO.Path.Combine(folder, "bin", "app.ini"), "[update]" & vbLf & "updateURL=http://127.0.0.1:" & port & vbLf &
                "U1=" & Encrypt("updater") & vbLf & "P1=" & Encrypt("s3cret") & vbLf & "[protocol]" & vbLf & "appName=MoSignature.exe" & vbLf)
            Return folder
        End Function

        Private Shared Function Encrypt(value As String) As String
            Dim key = CType(GetType(Global.VelmeTix.Loading2).GetField("_bytes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Byte())
            Dim plain = Text.Encoding.ASCII.GetBytes(value)
            Return Convert.ToBase64String(New System.Security.Cryptography.DESCryptoServiceProvider().CreateEncryptor(key, key).TransformFinalBlock(plain, 0, plain.Length))
        End Function

        ''' <summary>
        ''' Installs localVersion, serves version 2 with an update zip holding bin/notes.txt "new", runs the updater
        ''' and checks that it started the program; returns the install folder.
        ''' </summary>
        Private Shared Function UpdateFrom(localVersion As String) As String
            Dim port = FreePort()
            Dim install = NewInstall(localVersion, port, True)
            Dim zipPath = IO.Path.Combine(TestEnv.NewTempDir(), "update.zip")
            Using zip As New Ionic.Zip.ZipFile()
                zip.AddEntry("bin/notes.txt", "new")
                zip.Save(zipPath)
            End Using
            RunUpdater(install, port, zipPath)
            Return install
        End Function

        ''' <summary>
        ''' Runs the updater of install against update.py on port, serving version 2 with zipPath, and checks
        ''' that it started the program.
        ''' </summary>
        Private Shared Sub RunUpdater(install As String, port As Integer, zipPath As String)
            Using server = TestEnv.StartServer("update.py", $"--port {port} --version 2 --zip {zipPath} --user updater --password s3cret", port)
                Try
                    Assert.Contains("MoSignature.exe started from " & install, TestEnv.Run(IO.Path.Combine(install, "VelmeTix.exe"), "", workDir:=install).Item2)
                Finally
                    server.Kill()
                    server.WaitForExit()
                End Try
            End Using
        End Sub

        <Fact>
        Public Sub OlderVersionIsUpdatedThenTheProgramStarts()
            Dim install = UpdateFrom("1")
            Assert.Equal("new", IO.File.ReadAllText(IO.Path.Combine(install, "bin", "notes.txt")))
            Assert.Equal("2", IO.File.ReadAllText(IO.Path.Combine(install, "version.txt")))
            Assert.False(IO.File.Exists(IO.Path.Combine(install, "update.zip")))
        End Sub

        <Fact>
        Public Sub SameVersionStartsTheProgramWithoutDownloading()
            Dim install = UpdateFrom("2")
            Assert.Equal("old", IO.File.ReadAllText(IO.Path.Combine(install, "bin", "notes.txt")))
            Assert.False(IO.File.Exists(IO.Path.Combine(install, "listUpdate.cfg")))
        End Sub

        <Fact>
        Public Sub FailedDownloadKeepsTheOldVersionToUpdateAgain()
            Dim port = FreePort()
            Dim install = NewInstall("1", port, True)
            ' The update list names update.zip, which the server fails to send.
            RunUpdater(install, port, IO.Path.Combine(TestEnv.NewTempDir(), "update.zip"))
            Assert.Equal("1", IO.File.ReadAllText(IO.Path.Combine(install, "version.txt")))
        End Sub

        <Fact>
        Public Sub UpdateUrlWithoutSchemeIsNotAskedOverPlainHttp()
            Dim port = FreePort()
            Dim install = NewInstall("1", port, True)
            Dim ini = IO.Path.Combine(install, "bin", "app.ini")
            IO.File.WriteAllText(ini, IO.File.ReadAllText(ini).Replace("http://", ""))
            RunUpdater(install, port, IO.Path.Combine(TestEnv.NewTempDir(), "update.zip"))
            Assert.False(IO.File.Exists(IO.Path.Combine(install, "listUpdate.cfg")))
        End Sub

        <Fact>
        Public Sub ServerDownWithoutTheProgramSaysItCannotBeDownloaded()
            Dim install = NewInstall("1", FreePort(), False)
            Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(install, "VelmeTix.exe") & """") With {
                .UseShellExecute = False, .RedirectStandardError = True, .StandardErrorEncoding = Text.Encoding.UTF8, .WorkingDirectory = install}
            psi.EnvironmentVariables("LANG") = "C.UTF-8"
            Using updater = Process.Start(psi)
                ' The message box waits for a click: its text is read from the error output, then the updater is ended.
                Dim reading = Task.Run(Function()
                                           Dim line As String
                                           Do
                                               line = updater.StandardError.ReadLine()
                                           Loop Until line Is Nothing OrElse line.StartsWith("Không")
                                           Return line
                                       End Function)
                reading.Wait(60000)
                If Not updater.HasExited Then updater.Kill()
                Assert.Equal("Không thể tải/ thực thi MoSignature.exe", reading.Result)
            End Using
        End Sub
    End Class
End Namespace
