''' <summary>
''' Saves the text of PdfFile's pages as text or HTML files in a chosen folder: one file for the
''' whole document, or one file per page. OpenPdfFile must succeed before the form is shown.
''' </summary>
Public Class frmPdfToText

    Public PdfFile As String = ""
    Public CorrectPassword As String = ""
    Private intTotalPages As Integer = 0
    Private pdfToText As New SelectPdf.PdfToText

    ''' <summary>
    ''' Loads the PDF, asking for its password when it has one. False when it can't be read.
    ''' </summary>
    Public Function OpenPdfFile(ByVal strPdfFile As String) As Boolean
10:     On Error GoTo L0
20:     If Not TryPasswordProtectedPDF_SelectPdf(pdfToText, strPdfFile, CorrectPassword, "") Then Return False
30:     intTotalPages = pdfToText.GetPageCount
40:     PdfFile = strPdfFile
50:     lblTitle.Text = "Convert PDF to Text - " & fncGetFileName(PdfFile) & " (" & intTotalPages & " Pages)"
60:     Return True
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToText.OpenPdfFile")
    End Function

    ''' <summary>
    ''' Restores the last format, page choice and folder; the folder of the PDF when none is saved.
    ''' </summary>
    Private Sub frmPdfToText_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo L0
20:     objUISettings.ReadUIPdfToText()
30:     optHtml.Checked = objUISettings.PdfToText_Format = 1
40:     optText.Checked = Not optHtml.Checked
50:     optFilePerPage.Checked = objUISettings.PdfToText_Pages = 1
60:     optOneFile.Checked = Not optFilePerPage.Checked
70:     tbFolder.Text = objUISettings.PdfToText_Folder
80:     If Not My.Computer.FileSystem.DirectoryExists(tbFolder.Text) Then tbFolder.Text = fncClearEndSlash(fncGetFolderPath(PdfFile))
90:     Exit Sub
L0:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToText_Load")
    End Sub

    Private Sub cmdChooseFolder_Click(sender As Object, e As EventArgs) Handles cmdChooseFolder.Click
        FBD.SelectedPath = tbFolder.Text
        If FBD.ShowDialog() = DialogResult.OK Then tbFolder.Text = FBD.SelectedPath
    End Sub

    ''' <summary>
    ''' Writes "&lt;name&gt;.txt" (or .htm) for the whole document, or "&lt;name&gt; - n.txt" for each
    ''' page n, into the chosen folder.
    ''' </summary>
    Private Sub cmdConvert_Click(sender As Object, e As EventArgs) Handles cmdConvert.Click
10:     On Error GoTo L0
20:     If Not My.Computer.FileSystem.DirectoryExists(Trim(tbFolder.Text)) Then
30:         lblWarning.Text = "Choose an existing folder to save the text in"
40:         Exit Sub
50:     End If
60:     SaveUISettings()
70:     If SavePdfAsTextFile(pdfToText, PdfFile, Trim(tbFolder.Text), optHtml.Checked, optOneFile.Checked, 1, intTotalPages) Then
80:         lblWarning.Text = "The text of " & intTotalPages & " pages is saved in " & Trim(tbFolder.Text)
90:     End If
100:    Exit Sub
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToText.cmdConvert_Click")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub SaveUISettings()
10:     On Error GoTo L0
20:     objUISettings.PdfToText_Format = IIf(optHtml.Checked, 1, 0)
30:     objUISettings.PdfToText_Pages = IIf(optFilePerPage.Checked, 1, 0)
40:     objUISettings.PdfToText_Folder = Trim(tbFolder.Text)
50:     objUISettings.SaveUIPdfToText()
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToText.SaveUISettings")
    End Sub

    Private Sub frmPdfToText_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveUISettings()
    End Sub
End Class
