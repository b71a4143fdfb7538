''' <summary>
''' The email tools' conversion of workbook attachments to PDF through Excel.
''' </summary>
Public Module mExcelAutomation
    ''' <summary>
    ''' Shared by the conversions of one run; ShutdownExcel quits it.
    ''' </summary>
    Public objExcelApplication As Object = Nothing

    Public Sub ShutdownExcel()
        On Error Resume Next
        If objExcelApplication IsNot Nothing Then objExcelApplication.Quit()
        mOutlookCode.ReleaseCOM(objExcelApplication, True)
        objExcelApplication = Nothing
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Writes the workbook as strOutputFile (wdSaveFormat 17 is PDF) and returns the path written,
    ''' "" when Excel is missing or the conversion failed.
    ''' </summary>
    Public Function fncConvertExcelDocumentsToPDF(ByVal strSourceFile As String, ByVal strOutputFile As String, ByVal wdSaveFormat As Integer, ByVal blnShutdownExcel As Boolean) As String
        On Error GoTo L0
        fncConvertExcelDocumentsToPDF = ""
        If objExcelApplication Is Nothing Then objExcelApplication = CreateObject("Excel.Application")
        objExcelApplication.DisplayAlerts = False
        Dim objWorkbook As Object = objExcelApplication.Workbooks.Open(strSourceFile)
        If LCase(Right(strOutputFile, 4)) <> ".pdf" Then strOutputFile = strOutputFile & ".pdf"
        strOutputFile = GetFileNamePathAfterOverwritePolicy(GetTruncatedFullFilePath(strOutputFile))
        objWorkbook.ExportAsFixedFormat(0, strOutputFile)
        objWorkbook.Close(False)
        If blnShutdownExcel Then ShutdownExcel()
        If My.Computer.FileSystem.FileExists(strOutputFile) Then fncConvertExcelDocumentsToPDF = strOutputFile
        Exit Function
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExcelAutomation.fncConvertExcelDocumentsToPDF")
    End Function
End Module
