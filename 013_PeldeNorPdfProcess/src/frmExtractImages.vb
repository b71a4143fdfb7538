' Lets the user pick pages of an opened PDF and write the images drawn on them to a folder, in a
' chosen format and DPI. OpenPdfFile must run before the form loads, because it sets the document
' and page count that Load, the thumbnail worker and both extraction paths read. Load restores
' saved settings and starts BackgroundWorker1. Its ShowPages adds one list item per page,
' rasterizes thumbnails in batches through LoadPagesInBatch, and then, on the UI thread, ticks the
' pages that hold images. Save extracts from ticked pages; the context menu extracts from
' highlighted ones.
Imports GemBox.Pdf
Imports SelectPdf
Imports PeldeNor.PdfHelper

''' <summary>
''' A list item's position is the 0-based page number everywhere in this form, so the items must
''' stay one per page, in page order, while the document is open.
''' </summary>
Public Class frmExtractImages

    ''' <summary>
    ''' Path of the PDF; used for the window title, the output file names, and opening the file
    ''' again in SelectPdf for thumbnails.
    ''' </summary>
    Public PdfFile As String = ""
    ''' <summary>
    ''' Password handed to both the GemBox and SelectPdf open helpers, and passed again when the
    ''' rasterizer is recreated after error 5.
    ''' </summary>
    Public correctPassword As String = ""
    ''' <summary>
    ''' GemBox document loaded by OpenPdfFile and read by image counting, extraction and page
    ''' viewing; it is closed either after a Save or in DisposeAllObjects.
    ''' </summary>
    Dim document As GemBox.Pdf.PdfDocument = Nothing
    ''' <summary>
    ''' Set only when the open succeeds; at 0 the page list stays empty and ShowPages runs no
    ''' thumbnail batches.
    ''' </summary>
    Dim intTotalPages As Integer = 0
    ''' <summary>
    ''' Sum of image elements across all pages, filled by CountImagesInPdfPages; RunWorkerCompleted
    ''' enables Save only when it is above zero.
    ''' </summary>
    Dim intTotalImagesFound As Integer = 0
    ''' <summary>
    ''' Set when the form is closed while the thumbnail worker runs; the close is repeated once it completes.
    ''' </summary>
    Dim blnCloseWhenDone As Boolean = False


    ''' <summary>
    ''' Opens the file through mPDF.TryPasswordProtectedPDF and reads the page count from document
    ''' only when that call reports success. An error goes to ErrHandler, and the function then ends
    ''' without a Return, so it yields False, the same as a failed open.
    ''' </summary>
    Public Function OpenPdfFile(ByVal strPdfFile As String) As Boolean

10:     On Error GoTo ErrHandler
20:     Dim blnCorrect As Boolean = False
30:     PdfFile = strPdfFile

40:     blnCorrect = mPDF.TryPasswordProtectedPDF(document, PdfFile, correctPassword, True)

50:     If blnCorrect = True Then
60:         intTotalPages = document.Pages.Count
70:     End If

80:     Return blnCorrect

ErrHandler:
100:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.OpenPdfFile")

    End Function

    ''' <summary>
    ''' Starts the folder dialog at the last saved folder when that folder still exists. Returns the
    ''' chosen path, or an empty string when the user cancels or an error occurs; both callers treat
    ''' an empty result as no folder.
    ''' </summary>
    Private Function ChooseOutputFolder() As String

10:     On Error GoTo ErrHandler
20:     Dim SelectedPath As String = ""


30:     FBD.ShowNewFolderButton = True
40:     If My.Computer.FileSystem.DirectoryExists(mSettings.objUISettings.ExtractImagesFromPdf_Folder) = True Then
50:         FBD.SelectedPath = mSettings.objUISettings.ExtractImagesFromPdf_Folder
60:     End If
70:     FBD.Description = "Choose the destination folder to save the extracted images"

80:     If FBD.ShowDialog = System.Windows.Forms.DialogResult.OK Then
90:         SelectedPath = FBD.SelectedPath
100:    End If

110:    Return SelectedPath

ErrHandler:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.ChooseOutputFolder")

    End Function

    ''' <summary>
    ''' Called from Load. The combo items are added in a fixed order because the settings store
    ''' their SelectedIndex, not their text, so reordering them would change what saved values mean;
    ''' resolution index 4 is Custom. The title uses intTotalPages, which is why OpenPdfFile must
    ''' run first.
    ''' </summary>
    Private Sub ReadUISettings()

10:     On Error GoTo ErrHandler
        ' The window size is clamped on restore: a stored 640 by 480 becomes 700 by 500 before it
        ' is applied.
        Dim intWidth As Integer
        Dim intHeight As Integer

20:     Call mSettings.objUISettings.ReadUIExtractImagesFromPdf()
        ' Everything below reads from objUISettings, so the settings read just above must come
        ' first.
        Call SetupToolTips()

30:     With cboFormat
40:         .Items.Add("JPG")
50:         .Items.Add("PNG")
60:         .Items.Add("GIF")
70:         .Items.Add("BMP")
80:         .Items.Add("TIFF")
90:         .Items.Add("TIFF Mutlipage")
100:    End With

110:    With cboResolution
120:        .Items.Add("96")
130:        .Items.Add("150")
140:        .Items.Add("220")
150:        .Items.Add("330")
160:        .Items.Add("Custom")
170:    End With

180:    With mSettings.objUISettings
190:        cboFormat.SelectedIndex = .ExtractImagesFromPdf_Format
200:        cboResolution.SelectedIndex = .ExtractImagesFromPdf_Resolution
210:        tbCustomResolution.Text = .ExtractImagesFromPdf_CustomResolution
            ' Resume Next lets a stored folder that the dialog rejects be ignored instead of
            ' aborting the rest of the restore; normal handling is re-armed right after the With
            ' block.
            On Error Resume Next
            FBD.SelectedPath = .ExtractImagesFromPdf_Folder
230:    End With

        ' The custom DPI box is editable only when Custom (index 4) is chosen; the same rule is
        ' applied whenever the selection changes.
        On Error GoTo ErrHandler
240:    If cboResolution.SelectedIndex = 4 Then
250:        tbCustomResolution.Enabled = True
260:    Else
270:        tbCustomResolution.Enabled = False
280:    End If

290:    intWidth = mSettings.objUISettings.ExtractImagesFromPdf_Form_width
300:    intHeight = mSettings.objUISettings.ExtractImagesFromPdf_Form_height
310:    If intWidth < 700 Then intWidth = 700
320:    If intHeight < 500 Then intHeight = 500
330:    Me.Width = intWidth
340:    Me.Height = intHeight
350:    If mSettings.objUISettings.ExtractImagesFromPdf_WindowState = 0 Then
360:        Me.WindowState = FormWindowState.Normal
370:    Else
380:        Me.WindowState = FormWindowState.Maximized
390:    End If
        Me.Text = TOOLBARNAME & " :" & " Extract Images from PDF"
400:    lblTitle.Text = fncGetFileName(PdfFile) & " (" & intTotalPages & " pages)"

410:    Exit Sub
ErrHandler:
420:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.ReadUISettings")

    End Sub

    ''' <summary>
    ''' Attaches hover help to the main controls; called once from ReadUISettings.
    ''' </summary>
    Private Sub SetupToolTips()

10:     On Error GoTo ErrHandler

20:     With TT
30:         .SetToolTip(chkAll, "Tick all the pages below from which extraction of images will be performed")
40:         .SetToolTip(cboFormat, "The image format that will be used when extracting the images to your computer from the PDF file")
50:         .SetToolTip(cboResolution, "The DPI resolution (96, 150, 220, 330) that will be used when extracting the images to your computer from the PDF")
60:         .SetToolTip(tbCustomResolution, "The custom DPI that you can force the app to use when extracting the images to your computer from the PDF")

100:        .SetToolTip(lvPages, "List of the thumbnails of the PDF pages")
110:        .SetToolTip(cmdSave, "Extract the images from the ticked PDF pages to your computer")
120:        .SetToolTip(cmdExit, "Cancel and exit the application")

130:    End With

140:    Exit Sub

ErrHandler:
150:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.SetupToolTips")

    End Sub

    ''' <summary>
    ''' Copies the current choices back into objUISettings and persists them. Width and height are
    ''' stored only in the Normal state, so a maximized window keeps its earlier restore size.
    ''' WindowState is saved as 1 for Maximized and 0 otherwise, the values ReadUISettings checks.
    ''' </summary>
    Private Sub SaveUISettings()

10:     On Error GoTo ErrHandler

20:     With mSettings.objUISettings
30:         .ExtractImagesFromPdf_Format = cboFormat.SelectedIndex
40:         .ExtractImagesFromPdf_Resolution = cboResolution.SelectedIndex
50:         .ExtractImagesFromPdf_CustomResolution = tbCustomResolution.Text
60:         .ExtractImagesFromPdf_Folder = FBD.SelectedPath

70:         If Me.WindowState = FormWindowState.Normal Then
80:             mSettings.objUISettings.ExtractImagesFromPdf_Form_width = Me.Width
90:             mSettings.objUISettings.ExtractImagesFromPdf_Form_height = Me.Height
100:        End If

110:        If Me.WindowState = FormWindowState.Maximized Then
120:            mSettings.objUISettings.ExtractImagesFromPdf_WindowState = 1
130:        Else
140:            mSettings.objUISettings.ExtractImagesFromPdf_WindowState = 0
150:        End If

160:        Call .SaveUIExtractImagesFromPdf()

170:    End With

180:    Exit Sub
ErrHandler:
190:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.SaveUISettings")

    End Sub

    ''' <summary>
    ''' Save stays disabled until the worker has counted images, and the progress panel is shown
    ''' just before the worker starts, so the list fills in the background.
    ''' </summary>
    Private Sub frmExtractImages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

10:     On Error GoTo ErrHandler

20:     tlpProgress.Visible = False
30:     Call ReadUISettings()
40:     cmdSave.Enabled = False
50:     tlpProgress.Visible = True
60:     BackgroundWorker1.RunWorkerAsync()

70:     Exit Sub

ErrHandler:
80:     Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.frmExtractImages_Load")

    End Sub


    ''' <summary>
    ''' Extracts every image from each ticked page. The checks run in order: empty folder, missing
    ''' folder, then a Custom DPI below 10; a non-numeric custom value makes CInt throw and goes to
    ''' ErrHandler. On success the document is closed and setting DialogResult to OK closes a form
    ''' shown with ShowDialog, so this path runs once per opening.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo ErrHandler
20:     Dim strFolder As String = ""
        ' Takes the custom text in the Case Else branch by implicit conversion, so "200" becomes
        ' 200 DPI on both axes.
        Dim intResolution As Integer
        ' 1-based page counter; item intImageIndex - 1 is that page's list entry. Files are named
        ' from the base name, this page number and the 1-based image number: base name report,
        ' page 3, second image, PNG gives report_Page 3 image 2.png in the chosen folder.
        Dim intImageIndex As Integer

        'Ask user for output folder to save the images to
30:     strFolder = ChooseOutputFolder()
        ' Made visible up front so whichever check below fails can leave its message showing.
        lblWarning.Visible = True
40:     If Trim(strFolder) = "" Then
50:         lblWarning.Text = "Folder path cannot be empty"
60:         Exit Sub
        End If
80:     If Not My.Computer.FileSystem.DirectoryExists(Trim(strFolder)) Then
90:         lblWarning.Text = "Folder path is invalid"
100:        Exit Sub
        End If
        lblOutputFolder.Text = "Output Folder" & vbNewLine & strFolder
120:    If cboResolution.SelectedIndex = 4 AndAlso (tbCustomResolution.Text = "" OrElse CInt(tbCustomResolution.Text) < 10) Then
130:        lblWarning.Text = "Please specify a valid resolution value between 10 to 800"
140:        Exit Sub
        End If
160:    lblWarning.Text = "Please wait.. processing..."

170:    Dim strFileExt As String = ""
180:    Dim imageOptions As New GemBox.Pdf.ImageSaveOptions()
190:    Select Case cboFormat.Text
            ' Both TIFF entries map to the same Tiff format and .tiff extension.
            Case "JPG"
200:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Jpeg
210:            strFileExt = ".jpg"

220:        Case "PNG"
230:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Png
240:            strFileExt = ".png"

250:        Case "GIF"
260:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Gif
270:            strFileExt = ".gif"

280:        Case "BMP"
290:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Bmp
300:            strFileExt = ".bmp"

310:        Case "TIFF", "TIFF Mutlipage"
320:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Tiff
330:            strFileExt = ".tiff"

340:    End Select
350:    intResolution = 0
360:    Select Case cboResolution.Text
            ' Case Else catches Custom, the only other item.
            Case "96"
370:            intResolution = 96

380:        Case "150"
390:            intResolution = 150

400:        Case "220"
410:            intResolution = 220

420:        Case "330"
430:            intResolution = 330

440:        Case Else
450:            intResolution = tbCustomResolution.Text

460:    End Select
        ' The same DPI is set for both axes.
        imageOptions.DpiX = intResolution
470:    imageOptions.DpiY = intResolution

480:    intImageIndex = 0
490:    For Each page In document.Pages
500:        intImageIndex = intImageIndex + 1
510:        If lvPages.Items(intImageIndex - 1).Checked = True Then
520:            Dim images As List(Of GemBox.Pdf.Content.PdfImageContent) =
                    page.Content.Elements.All().OfType(Of GemBox.Pdf.Content.PdfImageContent)().ToList()
530:            If (images.Count > 0) Then
540:                For intImage As Integer = 0 To images.Count - 1
550:                    images(intImage).Save(strFolder & "\" & mFileHandling.GetFileNameWithoutExtension(PdfFile) & "_Page " & intImageIndex & " image " & intImage + 1 & strFileExt, imageOptions)
560:                Next
                    images.Clear()
570:            End If
                images = Nothing
580:        End If
590:    Next

600:    Call SaveUISettings()
610:    If Not document Is Nothing Then
620:        document.Close()
630:        document = Nothing
640:    End If
650:    Me.DialogResult = System.Windows.Forms.DialogResult.OK

660:    Exit Sub

ErrHandler:
670:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.cmdSave_Click")

    End Sub

    ''' <summary>
    ''' Context-menu variant that works on highlighted items instead of ticked ones, taking the page
    ''' from each item's Index. Unlike Save, it leaves the document open and the form showing,
    ''' clears the labels when done, and returns without a message if the folder dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub ExtractImagesFromSelectedPages()


10:     On Error GoTo ErrHandler
20:     If lvPages.SelectedItems Is Nothing Then Exit Sub
30:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
40:     Dim strFolder As String = ""
        ' Filled the same way as in cmdSave_Click: either a preset value or the custom text
        ' converted implicitly.
        Dim intResolution As Integer

        'Ask user for output folder to save the images to
50:     strFolder = ChooseOutputFolder()
60:     lblWarning.Visible = True
70:     If Trim(strFolder) = "" Then
80:         Exit Sub
        End If
100:    If Not My.Computer.FileSystem.DirectoryExists(Trim(strFolder)) Then
110:        lblWarning.Text = "Folder path is invalid"
120:        Exit Sub
        End If
140:    lblOutputFolder.Text = "Output Folder" & vbNewLine & strFolder
150:    If cboResolution.SelectedIndex = 4 AndAlso (tbCustomResolution.Text = "" OrElse CInt(tbCustomResolution.Text) < 10) Then
160:        lblWarning.Text = "Please specify a valid resolution value between 10 to 800"
170:        Exit Sub
        End If
190:    lblWarning.Text = "Please wait.. processing..."

200:    Dim strFileExt As String = ""
210:    Dim imageOptions As New GemBox.Pdf.ImageSaveOptions()
220:    Select Case cboFormat.Text
            Case "JPG"
230:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Jpeg
240:            strFileExt = ".jpg"

250:        Case "PNG"
260:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Png
270:            strFileExt = ".png"

280:        Case "GIF"
290:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Gif
300:            strFileExt = ".gif"

310:        Case "BMP"
320:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Bmp
330:            strFileExt = ".bmp"

340:        Case "TIFF", "TIFF Mutlipage"
350:            imageOptions.Format = GemBox.Pdf.ImageSaveFormat.Tiff
360:            strFileExt = ".tiff"

370:    End Select
380:    intResolution = 0
390:    Select Case cboResolution.Text
            Case "96"
400:            intResolution = 96

410:        Case "150"
420:            intResolution = 150

430:        Case "220"
440:            intResolution = 220

450:        Case "330"
460:            intResolution = 330

470:        Case Else
480:            intResolution = tbCustomResolution.Text

490:    End Select
        imageOptions.DpiX = intResolution
500:    imageOptions.DpiY = intResolution

510:    Dim page As GemBox.Pdf.PdfPage = Nothing
520:    For Each pageItem As ListViewItem In lvPages.SelectedItems
530:        page = document.Pages(pageItem.Index)
540:        If Not page Is Nothing Then
550:            Dim images As List(Of GemBox.Pdf.Content.PdfImageContent) =
                    page.Content.Elements.All().OfType(Of GemBox.Pdf.Content.PdfImageContent)().ToList()
560:            If (images.Count > 0) Then
570:                For intImage As Integer = 0 To images.Count - 1
580:                    images(intImage).Save(strFolder & "\" & mFileHandling.GetFileNameWithoutExtension(PdfFile) & "_Page " & pageItem.Index + 1 & " image " & intImage + 1 & strFileExt, imageOptions)
590:                Next
600:                images.Clear()
610:            End If
620:            images = Nothing
630:        End If
640:    Next

650:    Call SaveUISettings()
660:    lblOutputFolder.Text = ""
670:    lblWarning.Text = ""
680:    Exit Sub
ErrHandler:
690:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.ExtractImagesFromSelectedPages")

    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a form shown with ShowDialog, which raises FormClosing; settings
    ''' are saved there, not here.
    ''' </summary>
    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Keeps the custom DPI box editable only for index 4, Custom.
    ''' </summary>
    Private Sub cboResolution_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboResolution.SelectedIndexChanged
        If cboResolution.SelectedIndex = 4 Then
            tbCustomResolution.Enabled = True
        Else
            tbCustomResolution.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread; ShowPages does every step and sends its list and label changes to
    ''' the UI thread through Invoke.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo ErrHandler
        Call ShowPages(e)
200:    Exit Sub
ErrHandler:
210:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' The worker passes a page count, not a percentage, as ProgressPercentage, and the total page
    ''' count as Maximum, so the percent is computed here: 300 of 750 pages gives 300 / 750 * 100 =
    ''' 40 %.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo ErrHandler
20:     If TypeOf e.UserState Is mFileHandling.ProgressDialogUpdate Then
30:         With DirectCast(e.UserState, mFileHandling.ProgressDialogUpdate)
40:             pb.Maximum = .Maximum
50:             pb.Value = e.ProgressPercentage
60:             lblTitle.Text = .Text & " (" & (CType((pb.Value / pb.Maximum) * 100, Integer)) & " %)"
            End With
80:     End If

90:     Exit Sub
ErrHandler:
100:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after ShowPages returns, whether it finished, was cancelled or stopped
    ''' early. The title gets the final totals, Save is enabled only when at least one image was
    ''' found, and a close put off by FormClosing is carried out now that the worker is no longer
    ''' busy.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
10:     On Error GoTo ErrHandler

20:     BackgroundWorker1.Dispose()
30:     lblTitle.Text = fncGetFileName(PdfFile) & " (" & intTotalImagesFound & " images found in " & intTotalPages & " pages)"
40:     If intTotalImagesFound > 0 Then
50:         cmdSave.Enabled = True
60:     Else
70:         lblWarning.Text = "No images found in " & fncGetFileName(PdfFile)
80:         cmdSave.Enabled = False
90:     End If

100:    tlpProgress.Visible = False
        If blnCloseWhenDone Then Me.Close()

110:    Exit Sub
ErrHandler:
120:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.BackgroundWorker1_RunWorkerCompleted")
    End Sub

    ''' <summary>
    ''' Invoked on the UI thread at the end of ShowPages, after the list items exist. It counts
    ''' image elements per page, appends the count to the item text and ticks that page, so "Page 3"
    ''' becomes "Page 3 (2 images)" and a single image gets the singular word. Pages without images
    ''' are left as they are.
    ''' </summary>
    Private Sub CountImagesInPdfPages()

10:     On Error GoTo ErrHandler
        ' Reset at the start of each page so every page is counted on its own before being added
        ' to the total.
        Dim intImagesCountPerPage As Integer

20:     intTotalImagesFound = 0
30:     Dim strImageWord As String = ""
40:     If intTotalPages > 0 Then
50:         intImagesCountPerPage = 0
60:         For index2 As Integer = 0 To document.Pages.Count - 1

70:             intImagesCountPerPage = 0
80:             Dim page As GemBox.Pdf.PdfPage = document.Pages(index2)

90:             For Each element In page.Content.Elements.All(page.Transform)

110:                If element.ElementType = GemBox.Pdf.Content.PdfContentElementType.Image Then
120:                    intImagesCountPerPage = intImagesCountPerPage + 1
130:                End If

140:            Next
150:            intTotalImagesFound = intTotalImagesFound + intImagesCountPerPage

160:            If intImagesCountPerPage > 0 Then
170:                If intImagesCountPerPage = 1 Then
180:                    strImageWord = " image"
190:                Else
200:                    strImageWord = " images"
210:                End If
220:                lvPages.Items.Item(index2).Text = lvPages.Items.Item(index2).Text & " (" & intImagesCountPerPage & strImageWord & ")"
230:                lvPages.Items.Item(index2).Checked = True
240:            End If

250:        Next
260:    End If

270:    Exit Sub
ErrHandler:
280:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.CountImagesInPdfPages")
    End Sub

    ''' <summary>
    ''' First it adds one placeholder item per page ("Page 1", key "empty", Name "1") on the UI
    ''' thread, then opens the file in SelectPdf; if that open fails it stops without counting
    ''' images. Pages are rasterized in batches of at most 300: 750 pages gives Ceiling(2.5) = 3
    ''' batches covering 1–300, 301–600 and 601–750, the last sized as the total minus 300 per
    ''' earlier batch. Cancellation is checked only before each batch, and progress is reported
    ''' before the batch runs. After the loop, even when cancelled or stopped, CountImagesInPdfPages
    ''' runs on the UI thread.
    ''' </summary>
    Private Sub ShowPages(ByRef e As System.ComponentModel.DoWorkEventArgs)

10:     On Error GoTo ErrHandler
20:     Dim rasterizer As New SelectPdf.PdfRasterizer()
30:     Dim intPageStart As Integer = 1
40:     Dim intCount As Integer = 0

60:     Dim strMsg As String = ""
80:     Dim li As ListViewItem = Nothing

90:     Dim l As New List(Of ListViewItem)
100:    For I As Integer = 1 To intTotalPages
110:        li = New ListViewItem(New String() {"Page " & I})
120:        li.ImageKey = "empty"
130:        li.Name = I
140:        l.Add(li)
150:    Next


160:    Me.Invoke(New Action(Of ListViewItem())(AddressOf lvPages.Items.AddRange), New Object() {l.ToArray()})
170:    l.Clear()
180:    l = Nothing

190:    If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, PdfFile, correctPassword, "") = False Then
200:        Exit Sub
        End If

        'use batches to convert to prevent Memory Out Of Bound Exception, load only 300 pages at a time
240:    Dim decPageCount As Decimal = intTotalPages / 300
250:    Dim intLoopCount As Integer = Decimal.Ceiling(decPageCount)

260:    Dim intCurrPageBatch As Integer = 0
270:    Dim intPageBatchCount As Integer = 0
280:    For intx As Integer = 1 To intLoopCount

290:        If BackgroundWorker1.CancellationPending Then
300:            e.Cancel = True
320:            Exit For
            End If

340:        If intLoopCount = 1 Then
350:            intPageBatchCount = intTotalPages
360:        ElseIf intx = intLoopCount Then
370:            intPageBatchCount = intTotalPages - (300 * (intx - 1))
380:        Else
390:            intPageBatchCount = 300
400:        End If
410:        strMsg = "Please Wait... Generating Thumbnail Pages : " & intCurrPageBatch + intPageBatchCount & " of " & intTotalPages
420:        BackgroundWorker1.ReportProgress(intCurrPageBatch + intPageBatchCount, New mFileHandling.ProgressDialogUpdate(strMsg, intTotalPages))

430:        intPageStart = intCount + 1
440:        intCount = intCount + intPageBatchCount
450:        If LoadPagesInBatch(rasterizer, intPageStart, intCount, intCurrPageBatch) Then
460:            Exit For
            End If

490:    Next

500:    Me.Invoke(New MethodInvoker(AddressOf lblWarning.ResetText))
510:    rasterizer = Nothing
520:    Me.Invoke(New MethodInvoker(AddressOf CountImagesInPdfPages))

530:    Exit Sub
ErrHandler:
540:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.ShowPages")

    End Sub

    ''' <summary>
    ''' Rasterizes pages StartPage to EndPage (1-based, inclusive) at 16 DPI and attaches each image
    ''' to the list item at intImageKey, a 0-based index. intImageKey is ByRef so the next batch
    ''' carries on from where this one stopped. ilPages must hold exactly one image ("empty") before
    ''' the first batch, so the n-th thumbnail added sits at position n and gets key "n". rasterizer
    ''' is ByRef so a rasterizer recreated after error 5 is used for the later batches. Returns True
    ''' when rasterizing fails with another error or the file cannot be reopened after error 5, which makes the caller stop.
    ''' </summary>
    Private Function LoadPagesInBatch(ByRef rasterizer As SelectPdf.PdfRasterizer,
                                      ByVal StartPage As Integer, ByVal EndPage As Integer,
                                      ByRef intImageKey As Integer) As Boolean

10:     On Error GoTo ErrHandler
20:     Dim blnMemoryOutOfBoundException As Boolean = False
30:     Dim arrTempImages() As System.Drawing.Image = Nothing
40:     rasterizer.StartPageNumber = StartPage
50:     rasterizer.EndPageNumber = EndPage

        'Loads each of the PDF pages as thumbnail
60:     rasterizer.Resolution = 16
70:     rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
80:     rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Rgb
90:     On Error Resume Next
100:    arrTempImages = rasterizer.ConvertToImages()

110:    If Err.Number = 5 Then

            'this should occur when the PDF is close to 400 pages and MemoryOutOfBound Exception occured
            'we expect total pages to be 300 pages, lets continue with the remaining pages
130:        Err.Clear()
140:        On Error GoTo ErrHandler
150:        rasterizer = New SelectPdf.PdfRasterizer()

            'we need to re-connect to this document as OutOfBoundException makes the object "Rasterizer" to be disposed
160:        If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer, PdfFile, correctPassword, "") = False Then
180:            blnMemoryOutOfBoundException = True
190:            GoTo Quit_Sub
210:        End If

220:        On Error GoTo ErrHandler
230:        rasterizer.StartPageNumber = StartPage
240:        rasterizer.EndPageNumber = EndPage

            'Loads each of the PDF pages as thumbnail
250:        rasterizer.Resolution = 16
260:        rasterizer.ImagesFormat = mPDF.PDF_PAGE_FORMAT
270:        rasterizer.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Rgb

280:        arrTempImages = rasterizer.ConvertToImages()

290:    End If

        ' Resume Next is still active here, so this check is what turns a first-attempt error
        ' other than 5 into a report and a stop. A failure during the retry jumps to ErrHandler
        ' instead, and the function then ends without a Return, yielding False, so the next batch
        ' is still tried.
        If Err.Number <> 0 Then
            Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.LoadPagesInBatch")
            blnMemoryOutOfBoundException = True
            GoTo Quit_Sub
        End If

300:    If Not arrTempImages Is Nothing Then
310:        On Error GoTo ErrHandler

460:        intImageKey = CInt(Me.Invoke(New Func(Of ListView, ImageList, System.Drawing.Image(), Integer, Integer)(AddressOf AddPageImagesAfterEmpty), lvPages, ilPages, arrTempImages, intImageKey))

            'clear old thumbnails for each batch of 300 pages
520:        If Not arrTempImages Is Nothing Then
                Call ReleaseCOM(arrTempImages)
590:            arrTempImages = Nothing
600:        End If

630:    End If

' Both the normal path and the early exits return through here; the flag stays False unless a stop
' condition set it.
Quit_Sub:
640:    Return blnMemoryOutOfBoundException

650:    Exit Function
ErrHandler:
660:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.LoadPagesInBatch")

    End Function

    ''' <summary>
    ''' Ticks or unticks every page at once; does nothing before the worker has added the items.
    ''' </summary>
    Private Sub chkAll_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAll.CheckedChanged
10:     On Error GoTo ErrHandler

20:     If lvPages.Items.Count = 0 Then Exit Sub

30:     If chkAll.Checked Then
40:         For Each li As ListViewItem In lvPages.Items
50:             li.Checked = True
60:         Next
70:     Else
80:         For Each li As ListViewItem In lvPages.Items
90:             li.Checked = False
100:        Next
110:    End If

120:    Exit Sub

ErrHandler:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.chkAll_CheckedChanged")

    End Sub

    ''' <summary>
    ''' CancelAsync only sets the flag that ShowPages reads between batches, so the current batch
    ''' and the image count still finish; the progress panel is hidden at once.
    ''' </summary>
    Private Sub cbCancel_Click(sender As System.Object, e As System.EventArgs) Handles cbCancel.Click
10:     On Error GoTo ErrHandler

20:     BackgroundWorker1.CancelAsync()
30:     BackgroundWorker1.Dispose()
40:     lblWarning.Visible = False
50:     tlpProgress.Visible = False

60:     Exit Sub
ErrHandler:
70:     Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.cbCancel_Click")
    End Sub

    Private Sub ExtractImagesToToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExtractImagesToToolStripMenuItem.Click
        Call ExtractImagesFromSelectedPages()
    End Sub

    ''' <summary>
    ''' While the worker runs, the close is cancelled and repeated from RunWorkerCompleted.
    ''' Otherwise, settings are saved before DisposeAllObjects, because disposal sets the shared
    ''' objUISettings to Nothing.
    ''' </summary>
    Private Sub frmExtractImages_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo ErrHandler
        If BackgroundWorker1.IsBusy Then
            ' The worker still reads the document and the page list; the form closes when it completes.
            blnCloseWhenDone = True
            e.Cancel = True
            BackgroundWorker1.CancelAsync()
            Exit Sub
        End If
20:     Call SaveUISettings()
30:     Call DisposeAllObjects()
40:     Exit Sub
ErrHandler:
50:     Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.frmExtractImages_FormClosing")
    End Sub

    ''' <summary>
    ''' Closes the document unless a Save already did and set it to Nothing, then empties the page
    ''' list and the thumbnail image list and forces a garbage collection.
    ''' </summary>
    Private Sub DisposeAllObjects()

10:     On Error GoTo ErrHandler
20:     If Not document Is Nothing Then
30:         document.Close()
40:     End If
50:     document = Nothing
60:     mSettings.objUISettings = Nothing

70:     lvPages.Items.Clear()
80:     lvPages.Tag = ""

90:     ilPages.Images.Clear()
100:    ilPages.Tag = ""

110:    System.GC.Collect()

120:    Exit Sub
ErrHandler:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.DisposeAllObjects")

    End Sub

    ''' <summary>
    ''' For a single highlighted item, flips its tick and opens that page (0-based Index) through
    ''' ViewPdfPage; with several items highlighted nothing happens.
    ''' </summary>
    Private Sub lvPages_DoubleClick(sender As Object, e As EventArgs) Handles lvPages.DoubleClick

10:     On Error GoTo ErrHandler
20:     If lvPages.SelectedItems Is Nothing Then Exit Sub
30:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
40:     If lvPages.SelectedItems.Count > 1 Then Exit Sub
50:     Dim intPage As Integer = 0
60:     If lvPages.SelectedItems.Count = 1 Then
70:         intPage = lvPages.SelectedItems(0).Index
80:         lvPages.SelectedItems(0).Checked = Not lvPages.SelectedItems(0).Checked
90:         ViewPdfPage(document, intPage, fncGetFileName(PdfFile))
100:    End If
110:    Exit Sub

ErrHandler:
120:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages.lvPages_DoubleClick")

    End Sub

    ''' <summary>
    ''' Only in the Normal state, a window resized below 800 by 600 is set back to that size; a
    ''' maximized window is left alone.
    ''' </summary>
    Private Sub frmExtractImages_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo ErrHandler
20:     If Me.WindowState = FormWindowState.Normal Then
            Dim intWidth As Integer
            Dim intHeight As Integer
30:         intWidth = Me.Width
40:         intHeight = Me.Height

50:         If intWidth < 800 Then
60:             Me.Width = 800
70:         End If
80:         If intHeight < 600 Then
90:             Me.Height = 600
100:        End If
110:    End If

120:    Exit Sub
ErrHandler:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmExtractImages_ResizeEnd")
    End Sub
End Class
