''' <summary>
''' The PDF tools' rule for files that no converter opens.
''' </summary>
Partial Public Module mFileExtension

    ''' <summary>
    ''' PDF, taken as it is, and zip, unpacked first. 013's FileToPDF converts spreadsheets,
    ''' presentations, images and emails in the branch for the other files.
    ''' </summary>
    Public Function IsWordUnfriendlyFileFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "pdf zip")
    End Function
End Module
