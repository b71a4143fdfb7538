' Lets the user preview a PDF or image, run OCR on it, and save the recognized result as a
' searchable PDF, a Word document or a text file. On load, the language list is filled from the
' .traineddata files next to the executable. A one-shot timer then opens the source: PDFs are
' counted with GemBox and rendered one page at a time through a SelectPdf rasterizer, multipage
' TIFFs are first converted into a temporary PDF that is rendered the same way, and any other file
' is shown as a single image. The displayed page number lives in picPage.Tag, which the navigation
' handlers read and NavigateToPage writes. Each save button runs GemBox OCR on the temporary TIFF
' PDF when one exists and otherwise on the source file, and the temporary file is deleted when the
' form closes.
Imports GemBox.Pdf
Imports GemBox.Pdf.Ocr
Imports SelectPdf
Imports System.IO

Public Class frmOCR
  ''' <summary>
  ''' Must be set before the form loads, because Load shows its name and the timer tick opens it.
  ''' </summary>
  Public SourceFile As String = ""

  'Page view globals
  Private rasterizer_view_Page As PdfRasterizer = Nothing
  ''' <summary>
  ''' Page count of the PDF or converted TIFF. It stays 0 for single images, so NavigateToPage then
  ''' rejects every page number.
  ''' </summary>
  Private intTotalPdfPages As Integer = 0
  ''' <summary>
  ''' Path of the PDF built from a multipage TIFF. When it is non-empty, both rendering and OCR use
  ''' it instead of SourceFile, and closing the form deletes it.
  ''' </summary>
  Private strTempTiffPdf As String = ""

  'Pan/Scroll globals
  Private m_PanStartPoint As New Point

  Private Sub frmOCR_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    On Error GoTo L0

    ' Each traineddata file name without its extension is taken as a language code and turned into
    ' a display name for the combo box.
    Dim strTesseractDataPath As String = fncClearEndSlash(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(My.Application.GetType()).Location)) & "\ocr_data"
    If My.Computer.FileSystem.DirectoryExists(strTesseractDataPath) Then
      Dim entries As String() = System.IO.Directory.GetFiles(strTesseractDataPath, "*.traineddata", System.IO.SearchOption.TopDirectoryOnly)
      For Each traineddata As String In entries

        cboLangs.Items.Add(GetLangNameFromCode(GetFileNameWithoutExtension(fncGetFileName(traineddata))))

      Next
    End If

    lblFile.Text = fncGetFileName(Me.SourceFile)
    ' This only selects an entry if a matching display name was added above.
    cboLangs.SelectedItem = "English"
    Me.Text = "OCR to PDF, Word, Text"

    ' Opening the document is deferred to the timer so the form is shown before the slower load
    ' work starts.
    timer_load.Enabled = True

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOCR.frmOCR_Load")
  End Sub

  ''' <summary>
  ''' Renders exactly one page at 96 DPI into picPage and records it as the current page. Numbers
  ''' outside 1..intTotalPdfPages are silently ignored, so callers can pass current±1 without
  ''' checking bounds.
  ''' </summary>
  Private Sub NavigateToPage(ByVal intPageNumber As Integer)
    On Error GoTo L0
    Dim intStartPage As Integer
    Dim intEndPage As Integer

    ' With intTotalPdfPages still 0, every call stops here, so the rasterizer is never touched
    ' before it exists.
    If intPageNumber <= 0 Then Exit Sub
    If intPageNumber > intTotalPdfPages Then Exit Sub

    intStartPage = intPageNumber
    intEndPage = intPageNumber

    ' Tag must be written before updatePageCounter, which reads the page number back from it.
    Me.picPage.Tag = CStr(intStartPage)
    updatePageCounter()

    Dim imgs As Image() = Nothing

    rasterizer_view_Page.StartPageNumber = intStartPage
    rasterizer_view_Page.EndPageNumber = intEndPage
    rasterizer_view_Page.Resolution = 96
    rasterizer_view_Page.ImagesFormat = PDF_PAGE_FORMAT
    rasterizer_view_Page.ColorSpace = PdfRasterizerColorSpace.RGB

    imgs = rasterizer_view_Page.ConvertToImages()
    ' The previous image is disposed only after the new one is assigned, so the picture box never
    ' holds a disposed image while its GDI+ resources are released.
    Dim oldImage As Image = picPage.Image
    picPage.Image = imgs(0)
    If oldImage IsNot Nothing Then oldImage.Dispose()
    imgs = Nothing

    Me.picPage.Focus()

    ' Re-fits the new page according to the original-size check box.
    subAdjustImageInViewer()

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.NavigateToPage")
  End Sub

  ''' <summary>
  ''' The document is recognized into a temporary PDF, and that PDF is then converted to .docx at
  ''' the chosen path.
  ''' </summary>
  Private Sub cmdSaveAsWord_Click(sender As Object, e As System.EventArgs) Handles cmdSaveAsWord.Click
    On Error GoTo L0
    If IsValidCall() = False Then Exit Sub

    Dim strTempOutputPdf As String = ""
    Dim strFullOutputFile As String = ""
    Dim blnContinue As Boolean = True

    ' Proposes the source name with a .ocr.docx suffix, e.g. "scan.pdf" becomes "scan.ocr.docx".
    Me.SFD.FileName = GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.docx"
    Me.SFD.Filter = "Word Document (*.docx)|*.docx"
    If objUISettings.FolderDestinationFolder <> "" Then
      Me.SFD.InitialDirectory = objUISettings.FolderDestinationFolder
    End If

    If Me.SFD.ShowDialog() = DialogResult.OK Then
      If Me.SFD.FileName <> "" Then
        strFullOutputFile = EnsureFileExtension(Me.SFD.FileName, ".docx")

        ' Remembers the chosen folder so the next save dialog opens there.
        objUISettings.FolderDestinationFolder = fncGetFolderPath(strFullOutputFile)
        objUISettings.SaveUICommon()
      Else
        blnContinue = False
      End If
    Else
      blnContinue = False
    End If

    If blnContinue = False Then Exit Sub

    ' Locks the inputs while OCR runs; every exit after this point, including the error label,
    ' re-enables them.
    OCR_in_Process(True)

    Dim opts As New OcrReadOptions
    opts.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

    Dim strLangCode As String = ""
    ' Only the single selected language is passed to the OCR engine.
    strLangCode = GetLangCodeFromName(cboLangs.SelectedItem)

    opts.Languages.Add(strLangCode)

    Dim strInputFile As String = ""
    If strTempTiffPdf <> "" Then
      strInputFile = strTempTiffPdf
    Else
      strInputFile = SourceFile
    End If

    ' A random 7-character name keeps repeated runs from colliding in the temp folder.
    Using document = OcrReader.Read(strInputFile, opts)
      strTempOutputPdf = GetTempFile(GenerateRandomString(7) & ".pdf")
      document.Save(strTempOutputPdf)
    End Using

    If My.Computer.FileSystem.FileExists(strTempOutputPdf) Then
      If SavePdfToDocx(strTempOutputPdf, strFullOutputFile) = True Then
        DisplayMessageInfoPopupOnly("OCR Of '" & fncGetFileName(Me.SourceFile) &
                                    "' to Word document successful and saved as '" & fncGetFileName(strFullOutputFile) & "'")

      End If

      ' From here on errors are ignored, so a failed delete cannot reach the handler and the
      ' controls are still re-enabled below.
      On Error Resume Next
      DeleteFileIOWithoutConfirmation(strTempOutputPdf)
      Err.Clear()
    End If

    OCR_in_Process(False)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOCR.OcrToWord")
    ' Runs after the error is reported so the form is not left locked after a failed OCR.
    OCR_in_Process(False)
  End Sub

  ''' <summary>
  ''' Shared busy toggle for the OCR handlers: True disables the inputs and shows the warning label,
  ''' and False reverses this.
  ''' </summary>
  Private Sub OCR_in_Process(ByVal blnFlag)
    Me.cboLangs.Enabled = Not blnFlag
    Me.cmdSaveAsPdf.Enabled = Not blnFlag
    Me.cmdSaveAsWord.Enabled = Not blnFlag
    Me.cmdExit.Enabled = Not blnFlag
    Me.lblWarning.Visible = blnFlag

  End Sub
  ''' <summary>
  ''' Unlike the Word and text paths, this one saves the OCR result directly to the chosen file with
  ''' no intermediate PDF.
  ''' </summary>
  Private Sub cmdSaveAsPdf_Click(sender As Object, e As System.EventArgs) Handles cmdSaveAsPdf.Click
    On Error GoTo L0

    If IsValidCall() = False Then Exit Sub

    Dim strOutputPdf As String = ""
    Dim blnContinue As Boolean = True

    Me.SFD.FileName = GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.pdf"
    Me.SFD.Filter = "PDF Document (*.pdf)|*.pdf"
    If objUISettings.FolderDestinationFolder <> "" Then
      Me.SFD.InitialDirectory = objUISettings.FolderDestinationFolder
    End If

    If Me.SFD.ShowDialog() = DialogResult.OK Then
      If Me.SFD.FileName <> "" Then
        strOutputPdf = EnsurePDFExtension(Me.SFD.FileName)

        objUISettings.FolderDestinationFolder = fncGetFolderPath(strOutputPdf)
        objUISettings.SaveUICommon()
      Else
        blnContinue = False
      End If
    Else
      blnContinue = False
    End If

    If blnContinue = False Then Exit Sub

    OCR_in_Process(True)
    Dim opts As New OcrReadOptions
    opts.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

    Dim strLangCode As String = ""
    strLangCode = GetLangCodeFromName(cboLangs.SelectedItem)

    opts.Languages.Add(strLangCode)

    Dim strInputFile As String = ""
    If strTempTiffPdf <> "" Then
      strInputFile = strTempTiffPdf
    Else
      strInputFile = SourceFile
    End If

    Using document = OcrReader.Read(strInputFile, opts)
      document.Save(strOutputPdf)
    End Using

    OCR_in_Process(False)

    ' Success is reported only if the output file actually exists.
    If My.Computer.FileSystem.FileExists(strOutputPdf) Then
      DisplayMessageInfoPopupOnly("OCR of '" & fncGetFileName(Me.SourceFile) & "' to PDF document successful and saved as '" & fncGetFileName(strOutputPdf) & "'")
    End If

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOCR.OcrToPdf")
    OCR_in_Process(False)
  End Sub

  ''' <summary>
  ''' Same flow as the Word export, but the temporary OCR PDF is converted to plain text by
  ''' SavePdfToTxt.
  ''' </summary>
  Private Sub cmdSaveAsTxt_Click(sender As Object, e As System.EventArgs) Handles cmdSaveAsTxt.Click
    On Error GoTo L0

    If IsValidCall() = False Then Exit Sub

    Dim strTempOutputPdf As String = ""
    Dim strFullOutputFile As String = ""
    Dim blnContinue As Boolean = True

    Me.SFD.FileName = GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.txt"
    Me.SFD.Filter = "TXT Document (*.txt)|*.txt"
    If objUISettings.FolderDestinationFolder <> "" Then
      Me.SFD.InitialDirectory = objUISettings.FolderDestinationFolder
    End If

    If Me.SFD.ShowDialog() = DialogResult.OK Then
      If Me.SFD.FileName <> "" Then
        strFullOutputFile = EnsureFileExtension(Me.SFD.FileName, ".txt")

        objUISettings.FolderDestinationFolder = fncGetFolderPath(strFullOutputFile)
        objUISettings.SaveUICommon()
      Else
        blnContinue = False
      End If
    Else
      blnContinue = False
    End If

    If blnContinue = False Then Exit Sub

    OCR_in_Process(True)

    Dim opts As New OcrReadOptions
    opts.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

    Dim strLangCode As String = ""
    strLangCode = GetLangCodeFromName(cboLangs.SelectedItem)

    opts.Languages.Add(strLangCode)

    Dim strInputFile As String = ""
    If strTempTiffPdf <> "" Then
      strInputFile = strTempTiffPdf
    Else
      strInputFile = SourceFile
    End If

    Using document = OcrReader.Read(strInputFile, opts)
      strTempOutputPdf = GetTempFile(GenerateRandomString(7) & ".pdf")
      document.Save(strTempOutputPdf)
    End Using

    If My.Computer.FileSystem.FileExists(strTempOutputPdf) Then
      If SavePdfToTxt(strTempOutputPdf, strFullOutputFile, "") = True Then
        DisplayMessageInfoPopupOnly("OCR Of '" & fncGetFileName(Me.SourceFile) &
                                    "' to TXT document successful and saved as '" & fncGetFileName(strFullOutputFile) & "'")

      End If

      ' A failure to delete the temporary PDF is swallowed so it never hides a successful export.
      On Error Resume Next
      DeleteFileIOWithoutConfirmation(strTempOutputPdf)
      Err.Clear()
    End If

    OCR_in_Process(False)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOCR.OcrToPdf")
    OCR_in_Process(False)
  End Sub

  Private Sub cmdExit_Click(sender As Object, e As System.EventArgs) Handles cmdExit.Click
    Me.Close()
  End Sub
  Private Sub picPage_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
      Handles picPage.MouseDown
    On Error GoTo L0
    ' Stores the grab point in picPage coordinates; MouseMove measures the drag from it.
    m_PanStartPoint = New Point(e.X, e.Y)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.pb1_MouseDown")
  End Sub

  Private Sub picPage_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
      Handles picPage.MouseMove
    On Error GoTo L0
    If (e.Button = Windows.Forms.MouseButtons.Left) Then
      Dim DeltaX As Integer = (m_PanStartPoint.X - e.X)
      Dim DeltaY As Integer = (m_PanStartPoint.Y - e.Y)

      ' AutoScrollPosition reads back as negative offsets but is set with positive ones, so
      ' subtracting the read value adds the drag to the current offset. For example, scrolled to
      ' 100 (read as -100) and dragged 30 px left gives DeltaX 30 and a new X of 30 - (-100) =
      ' 130.
      panelMain.AutoScrollPosition =
          New Point((DeltaX - panelMain.AutoScrollPosition.X),
                    (DeltaY - panelMain.AutoScrollPosition.Y))
    End If

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.pb1_MouseMove")
  End Sub
  ''' <summary>
  ''' Scrolls back to the origin and centres the picture on each axis where it is smaller than the
  ''' panel.
  ''' </summary>
  Private Sub AdjustDisplayPDFs()
    On Error GoTo L0

    Me.picPage.Cursor = Cursors.Hand

    panelMain.HorizontalScroll.Value = 0
    panelMain.VerticalScroll.Value = 0

    If picPage.Width >= panelMain.Width Then
      picPage.Left = 0
    Else
      ' For example, an 800 px panel and a 600 px image give Left = 100. An odd difference gives a
      ' Double, which is rounded on assignment.
      picPage.Left = (panelMain.Width - picPage.Width) / 2
    End If

    If picPage.Height >= panelMain.Height Then
      picPage.Top = 0
    Else
      picPage.Top = (panelMain.Height - picPage.Height) / 2
    End If

    panelMain.Invalidate()

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.AdjustDisplayPDFs")

  End Sub

  Private Sub chkOriginalSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalSize.CheckedChanged
    subAdjustImageInViewer()
  End Sub

  ''' <summary>
  ''' Original size lets the image dictate the box size. Otherwise GetThumbailSize fits it into the
  ''' panel minus a 10 px margin; note that height and width are passed in that order but come back
  ''' as width then height.
  ''' </summary>
  Private Sub subAdjustImageInViewer()
    On Error GoTo L0

    If chkOriginalSize.Checked = True Then
      picPage.SizeMode = PictureBoxSizeMode.AutoSize
    Else
      Dim intHeight As Integer
      Dim intWidth As Integer
      GetThumbailSize(picPage.Image, panelMain.Height - 10, panelMain.Width - 10, intWidth, intHeight)
      picPage.Width = intWidth
      picPage.Height = intHeight
      picPage.SizeMode = PictureBoxSizeMode.StretchImage
    End If

    AdjustDisplayPDFs()

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewPage.chkOriginalSize_CheckedChanged")

  End Sub

  Private Sub cmdFirst2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFirst2.Click
    On Error GoTo L0
    NavigateToPage(1)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.cmdFirst_Click")
  End Sub

  Private Sub cmdPrevious2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious2.Click
    On Error GoTo L0

    ' Relies on Tag holding the current page. Page 0 is rejected by NavigateToPage, so Previous on
    ' page 1 does nothing.
    NavigateToPage(CInt(Me.picPage.Tag) - 1)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.cmdPrevious_Click")
  End Sub

  Private Sub cmdNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext2.Click
    On Error GoTo L0

    ' Past the last page, NavigateToPage ignores the request.
    NavigateToPage(CInt(Me.picPage.Tag) + 1)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.cmdNext_Click")
  End Sub

  Private Sub cmdLast2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLast2.Click
    On Error GoTo L0

    NavigateToPage(intTotalPdfPages)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.cmdLast_Click")
  End Sub

  Private Sub updatePageCounter()
    On Error GoTo L0
    Dim intPageNumber As Integer = 0

    intPageNumber = CInt(Me.picPage.Tag)
    ' Shows the position as, for example, "3 / 10".
    Me.cboPages2.Text = CStr(intPageNumber) & " / " & CStr(intTotalPdfPages)
    UpdateNavigationButtons(intPageNumber)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.updatePageCounter")
  End Sub

  ''' <summary>
  ''' All four buttons are re-enabled first, and then only those that would leave the range are
  ''' disabled.
  ''' </summary>
  Private Sub UpdateNavigationButtons(ByVal intPageNumber As Integer)
    On Error GoTo L0

    cmdFirst2.Enabled = True
    cmdPrevious2.Enabled = True
    cmdLast2.Enabled = True
    cmdNext2.Enabled = True

    ' On a one-page document this first branch matches, so Next and Last stay enabled, but the
    ' toolbar is hidden below anyway.
    If intPageNumber = 1 Then
      cmdFirst2.Enabled = False
      cmdPrevious2.Enabled = False
    ElseIf intPageNumber = intTotalPdfPages Then
      cmdLast2.Enabled = False
      cmdNext2.Enabled = False
    End If

    ' Navigation is hidden for single-page documents and single images.
    If intTotalPdfPages <= 1 Then
      tbNvaigation.Visible = False
    End If

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.UpdateNavigationButtons")
  End Sub

  Private Sub cboPages2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPages2.SelectedIndexChanged
    On Error GoTo L0

    ' Items are 1..N, so the zero-based index plus one is the page number. When no item is
    ' selected, the index is -1 and the call becomes NavigateToPage(0), which returns at once.
    NavigateToPage(Me.cboPages2.SelectedIndex + 1)

    Exit Sub
L0:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmViewer.cboPages2_SelectedIndexChanged")
  End Sub

  Private Sub cboPages2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboPages2.KeyPress
    AllowOnlyNumericInTextBox(e.KeyChar)
  End Sub

  Private Sub frmOCR_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    ' Errors are ignored so that cleanup can never block closing the form.
    On Error Resume Next

    If Me.strTempTiffPdf <> "" Then

      DeleteFileIOWithoutConfirmation(strTempTiffPdf)
    End If
    Err.Clear()
  End Sub

  Private Sub timer_load_Tick(sender As Object, e As System.EventArgs) Handles timer_load.Tick
    On Error GoTo L2
    Dim docTotalPages As GemBox.Pdf.PdfDocument
    Dim strPDFPassword As String
    ' Disabled first so the load work runs only once.
    Me.timer_load.Enabled = False

    If IsPdfFile(SourceFile) = True Then
      docTotalPages = Nothing
      strPDFPassword = ""

      ' strPDFPassword is passed on to the SelectPdf loader below, so both libraries open the file
      ' with it.
      If TryPasswordProtectedPDF(docTotalPages, SourceFile, strPDFPassword, True) = True Then
        intTotalPdfPages = docTotalPages.Pages.Count

        ' GemBox is used here only for the page count; rendering goes through SelectPdf.
        docTotalPages.Close()
        docTotalPages = Nothing

        Me.cboPages2.Items.Clear()
        For i As Integer = 1 To intTotalPdfPages
          With Me.cboPages2
            .Items.Add(i)
          End With
        Next
        rasterizer_view_Page = New PdfRasterizer

        ' If the rasterizer cannot open the file, the tick ends early and picPage is never made
        ' visible.
        If TryPasswordProtectedPDF_selectPdf(rasterizer_view_Page, SourceFile, strPDFPassword, "") = False Then Exit Sub

        NavigateToPage(1)
      End If
    Else
      If IsTIFFMultiPage(SourceFile, 0) = True Then
        Me.strTempTiffPdf = GetTempFile(GenerateRandomString(7) & ".pdf")
        ' The page count of the generated PDF comes back through the last argument.
        If ConvertMultipageTifftoPdf(Me.SourceFile, Me.strTempTiffPdf, -2, -2, "",
                                     intTotalPdfPages) = True Then
          If My.Computer.FileSystem.FileExists(Me.strTempTiffPdf) Then
            Me.cboPages2.Items.Clear()
            For i As Integer = 1 To intTotalPdfPages
              With Me.cboPages2
                .Items.Add(i)
              End With
            Next
            rasterizer_view_Page = New PdfRasterizer

            If TryPasswordProtectedPDF_selectPdf(rasterizer_view_Page, Me.strTempTiffPdf, "", "") = False Then Exit Sub

            NavigateToPage(1)
          End If
        Else
          ' Clearing the path makes OCR fall back to the source file and leaves nothing for
          ' Closing to delete; the file is then shown as a single image.
          Me.strTempTiffPdf = ""
          GoTo L0
        End If
      Else
L0:
        Me.tbNvaigation.Visible = False
        ' Any file that is not a PDF and not a multipage TIFF is loaded as a single image, with no
        ' page navigation.
        Me.picPage.Image = System.Drawing.Image.FromFile(Me.SourceFile)
        subAdjustImageInViewer()
      End If
    End If
    Me.picPage.Visible = True

    Exit Sub
L2:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOCR.timer_load_Tick")

  End Sub
End Class
