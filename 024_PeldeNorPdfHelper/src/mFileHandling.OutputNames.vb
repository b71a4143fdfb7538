''' <summary>
''' The PDF tools' output names.
''' </summary>
Partial Public Module mFileHandling

    ''' <summary>
    ''' The path without its last extension; "Report.docx" gives "Report".
    ''' </summary>
    Public Function GetFilePathWithoutExtension(ByVal strPath As String) As String
        Return GetFilePathWithoutExtensionGeneric(strPath)
    End Function

    ''' <summary>
    ''' strFile with strExtension (given with its dot) added when it doesn't end with it already.
    ''' </summary>
    Public Function EnsureFileExtension(ByVal strFile As String, ByVal strExtension As String) As String
        If LCase(Right(strFile, Len(strExtension))) = LCase(strExtension) Then Return strFile
        Return strFile & strExtension
    End Function

    Public Function EnsurePDFExtension(ByVal strName As String) As String
        Return EnsureFileExtension(Trim(strName), CONST_PDF_EXTENSION)
    End Function

    Public Function EnsurePDFExtensionInFileNameOrPath(ByVal strNameOrPath As String) As String
        Return EnsurePDFExtension(strNameOrPath)
    End Function

    ''' <summary>
    ''' The name of one merged PDF: CONST_MERGED_DOCUMENTS_TITLE when none is given, with "_n"
    ''' added for the n-th PDF of a run after the first.
    ''' </summary>
    Public Function EnsureOnePDFFileName(ByVal strName As String, ByVal intIndex As Integer) As String
        strName = GetFilePathWithoutExtensionGeneric(EnsurePDFExtension(If(Trim(strName) = "", CONST_MERGED_DOCUMENTS_TITLE, strName)))
        Return EnsurePDFExtension(strName & If(intIndex > 0, "_" & intIndex, ""))
    End Function
End Module
