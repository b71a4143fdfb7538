''' <summary>
''' The email tools' conversion of presentation attachments to PDF through PowerPoint.
''' </summary>
Public Module mPowerPointAutomation
    ''' <summary>
    ''' Shared by the conversions of one run; ShutdownPowerPoint quits it.
    ''' </summary>
    Public objPowerPointApplication As Object = Nothing

    Public Sub ShutdownPowerPoint()
        QuitOfficeApplication(objPowerPointApplication)
    End Sub

    ''' <summary>
    ''' Writes the presentation as strOutputFile (wdSaveFormat 17 is PDF, PowerPoint's fixed format
    ''' 2) and returns the path written, "" when PowerPoint is missing or the conversion failed.
    ''' </summary>
    Public Function fncConvertPowerPointDocumentsToPDF(ByVal strSourceFile As String, ByVal strOutputFile As String, ByVal wdSaveFormat As Integer, ByVal blnShutdownPowerPoint As Boolean) As String
        On Error GoTo L0
        If objPowerPointApplication Is Nothing Then objPowerPointApplication = CreateObject("PowerPoint.Application")
        Dim objPresentation As Object = objPowerPointApplication.Presentations.Open(strSourceFile, -1, 0, 0)
        strOutputFile = PdfOutputPath(strOutputFile)
        objPresentation.ExportAsFixedFormat(strOutputFile, 2)
        objPresentation.Close()
        If blnShutdownPowerPoint Then ShutdownPowerPoint()
        Return If(My.Computer.FileSystem.FileExists(strOutputFile), strOutputFile, "")
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPowerPointAutomation.fncConvertPowerPointDocumentsToPDF")
        Return ""
    End Function
End Module
