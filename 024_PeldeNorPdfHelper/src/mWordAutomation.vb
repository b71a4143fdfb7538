''' <summary>
''' The PDF tools' conversion of documents to PDF through Word.
''' </summary>
Partial Public Module mWordAutomation
    Private Const wdExportFormatPDF As Integer = 17
    Private Const wdOrientLandscape As Integer = 1

    ''' <summary>
    ''' Converts strSourceFile to the PDF strOutputFile with Word and returns the path written, ""
    ''' when Word is missing or the conversion failed. A page width and height (in points, 0 for
    ''' none) or the page setup of the settings override the document's own.
    ''' </summary>
    Public Function WordAppToPdf(ByVal strSourceFile As String, ByVal strOutputFile As String, ByVal blnKeepWordOpen As Boolean, ByVal sngPageWidth As Single, ByVal sngPageHeight As Single) As String
10:     On Error GoTo L0
20:     Dim objDocument As Object = Nothing
30:     If objWordApplication Is Nothing Then objWordApplication = GetWordObject()
40:     If objWordApplication Is Nothing Or Not My.Computer.FileSystem.FileExists(strSourceFile) Then Return ""

50:     objDocument = objWordApplication.Documents.Open(strSourceFile, False, True)
60:     If sngPageWidth > 0 And sngPageHeight > 0 Then
70:         objDocument.PageSetup.PageWidth = sngPageWidth
80:         objDocument.PageSetup.PageHeight = sngPageHeight
90:     ElseIf objGlobalSettings IsNot Nothing AndAlso objGlobalSettings.intOverwritePageSetup <> 0 Then
100:        objDocument.PageSetup.Orientation = IIf(objGlobalSettings.intPaperOrientation = 1, wdOrientLandscape, 0)
110:    End If

120:    strOutputFile = GetFileNamePathAfterOverwritePolicy(GetTruncatedFullFilePath(strOutputFile))
130:    objDocument.ExportAsFixedFormat(strOutputFile, wdExportFormatPDF)
140:    objDocument.Close(False)
150:    ReleaseCOM(objDocument)
160:    If Not blnKeepWordOpen Then ShutdownWord()
170:    Return IIf(My.Computer.FileSystem.FileExists(strOutputFile), strOutputFile, "")
L0:
180:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mWordAutomation.WordAppToPdf")
190:    ShutdownWord()
200:    Return ""
    End Function
End Module
