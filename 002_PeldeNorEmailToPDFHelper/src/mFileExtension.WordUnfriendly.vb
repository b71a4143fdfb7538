''' <summary>
''' The email tools' rule for files that no converter opens.
''' </summary>
Partial Public Module mFileExtension

    ''' <summary>
    ''' PDF, taken as it is, and zip, msg and eml, unpacked first (014's dropped attachments,
    ''' 005's attachments and sticky PDFs).
    ''' </summary>
    Public Function IsWordUnfriendlyFileFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "pdf zip msg eml")
    End Function
End Module
