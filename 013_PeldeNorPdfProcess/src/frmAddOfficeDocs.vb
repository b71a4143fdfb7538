' A dialog that collects documents to be inserted into a PDF. For a single chosen file, it also
' lets the user pick which of that file's pages to insert. Load splits strChosenFiles on new
' lines. One entry switches to page mode with the gbBottom summary panel; several entries fill the
' lvFiles queue. Insert, or the lblBottom link, starts BackgroundWorker1. Its DoWork converts
' inputs through FileToPDF and, in page mode, builds thumbnails in 300-page batches, sending every
' control update to the UI thread through Invoke. RunWorkerCompleted then fills newPagesCollection
' or keeps newPdfCollection and closes with OK, and the caller reads those public fields
' afterwards.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports PeldeNor.PdfHelper

Imports GemBox.Pdf


''' <summary>
''' The caller sets strChosenFiles, and OpenPassword when needed, before the form loads, because
''' Load reads both to choose the mode and to count pages.
''' </summary>
Public Class frmAddOfficeDocs
    ''' <summary>
    ''' True while placeholder items are added on the worker thread. During that time
    ''' lvPages_ItemChecked skips its label update for each page added checked. It is cleared after
    ''' the batch loop and again in RunWorkerCompleted.
    ''' </summary>
    Private blnLoading As Boolean = False

    ''' <summary>
    ''' Zero-based lvPages indexes. Placeholders are added in page order 1..N, so index 0 is page 1.
    ''' The field stays Nothing until page mode ends with OK.
    ''' </summary>
    Public newPagesCollection As List(Of Integer) = Nothing
    ''' <summary>
    ''' Built fresh by DoWork in multi-file mode. It holds either the source PDF path or the path
    ''' FileToPDF returned for a converted file.
    ''' </summary>
    Public newPdfCollection As List(Of String) = Nothing
    ''' <summary>
    ''' Full paths of the checked lvFiles items, read from item Names (AddNewFileToList keys items
    ''' by path). It is copied on the UI thread before the worker starts, so DoWork never reads the
    ''' ListView.
    ''' </summary>
    Private sourcePdfCollection As List(Of String) = Nothing

    ''' <summary>
    ''' Page-mode source path, equal to the whole strChosenFiles string when it holds a single line.
    ''' </summary>
    Private strSourceFile As String = ""

    ''' <summary>
    ''' Set only in page mode: the converted temp PDF, or the source path itself when the source is
    ''' already a PDF.
    ''' </summary>
    Public PdfFileTobeAdded As String = ""
    ''' <summary>
    ''' Chosen by Load from the number of lines in strChosenFiles. DoWork, RunWorkerCompleted,
    ''' chkAll and Insert all branch on it.
    ''' </summary>
    Public SingleFileMode As Boolean = False
    ''' <summary>
    ''' Used to open the source PDF in Load and again by the SelectPdf rasterizer. DoWork resets it
    ''' to empty before opening a file it has just converted.
    ''' </summary>
    Public OpenPassword As String = ""

    ''' <summary>
    ''' Paths joined by vbNewLine. Exactly one line selects page mode, and any larger count selects
    ''' the file queue.
    ''' </summary>
    Public strChosenFiles As String = ""

    ''' <summary>
    ''' Page count set by Load for a PDF source, or by DoWork after conversion. It sizes the
    ''' placeholder list and the number of thumbnail batches.
    ''' </summary>
    Private intTotalPdfPages As Integer = 0


    ''' <summary>
    ''' Becomes True only after a thumbnail run not started from Insert. Once True, Insert reads the
    ''' checked pages directly instead of starting the worker again.
    ''' </summary>
    Private blnThumbnailPagesProcessed As Boolean = False
    ''' <summary>
    ''' Marks a worker run started by Insert. RunWorkerCompleted then takes every page and closes
    ''' the dialog instead of waiting for the user to choose.
    ''' </summary>
    Private blnFromInsert As Boolean = False
    ''' <summary>
    ''' CancelAsync only sets a flag. loadPagesThumbnailsFromPdfFile checks it between 300-page
    ''' batches, so a FileToPDF conversion already running is not interrupted by it.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        BackgroundWorker1.CancelAsync()
        BackgroundWorker1.Dispose()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Every statement carries a line number so that Erl can report where a failure happened.
    ''' </summary>
    Private Sub SetupToolTips()
10:     On Error GoTo L0

20:     With TT
            ' Set up the ToolTip text for the Object.
40:         .SetToolTip(tbFile, "The chosen office document files for insertion into the PDF file")
50:         .SetToolTip(chkAll, "Check all the pages of the chosen document for insertion into the PDF file")
60:         .SetToolTip(lvFiles, "The queue list With the chosen files for merging into one PDF file")
70:         .SetToolTip(lvPages, "The thumbnail view of all the pages of the chosen documents (with checkboxes) for insertion into the PDF.")
90:         .SetToolTip(optFirstPaage, "Check this option to insert the pages of the chosen document in the beginning of the PDF file")
100:        .SetToolTip(optLastPage, "Check this option to insert the pages of the chosen document in the end of the PDF file")
110:        .SetToolTip(optCurrentPage, "Check this option to insert the pages of the chosen document in the current page of the PDF file")
120:        .SetToolTip(optCustomPage, "Check this option to insert the pages of the chosen document in my selected position of of the PDF file")
130:        .SetToolTip(cboPages, "The list of all pages of the original PDF file. Choose one to which the pages of the chosen document will be inserted to")
140:        .SetToolTip(cmdSave, "Click this To Continue With the Action Plan")
150:        .SetToolTip(cmdCancel, "Cancel this Action plan And Exit the Application")
160:    End With
170:    Exit Sub
' Erl gives the last numbered line reached, and it is passed to subGlobalErrorHandler together
' with the method name.
L0:
180:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.SetupToolTips")
    End Sub
    ''' <summary>
    ''' Restores the saved size with a floor of 800 by 600. A stored window state of 0 means Normal,
    ''' and any other value maximizes the form. It then builds either the page-mode layout or the
    ''' file queue.
    ''' </summary>
    Private Sub frmAddOfficeDocs_Load(sender As Object, e As EventArgs) Handles Me.Load
10:     On Error GoTo L0
20:     Dim Width As Integer = mSettings.objUISettings.InsertOfficeDocs_Form_Width
30:     Dim Height As Integer = mSettings.objUISettings.InsertOfficeDocs_Form_Height
40:     If Width < 800 Then
            ' Example: a stored width of 640 becomes 800, while a stored width of 1024 is kept.
            Width = 800
        End If
50:     If Height < 600 Then
            Height = 600
        End If


60:     Me.Width = Width
70:     Me.Height = Height
80:     If mSettings.objUISettings.InsertOfficeDocs_WindowState = 0 Then
90:         Me.WindowState = FormWindowState.Normal
100:    Else
110:        Me.WindowState = FormWindowState.Maximized
120:    End If

130:    SetupToolTips()

140:    Dim SplitSep() As String = Split(strChosenFiles, vbNewLine)
150:    If SplitSep.Count = 1 Then
160:        tlpBottom.Visible = False
170:        tlpMain.Controls.Add(gbBottom, 0, 1)
180:        gbBottom.Dock = DockStyle.Fill
190:        gbBottom.Visible = True

210:        SingleFileMode = True
220:        strSourceFile = strChosenFiles

230:        tbFile.Text = strSourceFile
240:        lvFiles.Visible = False
250:        lvPages.Visible = True


260:        lblCaption.Text = "Choose the pages to be inserted into the PDF document"


270:        If mFileExtension.IsPdfFile(strSourceFile) Then
280:            Dim LoadedDoc As PdfDocument = Nothing

290:            If mPDF.TryPasswordProtectedPDF(LoadedDoc, strSourceFile, OpenPassword, False) = False Then
300:                lblWarning.Text = "Invalid Password"
310:                lblWarning.ForeColor = Color.Red
320:            Else
330:                intTotalPdfPages = LoadedDoc.Pages.Count
340:                LoadedDoc.Close()
350:                ReleaseCOM(LoadedDoc, True)
360:                LoadedDoc = Nothing

370:                lblWarning.Text = intTotalPdfPages & " pages of " & fncGetFileName(strSourceFile) & " ready for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
380:            End If
390:        Else
400:            lblWarning.Text = fncGetFileName(strSourceFile) & " ready for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
410:        End If
420:    Else

430:        gbBottom.Dock = DockStyle.None
440:        gbBottom.Visible = False

450:        If tlpMain.Controls.Contains(gbBottom) Then
460:            tlpMain.Controls.Remove(gbBottom)
480:        End If
470:        tlpMain.Controls.Add(tlpBottom, 0, 1)
490:        tlpBottom.Dock = DockStyle.Fill
500:        tlpBottom.Visible = True

520:        SingleFileMode = False

530:        For Each s As String In SplitSep
540:            AddNewFileToList(s)
550:        Next
560:        tbFile.Text = lvFiles.Items.Count & " files in the queue for insertion."
570:        lvFiles.Visible = True
580:        lvPages.Visible = False
590:        lblCaption.Text = "Choose the file(s) to be inserted into the PDF document"
600:    End If

610:    Exit Sub
L0:
620:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.Load")
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. In single-file mode, a non-PDF file is converted to a temp PDF
    ''' with a random seven-character name, and its thumbnails are then loaded. In multi-file mode,
    ''' each checked non-PDF file is converted into one shared random temp folder, with the output
    ''' named after the source file name plus ".pdf". PDF files are used as they are. Insert(0, ...)
    ''' leaves newPdfCollection in reverse order of sourcePdfCollection. Cancel and Exit close the
    ''' dialog at once; the controls are then left alone, as their handles are gone.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo L0
20:     Dim newPdfFile As String = ""
30:     Dim currentStep As String = ""
40:     If SingleFileMode = True Then
50:         currentStep = "Processing " & fncGetFileName(strSourceFile) & "..."
60:         If Not mFileExtension.IsPdfFile(strSourceFile) Then
70:             Me.BackgroundWorker1.ReportProgress(1, New ProgressDialogUpdate(currentStep, 1))
80:             newPdfFile = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7) & ".pdf"
90:             PdfFileTobeAdded = FileToPDF(strSourceFile, newPdfFile, True, False, "")

100:            Dim LoadedDoc As PdfDocument = Nothing
110:            OpenPassword = ""

120:            If mPDF.TryPasswordProtectedPDF(LoadedDoc, PdfFileTobeAdded, OpenPassword, False) Then
130:                intTotalPdfPages = LoadedDoc.Pages.Count
140:                LoadedDoc.Close()
150:                ReleaseCOM(LoadedDoc, True)
160:                LoadedDoc = Nothing
170:                If IsHandleCreated Then Me.Invoke(New MethodInvoker(AddressOf ShowPagesReady))
180:            End If
190:        Else
200:            PdfFileTobeAdded = strSourceFile
210:        End If

220:        If My.Computer.FileSystem.FileExists(PdfFileTobeAdded) Then
230:            loadPagesThumbnailsFromPdfFile(PdfFileTobeAdded, e)
240:        End If


250:    Else
260:        Dim k As Integer = 0
270:        Dim NewTemp As String = ""

280:        newPdfCollection = New List(Of String)

290:        NewTemp = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7)
300:        For Each s As String In sourcePdfCollection

310:            k = k + 1
320:            currentStep = "Processing " & fncGetFileName(s) & "..."

330:            Me.BackgroundWorker1.ReportProgress(k, New ProgressDialogUpdate(currentStep, sourcePdfCollection.Count))

340:            If Not mFileExtension.IsPdfFile(s) Then
350:                If My.Computer.FileSystem.DirectoryExists(NewTemp) = False Then
                        ' The shared temp folder is created only when the first non-PDF file is
                        ' met, so a queue holding only PDFs creates no folder.
                        My.Computer.FileSystem.CreateDirectory(NewTemp)
                    End If
360:                newPdfFile = fncClearEndSlash(NewTemp) & "\" & CStr(k)
                    ' Each converted file gets its own subfolder named after its position k. Two
                    ' sources with the same file name from different folders therefore cannot map
                    ' to the same output path; for example, the second file goes under NewTemp\2.
                    My.Computer.FileSystem.CreateDirectory(newPdfFile)
                    ' This is only the requested path; the next step replaces newPdfFile with
                    ' whatever path FileToPDF returns.
                    newPdfFile = newPdfFile & "\" & fncGetFileName(s) & ".pdf"
370:                newPdfFile = mMain.FileToPDF(s, newPdfFile, False, False, "")
380:            Else
390:                newPdfFile = s
400:            End If
410:            newPdfCollection.Insert(0, newPdfFile)
420:        Next
430:    End If
440:    Exit Sub
L0:
450:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Only ProgressDialogUpdate states are handled. Maximum is set before
    ''' Value, so a value above the previous maximum is accepted.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo L0
20:     If TypeOf e.UserState Is ProgressDialogUpdate Then
30:         With CType(e.UserState, ProgressDialogUpdate)
40:             lblCaption.Text = .Text
50:             pb.Maximum = .Maximum
            End With
60:         pb.Value = e.ProgressPercentage
70:         Me.Text = "Progress Status (" & CInt(pb.Value / pb.Maximum * 100) & " %)"
80:         pb.Visible = True


90:     End If

100:    Exit Sub
' Example of the title: a value of 300 with a maximum of 450 gives CInt(66.67), shown as "67 %".
' Queue step 2 of 4 shows "50 %".
L0:
110:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' In multi-file mode the dialog always closes with OK here. In page mode it closes only when
    ''' the run came from Insert and lvPages has at least one item; otherwise the dialog stays open
    ''' for page selection.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
10:     On Error GoTo L0
20:     pb.Visible = False
25:     blnLoading = False
40:     cmdSave.Enabled = True
50:     cmdCancel.Visible = False
30:     Me.Text = "Insert Office documents"

60:     If SingleFileMode = False Then
70:         BackgroundWorker1.Dispose()
80:         Me.DialogResult = System.Windows.Forms.DialogResult.OK
90:     Else
100:        If blnFromInsert = False Then
110:            blnThumbnailPagesProcessed = True
120:            lblCaption.Text = "Choose the pages to be inserted into the PDF document"
130:        Else
140:            If lvPages.Items.Count > 0 Then
150:                newPagesCollection = New List(Of Integer)
160:                For Each mItem As ListViewItem In lvPages.Items
170:                    newPagesCollection.Add(mItem.Index)
180:                Next
190:                Me.DialogResult = System.Windows.Forms.DialogResult.OK
200:            End If
210:        End If
220:    End If

230:    Exit Sub
' With blnFromInsert set, every lvPages item is collected, checked or not, giving indexes 0 to
' N-1.
L0:
240:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.BackgroundWorker1_RunWorkerCompleted")
    End Sub
    ''' <summary>
    ''' Because the item key is the full path, a path listed twice in strChosenFiles appears once.
    ''' File-type icons are cached in ilFiles per extension, and the icon lookup runs under Resume
    ''' Next, so a failed lookup is cleared and the file is still added.
    ''' </summary>
    Private Sub AddNewFileToList(strFile As String)

10:     On Error GoTo L0
20:     Dim strExtension As String = ""
30:
40:     Dim fileIcon As Icon = Nothing
50:     Dim itm As ListViewItem = Nothing
60:     If Not lvFiles.Items.ContainsKey(strFile) Then

70:         strExtension = mFileHandling.GetExtensionNameFromFileName(strFile)

80:         ' Determine if there is an icon in the ImageList for the file type
90:         If Not ilFiles.Images.ContainsKey(strExtension) Then
                ' If not, add the icon corresponding to the file type
100:            On Error Resume Next
110:            fileIcon = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
120:            ilFiles.Images.Add(strExtension, fileIcon.ToBitmap())
125:            If fileIcon IsNot Nothing Then fileIcon.Dispose()
130:            Err.Clear()
140:        End If

150:        On Error GoTo L0
160:        Dim fi = New FileInfo(strFile)
170:        itm = lvFiles.Items.Add(strFile, fncGetFileName(strFile), strExtension)
180:        itm.Checked = True

190:        itm.SubItems.Add(GetFileSizeFromBytes(CULng(fi.Length)))
200:        itm.Tag = strFile
210:        itm.SubItems.Add(fncGetFolderPath(strFile))
220:        fi = Nothing

230:    End If


240:    Exit Sub
' FileInfo.Length is read after the item is added, so an error there is reported with the item
' already in lvFiles.
L0:
250:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.AddNewFileToList")
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. It first adds one checked placeholder per page, keyed "1".."N"
    ''' with image key "empty", in a single Invoke. If SelectPdf cannot open the file, only those
    ''' placeholders remain. Otherwise pages are rasterized in ceiling(N/300) batches. Example: N =
    ''' 650 gives batches of 300, 300 and 50, covering pages 1-300, 301-600 and 601-650, with
    ''' progress reported as 300, 600 and 650. N = 0 runs no batch.
    ''' </summary>
    Private Sub loadPagesThumbnailsFromPdfFile(LoadedPdfFile As String, e As DoWorkEventArgs)
10:     On Error GoTo L0

20:     blnLoading = True

30:     Dim rasterizer As New SelectPdf.PdfRasterizer
40:     Dim intStartPage = 1

50:     Dim intEndPage As Integer = 0

60:     Dim newitem As ListViewItem = Nothing
70:     Dim pageList As List(Of ListViewItem) = New List(Of ListViewItem)
90:     For i As Integer = 1 To intTotalPdfPages
100:        newitem = New ListViewItem(New String() {CStr(i)})
110:        newitem.ImageKey = "empty"
120:        newitem.Name = CStr(i)
130:        newitem.Checked = True
140:        pageList.Add(newitem)
150:    Next
160:    If IsHandleCreated Then Me.Invoke(New Action(Of ListViewItem())(AddressOf AddPageItems), New Object() {pageList.ToArray})
170:    pageList.Clear()
180:    pageList = Nothing


190:    Dim strLoadedPassword As String = ""

200:    If Not mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, LoadedPdfFile, OpenPassword, strLoadedPassword) Then

210:    Else
230:
240:
250:        Dim Decimals As Decimal = intTotalPdfPages / 300
260:        Dim TotalIte As Integer = Math.Ceiling(Decimals)

270:        Dim CurrentIte = 0
280:        Dim CurrentImageCount = 0

290:        Dim currentStep As String = ""
300:
310:        For k As Integer = 1 To TotalIte

320:            If BackgroundWorker1.CancellationPending Then
330:                e.Cancel = True ' We must set Cancel property to true!
340:
350:                Exit For ' Breaks so DoWork finishes.
                End If

370:            If TotalIte = 1 Then
380:                CurrentImageCount = intTotalPdfPages
390:            ElseIf k = TotalIte Then
400:                CurrentImageCount = intTotalPdfPages - (300 * (k - 1))
410:            Else
420:                CurrentImageCount = 300
430:            End If

440:            currentStep = "Please Wait... Generating Thumbnail Pages : " & CurrentIte + CurrentImageCount & " of " & intTotalPdfPages

450:            Me.BackgroundWorker1.ReportProgress(CurrentIte + CurrentImageCount,
                                    New ProgressDialogUpdate(currentStep, intTotalPdfPages))

460:            intStartPage = intEndPage + 1
470:            intEndPage = intEndPage + CurrentImageCount
480:            If LoadPagesInBatch(LoadedPdfFile, rasterizer, intStartPage, intEndPage, CurrentIte) = True Then
490:                Exit For
                End If
510:
520:        Next
530:        blnLoading = False
540:        If IsHandleCreated Then Me.Invoke(New MethodInvoker(AddressOf ShowCheckedPagesCount))
        End If
560:    rasterizer = Nothing

570:    Exit Sub
' CurrentIte is passed ByRef to LoadPagesInBatch and returns holding the number of images added so
' far. Adding CurrentImageCount to it therefore gives the page count reached after the current
' batch.
L0:
580:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.loadPagesThumbnail2")
    End Sub
    ''' <summary>
    ''' Rasterizes pages StartPage to EndPage at resolution 16 and appends them to ilPages. It
    ''' returns True when error 5 occurs and the file cannot be reopened with its
    ''' password, or when the batch cannot be converted, and the caller then stops loading further
    ''' batches. intImageKey is ByRef and grows by one
    ''' per image, so across batches each image key matches the index of its lvPages item.
    ''' </summary>
    Private Function LoadPagesInBatch(LoadedPdfFile As String, ByRef rasterizer As SelectPdf.PdfRasterizer, _
                                      StartPage As Integer, EndPage As Integer, ByRef intImageKey As Integer) As Boolean
10:     On Error GoTo L4
20:     Dim LoadingError As Boolean = False
30:     Dim images2 As Drawing.Image() = Nothing

40:     rasterizer.StartPageNumber = StartPage
50:     rasterizer.EndPageNumber = EndPage
60:     rasterizer.Resolution = 16
70:     rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
80:     rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Rgb

90:     On Error Resume Next
100:    images2 = rasterizer.ConvertToImages()

110:    If Err.Number = 5 Then

120:        Err.Clear()
130:        On Error GoTo L4

140:        rasterizer = New SelectPdf.PdfRasterizer

150:        If Not mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, LoadedPdfFile, OpenPassword, "") Then
160:            LoadingError = True
170:            GoTo L2
190:        End If
200:        On Error GoTo L4
210:        rasterizer.StartPageNumber = StartPage
220:        rasterizer.EndPageNumber = EndPage
230:        rasterizer.Resolution = 16
240:        rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
250:        rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Rgb
260:        images2 = rasterizer.ConvertToImages()
        ElseIf Err.Number <> 0 Then
            mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.LoadPagesInBatch")
            Return True
270:    End If

280:    On Error GoTo L4
290:    If Not images2 Is Nothing Then
300:        If IsHandleCreated Then intImageKey = CInt(Me.Invoke(New Func(Of ListView, ImageList, Drawing.Image(), Integer, Integer, Integer)(AddressOf AddPageImages), lvPages, ilPages, images2, StartPage, intImageKey))
390:        If Not images2 Is Nothing Then
                ReleaseCOM(images2, True)
                images2 = Nothing
450:        End If
460:    End If
' Reached by GoTo when reopening with the password fails, skipping image handling and returning
' LoadingError as True.
L2:
470:    Return LoadingError
' An error trapped here is reported and the function returns False, so the batch loop moves on to
' the next batch.
L4:
490:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.LoadPagesInBatch")
        Return False
    End Function

    ''' <summary>
    ''' Called through Invoke from DoWork after a conversion, so the label is written on the UI
    ''' thread.
    ''' </summary>
    Private Sub ShowPagesReady()
        lblWarning.Text = intTotalPdfPages & " pages of " & fncGetFileName(strSourceFile) & " ready for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
    End Sub

    ''' <summary>
    ''' Called through Invoke. ilBlank is attached before AddRange, so each placeholder's "empty"
    ''' ImageKey is looked up in ilBlank.
    ''' </summary>
    Private Sub AddPageItems(items As ListViewItem())
        lvPages.LargeImageList = ilBlank
        lvPages.Items.AddRange(items)
    End Sub

    ''' <summary>
    ''' Called through Invoke once all batches finish. The per-item count updates were skipped while
    ''' blnLoading was True, so the label is refreshed here.
    ''' </summary>
    Private Sub ShowCheckedPagesCount()
        lblWarning.Text = lvPages.CheckedItems.Count & " pages out of " & lvPages.Items.Count & " selected for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
        lblWarning.ForeColor = Color.Green
    End Sub

    ''' <summary>
    ''' Applies to lvFiles or lvPages depending on the mode. Each change raises ItemChecked, which
    ''' refreshes the count label; for lvPages this happens only when not loading.
    ''' </summary>
    Private Sub chkAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkAll.CheckedChanged

10:     On Error GoTo L0

20:     If SingleFileMode = False Then
30:         For Each item As ListViewItem In lvFiles.Items
40:             item.Checked = chkAll.Checked
50:         Next
60:     Else
70:         For Each item As ListViewItem In lvPages.Items
80:             item.Checked = chkAll.Checked
90:         Next
100:    End If
110:    Exit Sub
L0:
120:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.chkAll_CheckedChanged")
    End Sub

    ''' <summary>
    ''' Closes with DialogResult.Cancel and leaves the result fields as they are.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Saves the position option first, even when validation below then fails. The codes are 0 for
    ''' first, 1 for last, 2 for custom and 3 for current; if no option is checked, the stored value
    ''' is unchanged. The form size is stored only in the Normal state, so the size before
    ''' maximizing is kept. Page mode then either starts the worker or collects the checked page
    ''' indexes, and queue mode snapshots the checked files and starts the worker.
    ''' </summary>
    Private Sub cmdInsert_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo L0
20:     With mSettings.objUISettings
30:         If optFirstPaage.Checked Then
40:             .InsertOfficeDocs_Position = 0
50:         ElseIf optLastPage.Checked Then
60:             .InsertOfficeDocs_Position = 1
90:         ElseIf optCustomPage.Checked Then
100:            .InsertOfficeDocs_Position = 2
70:         ElseIf optCurrentPage.Checked Then
80:             .InsertOfficeDocs_Position = 3
110:        End If
120:        .InsertOfficeDocs_FileNameWidth = lvFiles.Columns(0).Width
130:        .InsertOfficeDocs_FileSize = lvFiles.Columns(1).Width
140:        .InsertOfficeDocs_ParentFolder = lvFiles.Columns(2).Width

150:        If Me.WindowState = FormWindowState.Normal Then
160:            .InsertOfficeDocs_Form_Width = Width
170:            .InsertOfficeDocs_Form_Height = Height

180:        End If

190:        If Me.WindowState = FormWindowState.Maximized Then
200:            .InsertOfficeDocs_WindowState = 1
210:        Else
220:            .InsertOfficeDocs_WindowState = 0
230:        End If
240:    End With

250:    If SingleFileMode = True Then
260:        If blnThumbnailPagesProcessed = False Then
270:            blnFromInsert = True
280:            pb.Visible = True
290:            cmdSave.Enabled = False
300:            cmdCancel.Visible = True
                BackgroundWorker1.CancelAsync()
310:            BackgroundWorker1.RunWorkerAsync()
320:        Else
330:            If lvPages.CheckedItems.Count > 0 Then
340:                newPagesCollection = New List(Of Integer)
350:                For Each mItem As ListViewItem In lvPages.CheckedItems
360:                    newPagesCollection.Add(mItem.Index)
370:                Next
380:                Me.DialogResult = System.Windows.Forms.DialogResult.OK
390:            Else
400:                lblWarning.Text = "You need to choose at least one page to insert"
410:                lblWarning.ForeColor = Color.Red
420:            End If
430:        End If
440:    Else
450:        If lvFiles.CheckedItems.Count > 0 Then
460:            sourcePdfCollection = New List(Of String)
470:            For Each mItem As ListViewItem In lvFiles.CheckedItems
480:                sourcePdfCollection.Add(mItem.Name)
490:            Next
500:            pb.Visible = True
510:            cmdCancel.Visible = True
520:            cmdSave.Enabled = False
                BackgroundWorker1.CancelAsync()
530:            BackgroundWorker1.RunWorkerAsync()
540:        Else
550:            lblWarning.Text = "You need to choose at least one document to insert"
560:            lblWarning.ForeColor = Color.Red
570:        End If
580:    End If
590:    Exit Sub
L0:
600:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.cmdInsert_Click")
    End Sub

    ''' <summary>
    ''' Keeps the selected-page count label current as the user checks or unchecks pages.
    ''' </summary>
    Private Sub lvPages_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvPages.ItemChecked
10:     On Error GoTo L0
        ' Skips the update while placeholders are being added, because each one raises this event
        ' already checked.
        If blnLoading = True Then
            Exit Sub
        End If

20:     lblWarning.Text = lvPages.CheckedItems.Count & " pages out of " & lvPages.Items.Count & " selected for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
30:     lblWarning.ForeColor = Color.Green
40:     Exit Sub
L0:
50:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.lvPages_ItemChecked")
    End Sub
    ''' <summary>
    ''' Not suppressed: each file added checked in AddNewFileToList also raises this event and
    ''' refreshes the label.
    ''' </summary>
    Private Sub lvFiles_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvFiles.ItemChecked
10:     On Error GoTo L0
20:     lblWarning.Text = lvFiles.CheckedItems.Count & " files out of " & lvFiles.Items.Count & " selected for insertion." & vbNewLine & vbNewLine & "Click 'Insert' to proceed."
30:     lblWarning.ForeColor = Color.Green
40:     Exit Sub
L0:
50:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.lvFiles_ItemChecked")
    End Sub
    ''' <summary>
    ''' Only lvFiles raises this. The selected items are first copied to a separate list, so the
    ''' removal below does not walk lvw.SelectedItems while it changes. The items are removed only
    ''' when DoDragDrop returns Move; any other result leaves lvFiles unchanged.
    ''' </summary>
    Private Sub ListView_ItemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles lvFiles.ItemDrag
10:     On Error GoTo L0
20:     Dim lvw As ListView = DirectCast(sender, ListView)
30:     Dim lviSelectedItems As New List(Of ListViewItem)

40:     For Each lviSelected As ListViewItem In lvw.SelectedItems
50:         lviSelectedItems.Add(lviSelected)
60:     Next
70:     Dim eMove = lvw.DoDragDrop(New DataObject("System.Collections.Generic.List(Of System.Windows.Forms.ListViewItem)", lviSelectedItems), System.Windows.Forms.DragDropEffects.Move)

80:     If eMove = DragDropEffects.Move Then
90:         For Each lviDrag As ListViewItem In lviSelectedItems
100:            lvw.Items.Remove(lviDrag)
110:        Next
120:    End If
130:    Exit Sub
L0:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.ListView_ItemDrag")
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every queued file, Ctrl+Z deselects them all, and Delete removes the
    ''' selection through RemoveFilesFromList.
    ''' </summary>
    Private Sub lvFiles_KeyDown(sender As Object, e As KeyEventArgs) Handles lvFiles.KeyDown

10:     On Error GoTo L0
20:     If e.KeyCode = Keys.A And e.Control = True Then

30:         If lvFiles.Items.Count > 0 Then

40:             For Each tempItem As ListViewItem In lvFiles.Items
50:                 tempItem.Selected = True
60:             Next
70:         End If
80:     ElseIf e.KeyCode = Keys.Z And e.Control = True Then

90:         If lvFiles.Items.Count > 0 Then

100:            For Each tempItem As ListViewItem In lvFiles.Items
110:                tempItem.Selected = False
120:            Next
130:        End If
160:    ElseIf e.KeyCode = Keys.Delete Then
170:        RemoveFilesFromList()
260:    End If
270:    Exit Sub
L0:
280:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.lvFiles_KeyDown")
    End Sub
    ''' <summary>
    ''' Does nothing when no item is selected. Otherwise it refreshes the queue count in tbFile
    ''' after the removal.
    ''' </summary>
    Private Sub RemoveFilesFromList()
10:     On Error GoTo L0
20:     If lvFiles.SelectedItems.Count > 0 Then
30:
40:
50:         If lvFiles.SelectedItems.Count = 1 Then
                lvFiles.SelectedItems(0).Remove()
60:         Else
70:             For Each item As ListViewItem In lvFiles.SelectedItems
                    item.Remove()
80:             Next
90:         End If
100:        tbFile.Text = lvFiles.Items.Count & " files in queue for insertion."
110:    End If
120:    Exit Sub
L0:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.RemoveFilesFromList")
    End Sub
    ''' <summary>
    ''' cboPages is enabled only for a custom position. The three other options pass the inverse of
    ''' their own Checked state.
    ''' </summary>
    Private Sub choosePageOptions(blnCustomPage As Boolean)
        cboPages.Enabled = blnCustomPage
    End Sub

    Private Sub optFirstPaage_CheckedChanged(sender As Object, e As EventArgs) Handles optFirstPaage.CheckedChanged
        choosePageOptions(Not optFirstPaage.Checked)
    End Sub

    Private Sub optLastPage_CheckedChanged(sender As Object, e As EventArgs) Handles optLastPage.CheckedChanged
        choosePageOptions(Not optLastPage.Checked)
    End Sub

    Private Sub optCurrentPage_CheckedChanged(sender As Object, e As EventArgs) Handles optCurrentPage.CheckedChanged
        choosePageOptions(Not optCurrentPage.Checked)
    End Sub

    Private Sub optCustomPage_CheckedChanged(sender As Object, e As EventArgs) Handles optCustomPage.CheckedChanged
        choosePageOptions(optCustomPage.Checked)
    End Sub

    ''' <summary>
    ''' Switches from the gbBottom summary panel to the tlpBottom panel. If thumbnails were not
    ''' built yet, it starts the worker with blnFromInsert still False, so completion leaves the
    ''' dialog open for page choice.
    ''' </summary>
    Private Sub lblBottom_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblBottom.LinkClicked
10:     On Error GoTo L0
20:     gbBottom.Dock = DockStyle.None
30:     gbBottom.Visible = False

40:     If tlpMain.Controls.Contains(gbBottom) Then
50:         tlpMain.Controls.Remove(gbBottom)
60:     End If
70:     tlpMain.Controls.Add(tlpBottom, 0, 1)
80:     tlpBottom.Dock = DockStyle.Fill
90:     tlpBottom.Visible = True
100:    If blnThumbnailPagesProcessed = False Then
110:        pb.Visible = True
120:        cmdSave.Enabled = False
130:        cmdCancel.Visible = True
140:        BackgroundWorker1.CancelAsync()
150:        BackgroundWorker1.RunWorkerAsync()
160:    End If
170:    Exit Sub
L0:
180:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs.lblBottom_LinkClicked")
    End Sub

    ''' <summary>
    ''' After a user resize in the Normal state, the size is raised to at least 900 by 600; Load, by
    ''' contrast, accepts a stored width down to 800. A width of 850 becomes 900.
    ''' </summary>
    Private Sub frmAddOfficeDocs_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
10:     On Error GoTo L0
20:     If Me.WindowState = FormWindowState.Normal Then
30:         Dim Width As Integer = Me.Width
40:         Dim Height As Integer = Me.Height

50:         If Width < 900 Then
60:             Me.Width = 900
70:         End If

80:         If Height < 600 Then
90:             Me.Height = 600
100:        End If
110:    End If

120:    Exit Sub
L0:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAddOfficeDocs_ResizeEnd")
    End Sub
End Class
