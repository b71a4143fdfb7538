Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports System.ComponentModel
Imports MyINI
Imports System.Collections.Specialized

Public Class Loading2

    Private _iSetup As String
    Private _versionFile As String = "version.txt"
    ''' <summary>
    ''' Holds the server address read from app.ini. CallWebAction adds a scheme to it in place, so
    ''' its value changes after the first server call.
    ''' </summary>
    Dim _baseURL As String = ""
    Dim _updatePort As String = ""
    ''' <summary>
    ''' These placeholder values are replaced in GetAppInfo by the decrypted U1 and P1 entries. They
    ''' then serve as the credentials for both file downloads and the version request.
    ''' </summary>
    Dim _username As String = "username"
    Dim _password As String = "password"
    Private _baseLocalPath As String
    ''' <summary>
    ''' Holds the executable started after the update. The protocol/appName entry in app.ini
    ''' overrides it.
    ''' </summary>
    Private _defaultAppMain As String = "MoSignature.exe"
    ''' <summary>
    ''' Eight ASCII bytes, shared by every instance, that Decrypt uses as both the DES key and the
    ''' IV.
    ''' </summary>
    Private Shared _bytes As Byte() = Encoding.ASCII.GetBytes("Nghe!Con")
    Private _startPath As String = Application.StartupPath
    Private _filename As String = ""

    ''' <summary>
    ''' If GetAppInfo fails, the method returns before the worker starts. In that case GetAppInfo
    ''' has already called Application.Exit.
    ''' </summary>
    Private Sub AutoUpdate_Load(sender As Object, e As EventArgs) Handles Me.Load
        Logging.WriteLogs(True, "UpdateApp/Load", "_startPath: " & _startPath, Logging.CreateLogFile(Logging.LogType.INFO), False)

        Me.Hide()
        Me.Show()
        Try
            lblVersion.Text = "SignApp auto update, ver: " & Application.ProductVersion.Trim
        Catch : End Try
        If (Not Me.GetAppInfo()) Then
            Exit Sub
        End If

        bwUpdater.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Reverses the stored credential encoding: Base64 text is decoded, DES-decrypted with _bytes
    ''' as key and IV, and read back as a string. Null or empty input throws instead of returning an
    ''' empty value.
    ''' </summary>
    Public Function Decrypt(encryptedString As String) As String
        If String.IsNullOrEmpty(encryptedString) Then
            Throw New ArgumentNullException("Null Input String")
        End If

        Dim _decryptedString As String

        Dim _cryptoProvider As New DESCryptoServiceProvider()
        Dim _inputStream As New MemoryStream(Convert.FromBase64String(encryptedString))
        Dim _cryptoStream As New CryptoStream(_inputStream, _cryptoProvider.CreateDecryptor(_bytes, _bytes), CryptoStreamMode.Read)
        Dim _reader As New StreamReader(_cryptoStream)
        _decryptedString = _reader.ReadToEnd()

        Return _decryptedString
    End Function
    Private Sub DownloadFile(serverFilePath As String, saveAs As String, Optional counter As Integer = 0)
        Try
            Dim zipFileName As String
            If saveAs.ToLower.EndsWith(".zip") Then
                zipFileName = saveAs
            End If
            Dim savePath As String = Path.GetDirectoryName(saveAs)
            Directory.CreateDirectory(savePath)
            Dim baseUrl As String = _baseURL
            If _baseURL.EndsWith("index.php") Then
                baseUrl = baseUrl.Replace("index.php", "")
            End If
            baseUrl = baseUrl.TrimEnd("/")
            Dim fileFullPath As String = baseUrl & "/" & serverFilePath.TrimStart("/")

            Using client As WebClient = New WebClient
            client.Credentials = New System.Net.NetworkCredential(_username, _password)

            ' The file is downloaded to a "_temp" copy first, so an existing file at saveAs is
            ' overwritten only after a download finishes.
            Dim saveFileTemp As String = saveAs & "_temp"

            client.DownloadFile(New Uri(fileFullPath), saveFileTemp)

            If IO.File.Exists(saveFileTemp) Then
                IO.File.Copy(saveFileTemp, saveAs, True)
                IO.File.Delete(saveFileTemp)
            End If

            ' A .zip package is unpacked into its own folder and then deleted, so only the
            ' extracted files remain.
            If saveAs.ToLower.EndsWith(".zip") Then
                ExtractZipFile(saveAs)
                Dim fi As New FileInfo(saveAs)
                fi.Delete()
            End If
            End Using

        Catch ex As Exception
            Logging.WriteLogs(False, "UpdateApp/DownloadFile", serverFilePath & "->" & saveAs & ":" & ex.Message, Logging.CreateLogFile(Logging.LogType.ERROR), True)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The output folder is found by removing the file name from the full path. For example,
    ''' "C:\app\bin\pkg.zip" gives "C:\app\bin\". Existing files there are overwritten without
    ''' prompting.
    ''' </summary>
    Public Sub ExtractZipFile(InputFileZipFullName As String, Optional password As String = "")

        Dim FileName As String = Path.GetFileName(InputFileZipFullName)
        Dim OutputDir As String = InputFileZipFullName.Replace(FileName, "")

        Using zip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(InputFileZipFullName)
            zip.ExtractAll(OutputDir, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
        End Using
    End Sub

    ''' <summary>
    ''' Sets the status label from the outcome of an asynchronous download. Success requires that
    ''' the download was not cancelled and produced no error.
    ''' </summary>
    Private Sub OnDownloadComplete(sender As Object, e As AsyncCompletedEventArgs)
        If (Not e.Cancelled AndAlso e.Error Is Nothing) Then
            Me.lblDownloadFileStatus.Text = "Download complete."
        Else
            Me.lblDownloadFileStatus.Text = "Download Fail"
        End If
    End Sub
    Private Sub ShowDownloadProgress(sender As Object, e As DownloadProgressChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Reads bin\app.ini into the connection fields. If the file is missing, it shows an error,
    ''' exits the application and returns False. If updateURL is blank, a fixed fallback address is
    ''' used.
    ''' </summary>
    Public Function GetAppInfo() As Boolean

        _baseLocalPath = System.IO.Path.Combine(_startPath, "bin")
        Dim _iniFilePath As String = System.IO.Path.Combine(_baseLocalPath, "app.ini")

        If Not System.IO.File.Exists(_iniFilePath) Then
            Util.ShowMessage(Util.MessageType.Error, "Không tìm thấy file cài đặt update cho chương trình >>   app.ini", "", Nothing)
            Application.Exit()
            Return False
        End If

        'load ini protocol
        Dim _iniFile As New IniFile
        _iniFile.Load(_iniFilePath)

        Dim _stringEncrypted As String
        Dim _groupApp As String = "update"
        _baseURL = _iniFile.GetKeyValue(_groupApp, "updateURL")
        If (String.IsNullOrWhiteSpace(_baseURL)) Then
            _baseURL = "update_appsign.example"
        End If
        _stringEncrypted = _iniFile.GetKeyValue(_groupApp, "U1")
        _username = Decrypt(_stringEncrypted)
        _stringEncrypted = _iniFile.GetKeyValue(_groupApp, "P1")
        _password = Decrypt(_stringEncrypted)

        Dim _appName As String = _iniFile.GetKeyValue("protocol", "appName")
        If Not String.IsNullOrWhiteSpace(_appName) Then
            _defaultAppMain = _appName
        End If
        If String.IsNullOrEmpty(_baseURL) Then
            _baseURL = "update_appsign.example"
            _iniFile.SetKeyValue(_groupApp, "updateURL", _baseURL)
            _iniFile.Save(_iniFilePath)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Downloads bin/&lt;app name&gt; over the local copy and starts it. It returns False, after
    ''' logging, if either step throws, which lets RunWorkerCompleted retry.
    ''' </summary>
    Public Function DownloadNRunMainExecFile(counter As Integer) As Boolean
        Dim mainAppFile As String = Path.Combine(_startPath, "bin", _defaultAppMain)
        Try
            If (IO.File.Exists(mainAppFile)) Then
            End If

            DownloadFile("bin/" & _defaultAppMain, mainAppFile)
            System.Diagnostics.Process.Start(mainAppFile)
            Return True
        Catch ex As Exception
            Logging.WriteLogs(False, "UpdateApp/DownloadNRunMainExecFile", ex.Message, Logging.CreateLogFile(Logging.LogType.ERROR), False)

            Return False
        End Try
    End Function
#Region "PROCESS UPDATE BY REVISION"
    ''' <summary>
    ''' Reads the first line of version.txt as an integer. A missing file, an empty file or a
    ''' non-numeric first line all give 0. DoWork treats 0 as a fresh install.
    ''' </summary>
    Public Function GetCurrentVersion() As Integer
        Dim versionFilePath As String = Path.Combine(_startPath, _versionFile)

        Dim _version As Integer = 0
        If (IO.File.Exists(versionFilePath)) Then
            Dim _lines() As String = IO.File.ReadAllLines(versionFilePath)
            If (Not _lines Is Nothing AndAlso _lines.Length > 0) Then
                If Integer.TryParse(_lines(0), _version) Then
                    Return _version
                End If
            End If
        End If
        Return _version
    End Function

    ''' <summary>
    ''' Records the server's version after all files download, so the next run compares against it.
    ''' </summary>
    Public Sub MarkVersion(newVersion As String)
        Dim versionFilePath As String = Path.Combine(_startPath, _versionFile)
        System.IO.File.WriteAllText(versionFilePath, newVersion)
    End Sub

    ''' <summary>
    ''' With isNewSetup True it fetches listAll.cfg, otherwise listUpdate.cfg. Blank lines and lines
    ''' beginning with "#" are dropped, and every other line is treated as a server-relative file
    ''' path.
    ''' </summary>
    Private Function GetFileListUpdate(Optional isNewSetup As Boolean = False) As String()
        Dim _cfgFileName As String = IIf(isNewSetup, "listAll.cfg", "listUpdate.cfg")
        Dim _cfgSaveFilePath As String = Path.Combine(_startPath, _cfgFileName)
        DownloadFile(_cfgFileName, _cfgSaveFilePath)
        If (System.IO.File.Exists(_cfgSaveFilePath)) Then
            Dim lines() As String = IO.File.ReadAllLines(_cfgSaveFilePath)
            Dim lstFiles As New List(Of String)
            For Each line As String In lines
                If Not String.IsNullOrWhiteSpace(line) AndAlso Not line.StartsWith("#") Then
                    lstFiles.Add(line)
                End If
            Next
            Return lstFiles.ToArray()
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Sends the action as a form POST to _baseURL with a Basic authorization header built from the
    ''' decrypted credentials. Only "version" gives a value: the response parsed as an integer, or 0
    ''' if it does not parse.
    ''' </summary>
    Private Function CallWebAction(action As String) As String
        Dim client As WebClient = New WebClient
        Dim auth As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(_username & ":" & _password))
        client.Headers(HttpRequestHeader.Authorization) = String.Format("Basic {0}", auth)
        Dim data As New NameValueCollection()
        data.Add("action", action)
        If Not _baseURL.StartsWith("http://") And Not _baseURL.StartsWith("https://") Then
            _baseURL = "https://" & _baseURL
        End If
        Dim response As Byte() = client.UploadValues(_baseURL, "POST", data)
        Dim respStr As String = System.Text.Encoding.UTF8.GetString(response)

        Select Case action.ToLower
            Case "version"
                Dim ver As Integer = 0
                Integer.TryParse(respStr, ver)
                Return ver
        End Select

        Return Nothing
    End Function
    Private Sub bwUpdater_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwUpdater.DoWork
        Dim _startUpPath As String = _startPath

        bwUpdater.ReportProgress(1, "Kiểm tra version...")
        'Ds file tu log all, list update.
        Dim _curentVersion As Integer = GetCurrentVersion()
        Dim _serverVersion As Integer = CallWebAction("version")

        'Check force update file
        Dim _forceUpdateFile As String = Path.Combine(_startUpPath, "bin", "required_update.txt")
        ' When required_update.txt exists, the current version is forced to 0, which selects the
        ' full file list. The marker file is then deleted so the forced update happens only once.
        ' If the server also reports 0, the versions still match and nothing downloads.
        If (System.IO.File.Exists(_forceUpdateFile)) Then
            _curentVersion = 0
            Logging.WriteLogs(True, "UpdateApp/DoWork", "Update by Required file.", Logging.CreateLogFile(Logging.LogType.INFO), False)
            'delete file
            Try
                ' If the old executable cannot be deleted, it is probably locked by a running
                ' copy. Every process with one of these names is killed instead, and kill failures
                ' are ignored.
                System.IO.File.Delete(Path.Combine(_startUpPath, "bin", "WinSignature.exe"))
            Catch ex1 As Exception
                Dim lstAppProcesses() As String = New String() {"MoSignature", "WinSignature.exe", "WinSignature"}
                For Each testProcess In lstAppProcesses
                    Dim processesByName() As Process
                    processesByName = Process.GetProcessesByName(testProcess)
                    If processesByName.Length > 0 Then
                        For Each aProcess As Process In processesByName
                            Try
                                aProcess.Kill()
                            Catch

                            End Try
                        Next
                    End If

                Next
            End Try
            System.IO.File.Delete(_forceUpdateFile)
        Else
            If Not _curentVersion = _serverVersion Then
                Logging.WriteLogs(True, "UpdateApp/DoWork", "Update by version file.", Logging.CreateLogFile(Logging.LogType.INFO), False)
            End If
        End If

        ' Any difference triggers an update, not only a higher server number. A server version
        ' below the local one still downloads the list.
        If (_curentVersion = _serverVersion) Then
            'no need update
            bwUpdater.ReportProgress(100, "Không có bảng update mới.")
            Logging.WriteLogs(True, "UpdateApp/DoWork", "NoUpdate", Logging.CreateLogFile(Logging.LogType.INFO), False)
        Else
            bwUpdater.ReportProgress(1, "Lấy danh sách update...")
            ' A current version of 0 (a fresh install or a forced update) requests listAll.cfg
            ' instead of the incremental list.
            Dim _fileListUpdate() As String = GetFileListUpdate(_curentVersion = 0)
            If (_fileListUpdate Is Nothing) Then
                bwUpdater.ReportProgress(0, "ERR: Không lấy được danh sách update")
            Else
                bwUpdater.ReportProgress(1, "Tải update:")
                Dim fileServerPath As String = ""
                Dim fileSavePath As String = ""
                For Each fileFullPath In _fileListUpdate
                    bwUpdater.ReportProgress(1, "Đang tải: " & fileFullPath)
                    fileServerPath = fileFullPath
                    fileSavePath = fileFullPath
                    ' Splits on both slash kinds and rejoins with the platform separator under the
                    ' startup folder. For example, "bin/lib/a.dll" is saved as
                    ' <startup>\bin\lib\a.dll.
                    Dim subSplit() As String = fileSavePath.Split(New Char() {"/"c, "\"c})
                    fileSavePath = IO.Path.Combine(_startUpPath, String.Join(IO.Path.DirectorySeparatorChar, subSplit))
                    ' An exception here ends DoWork before MarkVersion runs, so the stored version
                    ' stays old and the next start tries again.
                    DownloadFile(fileServerPath, fileSavePath)
                Next
                bwUpdater.ReportProgress(100, "Cập nhật thành công")
                MarkVersion(_serverVersion.ToString)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the status text in UserState is shown. The percentage values passed to ReportProgress
    ''' are not displayed.
    ''' </summary>
    Private Sub bwUpdater_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bwUpdater.ProgressChanged
        Try
            lblDownloadFileStatus.Text = e.UserState.ToString
        Catch ex As Exception
            Dim m = ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Runs whether DoWork succeeded or threw, since e.Error is not checked. If the main program
    ''' cannot be started directly, up to three download-and-run attempts follow. An error message
    ''' is shown only if all three fail.
    ''' </summary>
    Private Sub bwUpdater_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwUpdater.RunWorkerCompleted
        Dim mainAppFile As String = Path.Combine(_startPath, "bin", _defaultAppMain)
        Dim isOk As Boolean = False
        Try
            System.Diagnostics.Process.Start(mainAppFile)
            isOk = True
            Application.Exit()
        Catch ex As Exception
            lblDownloadFileStatus.Text = "Đang tải: " & _defaultAppMain
            For i As Integer = 1 To 3
                If (Me.DownloadNRunMainExecFile(i)) Then
                    isOk = True
                    Exit For
                End If
            Next
        End Try

        If (isOk) Then
            Application.Exit()
        Else
            Util.ShowMessage(Util.MessageType.Error, "Không thể tải/ thực thi " & _defaultAppMain & vbNewLine & "Vui lòng liên hệ IT Support.", "", Nothing)
            Application.Exit()
        End If

    End Sub

#End Region

End Class
