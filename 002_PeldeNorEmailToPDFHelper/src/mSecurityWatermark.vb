Public Module mSecurityWatermark

#Region "Initialise"

    'Constants table
    Public Const CONST_WATERMARK_TEMPLATE_EXTENSION As String = ".wprofile"
    Public Const CONST_SECURITY_TEMPLATE_EXTENSION As String = ".sprofile"
    Public Const CONST_BATES_TEMPLATE_EXTENSION As String = ".bprofile"

#End Region

    ''' <summary>
    ''' Returns user common watermark templates folder
    ''' </summary>
    ''' <returns></returns>
    Public Function GetTemplatesFolder() As String
        Dim strWatermarkFolder As String = ""

        On Error GoTo ProcErr
        ' This replaces the GoTo handler above, so failures to create either folder are skipped
        ' and the path is still returned.
        On Error Resume Next

        'Build common data folder
        strWatermarkFolder = fNZ(My.Computer.FileSystem.SpecialDirectories.MyDocuments, VariantType.Char)
        ' With no Documents folder the function returns Nothing.
        If strWatermarkFolder = "" Then Exit Function
        strWatermarkFolder = fncClearEndSlash(strWatermarkFolder) & "\PeldeNor Email to PDF\"

        'Check if folder exists
        Err.Clear()
        If My.Computer.FileSystem.DirectoryExists(strWatermarkFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(strWatermarkFolder)
        End If

        ' The returned path ends with a backslash, so a file name and one of the profile
        ' extensions can be appended directly.
        strWatermarkFolder &= "Profiles\"
        If My.Computer.FileSystem.DirectoryExists(strWatermarkFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(strWatermarkFolder)
        End If

        'Return value
        Return fNZ(strWatermarkFolder, VariantType.Char)

ProcExit:
        Exit Function

ProcErr:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mGlobal.GetTemplatesFolder")
        Resume ProcExit
    End Function

End Module
