''' <summary>
''' The email tools' conversion of workbook attachments to PDF through Excel.
''' </summary>
Public Module mExcelAutomation
    ''' <summary>
    ''' Shared by the conversions of one run; ShutdownExcel quits it.
    ''' </summary>
    Public objExcelApplication As Object = Nothing

    Public Sub ShutdownExcel()
        QuitOfficeApplication(objExcelApplication)
    End Sub

    ''' <summary>
    ''' Writes the workbook as strOutputFile (wdSaveFormat 17 is PDF) and returns the path written,
    ''' "" when Excel is missing or the conversion failed.
    ''' </summary>
    Public Function fncConvertExcelDocumentsToPDF(ByVal strSourceFile As String, ByVal strOutputFile As String, ByVal wdSaveFormat As Integer, ByVal blnShutdownExcel As Boolean) As String
        On Error GoTo L0
        If objExcelApplication Is Nothing Then objExcelApplication = CreateObject("Excel.Application")
        objExcelApplication.DisplayAlerts = False
        Dim objWorkbook As Object = objExcelApplication.Workbooks.Open(strSourceFile)
        strOutputFile = PdfOutputPath(strOutputFile)
        objWorkbook.ExportAsFixedFormat(0, strOutputFile)
        objWorkbook.Close(False)
        If blnShutdownExcel Then ShutdownExcel()
        Return If(My.Computer.FileSystem.FileExists(strOutputFile), strOutputFile, "")
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExcelAutomation.fncConvertExcelDocumentsToPDF")
        Return ""
    End Function

    ''' <summary>
    ''' The output with the PDF extension, under the overwrite policy.
    ''' </summary>
    Friend Function PdfOutputPath(ByVal strOutputFile As String) As String
        If LCase(Right(strOutputFile, 4)) <> ".pdf" Then strOutputFile = strOutputFile & ".pdf"
        Return GetFileNamePathAfterOverwritePolicy(GetTruncatedFullFilePath(strOutputFile))
    End Function

    Friend Sub QuitOfficeApplication(ByRef objApplication As Object)
        On Error Resume Next
        If objApplication IsNot Nothing Then objApplication.Quit()
        mOutlookCode.ReleaseCOM(objApplication, True)
        objApplication = Nothing
        Err.Clear()
    End Sub
End Module
