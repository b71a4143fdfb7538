'To retrieve shell icon sizes
Public Enum ShellIconSize As UInteger
    ''' <summary>
    ''' SmallIcon is LargeIcon with the lowest bit added (257 = 256 Or 1).
    ''' </summary>
    SmallIcon = 257
    LargeIcon = 256
End Enum

''' <summary>
''' The icon the system shows for files of an extension, from the shell (SHGetFileInfo). Where
''' there is no Windows shell, the generic application icon is used.
''' </summary>
Public Class FileAssociatedIcon
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As UInteger
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

    Private Const SHGFI_USEFILEATTRIBUTES As UInteger = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As UInteger = &H80

    <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function SHGetFileInfo(pszPath As String, dwFileAttributes As UInteger, ByRef psfi As SHFILEINFO, cbFileInfo As UInteger, uFlags As UInteger) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' strExtension may be given with or without its dot.
    ''' </summary>
    Public Shared Function GetIconForExtension(ByVal strExtension As String, ByVal enSize As ShellIconSize) As Icon
        Try
            Dim objInfo As New SHFILEINFO
            SHGetFileInfo("file." & strExtension.TrimStart("."c), FILE_ATTRIBUTE_NORMAL, objInfo, CUInt(Marshal.SizeOf(objInfo)), enSize Or SHGFI_USEFILEATTRIBUTES)
            If objInfo.hIcon = IntPtr.Zero Then Return SystemIcons.Application
            Dim objIcon As Icon = CType(Icon.FromHandle(objInfo.hIcon).Clone(), Icon)
            DestroyIcon(objInfo.hIcon)
            Return objIcon
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            Return SystemIcons.Application
        End Try
    End Function
End Class
