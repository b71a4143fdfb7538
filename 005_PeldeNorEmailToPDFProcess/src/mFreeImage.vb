''' <summary>
''' The FreeImage format of an image file, from its extension.
''' </summary>
Public Module mFreeImage
    ''' <summary>
    ''' FIF_UNKNOWN for an extension FreeImage has no format of its own for; intLoad is DEFAULT.
    ''' </summary>
    Public Function getFreeImageFormat(ByVal strFile As String, Optional ByRef intLoad As FREE_IMAGE_LOAD_FLAGS = 0) As FREE_IMAGE_FORMAT
        Dim eFormat As FREE_IMAGE_FORMAT = FREE_IMAGE_FORMAT.FIF_UNKNOWN
        Dim strExtension As String = LCase(GetExtensionNameWithoutDotFromFileName(strFile))
        intLoad = FREE_IMAGE_LOAD_FLAGS.DEFAULT
        Select Case strExtension
            Case "jpg", "jif" : strExtension = "jpeg"
            Case "tif" : strExtension = "tiff"
            Case "tga" : strExtension = "targa"
            Case "koa" : strExtension = "koala"
        End Select
        If Not [Enum].TryParse("FIF_" & strExtension, True, eFormat) Then eFormat = FREE_IMAGE_FORMAT.FIF_UNKNOWN
        Return eFormat
    End Function
End Module
