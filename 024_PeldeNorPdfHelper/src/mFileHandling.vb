''' <summary>
''' File and folder helpers of the PDF and email tools. Paths may use "\" or "/" as separator. The
''' temporary files of every tool go under %TEMP%\EPO.
''' </summary>
Partial Public Module mFileHandling

    ''' <summary>
    ''' Progress of a worker: the text to show and the total of the progress bar.
    ''' </summary>
    Public Class ProgressDialogUpdate
        Public Text As String
        Public Maximum As Integer

        Public Sub New(ByVal strText As String, ByVal intMaximum As Integer)
            Text = strText
            Maximum = intMaximum
        End Sub
    End Class

    ''' <summary>
    ''' Progress of a conversion: InnerProgressBar tells which of the two bars Maximum is for.
    ''' </summary>
    Public Class ControlWithText
        Public Text As String
        Public Maximum As Integer
        Public InnerProgressBar As Boolean
        Public OutputFolder As String

        Public Sub New(ByVal strText As String, ByVal intMaximum As Integer, ByVal blnInnerProgressBar As Boolean, Optional ByVal strOutputFolder As String = "")
            Text = strText
            Maximum = intMaximum
            InnerProgressBar = blnInnerProgressBar
            OutputFolder = strOutputFolder
        End Sub
    End Class

    Private Function LastSeparator(ByVal strPath As String) As Integer
        Return Math.Max(InStrRev(strPath, "\"), InStrRev(strPath, "/"))
    End Function

    Public Function fncClearEndSlash(ByVal strPath As String) As String
        If Right(strPath, 1) = "/" Or Right(strPath, 1) = "\" Then Return Left(strPath, Len(strPath) - 1)
        Return strPath
    End Function

    Public Function fncGetFileName(ByVal strPath As String) As String
        Return Mid(strPath, LastSeparator(strPath) + 1)
    End Function

    ''' <summary>
    ''' The folder of strPath with its trailing separator, "" for a bare name.
    ''' </summary>
    Public Function fncGetFolderPath(ByVal strPath As String) As String
        Return Left(strPath, LastSeparator(strPath))
    End Function

    ''' <summary>
    ''' The folder part of a zip entry name, which always uses "/".
    ''' </summary>
    Public Function fncGetFolderPathForwardSlash(ByVal strEntryName As String) As String
        Return Left(strEntryName, InStrRev(strEntryName, "/"))
    End Function

    ''' <summary>
    ''' The last part of a path, whether it names a file or a folder.
    ''' </summary>
    Public Function GetFolderNameFromPath(ByVal strPath As String) As String
        Return fncGetFileName(fncClearEndSlash(strPath))
    End Function

    Public Function GetFileNameWithoutExtension(ByVal strPath As String) As String
        Dim strName As String = fncGetFileName(strPath)
        If InStrRev(strName, ".") > 1 Then Return Left(strName, InStrRev(strName, ".") - 1)
        Return strName
    End Function

    ''' <summary>
    ''' The extension with its dot, "" when there is none.
    ''' </summary>
    Public Function GetExtensionNameFromFileName(ByVal strPath As String) As String
        Dim strName As String = fncGetFileName(strPath)
        If InStrRev(strName, ".") > 1 Then Return Mid(strName, InStrRev(strName, "."))
        Return ""
    End Function

    Public Function GetExtensionNameWithoutDotFromFileName(ByVal strPath As String) As String
        Return Mid(GetExtensionNameFromFileName(strPath), 2)
    End Function

    ''' <summary>
    ''' Only the last extension goes, so "Report.pdf.tmp" gives "Report.pdf".
    ''' </summary>
    Public Function GetFilePathWithoutExtensionGeneric(ByVal strPath As String) As String
        Return Left(strPath, Len(strPath) - Len(GetExtensionNameFromFileName(strPath)))
    End Function

    Public Function GenerateGUID() As String
        Return Guid.NewGuid().ToString
    End Function

    Public Function GetRandom(ByVal Lowerbound As Integer, ByVal Upperbound As Integer) As Integer
        Randomize()
        Return Int((Upperbound - Lowerbound) * Rnd() + Lowerbound)
    End Function

    ''' <summary>
    ''' Lower-case letters and digits.
    ''' </summary>
    Public Function GenerateRandomString(ByVal intLength As Integer) As String
        Const strChars As String = "abcdefghijklmnopqrstuvwxyz0123456789"
        Dim strResult As String = ""
        Randomize()
        For intIndex As Integer = 1 To intLength
            strResult &= Mid(strChars, Int(Rnd() * Len(strChars)) + 1, 1)
        Next
        Return strResult
    End Function

    Public Function fncGetTempPath() As String
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' %TEMP%\EPO\ with its trailing separator, created when missing.
    ''' </summary>
    Public Function GetWindowsTempEpoFolder() As String
        Dim strFolder As String = fncClearEndSlash(My.Computer.FileSystem.SpecialDirectories.Temp) & "\EPO\"
        If Not My.Computer.FileSystem.DirectoryExists(strFolder) Then My.Computer.FileSystem.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>
    ''' A new folder with a GUID name under GetWindowsTempEpoFolder, without trailing separator.
    ''' </summary>
    Public Function GetWindowsTempEpoSubFolder() As String
        Dim strFolder As String = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateGUID()
        My.Computer.FileSystem.CreateDirectory(strFolder)
        Return strFolder
    End Function

    Public Function GetTempFile(ByVal strFileName As String) As String
        Return fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & strFileName
    End Function

    ''' <summary>
    ''' Copies the file into a new temporary folder under its own name and returns the copy.
    ''' </summary>
    Public Function CopyFileToTempFolder(ByVal strFile As String) As String
        Dim strCopy As String = GetWindowsTempEpoSubFolder() & "\" & fncGetFileName(strFile)
        My.Computer.FileSystem.CopyFile(strFile, strCopy, True)
        Return strCopy
    End Function

    ''' <summary>
    ''' The "PDF" folder inside strFolder, created when missing.
    ''' </summary>
    Public Function GetTempPDFSubFolder(ByVal strFolder As String) As String
        Dim strSubFolder As String = fncClearEndSlash(strFolder) & "\PDF"
        If Not My.Computer.FileSystem.DirectoryExists(strSubFolder) Then My.Computer.FileSystem.CreateDirectory(strSubFolder)
        Return strSubFolder
    End Function

    ''' <summary>
    ''' The 'X' subfolder: a folder named after the file (without extension) beside it.
    ''' </summary>
    Public Function GetXSubFolder(ByVal strFile As String) As String
        Return GetXSubFolderAuto(strFile, fncGetFolderPath(strFile))
    End Function

    ''' <summary>
    ''' A folder named after the file (without extension) inside strOutputFolder.
    ''' </summary>
    Public Function GetXSubFolderAuto(ByVal strFile As String, ByVal strOutputFolder As String) As String
        Dim strSubFolder As String = fncClearEndSlash(strOutputFolder) & "\" & GetFileNameWithoutExtension(strFile)
        If Not My.Computer.FileSystem.DirectoryExists(strSubFolder) Then My.Computer.FileSystem.CreateDirectory(strSubFolder)
        Return strSubFolder
    End Function

    ''' <summary>
    ''' The "Converted" folder beside the file, created when missing.
    ''' </summary>
    Public Function GetConvertedSubFolder(ByVal strFile As String) As String
        Dim strSubFolder As String = fncClearEndSlash(fncGetFolderPath(strFile)) & "\Converted"
        If Not My.Computer.FileSystem.DirectoryExists(strSubFolder) Then My.Computer.FileSystem.CreateDirectory(strSubFolder)
        Return strSubFolder
    End Function

    Public Function GetFileSizeFromBytes(ByVal lngBytes As Long) As String
        Dim arrUnits() As String = {"bytes", "KB", "MB", "GB", "TB"}
        Dim dblSize As Double = lngBytes
        Dim intUnit As Integer = 0
        While dblSize >= 1024 And intUnit < UBound(arrUnits)
            dblSize /= 1024
            intUnit += 1
        End While
        Return Format(dblSize, IIf(intUnit = 0, "0", "0.##")) & " " & arrUnits(intUnit)
    End Function

    Public Function GetSizeReadable(ByVal lngBytes As Long) As String
        Return GetFileSizeFromBytes(lngBytes)
    End Function

    ''' <summary>
    ''' strFile when it doesn't exist yet, else the first free "name (n).ext" beside it.
    ''' </summary>
    Public Function GetFileNamePathWithoutOverwriting(ByVal strFile As String) As String
        Dim strResult As String = strFile
        Dim intCounter As Integer = 1
        While My.Computer.FileSystem.FileExists(strResult) Or My.Computer.FileSystem.DirectoryExists(strResult)
            strResult = GetFilePathWithoutExtensionGeneric(strFile) & " (" & intCounter & ")" & GetExtensionNameFromFileName(strFile)
            intCounter += 1
        End While
        Return strResult
    End Function

    ''' <summary>
    ''' Shortens the file name so that the whole path stays within the 259 characters Windows
    ''' allows; the extension is kept.
    ''' </summary>
    Public Function GetTruncatedFullFilePath(ByVal strPath As String) As String
        Const intMaxPath As Integer = 259
        If Len(strPath) <= intMaxPath Then Return strPath
        Dim strExtension As String = GetExtensionNameFromFileName(strPath)
        Dim strName As String = GetFileNameWithoutExtension(strPath)
        strName = Left(strName, Math.Max(1, Len(strName) - (Len(strPath) - intMaxPath)))
        Return fncGetFolderPath(strPath) & strName & strExtension
    End Function

    ''' <summary>
    ''' Shortens the last folder name so that intReservedLength more characters still fit in the
    ''' 248 characters Windows allows for a folder.
    ''' </summary>
    Public Function GetTruncatedFullFolderPath(ByVal strFolder As String, ByVal intReservedLength As Integer) As String
        Const intMaxFolder As Integer = 248
        strFolder = fncClearEndSlash(strFolder)
        If Len(strFolder) + intReservedLength <= intMaxFolder Then Return strFolder
        Dim strName As String = fncGetFileName(strFolder)
        strName = Left(strName, Math.Max(1, Len(strName) - (Len(strFolder) + intReservedLength - intMaxFolder)))
        Return fncGetFolderPath(strFolder) & strName
    End Function

    Public Function GetFileName25characters(ByVal strName As String) As String
        Return Left(strName, 25)
    End Function

    Public Function GetFileName30characters(ByVal strName As String) As String
        Return Left(strName, 30)
    End Function

    Public Function GetFileName50characters(ByVal strName As String) As String
        Return Left(strName, 50)
    End Function

    ''' <summary>
    ''' Drops the characters Windows doesn't allow in a file name.
    ''' </summary>
    Public Function GetValidWindowsFileName(ByVal strName As String, Optional ByVal strReplacement As String = "") As String
        For Each chrInvalid As Char In "\/:*?""<>|" & vbTab & vbCr & vbLf
            strName = Replace(strName, chrInvalid, strReplacement)
        Next
        Return strName
    End Function

    Public Function GetValidWindowsFileNameReplaceWithUnderscore(ByVal strName As String) As String
        Return GetValidWindowsFileName(strName, "_")
    End Function

    Public Sub DeleteFileIOWithoutConfirmation(ByVal strFile As String)
        On Error Resume Next
        If File.Exists(strFile) Then File.Delete(strFile)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Deletes the folder with all it holds; files that can't be deleted are left.
    ''' </summary>
    Public Sub DeleteFolderRobust(ByVal strFolder As String)
        On Error Resume Next
        If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
        Err.Clear()
    End Sub

    Public Function SafeFileCopy(ByVal strSourceFile As String, ByVal strDestinationFile As String) As Boolean
        On Error GoTo L0
        My.Computer.FileSystem.CopyFile(strSourceFile, strDestinationFile, True)
        Return True
L0:
        Return False
    End Function

    Public Function SafeFileDelete(ByVal strFile As String) As Boolean
        On Error GoTo L0
        If File.Exists(strFile) Then File.Delete(strFile)
        Return True
L0:
        Return False
    End Function

    ''' <summary>
    ''' Renames the file in its folder to strNewName, which is a name without folder.
    ''' </summary>
    Public Function SafeFileRename(ByVal strFile As String, ByVal strNewName As String) As Boolean
        On Error GoTo L0
        My.Computer.FileSystem.RenameFile(strFile, strNewName)
        Return True
L0:
        Return False
    End Function

    ''' <summary>
    ''' True while another handle keeps the file from being opened for exclusive writing.
    ''' </summary>
    Public Function IsFileInUse(ByVal strFile As String) As Boolean
        If Not File.Exists(strFile) Then Return False
        Try
            Using objStream As New FileStream(strFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            Return True
        End Try
    End Function

    Public Function GetUserAppDataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    End Function

    ''' <summary>
    ''' The folder of the installed programs, where this library lies too.
    ''' </summary>
    Public Function GetAppFolderPath() As String
        Return Path.GetDirectoryName(GetType(mFileHandling).Assembly.Location)
    End Function

    ''' <summary>
    ''' Opens a document, folder or web address with the program the system has for it.
    ''' </summary>
    Public Sub ExecuteShell(ByVal strFile As String, Optional ByVal strArguments As String = "")
        On Error Resume Next
        If Type.GetType("Mono.Runtime") IsNot Nothing And strArguments = "" Then
            ' Mono's shell start opens no web address: the desktop's opener is asked instead, with
            ' the path as the system writes it.
            Process.Start(New ProcessStartInfo("xdg-open", """" & Replace(strFile, "\", "/") & """") With {.UseShellExecute = False})
        Else
            Process.Start(New ProcessStartInfo(strFile, strArguments) With {.UseShellExecute = True})
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Starts a program of the product by its name (it lies in GetAppFolderPath), or else opens
    ''' strFile like ExecuteShell. Under Mono a program is started through mono.
    ''' </summary>
    Public Sub subExecute(ByVal strFile As String, ByVal strArguments As String, ByVal strWorkingFolder As String)
        On Error GoTo L0
        ' Path.Combine joins with the system's separator: Mono takes the program's folder, where it
        ' finds the libraries, from the path as given.
        Dim strProgram As String = Path.Combine(GetAppFolderPath(), strFile & ".exe")
        If Not File.Exists(strProgram) Then
            ExecuteShell(strFile, strArguments)
        ElseIf Type.GetType("Mono.Runtime") IsNot Nothing Then
            ' The program with slashes, so that mono finds its libraries beside it; Mono splits the
            ' arguments as a shell does, where a backslash escapes the next character, so each
            ' backslash of the arguments is doubled.
            Process.Start(New ProcessStartInfo("mono", """" & Replace(strProgram, "\", "/") & """ " & Replace(strArguments, "\", "\\")) With {.UseShellExecute = False, .WorkingDirectory = strWorkingFolder})
        Else
            Process.Start(New ProcessStartInfo(strProgram, strArguments) With {.WorkingDirectory = strWorkingFolder})
        End If
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mFileHandling.subExecute")
    End Sub

    ''' <summary>
    ''' For a KeyPress handler: lets digits and control keys through and drops any other key.
    ''' </summary>
    Public Sub AllowOnlyNumericInTextBox(ByRef KeyChar As Char)
        If Not Char.IsDigit(KeyChar) And Not Char.IsControl(KeyChar) Then KeyChar = Nothing
    End Sub

    Public Sub AllowOnlyNumericAndMinusInTextBox(ByRef KeyChar As Char)
        If KeyChar <> "-"c Then AllowOnlyNumericInTextBox(KeyChar)
    End Sub
End Module
