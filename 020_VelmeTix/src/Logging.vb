' Writes timestamped log lines into hourly files grouped by month, day and level, with INFO and
' DEBUG output switchable through the logging section of app.ini beside the executable. Callers
' first get a path from CreateLogFile. It consults AllowInfoLog or AllowDebugLog and returns
' Nothing for a disabled level. Callers then pass that path to WriteLogs, which treats Nothing as
' a no-op. When appending fails with an access-denied message, the line goes to a file under the
' user's application data folder instead, and any other failure is shown to the user.
Imports MyINI
Imports System.IO

Module Logging
    ' Kiểu log
    Enum LogType
        [INFO]
        [DEBUG]
        [ERROR]
        [WARNING]
    End Enum

    ' Kiểm tra xem có cho phép hiển thị nhật ký debug

    Function AllowDebugLog() As Boolean
        ' Without app.ini, debug logging stays on; with it, only a value of exactly "1" under
        ' logging/debug enables it.
        Dim res = True
        Dim app_ini_path = Path.Combine(Application.StartupPath, "app.ini")
        If File.Exists(app_ini_path) Then
            Dim ini As New IniFile
            ini.Load(app_ini_path)
            res = ini.GetKeyValue("logging", "debug").ToString = "1"
        End If

        Return res
    End Function


    Function AllowInfoLog() As Boolean
        ' Same rule as AllowDebugLog, read from the logging/info key.
        Dim res = True
        Dim app_ini_path = Path.Combine(Application.StartupPath, "app.ini")
        If File.Exists(app_ini_path) Then
            Dim ini As New IniFile
            ini.Load(app_ini_path)
            res = ini.GetKeyValue("logging", "info").ToString = "1"
        End If

        Return res
    End Function

    Function CreateLogFile(ByVal type As LogType)
        Dim levelName = "log"
        Select Case type
            Case LogType.ERROR
                levelName = "error"

            Case LogType.INFO
                levelName = "info"
                ' Returning Nothing makes WriteLogs skip the line, so disabled levels are dropped
                ' without any file being created.
                If Not AllowInfoLog() Then
                    Return Nothing
                End If
            Case LogType.DEBUG
                levelName = "debug"
                If Not AllowDebugLog() Then
                    Return Nothing
                End If
            Case LogType.WARNING
                levelName = "warning"
        End Select
        ' The folder is relative to the current working directory, and the hour in the file name
        ' starts a new file each hour, e.g. an ERROR logged at 14:xx goes to
        ' logs\yyyy_MM\yyyy_MM_dd\error\error_yyyy_MM_dd_14.log.
        Dim folder = Path.Combine("logs", DateTime.Now.ToString("yyyy_MM"), DateTime.Now.ToString("yyyy_MM_dd"), levelName)

        Dim logFilePath = Path.Combine(folder, levelName & "_" & DateTime.Now.ToString("yyyy_MM_dd_HH") & ".log")
        ' Creation errors are swallowed and the path is still returned; WriteLogs creates the
        ' folder and file again before writing.
        Try

            Directory.CreateDirectory(folder)
            If Not File.Exists(logFilePath) Then
                File.Create(logFilePath).Close()
            End If
        Catch ex As Exception

        End Try
        Return logFilePath
    End Function

    Sub WriteLogs(ByVal isSuccess As Boolean, ByVal action As String, ByVal message As String, ByVal logFilePath As String, Optional ByVal isExecLog As Boolean = False)

        If logFilePath Is Nothing Then
            Return
        End If
        Dim conn = ""

        If isExecLog Then
            conn = "CALL"
        Else
            ' OK is padded to four characters so the status column lines up with FAIL and CALL.
            conn = IIf(isSuccess, "OK  ", "FAIL")
        End If
        Dim content = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "|" & "-" & action & "|- " & conn & "|-" & message
        Try

            action = action.ToUpper()
            Dim DirInfo As FileInfo = New FileInfo(logFilePath)
            DirInfo.Directory.Create()

            If Not File.Exists(logFilePath) Then
                File.Create(logFilePath).Close()
            End If

            Dim fileWriter As StreamWriter = File.AppendText(logFilePath)
            fileWriter.WriteLine(content)
            fileWriter.Close()
            fileWriter = Nothing
        Catch ex As Exception

            ' The fallback is chosen by matching the exception message text; errors inside the
            ' fallback are ignored.
            If ex.Message.Contains("Access to the path") Or ex.Message.Contains("is denied") Then
                Try
                    Dim tmpFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Util.CreateSlug(Application.ProductName, "-", 32), "log")
                    Directory.CreateDirectory(tmpFolder)
                    ' Fallback files are named down to the second, so failed writes in different
                    ' seconds land in separate files.
                    Dim tmpLogFilePath = Path.Combine(tmpFolder, DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss") & ".txt")
                    If Not File.Exists(tmpLogFilePath) Then
                        File.WriteAllText(tmpLogFilePath, "")
                    End If

                    Dim fileWriter As StreamWriter = File.AppendText(tmpLogFilePath)
                    fileWriter.WriteLine(content)
                    fileWriter.Close()
                    fileWriter = Nothing
                Catch
                End Try

            Else
                Call Util.ShowMessage(Util.MessageType.Error, ex.Message & vbCrLf & "ERROR: " & content, "", Nothing)
            End If

        End Try

    End Sub
End Module
