''' <summary>
''' The PDF tools' conversion of workbooks to PDF through Excel, with the print options of the
''' settings.
''' </summary>
Public Module mExcelAutomation
    ''' <summary>
    ''' Single Excel instance shared by every conversion; ShutdownExcel releases it.
    ''' </summary>
    Public objExcelApp As Object = Nothing

    Private Const xlTypePDF As Integer = 0

    Public Sub ShutdownExcel()
        On Error Resume Next
        If objExcelApp IsNot Nothing Then
            objExcelApp.Quit()
            ReleaseCOM(objExcelApp, True)
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Converts the workbook to the PDF strOutputFile and returns the path written, "" when Excel is
    ''' missing or the conversion failed.
    ''' </summary>
    Public Function ExcelAppToPdf(ByVal strSourceFile As String, ByVal strOutputFile As String) As String
10:     On Error GoTo L0
20:     Dim objWorkbook As Object = Nothing
30:     If objExcelApp Is Nothing Then objExcelApp = CreateObject("Excel.Application")
40:     If Not My.Computer.FileSystem.FileExists(strSourceFile) Then Return ""
50:     objExcelApp.DisplayAlerts = False
60:     objWorkbook = objExcelApp.Workbooks.Open(strSourceFile)

70:     On Error Resume Next
80:     For Each objSheet As Object In objWorkbook.Worksheets
90:         With objSheet.PageSetup
100:            .PrintHeadings = objGlobalSettings.intExcelPrintHeadings <> 0
110:            .PrintGridlines = objGlobalSettings.intExcelPrintGridlines <> 0
120:            .CenterHorizontally = objGlobalSettings.intExcelCenterHorizontally <> 0
130:            .CenterVertically = objGlobalSettings.intExcelCenterVertically <> 0
140:        End With
150:    Next
160:    Err.Clear()
170:    On Error GoTo L0

180:    strOutputFile = GetFileNamePathAfterOverwritePolicy(GetTruncatedFullFilePath(strOutputFile))
190:    objWorkbook.ExportAsFixedFormat(xlTypePDF, strOutputFile)
200:    objWorkbook.Close(False)
210:    ReleaseCOM(objWorkbook)
220:    Return IIf(My.Computer.FileSystem.FileExists(strOutputFile), strOutputFile, "")
L0:
230:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExcelAutomation.ExcelAppToPdf")
240:    Return ""
    End Function
End Module
