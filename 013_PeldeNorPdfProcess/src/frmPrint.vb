''' <summary>
''' Shows the pages of PdfFile one at a time and prints them with the printer, copies, range,
''' orientation, paper and colour chosen in frmQuickPrint. OpenPdfFile must succeed before the form
''' is shown.
''' </summary>
Public Class frmPrint

    Public PdfFile As String = ""
    Public CorrectPassword As String = ""
    Private intTotalPages As Integer = 0
    Private intCurrentPage As Integer = 1
    Private rasterizer As New SelectPdf.PdfRasterizer
    ''' <summary>
    ''' The page numbers being printed, in order, and the index of the next one to print.
    ''' </summary>
    Private lstPrintPages As List(Of Integer)
    Private intPrintIndex As Integer = 0

    ''' <summary>
    ''' Loads the PDF, asking for its password when it has one. False when it can't be read.
    ''' </summary>
    Public Function OpenPdfFile(ByVal strPdfFile As String) As Boolean
10:     On Error GoTo L0
20:     If Not TryPasswordProtectedPDF_SelectPdf(rasterizer, strPdfFile, CorrectPassword, "") Then Return False
30:     intTotalPages = rasterizer.GetPageCount
40:     PdfFile = strPdfFile
50:     Me.Text = "Print - " & fncGetFileName(PdfFile) & " (" & intTotalPages & " Pages)"
60:     Return True
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.OpenPdfFile")
    End Function

    Private Sub frmPrint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo L0
20:     objUISettings.ReadPrinterSettings()
30:     Me.Width = Math.Max(objUISettings.Print_Form_Width, 640)
40:     Me.Height = Math.Max(objUISettings.Print_Form_Height, 480)
50:     If objUISettings.Print_WindowState <> 0 Then Me.WindowState = FormWindowState.Maximized
60:     chkCloseDialogBox.Checked = objUISettings.Print_CloseDialogBox <> 0
70:     ShowPage(1)
80:     Exit Sub
L0:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint_Load")
    End Sub

    ''' <summary>
    ''' The image of page intPage (from 1) at intResolution dots per inch.
    ''' </summary>
    Private Function RenderPage(ByVal intPage As Integer, ByVal intResolution As Integer, ByVal blnGrayscale As Boolean) As Image
        rasterizer.StartPageNumber = intPage
        rasterizer.EndPageNumber = intPage
        rasterizer.Resolution = intResolution
        rasterizer.ColorSpace = IIf(blnGrayscale, SelectPdf.PdfRasterizerColorSpace.GrayScale, SelectPdf.PdfRasterizerColorSpace.Rgb)
        Return rasterizer.ConvertToImages()(0)
    End Function

    Private Sub ShowPage(ByVal intPage As Integer)
10:     On Error GoTo L0
20:     intCurrentPage = intPage
30:     If picPage.Image IsNot Nothing Then picPage.Image.Dispose()
40:     picPage.Image = RenderPage(intPage, 72, False)
50:     lblPage.Text = "Page " & intPage & " of " & intTotalPages
60:     cmdPrevious.Enabled = intPage > 1
70:     cmdNext.Enabled = intPage < intTotalPages
80:     Exit Sub
L0:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.ShowPage")
    End Sub

    Private Sub cmdPrevious_Click(sender As Object, e As EventArgs) Handles cmdPrevious.Click
        ShowPage(intCurrentPage - 1)
    End Sub

    Private Sub cmdNext_Click(sender As Object, e As EventArgs) Handles cmdNext.Click
        ShowPage(intCurrentPage + 1)
    End Sub

    ''' <summary>
    ''' The pages of the saved print range: the current page, all pages, or the custom list strPages
    ''' such as "1,3,5, 1-5" (pages outside the document are left out).
    ''' </summary>
    Private Function GetPrintPages(ByVal strPages As String) As List(Of Integer)
        Dim lstPages As New List(Of Integer)
        Select Case objUISettings.Print_Range
            Case 1
                For intPage As Integer = 1 To intTotalPages
                    lstPages.Add(intPage)
                Next
            Case 2
                For Each strPart As String In Split(strPages, ",")
                    Dim strBounds() As String = Split(Trim(strPart), "-")
                    If IsNumeric(strBounds(0)) And IsNumeric(strBounds(UBound(strBounds))) Then
                        For intPage As Integer = CInt(strBounds(0)) To CInt(strBounds(UBound(strBounds)))
                            If intPage >= 1 And intPage <= intTotalPages Then lstPages.Add(intPage)
                        Next
                    End If
                Next
            Case Else
                lstPages.Add(intCurrentPage)
        End Select
        Return lstPages
    End Function

    ''' <summary>
    ''' Asks for the print choices and prints the chosen pages; the window closes afterwards when
    ''' "Close after printing" is ticked.
    ''' </summary>
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
10:     On Error GoTo L0
20:     Dim fQuickPrint As New frmQuickPrint
30:     fQuickPrint.intCurrentPage = intCurrentPage
40:     If fQuickPrint.ShowDialog() = DialogResult.OK Then
50:         lstPrintPages = GetPrintPages(fQuickPrint.tbPages.Text)
60:         If lstPrintPages.Count = 0 Then
70:             MsgBox("There is no page to print in '" & fQuickPrint.tbPages.Text & "'", MsgBoxStyle.Information)
80:         Else
90:             PrintPages(fQuickPrint.cboPageSize.Text)
100:            If chkCloseDialogBox.Checked Then Me.DialogResult = DialogResult.OK
110:        End If
120:    End If
130:    fQuickPrint.Dispose()
140:    Exit Sub
L0:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.cmdPrint_Click")
    End Sub

    ''' <summary>
    ''' Prints lstPrintPages on the saved printer with the saved copies, collation, sides,
    ''' orientation and colour, on the paper named strPaperSize when the printer has it.
    ''' </summary>
    Private Sub PrintPages(ByVal strPaperSize As String)
10:     On Error GoTo L0
20:     Using objDocument As New pdfPrintDocument
30:         objDocument.DocumentName = fncGetFileName(PdfFile)
40:         With objDocument.PrinterSettings
50:             .PrinterName = objUISettings.Print_Printer
60:             .Copies = objUISettings.Print_Copies + 1
70:             .Collate = objUISettings.Print_Collate <> 0
80:             If objUISettings.Print_BothSidesOfPaper <> 0 And .CanDuplex Then .Duplex = Duplex.Vertical
90:             For Each objPaperSize As PaperSize In .PaperSizes
100:                If objPaperSize.Kind.ToString = strPaperSize Or objPaperSize.PaperName = strPaperSize Then objDocument.DefaultPageSettings.PaperSize = objPaperSize
110:            Next
120:        End With
130:        objDocument.DefaultPageSettings.Landscape = objUISettings.Print_Orientation <> 0
140:        objDocument.DefaultPageSettings.Color = objUISettings.Print_Grayscale = 0
150:        AddHandler objDocument.PrintPage, AddressOf PrintDocument_PrintPage
160:        intPrintIndex = 0
170:        objDocument.Print()
180:    End Using
190:    Exit Sub
L0:
200:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.PrintPages")
    End Sub

    ''' <summary>
    ''' Draws the next page of lstPrintPages as large as the margins allow, keeping its proportions.
    ''' </summary>
    Private Sub PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)
10:     On Error GoTo L0
20:     Using objImage As Image = RenderPage(lstPrintPages(intPrintIndex), 150, objUISettings.Print_Grayscale <> 0)
30:         Dim dblScale As Double = Math.Min(e.MarginBounds.Width / objImage.Width, e.MarginBounds.Height / objImage.Height)
40:         e.Graphics.DrawImage(objImage, e.MarginBounds.Left, e.MarginBounds.Top, CSng(objImage.Width * dblScale), CSng(objImage.Height * dblScale))
50:     End Using
60:     intPrintIndex += 1
70:     e.HasMorePages = intPrintIndex < lstPrintPages.Count
80:     Exit Sub
L0:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.PrintDocument_PrintPage")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmPrint_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo L0
20:     If Me.WindowState = FormWindowState.Normal Then
30:         objUISettings.Print_Form_Width = Me.Width
40:         objUISettings.Print_Form_Height = Me.Height
50:     End If
60:     objUISettings.Print_WindowState = IIf(Me.WindowState = FormWindowState.Maximized, 1, 0)
70:     objUISettings.Print_CloseDialogBox = IIf(chkCloseDialogBox.Checked, 1, 0)
80:     objUISettings.SavePrinterSettings()
90:     Exit Sub
L0:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPrint.frmPrint_FormClosing")
    End Sub
End Class
