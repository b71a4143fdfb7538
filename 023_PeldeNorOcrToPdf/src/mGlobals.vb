''' <summary>
''' The state of the OCR tool shared by the queue (fMain) and the worker form (fProgress).
''' </summary>
Public Module mGlobals
    Public Enum eOCR
        ePdf
        eWord
        eText
    End Enum

    ''' <summary>
    ''' The queue: full path to full path, in the order of the list.
    ''' </summary>
    Public objFilesCollection As New Dictionary(Of String, String)
    Public OCRType As eOCR
    ''' <summary>
    ''' The language's display name, as the language list shows it.
    ''' </summary>
    Public SelectedOcrLanguage As String = ""
    Public DestinationFolder As String = ""
    ''' <summary>
    ''' The output file of the queue's file at work.
    ''' </summary>
    Public strDestinationPdfaFile As String = ""
    Public frmOcrProgress As fProgress
    Public objUISettings As New cUISettings

    ''' <summary>
    ''' The type column of the queue: the extension named as the system names a file type it has no
    ''' program for, "PDF File".
    ''' </summary>
    Public Function GetFileTypeInfo(ByVal strFile As String) As String
        Return UCase(GetExtensionNameWithoutDotFromFileName(strFile)) & " File"
    End Function
End Module
