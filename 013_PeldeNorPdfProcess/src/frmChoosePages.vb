' Lets the user choose which pages of each queued PDF to keep before merging, then rewrites the
' files with only those pages. Load turns the CRLF list in strPDFFiles into lvFiles rows and
' selects the first one. Each selection change runs ResetAll, which stores the checked pages of
' the file being shown, and then starts BackgroundWorker1. The worker opens the file with
' GemBox.Pdf to count its pages and fill lvPages, then renders thumbnails with SelectPdf in
' batches of up to 300 pages. dicPages and dicPdfFiles carry each file's page choice and working
' password from that viewing to cmdInsert_Click, which writes the files and rebuilds strPDFFiles
' and strSourceFiles for the caller.
Imports PeldeNor.PdfHelper
Imports GemBox.Pdf

''' <summary>
''' The caller fills strPDFFiles before showing the form. After an OK result it reads strPDFFiles
''' and strSourceFiles back, both rebuilt in the final queue order.
''' </summary>
Public Class frmChoosePages
    ''' <summary>
    ''' Input and output list of paths, one per CRLF line. A ".PASSWORD" suffix marks a protected
    ''' file, and the save adds it back only for marked files it did not rewrite.
    ''' </summary>
    Public strPDFFiles As String
    ''' <summary>
    ''' Output only: display names in queue order, with ".pdf.tmp" shown as ".pdf", built by the
    ''' save.
    ''' </summary>
    Public strSourceFiles As String
    ''' <summary>
    ''' Set by the loader while it fills lvPages and cleared on completion. While True, a new file
    ''' selection is ignored rather than restarting the worker.
    ''' </summary>
    Dim blnLoading As Boolean = False
    ''' <summary>
    ''' Password of the file currently being opened. It is reset per file and refilled from
    ''' dicPdfFiles by both the loader and the save.
    ''' </summary>
    Public OpenPassword As String = ""
    ''' <summary>
    ''' Page count of the file being loaded. It sets how many lvPages items are made and how the
    ''' batches are sized.
    ''' </summary>
    Dim intTotalPdfPages As Integer = 0
    ''' <summary>
    ''' Path whose pages lvPages currently shows. ResetAll uses it to know which dicPages entry
    ''' receives the checked pages, so it must change only after ResetAll runs.
    ''' </summary>
    Dim strLoadedPdfFile As String = ""
    ''' <summary>
    ''' Set when closing is deferred because the worker is busy. RunWorkerCompleted then closes the
    ''' form.
    ''' </summary>
    Dim blnCloseWhenDone As Boolean = False
    ''' <summary>
    ''' Maps path to a Collection of checked 1-based page numbers, keyed by their text. Nothing
    ''' means the file was never shown: the save then passes it through unchanged. An empty
    ''' Collection means every page was unchecked: the save drops the file.
    ''' </summary>
    Dim dicPages As New Dictionary(Of String, Collection)
    ''' <summary>
    ''' Maps path to the non-empty password that opened it. Later loads and the save reuse it.
    ''' </summary>
    Dim dicPdfFiles As New Dictionary(Of String, String)

    ''' <summary>
    ''' Each line has ".PASSWORD" stripped and recorded as Tag "P". The full path becomes the row
    ''' Name, which is the key for dicPages and RemoveByKey. For example, "x.pdf.tmp.PASSWORD" gives
    ''' path "x.pdf.tmp", text "x.pdf" and Tag "P". A path listed twice makes dicPages.Add throw,
    ''' which ends the load in the error handler. The saved size is raised to at least 700 by 500,
    ''' and a saved state of 0 means Normal, anything else Maximized.
    ''' </summary>
    Private Sub frmChoosePages_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo L0
20:     mSettings.objUISettings.ReadUIChoosePages()
30:     SetupToolTips()

40:     Dim arrFiles As Object = Split(strPDFFiles, vbCrLf)

50:     Dim item As ListViewItem = Nothing
60:     Dim pdfItems As New List(Of ListViewItem)
70:     Dim Password As String = ""
80:     Dim Tag As String = ""
90:     For Each strPDFFile As String In arrFiles
100:        Tag = ""
110:        If InStr(strPDFFile, ".PASSWORD") > 0 Then
120:            Tag = "P"
130:        End If
140:        strPDFFile = Replace(strPDFFile, ".PASSWORD", "")
150:        item = New ListViewItem(New String() {Replace(mFileHandling.fncGetFileName(strPDFFile), ".pdf.tmp", ".pdf")})
160:        item.ImageKey = "pdf"
170:        item.Name = strPDFFile
180:        item.Checked = True
190:        item.Tag = Tag
200:        pdfItems.Add(item)
210:        dicPages.Add(strPDFFile, Nothing)
220:    Next
230:    If pdfItems.Count > 0 Then
240:        '--ALL IMAGES of FIRST PDF IS LOADED AUTOMATICALLY -2019-01-01
250:        lvFiles.Items.AddRange(pdfItems.ToArray)
260:        strLoadedPdfFile = lvFiles.Items(0).Name
270:        lvFiles.Items.Item(0).Selected = True
280:    End If
290:    Dim frmWidth As Integer = mSettings.objUISettings.ChoosePages_Form_Width
300:    Dim frmHeight As Integer = mSettings.objUISettings.ChoosePages_Form_Height
310:    If frmWidth < 700 Then frmWidth = 700
320:    If frmHeight < 500 Then frmHeight = 500
330:    Me.Width = frmWidth
340:    Me.Height = frmHeight

350:    If mSettings.objUISettings.ChoosePages_WindowState = 0 Then
360:        Me.WindowState = FormWindowState.Normal
370:    Else
380:        Me.WindowState = FormWindowState.Maximized
390:    End If
400:    Exit Sub
' Reports the error with the failing numbered line from Erl. The rest of the setup is skipped.
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.Load")
    End Sub

    Private Sub SetupToolTips()
10:     On Error GoTo L0
60:     With TT
80:        .SetToolTip(cbRemove, "Remove the selected files from the queue")
90:        .SetToolTip(cbUp, "Move the selected files up one level In the queue")
100:        .SetToolTip(cbDown, "Move the selected files down one level In the queue")
110:        .SetToolTip(lvFiles, "The queue list With the chosen files for merging into one PDF file")
120:        .SetToolTip(lvPages, "The thumbnail view of all the pages of the selected PDF file with checkboxes.")
130:    End With
210:    TT.SetToolTip(Me.cmdSave, "Click this To Continue With the Action Plan")
220:    TT.SetToolTip(Me.cmdCancel, "Cancel this Action plan And Exit the Application")
230:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.SetupToolTips")
    End Sub

    ''' <summary>
    ''' Changing the selection raises this event once with nothing selected, hence the early exit.
    ''' ResetAll must run before strLoadedPdfFile changes so the checks go to the previous file.
    ''' Save and Cancel stay disabled until RunWorkerCompleted.
    ''' </summary>
    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
10:     On Error GoTo L0
20:     If (Me.lvFiles.SelectedItems.Count = 0) Then
30:         Exit Sub
40:     End If
50:     If blnLoading = True Then
60:         Exit Sub
70:     End If

80:     ResetAll()
90:     cmdCancel.Enabled = False
100:    cmdSave.Enabled = False
110:    Me.pb.Visible = True
120:    strLoadedPdfFile = Me.lvFiles.SelectedItems(0).Name
130:    Me.BackgroundWorker1.RunWorkerAsync()
140:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.lvFiles_ItemSelectionChanged")
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The event args are passed on so the loader can flag cancellation.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo L0

50:     Dim title = "Processing " & Replace(mFileHandling.fncGetFileName(strLoadedPdfFile), ".pdf.tmp", ".pdf") & "..."
190:    Call loadPagesThumbnailsFromPdfFile(strLoadedPdfFile, e)

320:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The value is pages finished and the maximum is the total page count.
    ''' For example, 300 of 750 puts "(40 %)" in the title.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo L0
20:     If TypeOf e.UserState Is mFileHandling.ProgressDialogUpdate Then
30:         Dim dialogState As mFileHandling.ProgressDialogUpdate = e.UserState
40:         lblCaption.Text = dialogState.Text
50:         pb.Maximum = dialogState.Maximum
60:         pb.Value = e.ProgressPercentage
70:         Me.Text = "Progress Status (" & CInt(pb.Value / pb.Maximum * 100) & " %)"
90:     End If
100:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' Also clears blnLoading when the loader left early, such as after an invalid password,
    ''' because the loader resets it only on the rendering path.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
10:     On Error GoTo L0
20:     cmdCancel.Enabled = True
30:     cmdSave.Enabled = True
40:     pb.Visible = False
45:     blnLoading = False
        ' This handler runs after the worker has stopped being busy, so the second Close passes
        ' FormClosing and saves settings.
        If blnCloseWhenDone Then Me.Close()
50:     Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.BackgroundWorker1_RunWorkerCompleted")
    End Sub

    ''' <summary>
    ''' A checked row at index 0 and one at index 2 become the Collection {1, 3}. Nothing is saved
    ''' when lvPages is empty, so the old choice remains. The ContainsKey test keeps a file removed
    ''' by cbRemove from being added back.
    ''' </summary>
    Private Sub ResetAll()
10:     On Error GoTo L0
        '------------ SAVED FIRST
20:     If strLoadedPdfFile <> "" Then
30:         Dim pagesList As New Collection
40:         If lvPages.Items.Count > 0 Then
50:             For Each itm As ListViewItem In lvPages.CheckedItems
60:                 pagesList.Add(itm.Index + 1, itm.Index + 1)
70:             Next
80:             If dicPages.ContainsKey(strLoadedPdfFile) Then
90:                 dicPages(strLoadedPdfFile) = pagesList
100:             End If
110:         End If
120:     End If

130:     If lvPages.Items.Count > 0 Then
140:         lvPages.Items.Clear()
150:     End If
160:     If Me.ilPages.Images.Count > 0 Then
170:         Me.ilPages.Images.Clear()
180:     End If

200:    Me.pb.Visible = BackgroundWorker1.IsBusy
210:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.ResetAll")
    End Sub


    ''' <summary>
    ''' Opens the file with GemBox.Pdf only to count pages. If that fails, "Invalid Password" is
    ''' shown and no pages are listed. A file seen for the first time gets every page checked. Rows
    ''' start with the "empty" key on ilBlank before rendering. For 750 pages there are
    ''' ceiling(750/300) = 3 batches: pages 1-300, 301-600 and 601-750. Progress is reported before
    ''' each batch as 300, 600 and 750 of 750. Cancellation is checked only between batches. A
    ''' zero-page file runs no batch.
    ''' </summary>
    Private Sub loadPagesThumbnailsFromPdfFile(ByVal LoadedPdfFile As String, e As System.ComponentModel.DoWorkEventArgs)
10:     On Error GoTo L0
20:     blnLoading = True
30:     Dim pagesList As Collection = dicPages(LoadedPdfFile)
40:     Dim StartPage As Integer = 1
50:     Dim EndPage As Integer = 0
60:     Me.OpenPassword = ""
70:     If dicPdfFiles.ContainsKey(LoadedPdfFile) = True Then
80:         Me.OpenPassword = dicPdfFiles(LoadedPdfFile)
90:     End If

100:    Dim pdfDoc As PdfDocument = Nothing
        ' Created only after GemBox.Pdf has opened the file. It is ByRef in LoadPagesInBatch, so a
        ' rasterizer recreated there is the one later batches use.
        Dim rasterizer As SelectPdf.PdfRasterizer
130:    If mPDF.TryPasswordProtectedPDF(pdfDoc, LoadedPdfFile, Me.OpenPassword, False) = False Then
140:        Me.Invoke(New Action(Of Control, String)(AddressOf SetControlText), Me.lblWarning, "Invalid Password")
150:    Else
160:        If Me.OpenPassword <> "" Then
170:            If dicPdfFiles.ContainsKey(LoadedPdfFile) = False Then
180:                dicPdfFiles.Add(LoadedPdfFile, Me.OpenPassword)
190:            End If
200:        End If
210:        intTotalPdfPages = pdfDoc.Pages.Count
220:        If pagesList Is Nothing Then
230:            pagesList = New Collection
240:            For i As Integer = 1 To intTotalPdfPages
250:                pagesList.Add(i, i)
260:            Next
270:            dicPages.Item(LoadedPdfFile) = pagesList
280:        End If

290:        pdfDoc.Close()
300:        pdfDoc = Nothing

310:        Me.Invoke(New Action(Of ImageList)(AddressOf SetPagesImageList), Me.ilBlank)
320:        Dim item As ListViewItem = Nothing
330:        Dim pdfItems As New List(Of ListViewItem)
340:        For i As Integer = 1 To intTotalPdfPages
350:            item = New ListViewItem(New String() {i.ToString})
360:            item.ImageKey = "empty"
370:            item.Name = i
380:            If pagesList.Contains(i.ToString) = True Then
390:                item.Checked = True
400:            End If
410:            pdfItems.Add(item)
420:        Next
430:        Me.Invoke(New Action(Of ListViewItem())(AddressOf Me.lvPages.Items.AddRange), New Object() {pdfItems.ToArray})
440:        pdfItems.Clear()
450:        pdfItems = Nothing

460:        rasterizer = New SelectPdf.PdfRasterizer
470:        Dim strNewPassword As String = ""
480:        If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, LoadedPdfFile, Me.OpenPassword, strNewPassword) = False Then
500:        Else
510:            Me.Invoke(New Action(Of Control, Boolean)(AddressOf SetControlVisible), Me.pb, True)

540:            Dim intBatchCounter1 As Decimal = intTotalPdfPages / 300
550:            Dim counter As Integer = System.Convert.ToInt32(Decimal.Ceiling(intBatchCounter1))
560:            Dim counter2 As Integer = 0
570:            Dim counter3 As Integer = 0
580:            Dim DialogMessage As String = ""

                '-- LoadPagesInBatch() converts the pages into images in batches of maximum 300 pages
600:            For count As Integer = 1 To counter

610:                If BackgroundWorker1.CancellationPending Then
620:                    e.Cancel = True
630:                    Exit For
640:                End If

660:                If counter = 1 Then
670:                    counter3 = intTotalPdfPages
680:                ElseIf count = counter Then
690:                    counter3 = intTotalPdfPages - (300 * (count - 1))
700:                Else
710:                    counter3 = 300
720:                End If

730:                DialogMessage = "Please Wait... Generating Thumbnail Pages : " & counter2 + counter3 & " of " & intTotalPdfPages
740:                BackgroundWorker1.ReportProgress(counter2 + counter3, New mFileHandling.ProgressDialogUpdate(DialogMessage, intTotalPdfPages))
750:                StartPage = EndPage + 1
760:                EndPage += counter3
770:                If LoadPagesInBatch(LoadedPdfFile, rasterizer, StartPage, EndPage, counter2) = True Then
780:                    Exit For
790:                End If
820:            Next
830:            Me.Invoke(New Action(Of Control, String)(AddressOf SetControlText), Me.lblCaption, Replace(mFileHandling.fncGetFileName(LoadedPdfFile), ".pdf.tmp", ".pdf") & " (" & intTotalPdfPages & " pages)")

840:            blnLoading = False
850:        End If
        End If
870:    rasterizer = Nothing
880:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.loadPagesThumbnail2")
    End Sub

    ''' <summary>
    ''' Renders pages StartPage to EndPage and adds them to ilPages. Each image is keyed by its
    ''' running index intImageKey, which must equal the lvPages item index of that page, so batches
    ''' must arrive in page order. intImageKey is ByRef and carries across batches: after pages 1 to
    ''' 300 it is 300, and the next batch starts at key 300. Returns True when the reopen
    ''' with the file's password fails, or when a batch cannot be rendered.
    ''' </summary>
    Private Function LoadPagesInBatch(ByVal LoadedPdfFile As String, ByRef rasterizer As SelectPdf.PdfRasterizer, ByVal StartPage As Integer, ByVal EndPage As Integer, ByRef intImageKey As Integer) As Boolean
10:     On Error GoTo L4
20:     Dim IsBadPasswordError As Boolean = False

30:     Dim images() As Image = Nothing

40:     rasterizer.StartPageNumber = StartPage
50:     rasterizer.EndPageNumber = EndPage
60:     rasterizer.Resolution = 16
70:     rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
80:     rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Default
90:     On Error Resume Next
100:    images = rasterizer.ConvertToImages

110:    If Err.Number = 5 Then
120:        Err.Clear()
130:        On Error GoTo L4
140:        rasterizer = New SelectPdf.PdfRasterizer
150:        If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, LoadedPdfFile, Me.OpenPassword, "") = False Then
160:            IsBadPasswordError = True
170:            GoTo L2
190:        End If
200:        On Error GoTo L4
210:        rasterizer.StartPageNumber = StartPage
220:        rasterizer.EndPageNumber = EndPage
230:        rasterizer.Resolution = 16
240:        rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
250:        rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Default
260:        images = rasterizer.ConvertToImages()

        ElseIf Err.Number <> 0 Then
            ' Any error other than 5 from ConvertToImages is reported here. Returning True ends
            ' the caller's batch loop, so the remaining pages keep their blank image.
            mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.LoadPagesInBatch")
            Return True
270:    End If
280:    If images Is Nothing = False Then
290:        On Error GoTo L4
300:        intImageKey = CInt(Me.Invoke(New Func(Of ListView, ImageList, Image(), Integer, Integer, Integer)(AddressOf AddPageImages), Me.lvPages, Me.ilPages, images, StartPage, intImageKey))

390:        If images Is Nothing = False Then
450:            mOutlookCode.ReleaseCOM(images, True)
460:            images = Nothing
470:        End If
480:    End If

' Both the normal path and the failed reopen come here. The result is True only for the failed
' reopen.
L2:
490:    Return IsBadPasswordError
' Errors raised under L4 end here, and the function returns False, so the caller goes on to the
' next batch.
L4:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.LoadPagesInBatch")
    End Function
    ''' <summary>
    ''' This and the next two helpers are called through Me.Invoke from the worker thread, because
    ''' controls are changed only on the UI thread.
    ''' </summary>
    Private Sub SetControlText(ByVal ctl As Control, ByVal strText As String)
        ctl.Text = strText
    End Sub
    Private Sub SetControlVisible(ByVal ctl As Control, ByVal blnVisible As Boolean)
        ctl.Visible = blnVisible
    End Sub
    ''' <summary>
    ''' Gives lvPages the image list its items are drawn from.
    ''' </summary>
    Private Sub SetPagesImageList(ByVal il As ImageList)
        Me.lvPages.LargeImageList = il
    End Sub
    ''' <summary>
    ''' When the form is shown with ShowDialog, setting DialogResult closes it, and FormClosing then
    ''' runs.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
10:     Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Works only with exactly one selected row that is not already first. The row swaps with the
    ''' one above it through clones. Names are written back explicitly so each row keeps its file
    ''' path. The queue order is the merge order the save uses. Reselecting the moved row goes
    ''' through the selection handler and reloads its thumbnails unless a load is running.
    ''' </summary>
    Private Sub cbUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUp.Click
10:     On Error GoTo L0

20:     If lvFiles.SelectedIndices.Count = 0 Then Exit Sub
30:     If lvFiles.SelectedIndices.Count > 1 Then Exit Sub

70:     Dim selectedIndex As Integer = lvFiles.SelectedIndices(0)
80:     If selectedIndex = 0 Then Exit Sub

        'Step 1: Get the Selected Listview item 
110:    'and the upper item for switching
120:    'Only do this process if the selected index is not equal to Zero

140:    Dim bottom As ListViewItem = lvFiles.Items(selectedIndex - 1)
150:    Dim bottomName As String = bottom.Name
160:    Dim topName As String = lvFiles.Items(selectedIndex).Name
170:    lvFiles.Items.Item(selectedIndex - 1) = CType(lvFiles.Items(selectedIndex).Clone, ListViewItem)
180:    lvFiles.Items.Item(selectedIndex) = CType(bottom.Clone, ListViewItem)
190:    lvFiles.Items.Item(selectedIndex - 1).Name = topName
200:    lvFiles.Items.Item(selectedIndex).Name = bottomName

210:    lvFiles.Items(selectedIndex - 1).Focused = True
220:    lvFiles.Items(selectedIndex - 1).Selected = True
230:    lvFiles.Select()

250:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.cbUp_Click")
    End Sub

    ''' <summary>
    ''' Mirror of cbUp_Click: it swaps the single selected row with the one below, and the last row
    ''' cannot move.
    ''' </summary>
    Private Sub cbDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDown.Click
10:     On Error GoTo L0

20:     If Me.lvFiles.SelectedIndices.Count = 0 Then Exit Sub
30:     If lvFiles.SelectedIndices.Count > 1 Then Exit Sub
70:     Dim selectedIndex As Integer = lvFiles.SelectedIndices(0)
80:     If selectedIndex = lvFiles.Items.Count - 1 Then Exit Sub

140:    Dim bottom As ListViewItem = lvFiles.Items(selectedIndex + 1)
150:    Dim bottomName As String = bottom.Name
160:    Dim topName As String = lvFiles.Items(selectedIndex).Name
170:    lvFiles.Items.Item(selectedIndex + 1) = CType(lvFiles.Items(selectedIndex).Clone, ListViewItem)
180:    lvFiles.Items.Item(selectedIndex) = CType(bottom.Clone, ListViewItem)
190:    lvFiles.Items.Item(selectedIndex + 1).Name = topName
200:    lvFiles.Items.Item(selectedIndex).Name = bottomName

210:    lvFiles.Items(selectedIndex + 1).Focused = True
220:    lvFiles.Items(selectedIndex + 1).Selected = True
230:    lvFiles.Select()

240:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.cbDown_Click")
    End Sub

    ''' <summary>
    ''' Removes only the first selected row, by its path key, and its dicPages entry, so the save no
    ''' longer sees it. Fewer than two remaining rows disables Save. ResetAll afterwards clears the
    ''' thumbnails and does not recreate the removed entry.
    ''' </summary>
    Private Sub cbRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemove.Click
10:     On Error GoTo L0

20:     If lvFiles.SelectedItems Is Nothing Then Exit Sub

30:     If lvFiles.SelectedItems.Count = 0 Then Exit Sub

40:     Dim selectedItem As ListViewItem = Nothing
50:     selectedItem = lvFiles.SelectedItems.Item(0)
60:     lvFiles.Items.RemoveByKey(selectedItem.Name)
70:     dicPages.Remove(selectedItem.Name)
80:     If lvFiles.Items.Count <= 1 Then
90:         Me.cmdSave.Enabled = False
100:        Me.lblWarning.Text = "Merging feature requires at least 2 files to continue!"
110:        Me.lblWarning.Visible = True
120:    End If
130:    ResetAll()
140:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.cbRemove_Click")
    End Sub
    ''' <summary>
    ''' Does nothing unless at least two files are queued. ResetAll first captures the checks of the
    ''' shown file. Each file is rewritten only when some pages were unchecked, or when it is marked
    ''' "P" and opened with a password. For example, pages 1, 3 and 5 of a 10-page file become a
    ''' 3-page document saved over the same path. A file that fails to open skips to L0 and is
    ''' listed unchanged. Any error jumps to L2, so DialogResult is not set and the form stays open.
    ''' </summary>
    Private Sub cmdInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
10:     On Error GoTo L2
20:     If lvFiles.Items.Count > 1 Then
30:         ResetAll()
40:         If dicPages.Count > 0 Then
50:             Dim pagesList As Collection = Nothing
60:             Dim outputDoc As PdfDocument = Nothing
70:             Dim inputDoc As PdfDocument = Nothing
80:             Dim page As PdfPage = Nothing
90:             Dim strPDFFile As String = ""
100:            Dim itm As ListViewItem = Nothing
110:            strPDFFiles = ""
120:            strSourceFiles = ""
130:            Dim pdfSaveOptions = New GemBox.Pdf.PdfSaveOptions
140:            Dim pdfCreated As Boolean = False
150:            For Each itm In lvFiles.Items
160:                OpenPassword = ""
170:                pdfCreated = False
180:                strPDFFile = itm.Name
190:                pagesList = dicPages(strPDFFile)
200:                If pagesList Is Nothing = False Then
210:                    If pagesList.Count > 0 Then
220:                        If dicPdfFiles.ContainsKey(strPDFFile) = True Then
230:                            OpenPassword = dicPdfFiles(strPDFFile)
240:                        End If
250:                        If mPDF.TryPasswordProtectedPDF(inputDoc, strPDFFile, Me.OpenPassword, False) = False Then
260:                            GoTo L0
270:                        ElseIf pagesList.Count <> inputDoc.Pages.Count Or (CStr(itm.Tag) = "P" And Me.OpenPassword <> "") Then
280:                            outputDoc = New PdfDocument
290:                            For Each numbers As String In pagesList
300:                                page = inputDoc.Pages.Item(CInt(numbers) - 1)
310:                                outputDoc.Pages.Kids.AddClone(page)
320:                            Next
330:                        End If
340:                        inputDoc.Close()
350:                        inputDoc = Nothing

360:                        If outputDoc Is Nothing = False Then
370:                            If outputDoc.Pages.Count > 0 Then
380:                                pdfCreated = True
390:                                outputDoc.Save(strPDFFile, pdfSaveOptions)
400:                            End If
410:                            outputDoc.Close()
420:                        End If
430:                        outputDoc = Nothing
440:                    Else
                            'fix RMA-2768
450:                        GoTo L1
460:                    End If
470:                    pagesList.Clear()
480:                End If
490:                pagesList = Nothing
' Files that were never shown, failed to open, or were rewritten arrive here. ".PASSWORD" is
' appended only when the file is marked "P" and no new document was saved for it.
L0:
495:                If pdfCreated = False And CStr(itm.Tag) = "P" Then
500:                    If strPDFFiles = "" Then
510:                        strPDFFiles = strPDFFile & ".PASSWORD"
520:                    Else
530:                        strPDFFiles = strPDFFiles & vbCrLf & strPDFFile & ".PASSWORD"
540:                    End If
550:                Else
560:                    If strPDFFiles = "" Then
570:                        strPDFFiles = strPDFFile
580:                    Else
590:                        strPDFFiles = strPDFFiles & vbCrLf & strPDFFile
600:                    End If
610:                End If
620:                If strSourceFiles = "" Then
630:                    strSourceFiles = Replace(mFileHandling.fncGetFileName(strPDFFile), ".pdf.tmp", ".pdf")
640:                Else
650:                    strSourceFiles = strSourceFiles & vbCrLf & Replace(mFileHandling.fncGetFileName(strPDFFile), ".pdf.tmp", ".pdf")
660:                End If
' Files whose pages were all unchecked jump here and are left out of both output lists.
L1:
670:            Next
680:            pdfSaveOptions = Nothing
690:        End If
700:        Me.DialogResult = System.Windows.Forms.DialogResult.OK
710:    End If
720:    Exit Sub
L2:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.cmdInsert_Click")
    End Sub
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Public Sub New()
            col = 0
        End Sub
        Public Sub New(column As Integer)
            col = column
        End Sub
        ''' <summary>
        ''' Orders two rows by their Index values, handed to String.Compare.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Return [String].Compare(DirectCast(x, ListViewItem).Index, DirectCast(y, ListViewItem).Index)
        End Function
    End Class
    ''' <summary>
    ''' Returns the difference of the two row indexes, for example -3 for indexes 2 and 5.
    ''' </summary>
    Private Class ListViewIndexComparer
        Implements IComparer
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Return DirectCast(x, ListViewItem).Index - DirectCast(y, ListViewItem).Index
        End Function
    End Class
    ''' <summary>
    ''' When the worker is idle, settings are saved before DisposeAllObjects runs. This order
    ''' matters because DisposeAllObjects sets mSettings.objUISettings to Nothing.
    ''' </summary>
    Private Sub frmExtractImages_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo L0
        If BackgroundWorker1.IsBusy Then
            ' The worker still fills the page list; the form closes when it completes.
            blnCloseWhenDone = True
            e.Cancel = True
            ' CancelAsync only sets CancellationPending. The loader checks it between batches, so
            ' a running batch of up to 300 pages finishes first.
            BackgroundWorker1.CancelAsync()
            Exit Sub
        End If
20:     Call SaveUISettings()
30:     Call DisposeAllObjects()
40:     Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.frmExtractImages_FormClosing")
    End Sub
    ''' <summary>
    ''' Clears both dictionaries and the page images, releases the shared settings object, and then
    ''' forces a garbage collection.
    ''' </summary>
    Private Sub DisposeAllObjects()
10:     On Error GoTo L0
20:     mSettings.objUISettings = Nothing
30:     Me.lvPages.Items.Clear()
40:     Me.lvPages.Tag = ""
50:     Me.ilPages.Images.Clear()
60:     Me.ilPages.Tag = ""
70:     If dicPages Is Nothing = False Then dicPages.Clear()
80:     dicPages = Nothing
90:     If dicPdfFiles Is Nothing = False Then dicPdfFiles.Clear()
100:    dicPdfFiles = Nothing
110:    GC.Collect()
120:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.DisposeAllObjects")
    End Sub
    ''' <summary>
    ''' Size is stored only in the Normal state, so a maximized size never replaces it. Maximized is
    ''' stored as 1 and any other state as 0, which Load reads back as Normal.
    ''' </summary>
    Private Sub SaveUISettings()
10:     On Error GoTo L0
20:     With mSettings.objUISettings
140:        If Me.WindowState = FormWindowState.Normal Then
150:            .ChoosePages_Form_Width = Me.Width
160:            .ChoosePages_Form_Height = Me.Height
170:        End If
180:        If Me.WindowState = FormWindowState.Maximized Then
190:            .ChoosePages_WindowState = 1
200:        Else
210:            .ChoosePages_WindowState = 0
220:        End If
230:        .SaveUIChoosePages()
240:    End With
250:    Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages.SaveUISettings")
    End Sub

    ''' <summary>
    ''' After a user resize in the Normal state, the form is enlarged to at least 800 by 600.
    ''' </summary>
    Private Sub frmChoosePages_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo L0
20:     If Me.WindowState = FormWindowState.Normal Then
30:         Dim tmpWidth As Integer = Me.Width
40:         Dim tmpHeight As Integer = Me.Height
50:         If tmpWidth < 800 Then Me.Width = 800
60:         If tmpHeight < 600 Then Me.Height = 600
70:     End If
80:     Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err().Description, Err().Number, Erl(), "frmChoosePages_ResizeEnd")
    End Sub
End Class
