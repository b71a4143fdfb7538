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
End Module
