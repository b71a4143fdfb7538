' Lets the user split one PDF into several files. A caller must first run OpenPdfFile, which loads
' the document with GemBox, stores the page count and builds the bookmark map. The Load event then
' starts BackgroundWorker1, which adds one list row per page, pre-ticks the rows where a new file
' starts, and renders thumbnails with SelectPdf in batches of 300. After that the user can change
' the ticks, either by hand, by interval or by bookmark. The Split button turns the ticked rows
' into page ranges and clones those pages into new documents. blnLoaded and blnBulkChecking decide
' when the ItemChecked handler restyles rows.
Imports System.ComponentModel
Imports GemBox.Pdf
Imports PeldeNor.PdfHelper

Public Class frmPdfSplit

    ''' <summary>
    ''' Set to True only at the end of ShowPages, on the worker thread. Until then ItemChecked
    ''' ignores tick changes, and updateSplitList leaves the button caption alone.
    ''' </summary>
    Private blnLoaded As Boolean = False
    ''' <summary>
    ''' True only while updateSplitList unticks and reticks rows itself, so the ItemChecked handler
    ''' does not restyle each one again.
    ''' </summary>
    Private blnBulkChecking As Boolean = False
    ''' <summary>
    ''' Path stored by OpenPdfFile. The SelectPdf rasterizers open the file again from this path;
    ''' they do not use docOriginalPdf.
    ''' </summary>
    Private PdfFile As String = ""
    ''' <summary>
    ''' Passed to mPDF.LoadPdfFile and to every TryPasswordProtectedPDF_SelectPdf call, so the
    ''' GemBox load and each rasterizer get the same password value.
    ''' </summary>
    Private CorrectPassword As String = ""
    ''' <summary>
    ''' Number of pages, set by OpenPdfFile. It drives how many rows are built, the thumbnail batch
    ''' sizes, and where cmdSplitPDFs_Click closes the last range.
    ''' </summary>
    Private TotalPages As Integer = 0
    ''' <summary>
    ''' Stays open from OpenPdfFile until a split finishes or the form closes. Split pages are
    ''' cloned from it, and it is also used to view a page on double-click.
    ''' </summary>
    Private docOriginalPdf As PdfDocument = Nothing

    ''' <summary>
    ''' Maps a 1-based page number to a bookmark title, so each page keeps at most one title. The
    ''' last title written for a page wins.
    ''' </summary>
    Private dicBookmarks As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Changed only through the bookmarks dialog. When True, ReadBookmarks skips child outlines.
    ''' SaveUiSettings does not store it.
    ''' </summary>
    Private blnSplitByBookmarksFirstLevelOnly As Boolean = False
    ''' <summary>
    ''' Set when the form is closed while the thumbnail worker runs; the close is repeated once it completes.
    ''' </summary>
    Private blnCloseWhenDone As Boolean = False

    ''' <summary>
    ''' An inclusive 1-based page range; cmdSplitPDFs_Click writes one output file per instance.
    ''' </summary>
    Public Class cSplitPages
        Public StartingPage As Integer
        Public EndingPage As Integer
    End Class

    ''' <summary>
    ''' Must run before the form loads, because the worker started in Load reads TotalPages, PdfFile
    ''' and dicBookmarks. It returns False, with PageCount unchanged, when the loader gives Nothing.
    ''' Once the count is stored the result stays True, even if a later step raises an error.
    ''' lvPages.Tag keeps the path, and the split dialog derives its default name from it.
    ''' </summary>
    Public Function OpenPdfFile(ByVal filePdf As String, ByRef PageCount As Integer) As Boolean
10:     On Error GoTo errHand

20:     OpenPdfFile = False
30:     docOriginalPdf = mPDF.LoadPdfFile(filePdf, CorrectPassword, True)
40:     If docOriginalPdf Is Nothing Then Exit Function

50:     PageCount = docOriginalPdf.Pages.Count
60:     TotalPages = PageCount
70:     OpenPdfFile = True

80:     ReadBookmarks()

100:    lvPages.Tag = filePdf
110:    PdfFile = filePdf
120:    lblTitle.Text = fncGetFileName(PdfFile) & " (" & TotalPages & " Pages)"
130:    Exit Function

errHand:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.OpenPdfFile")
    End Function

    ''' <summary>
    ''' Rebuilds dicBookmarks from the top-level outlines of docOriginalPdf. It first maps each page
    ''' object to its 0-based index, because an outline's destination gives a page object, not a
    ''' number. If a destination page is not in that map, Item throws and the error handler ends the
    ''' pass, leaving the dictionary partly filled.
    ''' </summary>
    Private Sub ReadBookmarks()
10:     On Error GoTo errHand

20:     dicBookmarks = New Dictionary(Of Integer, String)

30:     Dim dictOrigPageDetails = docOriginalPdf.Pages.Select(Function(page, index) New With {.page = page, .index = index}).ToDictionary(Function(item) item.page, Function(item) item.index)

40:     Dim objBookmarks = docOriginalPdf.Outlines
50:     If objBookmarks.Count > 0 Then
60:         For i As Integer = 0 To objBookmarks.Count - 1
70:             Dim objBookmark As PdfOutline = objBookmarks(i)
80:             Dim intPageNumber As Integer = dictOrigPageDetails.Item(objBookmark.Destination.Page)
90:             dicBookmarks(intPageNumber + 1) = objBookmark.Title

                ' Only direct children are read here; deeper outlines are ignored. A child on the
                ' same page replaces its parent's title. For example, a parent "Chapter" and a
                ' child "Section" both on page 5 leave dicBookmarks(5) = "Section".
                If Not blnSplitByBookmarksFirstLevelOnly Then
100:                If objBookmark.Outlines.Count > 0 Then
110:                    For Each objChildBookmark As PdfOutline In objBookmark.Outlines
120:                        Dim intChildPageNumber As Integer = dictOrigPageDetails.Item(objChildBookmark.Destination.Page)
130:                        If dicBookmarks.ContainsKey(intChildPageNumber + 1) Then
140:                            dicBookmarks.Remove(intChildPageNumber + 1)
150:                        End If
160:                        dicBookmarks.Add(intChildPageNumber + 1, objChildBookmark.Title)
170:                    Next
180:                End If
                End If
190:        Next
200:    End If

210:    Exit Sub
errHand:
220:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.ReadBookmarks")
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and reaches controls only through Me.Invoke. It first builds one
    ''' row per page, named by the page number, with the hint text and bookmark title in sub-items 1
    ''' and 2. It pre-ticks split starts: bookmarked pages in bookmark mode, or rows 0, N, 2N and so
    ''' on in range mode (interval 5 on 12 pages ticks pages 1, 6 and 11). It then renders
    ''' thumbnails in batches of 300: 650 pages give Ceiling(2.17) = 3 batches, covering pages
    ''' 1-300, 301-600 and 601-650.
    ''' </summary>
    Private Sub ShowPages(ByRef e As DoWorkEventArgs)
10:     On Error GoTo errHand

20:     Dim objRasterizerOrig As New SelectPdf.PdfRasterizer

30:     Dim intStartPageNumber As Integer = 1
40:     Dim intEndPageNumber As Integer = 0
50:     Dim objNewItem As ListViewItem = Nothing
60:     Dim objSubItem As ListViewItem.ListViewSubItem = Nothing
70:     Dim strBookmarkTitle As String = ""
80:     Dim lviList As New List(Of ListViewItem)
90:     For i As Integer = 1 To TotalPages
100:        strBookmarkTitle = ""
110:        If dicBookmarks.ContainsKey(i) Then
120:            strBookmarkTitle = dicBookmarks(i)
130:        End If
140:        objNewItem = New ListViewItem(New String() {i, "Tick the check box to mark splitting of new file", strBookmarkTitle})
150:        objNewItem.ImageKey = "empty"
160:        objNewItem.Name = i
170:        objNewItem.UseItemStyleForSubItems = False
180:        objSubItem = objNewItem.SubItems(1)
190:        objSubItem.ForeColor = Color.Gray

200:        objSubItem = objNewItem.SubItems(2)
210:        objSubItem.ForeColor = Color.Gray

220:        If optPageBookmarks.Checked Then
230:            If dicBookmarks.ContainsKey(i) Then
240:                objSubItem = objNewItem.SubItems(1)
250:                objSubItem.Text = "New file will start here"
260:                objSubItem.Font = New Font("Microsoft Sans Serif", 11, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
270:                objSubItem.BackColor = Color.LightBlue
280:                objSubItem.ForeColor = Color.Red
290:                objSubItem = objNewItem.SubItems(2)
300:                objSubItem.BackColor = Color.LightBlue
310:                objNewItem.Checked = True
320:            End If
330:        End If
340:        lviList.Add(objNewItem)
350:    Next

360:    If dicBookmarks.Count = 0 Then
370:        Me.Invoke(New MethodInvoker(AddressOf UsePageRangesOnly))
390:    End If

400:    If optPageRanges.Checked Then
410:        Dim intSplitInterval As Integer = CInt(tbSplit.Text)
420:        If intSplitInterval > 0 Then
430:            For k As Integer = 0 To TotalPages - 1 Step intSplitInterval
440:                objNewItem = lviList(k)
450:                objSubItem = objNewItem.SubItems(1)
460:                objSubItem.Text = "New file will start here"
470:                objSubItem.Font = New Font("Microsoft Sans Serif", 11, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
480:                objSubItem.BackColor = Color.LightBlue
490:                objSubItem.ForeColor = Color.Red
500:                objSubItem = objNewItem.SubItems(2)
510:                objSubItem.BackColor = Color.LightBlue
520:                objNewItem.Checked = True
530:            Next
540:        End If
550:    End If

560:    Me.Invoke(New Action(Of ListViewItem())(AddressOf lvPages.Items.AddRange), New Object() {lviList.ToArray})

570:    lviList.Clear()
580:    lviList = Nothing

590:    If Not mSelectPdf.TryPasswordProtectedPDF_SelectPdf(objRasterizerOrig, PdfFile, CorrectPassword, "") Then
600:        Exit Sub
610:    End If

640:    Dim ImagesPerLoop As Decimal = TotalPages / 300
650:    Dim intLoops As Integer = CInt(System.Math.Ceiling(ImagesPerLoop))
660:    Dim intImageKey As Integer = 0
670:    Dim intRemainingImages As Integer = 0
690:    Dim StrMsg As String = ""
700:    For i As Integer = 1 To intLoops
710:        If BackgroundWorker1.CancellationPending = True Then
720:            e.Cancel = True
740:            Exit For
750:        End If

760:        If intLoops = 1 Then
770:            intRemainingImages = TotalPages
780:        ElseIf i = intLoops Then
790:            intRemainingImages = TotalPages - (300 * (i - 1))
800:        Else
810:            intRemainingImages = 300
820:        End If

830:        StrMsg = "Please Wait... Generating Thumbnail Pages : " & (intImageKey + intRemainingImages) & " of " & TotalPages
840:        BackgroundWorker1.ReportProgress((intImageKey + intRemainingImages), New mFileHandling.ProgressDialogUpdate(StrMsg, TotalPages))
850:        intStartPageNumber = intEndPageNumber + 1
860:        intEndPageNumber += intRemainingImages

870:        If LoadPagesInBatch(objRasterizerOrig, intStartPageNumber, intEndPageNumber, intImageKey) Then
880:            Exit For
900:        End If
910:    Next

920:    Me.Invoke(New MethodInvoker(AddressOf lblWarning.ResetText))
930:    blnLoaded = True

940:    objRasterizerOrig = Nothing
950:    Exit Sub

' Errors in any step end up here, as does the early return when the rasterizer cannot open the
' file. In both cases blnLoaded stays False, so ItemChecked keeps ignoring later ticks.
errHand:
960:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.ShowPages")
    End Sub

    ''' <summary>
    ''' Returns True when the retry could not reopen the file or the first conversion fails with
    ''' another error, which makes ShowPages stop all further batches. Error 5 from the first
    ''' conversion gets exactly one retry with a new rasterizer, opened with the file's password.
    ''' Because the parameter is ByRef, later batches keep using that replacement. Image index 0 is
    ''' the designer's "empty" entry, so the row at 0-based index n takes image key n + 1. For
    ''' example, the second batch of 300 starts with intImageKey 300 and gives page 301 the key
    ''' "301".
    ''' </summary>
    Private Function LoadPagesInBatch(ByRef rasterizer As SelectPdf.PdfRasterizer, ByVal StartPage As Integer, ByVal EndPage As Integer, ByRef intImageKey As Integer) As Boolean
10:     On Error GoTo errHand

20:     Dim blnConversionFailure As Boolean = False
30:     Dim imgOutputs() As Image = Nothing
40:     rasterizer.StartPageNumber = StartPage
50:     rasterizer.EndPageNumber = EndPage

        'get the images,image by image
60:     rasterizer.Resolution = 16
70:     rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
80:     rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.PdfRasterizerRGB

        'After upgrade for SelectPDF V22, intermittently random pages are not being converted to image
        'may be due to some issue with SelectPDF
        'To handle this we assume such random failure of conversion and capture the error, then again try conversion
        '10 Sept 2021
90:     On Error Resume Next
100:    imgOutputs = rasterizer.ConvertToImages()
110:    If Err.Number = 5 Then 'Object variables or Current Block not set
130:        Err.Clear()
140:        On Error GoTo errHand
150:        rasterizer = New SelectPdf.PdfRasterizer()
160:        If Not mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, PdfFile, CorrectPassword, "") Then
180:            blnConversionFailure = True
190:            Return blnConversionFailure
210:        End If

220:        On Error GoTo errHand
            'set the page range
230:        rasterizer.StartPageNumber = StartPage
240:        rasterizer.EndPageNumber = EndPage

            'get the images,image by image
250:        rasterizer.Resolution = 16
260:        rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
270:        rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.PdfRasterizerRGB
280:        imgOutputs = rasterizer.ConvertToImages()
        ElseIf Err.Number <> 0 Then
            ' On Error Resume Next is still active, so Err holds the conversion's own error. That
            ' error is reported, and True tells ShowPages to stop the remaining batches.
            subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.LoadPagesInBatch")
            Return True
290:    End If

300:    If imgOutputs IsNot Nothing Then
310:        On Error GoTo errHand
460:        intImageKey = CInt(Me.Invoke(New Func(Of ListView, ImageList, Image(), Integer, Integer)(AddressOf AddPageImagesAfterEmpty), lvPages, ilPages, imgOutputs, intImageKey))


520:        If imgOutputs IsNot Nothing Then
530:            If imgOutputs.Length > 0 Then
540:                For Each objImage In imgOutputs
550:                    If objImage IsNot Nothing Then
570:                    End If
580:                Next
                End If

                ' Reached only when the conversion gave an array. This happens after
                ' AddPageImagesAfterEmpty has returned on the UI thread, so the images are handed
                ' to ReleaseCOM only once that call has taken them.
                ReleaseCOM(imgOutputs, True)

590:            imgOutputs = Nothing
600:        End If
630:    End If


640:    Return blnConversionFailure

' Errors raised after the error-5 branch, such as a failed second conversion or a failed Invoke,
' land here. The function then returns its default False, so ShowPages goes on to the next batch.
errHand:
660:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.LoadPagesInBatch")
    End Function

    ''' <summary>
    ''' A file without bookmarks can only be split by page ranges.
    ''' </summary>
    Private Sub UsePageRangesOnly()
        ' ShowPages invokes this before adding any rows. The CheckedChanged handler that fires
        ' here therefore runs updateSplitList on an empty list, and ShowPages marks the range
        ' starts itself straight after.
        optPageRanges.Checked = True
        ' With dicBookmarks empty, bookmark mode would tick no rows, so that option is disabled.
        optPageBookmarks.Enabled = False
    End Sub

    ''' <summary>
    ''' Handles manual ticks and restyles the row the same way MarkItemForSplitting and
    ''' UnMarkItemForSplitting do. It then recomputes the file count on the button.
    ''' </summary>
    Private Sub ListView1_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvPages.ItemChecked
10:     On Error GoTo errHand
20:     If blnLoaded = False Then Exit Sub
        ' During updateSplitList each row is styled directly and the caption is set once at the
        ' end, so per-item work here is skipped.
        If blnBulkChecking = True Then Exit Sub
30:     If e.Item.Checked = True Then
40:         Dim objSubItem As ListViewItem.ListViewSubItem = Nothing
50:         objSubItem = e.Item.SubItems(1)
60:         objSubItem.Text = "New file will start here"
70:         objSubItem.Font = New Font("Microsoft Sans Serif", 11, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
80:         objSubItem.BackColor = Color.LightBlue
90:         objSubItem.ForeColor = Color.Red
100:        objSubItem = e.Item.SubItems(2)
110:        objSubItem.BackColor = Color.LightBlue
120:    Else
130:        e.Item.UseItemStyleForSubItems = False
140:        e.Item.SubItems(1).ForeColor = Color.Gray
150:        e.Item.BackColor = SystemColors.AppWorkspace
160:        e.Item.SubItems(1).BackColor = SystemColors.AppWorkspace
170:        e.Item.SubItems(1).Text = "Tick the check box to mark splitting of new file"
180:        e.Item.SubItems(1).Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
190:        e.Item.SubItems(2).BackColor = SystemColors.AppWorkspace
200:    End If

210:    updateSplitButtonCaption()
220:    Exit Sub

errHand:
230:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.ListView1_ItemChecked")
    End Sub

    ''' <summary>
    ''' Lowers the interval but never below 1: "3" becomes "2", and "1" stays. It only edits the
    ''' text; the rows are re-marked when updateSplitList runs, for example from cmdUpdate. Text
    ''' that CInt cannot read goes to the error handler.
    ''' </summary>
    Private Sub cmdSplitMinus_Click(sender As Object, e As EventArgs) Handles cmdSplitMinus.Click
10:     On Error GoTo errHand

30:     Dim intSplitInterval As Integer = CInt(tbSplit.Text)
40:     If intSplitInterval > 1 Then
50:         tbSplit.Text = intSplitInterval - 1
60:     End If

80:     Exit Sub
errHand:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cmdSplitMinus_Click")
    End Sub

    ''' <summary>
    ''' Raises the interval only when it is already positive, so a value of 0 stays 0. The rows are
    ''' not re-marked here.
    ''' </summary>
    Private Sub cmdSplitPlus_Click(sender As Object, e As EventArgs) Handles cmdSplitPlus.Click
10:     On Error GoTo errHand

30:     Dim intSplitInterval As Integer = CInt(tbSplit.Text)
40:     If intSplitInterval > 0 Then
50:         tbSplit.Text = intSplitInterval + 1
60:     End If

80:     Exit Sub
errHand:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.cmdSplitPlus_Click")
    End Sub

    ''' <summary>
    ''' Unticks every row, then ticks the split starts for the current mode. Row k always stands for
    ''' page k + 1, because ShowPages adds rows in page order. For example, interval 3 on 8 pages
    ''' ticks pages 1, 4 and 7, which become the files 1-3, 4-6 and 7-8. Any manual ticks are lost.
    ''' </summary>
    Private Sub updateSplitList()
10:     On Error GoTo errHand
20:     blnBulkChecking = True
30:     Dim objLvi As ListViewItem = Nothing
40:     For Each objLvi In lvPages.Items
50:         If objLvi.Checked Then
60:             objLvi.Checked = False
70:             UnMarkItemForSplitting(objLvi)
80:         End If
90:     Next
100:    If optPageRanges.Checked Then
110:        Dim intSplitInterval As Integer = CInt(tbSplit.Text)
120:        If intSplitInterval > 0 Then
130:            For k As Integer = 0 To lvPages.Items.Count - 1 Step intSplitInterval
140:                objLvi = lvPages.Items(k)
150:                objLvi.Checked = True
160:                MarkItemForSplitting(objLvi)
170:            Next
180:        End If
190:    Else
200:        For k As Integer = 0 To lvPages.Items.Count - 1
210:            If dicBookmarks.ContainsKey(k + 1) Then
220:                objLvi = lvPages.Items(k)
230:                objLvi.Checked = True
240:                MarkItemForSplitting(objLvi)
250:            End If
260:        Next
270:    End If

        ' Option changes during Load and UsePageRangesOnly call this before the rows exist; the
        ' caption is then set by RunWorkerCompleted instead.
        If blnLoaded Then
280:        updateSplitButtonCaption()
        End If

290:    blnBulkChecking = False

300:    Exit Sub
errHand:
310:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.updateSplitList")
    End Sub

    ''' <summary>
    ''' Styles a ticked row as a split start. The caller sets Checked itself, and this method does
    ''' not change it.
    ''' </summary>
    Private Sub MarkItemForSplitting(ByVal objItem As ListViewItem)
10:     On Error GoTo errHand


40:     Dim objSubItem As ListViewItem.ListViewSubItem = Nothing
50:     objSubItem = objItem.SubItems(1)
60:     objSubItem.Text = "New file will start here"
70:     objSubItem.Font = New Font("Microsoft Sans Serif", 11, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
80:     objSubItem.BackColor = Color.LightBlue
90:     objSubItem.ForeColor = Color.Red
100:    objSubItem = objItem.SubItems(2)
110:    objSubItem.BackColor = Color.LightBlue
220:    Exit Sub

errHand:
230:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.MarkItemForSplitting")
    End Sub

    ''' <summary>
    ''' Styles an unticked row back to the grey hint text on the workspace background. The caller
    ''' clears Checked.
    ''' </summary>
    Private Sub UnMarkItemForSplitting(ByVal objItem As ListViewItem)
10:     On Error GoTo errHand

130:    objItem.UseItemStyleForSubItems = False
140:    objItem.SubItems(1).ForeColor = Color.Gray
150:    objItem.BackColor = SystemColors.AppWorkspace
160:    objItem.SubItems(1).BackColor = SystemColors.AppWorkspace
170:    objItem.SubItems(1).Text = "Tick the check box to mark splitting of new file"
180:    objItem.SubItems(1).Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
190:    objItem.SubItems(2).BackColor = SystemColors.AppWorkspace
220:    Exit Sub

errHand:
230:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.UnMarkItemForSplitting")
    End Sub

    ''' <summary>
    ''' Counts the output files. Each ticked row starts a file, and the pages before the first tick
    ''' form one more file when page 1 is not ticked. With 10 pages, ticks on pages 4 and 8 give 3
    ''' PDFs, and ticks on 1, 4 and 8 also give 3.
    ''' </summary>
    Private Sub updateSplitButtonCaption()
10:     On Error GoTo errHand
20:     Dim caption As String = ""
30:     Dim intSplitPages As Integer = 0
40:     If lvPages.CheckedItems.Count > 0 Then
50:         If lvPages.Items(0).Checked Then
60:             intSplitPages = lvPages.CheckedItems.Count
70:         Else
80:             intSplitPages = lvPages.CheckedItems.Count + 1
90:         End If
100:        caption = "Split (" & intSplitPages & " PDFs)"
110:    Else
120:        caption = "Split"
130:    End If
140:    cmdSplitPDFs.Text = caption
150:    Exit Sub

errHand:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.updateSplitButtonCaption")
    End Sub


    ''' <summary>
    ''' Walks the rows in page order and closes a range at each ticked page other than 1. The last
    ''' page always closes the final range. With 10 pages and ticks on 4 and 8, the ranges are 1-3,
    ''' 4-7 and 8-10. A tick on page 10 gives a one-page range 10-10. A one-row list returns at
    ''' once, since there is nothing to split.
    ''' </summary>
    Private Sub cmdSplitPDFs_Click(sender As Object, e As EventArgs) Handles cmdSplitPDFs.Click
10:     On Error GoTo errHand
20:     If lvPages.Items.Count <= 1 Then Exit Sub
30:     If lvPages.CheckedItems.Count = 0 Then
40:         MsgBox("You need to tick at least one checkbox of the pages below to split", MsgBoxStyle.Information)
50:         Exit Sub
60:     End If

70:     Dim strOutputDirectory As String = ""
80:     Dim strNewFileName As String = ""
90:     Dim strSplitFileName As String = ""
100:    Dim intSplitOption As Integer = 0
110:    Dim strSplitPath As String = ""

120:    Dim intPage As Integer = 0
130:    Dim objSplitPages As cSplitPages = Nothing
140:    Dim objNewItem As ListViewItem = Nothing
150:    Dim colSplitPages As New Microsoft.VisualBasic.Collection
160:    Dim SplitPageStartNo As Integer = 1

170:    For Each objNewItem In lvPages.Items
180:        intPage = CInt(objNewItem.Text)
190:        If objNewItem.Checked And intPage <> 1 Then
200:            objSplitPages = New cSplitPages
210:            objSplitPages.StartingPage = SplitPageStartNo
220:            objSplitPages.EndingPage = intPage - 1
230:            SplitPageStartNo = intPage
240:            colSplitPages.Add(objSplitPages)
250:            objSplitPages = Nothing
260:            If intPage = TotalPages Then
270:                objSplitPages = New cSplitPages
280:                objSplitPages.StartingPage = intPage
290:                objSplitPages.EndingPage = intPage
300:                colSplitPages.Add(objSplitPages)
310:            End If
320:        Else
330:            If intPage = TotalPages Then
340:                objSplitPages = New cSplitPages
350:                objSplitPages.StartingPage = SplitPageStartNo
360:                objSplitPages.EndingPage = intPage
370:                colSplitPages.Add(objSplitPages)
380:            End If
390:        End If
400:    Next

410:    If colSplitPages.Count > 0 Then
420:        Dim freqSplitPdf As New frmSplitPdfSettings
430:        freqSplitPdf.tbName.Text = mFileHandling.GetFileNameWithoutExtension(lvPages.Tag)
440:        freqSplitPdf.tbFolder.Text = objUISettings.PdfSplitter_FolderLocation
450:        Select Case objUISettings.PdfSplitter_SplitChoice
                ' Preselects the naming style last used. Values other than 0, 1 and 2 leave the
                ' dialog's own default.
                Case 0
460:                freqSplitPdf.optIteration.Checked = True
470:            Case 1
480:                freqSplitPdf.optIterationAndPageCount.Checked = True
490:            Case 2
500:                freqSplitPdf.optPagesRange.Checked = True
510:        End Select
520:        If freqSplitPdf.ShowDialog = Windows.Forms.DialogResult.OK Then
530:            strSplitFileName = freqSplitPdf.tbName.Text
540:            strOutputDirectory = freqSplitPdf.tbFolder.Text

550:            If freqSplitPdf.optIteration.Checked Then
560:                intSplitOption = 0
570:            ElseIf freqSplitPdf.optIterationAndPageCount.Checked Then
580:                intSplitOption = 1
590:            ElseIf freqSplitPdf.optPagesRange.Checked Then
600:                intSplitOption = 2
610:            End If

620:            objUISettings.PdfSplitter_SplitChoice = intSplitOption
630:            objUISettings.PdfSplitter_FolderLocation = strOutputDirectory
640:            objUISettings.SaveUIPdfSplitter()


660:            Dim objPageToAdd As PdfPage = Nothing
670:            Dim objNewPdfDocument As PdfDocument = Nothing
680:            Dim intNewFileNumber As Integer = 0
690:            Dim intPageCount As Integer = 0
700:            For Each objSplitPages In colSplitPages
710:                intPageCount = 0
720:                intNewFileNumber += 1

730:                objNewPdfDocument = New PdfDocument


740:                For i As Integer = objSplitPages.StartingPage To objSplitPages.EndingPage
750:                    If lvPages.Items.ContainsKey(CStr(i)) Then
760:                        intPageCount += 1

770:                        objNewItem = lvPages.Items(CStr(i))

780:                        objPageToAdd = docOriginalPdf.Pages(i - 1)

790:                        objNewPdfDocument.Pages.Kids.AddClone(objPageToAdd)
800:                    End If
810:                Next

820:                Select Case intSplitOption
                        ' For the name "Report" and file 2 covering pages 4-7: style 0 gives
                        ' "Report-2.pdf", style 1 gives "Report-2(4).pdf", and style 2 gives
                        ' "Report-4-7.pdf". The page count in style 1 counts only pages found by
                        ' key in lvPages.
                        Case 0
                            'iteration only
830:                        strNewFileName = strSplitFileName & "-" & intNewFileNumber & ".pdf"
840:                    Case 1
                            'iteration with page count
850:                        strNewFileName = strSplitFileName & "-" & intNewFileNumber & "(" & intPageCount & ").pdf"
860:                    Case 2
                            'pages range split
870:                        strNewFileName = strSplitFileName & "-" & objSplitPages.StartingPage & "-" & objSplitPages.EndingPage & ".pdf"
880:                End Select

                    ' Pages were cloned into the new document, so it is saved and closed on its
                    ' own. Only after every file is written is docOriginalPdf closed. An error
                    ' part-way keeps the files already saved and leaves the original open.
                    strSplitPath = fncClearEndSlash(strOutputDirectory) & "\" & strNewFileName
890:                objNewPdfDocument.Save(strSplitPath)

900:                objNewPdfDocument.Close()
910:                objNewPdfDocument = Nothing

920:            Next objSplitPages

930:            docOriginalPdf.Close()
940:            docOriginalPdf = Nothing

950:            Dim strMsg As String = intNewFileNumber & " new Pdf files had been splitted in " & fncClearEndSlash(strOutputDirectory)
960:            If IsPdfAutomationAppRunning Then
970:                subSendMessage(strMsg)
980:            Else
990:                MsgBox(strMsg, MsgBoxStyle.Information)
1000:           End If

1010:           Me.Close()
1020:       End If
1030:   End If

1040:   Exit Sub

errHand:
1050:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.cmdSplitPDFs_Click")
    End Sub

    ''' <summary>
    ''' The split button stays disabled until RunWorkerCompleted. The worker depends on state that
    ''' OpenPdfFile has already filled in.
    ''' </summary>
    Private Sub frmPdfSplit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo errHand
20:     IntializeUiSettings()

30:     cmdSplitPDFs.Enabled = False
        ' Hidden again by RunWorkerCompleted or cmdCancel_Click.
        tlpProgress.Visible = True
50:     BackgroundWorker1.RunWorkerAsync()

60:     Exit Sub

errHand:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit_Load")
    End Sub

    ''' <summary>
    ''' Creates objUISettings, which cmdSplitPDFs_Click and SaveUiSettings use later. Setting an
    ''' option raises its CheckedChanged handler while the list is still empty. The saved size is
    ''' clamped to at least 800 by 500. The third column takes what is left after columns of 170 and
    ''' 350 and a 40-pixel margin: a list 900 wide gives 340, and any result of 0 or less falls back
    ''' to 300.
    ''' </summary>
    Private Sub IntializeUiSettings()
10:     On Error GoTo errHand

20:     objUISettings = New cUISettings
30:     objUISettings.ReadUIPdfSplitter()
40:     If objUISettings.PdfSplitter_SplitBy = 0 Then
50:         optPageRanges.Checked = True
60:     Else
70:         optPageBookmarks.Checked = True
80:     End If
90:     tbSplit.Text = objUISettings.PdfSplitter_SplitInterval

100:    cmdSplitMinus.Enabled = optPageRanges.Checked
110:    tbSplit.Enabled = optPageRanges.Checked
120:    cmdSplitPlus.Enabled = optPageRanges.Checked
130:    cmdUpdate.Enabled = optPageRanges.Checked

140:    Dim intFormWidth As Integer = objUISettings.PdfSplitter_Width
150:    Dim intFormHeight As Integer = objUISettings.PdfSplitter_Height

160:    If intFormWidth < 800 Then intFormWidth = 800
170:    If intFormHeight < 500 Then intFormHeight = 500

180:    Me.Width = intFormWidth
190:    Me.Height = intFormHeight

200:    If objUISettings.PdfSplitter_WindowState = 0 Then
210:        Me.WindowState = FormWindowState.Normal
220:    Else
230:        Me.WindowState = FormWindowState.Maximized
240:    End If

250:    lvPages.Columns(0).Width = 170
260:    lvPages.Columns(1).Width = 350

270:    Dim iColumn3Width As Integer = 0
280:    iColumn3Width = lvPages.Width - lvPages.Columns(0).Width - lvPages.Columns(1).Width - 40
290:    If iColumn3Width <= 0 Then iColumn3Width = 300
320:    lvPages.Columns(2).Width = iColumn3Width

        SetupToolTips()

330:    Me.Text = TOOLBARNAME & " : Split PDF into many files"

340:    Exit Sub
errHand:
350:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.IntializeUiSettings")
    End Sub

    Private Sub SetupToolTips()
10:     On Error GoTo errHand
20:     With TT
30:         .SetToolTip(optPageRanges, "Split the PDF into multiple files with an equal number of pages")
40:         .SetToolTip(optPageBookmarks, "Split the PDF by each Bookmark")

50:         .SetToolTip(cmdSplitMinus, "Decrease the pages to be split by 1")
60:         .SetToolTip(tbSplit, "The number of pages each splitted file will have")
70:         .SetToolTip(cmdSplitPlus, "Increase the pages to be split by 1")

80:         .SetToolTip(cmdUpdate, "Mark the changes done to the thumbnail view")
90:         .SetToolTip(cmdSplitPDFs, "Continue with splitting the PDF into multiple separate files")

100:        .SetToolTip(lvPages, "The thumbnail pages of the PDF document where you can mark for splitting by ticking the checkboxes")

110:    End With

120:    Exit Sub
errHand:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.SetupToolTips")
    End Sub

    ''' <summary>
    ''' Mirrors IntializeUiSettings: SplitBy is 0 for page ranges and 1 for bookmarks. Width and
    ''' height are stored only in the normal state, so a maximized window keeps its restore size. If
    ''' CInt fails on the interval text, the handler skips SaveUIPdfSplitter and nothing is saved.
    ''' </summary>
    Private Sub SaveUiSettings()
10:     On Error GoTo errHand

20:     If optPageRanges.Checked Then
30:         objUISettings.PdfSplitter_SplitBy = 0
40:     Else
50:         objUISettings.PdfSplitter_SplitBy = 1
60:     End If

70:     objUISettings.PdfSplitter_SplitInterval = CInt(tbSplit.Text)

        'Save windows size
110:    If Me.WindowState = FormWindowState.Normal Then
120:        objUISettings.PdfSplitter_Width = Me.Width
130:        objUISettings.PdfSplitter_Height = Me.Height
140:    End If

150:    If Me.WindowState = FormWindowState.Maximized Then
160:        objUISettings.PdfSplitter_WindowState = 1
170:    Else
180:        objUISettings.PdfSplitter_WindowState = 0
190:    End If

200:    objUISettings.SaveUIPdfSplitter()

210:    Exit Sub
errHand:
220:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.SaveUiSettings")
    End Sub


    ''' <summary>
    ''' FormClosing calls this after SaveUiSettings, because this method sets objUISettings to
    ''' Nothing. docOriginalPdf may already be Nothing after a split, which is why it is checked.
    ''' </summary>
    Private Sub DisposeAllObjects()
10:     On Error GoTo errHand

20:     If docOriginalPdf IsNot Nothing Then
30:         docOriginalPdf.Close()
40:     End If

50:     docOriginalPdf = Nothing
60:     objUISettings = Nothing

70:     lvPages.Items.Clear()
80:     lvPages.Tag = ""

90:     ilPages.Images.Clear()
100:    ilPages.Tag = ""

110:    GC.Collect()


120:    Exit Sub

errHand:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.DisposeAllObjects")
    End Sub

    ''' <summary>
    ''' Runs ShowPages on the worker thread and passes e so a cancelled loop can set e.Cancel.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo errHand

20:     ShowPages(e)

30:     Exit Sub

errHand:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. ProgressPercentage carries the number of pages done, not a
    ''' percentage. Maximum is set to TotalPages first, so the value stays in range. For example,
    ''' 600 of 650 shows CInt(92.3) = 92 %.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo errHand
20:     If TypeOf e.UserState Is mFileHandling.ProgressDialogUpdate Then
30:         Dim objProgressUpdate As mFileHandling.ProgressDialogUpdate = CType(e.UserState, mFileHandling.ProgressDialogUpdate)
50:         pb.Maximum = objProgressUpdate.Maximum
60:         pb.Value = e.ProgressPercentage
80:         lblWarning.Text = objProgressUpdate.Text & " (" & CInt((pb.Value / pb.Maximum) * 100) & " %)"
100:    End If
110:    Exit Sub

errHand:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' Fires after ShowPages has returned, whether it finished, was cancelled or failed.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
10:     On Error GoTo errHand
        cmdSplitPDFs.Enabled = True
20:     BackgroundWorker1.Dispose()
30:     tlpProgress.Visible = False
40:     lblWarning.Visible = False
        ' Rows pre-ticked by ShowPages never reached ItemChecked, so the first caption is computed
        ' here.
        updateSplitButtonCaption()
        ' IsBusy is already False at this point, so the repeated close goes on to save settings
        ' and dispose.
        If blnCloseWhenDone Then Me.Close()
50:     Exit Sub

errHand:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.BackgroundWorker1_RunWorkerCompleted")
    End Sub

    ''' <summary>
    ''' The worker checks for cancellation only between batches, so the current batch of up to 300
    ''' thumbnails can still arrive. If rows already exist, ShowPages still sets blnLoaded when it
    ''' stops.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
10:     On Error GoTo errHand

        ' A split reads the rows and docOriginalPdf, not the rasterizer the worker uses, so it is
        ' allowed without waiting.
        cmdSplitPDFs.Enabled = True
20:     BackgroundWorker1.CancelAsync()
30:     BackgroundWorker1.Dispose()
40:     lblWarning.Visible = False
50:     tlpProgress.Visible = False

60:     Exit Sub
errHand:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.cmdCancel_Click")
    End Sub

    Private Sub tbSplit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbSplit.KeyPress
        ' Several methods later read this text with CInt, which raises an error on text that is
        ' not a number.
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Applies an interval typed into tbSplit by re-marking every row.
    ''' </summary>
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        updateSplitList()
    End Sub

    Private Sub optPageRanges_CheckedChanged(sender As Object, e As EventArgs) Handles optPageRanges.CheckedChanged
        On Error GoTo errHand
90:     cmdSplitMinus.Enabled = optPageRanges.Checked
100:    tbSplit.Enabled = optPageRanges.Checked
110:    cmdSplitPlus.Enabled = optPageRanges.Checked
        ' Applying an interval only makes sense in range mode, so this follows the same enabled
        ' state as the interval controls.
        cmdUpdate.Enabled = optPageRanges.Checked
        ' Runs on both check and uncheck. Together with optPageBookmarks_CheckedChanged, a switch
        ' between modes re-marks the list twice. The second pass gives the same result, since it
        ' starts by unticking every row.
        updateSplitList()
120:    Exit Sub

errHand:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf.optPageRanges_CheckedChanged")
    End Sub

    Private Sub optPageBookmarks_CheckedChanged(sender As Object, e As EventArgs) Handles optPageBookmarks.CheckedChanged
        ' Fires alongside optPageRanges_CheckedChanged when the user switches modes.
        updateSplitList()
    End Sub

    Private Sub frmPdfSplit_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
10:     On Error GoTo errHand
        ' The worker still calls Me.Invoke on this form and fills lvPages and ilPages. Closing now
        ' would dispose controls it still reaches.
        If BackgroundWorker1.IsBusy Then
            ' The worker still fills the page list; the form closes when it completes.
            blnCloseWhenDone = True
            ' Keeps the form open until RunWorkerCompleted closes it again.
            e.Cancel = True
            ' Seen only at the next batch boundary, so at most one more batch of 300 thumbnails is
            ' processed first.
            BackgroundWorker1.CancelAsync()
            ' Saving and disposal run on the repeated close instead.
            Exit Sub
        End If
20:     SaveUiSettings()
30:     DisposeAllObjects()
40:     Exit Sub

errHand:
50:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.FormClosing")
    End Sub

    ''' <summary>
    ''' Enforces a minimum of 800 by 600 in the normal state only. It then resizes the third column
    ''' by the same rule as IntializeUiSettings.
    ''' </summary>
    Private Sub frmPdfSplit_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo errHand

20:     If Me.WindowState = FormWindowState.Normal Then
30:         Dim iWidth As Integer = Me.Width
40:         Dim iHeight As Integer = Me.Height

50:         If iWidth < 800 Then
60:             Me.Width = 800
70:         End If

80:         If iHeight < 600 Then
90:             Me.Height = 600
100:        End If
110:    End If


120:    Dim iColumn3Width As Integer = 0
130:    iColumn3Width = lvPages.Width - lvPages.Columns(0).Width - lvPages.Columns(1).Width - 40
140:    If iColumn3Width <= 0 Then iColumn3Width = 300
170:    lvPages.Columns(2).Width = iColumn3Width

180:    Exit Sub

errHand:
190:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSplitPdf_ResizeEnd")
    End Sub

    ''' <summary>
    ''' Toggles the tick of the single selected row, which raises ItemChecked. It then shows that
    ''' page, using the row index as the 0-based page number, since rows are in page order.
    ''' </summary>
    Private Sub lvPages_DoubleClick(sender As Object, e As EventArgs) Handles lvPages.DoubleClick
10:     On Error GoTo errHand

20:     If lvPages.SelectedItems Is Nothing Then Exit Sub
30:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
40:     If lvPages.SelectedItems.Count > 1 Then Exit Sub
50:     Dim intSelectedPage As Integer = 0
60:     If lvPages.SelectedItems.Count = 1 Then
70:         lvPages.SelectedItems(0).Checked = Not lvPages.SelectedItems(0).Checked
80:         intSelectedPage = lvPages.SelectedItems(0).Index
90:         mPDF.ViewPdfPage(docOriginalPdf, intSelectedPage, fncGetFileName(PdfFile))
100:    End If

110:    Exit Sub

errHand:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.lvPages_DoubleClick")
    End Sub

    Private Function showAllBookmarks() As Boolean
10:     On Error GoTo errHand


20:     showAllBookmarks = False


200:    showAllBookmarks = True

210:    Exit Function
errHand:
230:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.showAllBookmarks")
    End Function

    ''' <summary>
    ''' Adds each child outline as a tree node, keyed by its 1-based page number, and recurses to
    ''' every depth. ReadBookmarks reads only one level of children.
    ''' </summary>
    Private Sub LoadChildNodes(ByVal objParentBookmark As PdfOutline, ByVal objParentNode As TreeNode)
10:     On Error GoTo errHand

        ' The page-to-index map is rebuilt on every call, recursive calls included.
        Dim dictOrigPageDetails = docOriginalPdf.Pages.Select(Function(page, index) New With {.page = page, .index = index}).ToDictionary(Function(item) item.page, Function(item) item.index)

20:     If objParentBookmark.Outlines.Count > 0 Then
30:         Dim currNode As TreeNode = Nothing
40:         For Each objChildBookmark As PdfOutline In objParentBookmark.Outlines
                ' A destination page missing from the map makes Item throw, and the error handler
                ' ends this call, leaving that branch of the tree partly filled.
                Dim intPageNumber As Integer = dictOrigPageDetails.Item(objChildBookmark.Destination.Page)
50:             currNode = objParentNode.Nodes.Add(CStr(intPageNumber + 1), objChildBookmark.Title)
60:             If objChildBookmark.Outlines.Count > 0 Then
70:                 LoadChildNodes(objChildBookmark, currNode)
80:             End If
90:         Next
100:    End If

110:    Exit Sub
errHand:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.LoadChildNodes")
    End Sub

    ''' <summary>
    ''' Fills the bookmarks dialog's tree from the full outline hierarchy. Only when the first-level
    ''' setting changes and the dialog returns OK are dicBookmarks and the row ticks rebuilt.
    ''' </summary>
    Private Sub cboSeeBookmarks_Click(sender As Object, e As EventArgs) Handles cboSeeBookmarks.Click
10:     On Error GoTo errHand

20:     Dim freqBookmarks As New frmBookmarks
30:     With freqBookmarks
40:         .chkFirstLevelOnly.Checked = blnSplitByBookmarksFirstLevelOnly
50:         If .tvBookmarks.Nodes IsNot Nothing Then
60:             .tvBookmarks.Nodes.Clear()
70:         End If
80:         .tvBookmarks.Tag = ""

90:         Dim dictOrigPageDetails = docOriginalPdf.Pages.Select(Function(page, index) New With {.page = page, .index = index}).ToDictionary(Function(item) item.page, Function(item) item.index)

100:        Dim currNode As TreeNode = Nothing
110:        If docOriginalPdf.Outlines.Count > 0 Then
120:            For Each objParentBookmark As PdfOutline In docOriginalPdf.Outlines
130:                Dim intPageNumber As Integer = dictOrigPageDetails.Item(objParentBookmark.Destination.Page)
140:                currNode = .tvBookmarks.Nodes.Add(CStr(intPageNumber + 1), objParentBookmark.Title)
150:                If objParentBookmark.Outlines.Count > 0 Then
160:                    LoadChildNodes(objParentBookmark, currNode)
170:                End If
180:            Next
190:        End If

200:        If freqBookmarks.ShowDialog = Windows.Forms.DialogResult.OK Then
210:            If freqBookmarks.chkFirstLevelOnly.Checked <> blnSplitByBookmarksFirstLevelOnly Then
                    ' This path runs only for a changed setting, because updateSplitList unticks
                    ' every row and would throw away manual ticks. In range mode the bookmark map
                    ' is re-read, but the interval ticks come back unchanged.
                    blnSplitByBookmarksFirstLevelOnly = freqBookmarks.chkFirstLevelOnly.Checked
220:                ReadBookmarks()
230:                updateSplitList()
240:            End If
250:        End If
260:    End With

270:    Exit Sub

errHand:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPdfSplit.cboSeeBookmarks_Click")
    End Sub
End Class
