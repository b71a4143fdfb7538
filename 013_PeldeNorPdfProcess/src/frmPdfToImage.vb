Imports SelectPdf
Imports System.Drawing.Imaging
Imports PeldeNor.PdfHelper

''' <summary>
''' Dialog that rasterizes PdfFile's pages to image files. OpenPdfFile must succeed before the form
''' loads, since Load builds the page lists from intTotalPages and starts the thumbnail worker. With
''' 0 pages the page combos hold only the blank entry.
''' </summary>
Public Class frmPdfToImage

    Public PdfFile As String = ""
    ''' <summary>
    ''' Passed both to LoadPdfFile and to the SelectPdf password check in ShowPages. Set it before
    ''' calling OpenPdfFile for a protected file.
    ''' </summary>
    Public correctPassword As String = ""
    ''' <summary>
    ''' Page count from the GemBox document. It drives the list items, the page combos and the
    ''' thumbnail batches, and stays 0 if loading fails.
    ''' </summary>
    Dim intTotalPages As Integer = 0
    ''' <summary>
    ''' A single rasterizer is shared by thumbnails and exports. Each caller sets the page range,
    ''' resolution and colour space it needs before converting. LoadPagesInBatch may replace this
    ''' instance through its ByRef parameter.
    ''' </summary>
    Dim rasterizer As New PdfRasterizer
    ''' <summary>
    ''' Set when the form is closed while the thumbnail worker runs; the close is repeated once it completes.
    ''' </summary>
    Dim blnCloseWhenDone As Boolean = False
    ''' <summary>
    ''' Kept open so a double-clicked page can be viewed, and closed in DisposeAllObjects.
    ''' </summary>
    Private docOriginalPdf As GemBox.Pdf.PdfDocument = Nothing

    ''' <summary>
    ''' Returns True only when LoadPdfFile returns a document. PdfFile and the page count are set
    ''' only in that case.
    ''' </summary>
    Public Function OpenPdfFile(ByVal filePdf As String) As Boolean
10:     On Error GoTo L0
20:     Dim functionReturnValue As Boolean = False
40:     docOriginalPdf = LoadPdfFile(filePdf, correctPassword, True)
50:     If docOriginalPdf IsNot Nothing Then
60:         intTotalPages = docOriginalPdf.Pages.Count
70:         functionReturnValue = True
100:        PdfFile = filePdf
            ' RunWorkerCompleted rebuilds this same title text, so the two must stay in step.
            Me.lblTitle.Text = "Convert PDF Pages to Images - " & fncGetFileName(PdfFile) & " (" & CStr(intTotalPages) & " Pages)"
120:    End If
130:    Return functionReturnValue

' After the handler the function returns False.
L0:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.OpenPdfFile")
    End Function

    ''' <summary>
    ''' Runs on the worker thread. Every page first gets a placeholder item with the "empty" image,
    ''' so item index i - 1 is always page i, which LoadPagesInBatch and the selection handlers rely
    ''' on. Thumbnails are then filled in batches of 300. For 650 pages that is Ceiling(650 / 300) =
    ''' 3 batches: 1-300, 301-600 and 601-650, the last being 650 - 300 * 2 = 50 pages. Progress is
    ''' reported as the last page of the batch about to render. Cancellation is checked only between
    ''' batches. If the password check fails, the placeholders stay and no thumbnails load.
    ''' </summary>
    Private Sub ShowPages(ByRef e As System.ComponentModel.DoWorkEventArgs)
10:     On Error GoTo L0
20:     Dim intThumbnailCounter As Integer = 1 'tracks which page is being processed in a multiple page PDF in the sub-routine below
30:     Dim intCurrentEndCounter As Integer = 0
50:     Dim strProgressText = "" 'used for updating text of BackgroundWorkers UI progress bar
70:     Dim lvi As ListViewItem = Nothing
80:     Dim allListViewItems As New List(Of ListViewItem)
        'populate listview with emptypage images - this is done quickly without delaying program user experience
90:     For i As Integer = 1 To intTotalPages
100:        lvi = New ListViewItem(New String() {"Page " & CStr(i)})
110:        lvi.ImageKey = "empty"
120:        lvi.Name = CStr(i)
130:        allListViewItems.Add(lvi)
140:    Next
150:    Me.Invoke(New Action(Of ListViewItem())(AddressOf Me.lvPages.Items.AddRange), New Object() {allListViewItems.ToArray()})
160:    allListViewItems.Clear()
170:    allListViewItems = Nothing

        'get correct user password if it exists - STEP 1
180:    If Not TryPasswordProtectedPDF_SelectPdf(rasterizer, PdfFile, correctPassword, "") Then
190:        Exit Sub
        End If

        'now retrieve the thumbnails from the PDF a batch at a time and load them to Listview in a batch process else
        '.. larger PDF documents tend to cause UI blocking and lags the UI while existing in a single batch
220:    Const iPdfThumbnailBatchPagesCount As Integer = 300
230:    Dim fltTotalCalc As Decimal = intTotalPages / iPdfThumbnailBatchPagesCount
240:    Dim intTotalLoop As Integer = Math.Ceiling(fltTotalCalc)
250:    Dim intImageKey As Integer = 0 'used as a counter key ensure that ImageKey propert of Listview is unique sequential numbers of every thumbnail image
260:    Dim intLastPageInBatch As Integer = 0
270:    For i As Integer = 1 To intTotalLoop
280:        If BackgroundWorker1.CancellationPending = True Then
290:            e.Cancel = True
310:            Exit For
            End If

330:        If intTotalLoop = 1 Then
340:            intLastPageInBatch = intTotalPages
350:        ElseIf i = intTotalLoop Then
360:            intLastPageInBatch = intTotalPages - (iPdfThumbnailBatchPagesCount * (i - 1))
370:        Else
380:            intLastPageInBatch = iPdfThumbnailBatchPagesCount
390:        End If
400:        strProgressText = "Please Wait... Generating Thumbnail Pages : " & CStr(intImageKey + intLastPageInBatch) & " of " & CStr(intTotalPages)
410:        BackgroundWorker1.ReportProgress(intImageKey + intLastPageInBatch, New mFileHandling.ProgressDialogUpdate(strProgressText, intTotalPages))
420:        intThumbnailCounter = intCurrentEndCounter + 1
430:        intCurrentEndCounter = intCurrentEndCounter + intLastPageInBatch
440:        If LoadPagesInBatch(rasterizer, intThumbnailCounter, intCurrentEndCounter, intImageKey) = True Then
450:            Exit For
470:        End If
480:    Next
490:    Me.Invoke(New MethodInvoker(AddressOf lblWarning.ResetText))
500:    Exit Sub

L0:
510:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.ShowPages")
    End Sub

    ''' <summary>
    ''' Renders pages StartPage to EndPage at 16 DPI as thumbnails. Index 0 of ilPages is the
    ''' designer's "empty" image, so the image for list item n (zero-based) goes to ilPages index n
    ''' + 1 under the key CStr(n + 1). For example, after a first batch of 300, intImageKey is 300
    ''' and page 301 gets key "301". This only lines up while ilPages holds nothing but "empty"
    ''' before the first batch. Error 5 on the first attempt triggers one retry on a new rasterizer
    ''' with the file's password. Because rasterizer is ByRef, that new instance replaces the form's
    ''' field. The function returns True when that retry's password check fails or the first attempt
    ''' fails with another error, which stops ShowPages from loading further batches.
    ''' </summary>
    Private Function LoadPagesInBatch(ByRef rasterizer As PdfRasterizer, ByVal StartPage As Integer, ByVal EndPage As Integer, ByRef intImageKey As Integer) As Boolean
10:     On Error GoTo L0
20:     Dim functionReturnValue As Boolean = False

30:     Dim images As Image() = Nothing
40:     rasterizer.StartPageNumber = StartPage
50:     rasterizer.EndPageNumber = EndPage
60:     rasterizer.Resolution = 16
70:     rasterizer.ImagesFormat = PDF_PAGE_FORMAT
80:     rasterizer.ColorSpace = PdfRasterizerColorSpace.Rgb
90:     On Error Resume Next
100:    images = rasterizer.ConvertToImages
110:    If Err.Number = 5 Then
            'invalid procedure call or arugument
130:        Err.Clear()
140:        On Error GoTo L0
150:        rasterizer = New PdfRasterizer
160:        If Not TryPasswordProtectedPDF_SelectPdf(rasterizer, PdfFile, correctPassword, "") Then
180:            functionReturnValue = True
190:            GoTo ExitSub1
200:            Exit Function 'exit function
210:        End If
220:        On Error GoTo L0
230:        rasterizer.StartPageNumber = StartPage
240:        rasterizer.EndPageNumber = EndPage
250:        rasterizer.Resolution = 16
260:        rasterizer.ImagesFormat = PDF_PAGE_FORMAT
270:        rasterizer.ColorSpace = PdfRasterizerColorSpace.Rgb
280:        images = rasterizer.ConvertToImages
        ElseIf Err.Number <> 0 Then
            subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.LoadPagesInBatch")
            Return True
290:    End If

300:    If Not images Is Nothing Then
310:        On Error GoTo L0
460:        intImageKey = CInt(Me.Invoke(New Func(Of ListView, ImageList, Image(), Integer, Integer)(AddressOf AddPageImagesAfterEmpty), lvPages, ilPages, images, intImageKey))

520:        If Not images Is Nothing Then
530:            If images.Length > 0 Then
540:                For Each image In images
570:                Next
580:            End If
                ' Runs only after the batch has been added to ilPages and its keys assigned.
                ReleaseCOM(images, True)
590:            images = Nothing
600:        End If
630:    End If

ExitSub1:
640:    Return functionReturnValue
650:    Exit Function
' The function's own return value is never assigned on this path, so it returns False and
' ShowPages goes on with the next batch.
L0:
660:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.LoadPagesInBatch")
    End Function

    ''' <summary>
    ''' The stored indices must match the item order added here. Format runs 0 JPG to 5 TIFF
    ''' multipage, and resolution index 4 is "Custom". In both page combos index 0 is a blank entry,
    ''' so index n is page n. optCustom_CheckedChanged is called directly because checking
    ''' optAllPages raises no event on optCustom when it is already unchecked, and the page combos
    ''' would keep their designer state. The thumbnail worker starts last, with cmdSave disabled
    ''' until it completes.
    ''' </summary>
    Private Sub frmPdfToImage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo L0

20:     objUISettings.ReadUIPdfToImage()

        'populate controls in window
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

180:    With cboColorSpace
190:        .Items.Add("RGB")
200:        .Items.Add("Grayscale")
210:    End With

220:    With cboStartPage
230:        .Items.Add("")
240:        For i As Integer = 1 To intTotalPages
250:            .Items.Add(i)
260:        Next
270:    End With
280:    If cboStartPage.Items.Count > 1 Then
290:        cboStartPage.SelectedIndex = 1
300:    End If

310:    With cboEndPage
320:        .Items.Add("")
330:        For i As Integer = 1 To intTotalPages
340:            .Items.Add(i)
350:        Next
360:    End With

370:    optAllPages.Text = "All Pages (" & CStr(intTotalPages) & ")"

        'read the saved user interface settings for this application
380:    With objUISettings
390:        cboFormat.SelectedIndex = .PdfToImage_Format
400:        cboResolution.SelectedIndex = .PdfToImage_Resolution
410:        tbCustomResolution.Text = .intPdfToImage_CustomResolution
420:        cboColorSpace.SelectedIndex = .PdfToImage_ColorSpace
430:        FBD.SelectedPath = .PdfToImage_Folder
440:        optAllPages.Checked = True
450:    End With
460:    optCustom_CheckedChanged(Nothing, Nothing)

        'set the window size
        Dim windowWidth As Integer, windowHeight As Integer
470:    windowWidth = objUISettings.PdfToImage_Form_Width
480:    windowHeight = objUISettings.PdfToImage_Form_Height
490:    If windowWidth < 700 Then
            ' Covers a missing or too small stored width, e.g. 0 on first run.
            windowWidth = 700
        End If
500:    If windowHeight < 500 Then
            windowHeight = 500
        End If
510:    Me.Width = windowWidth
520:    Me.Height = windowHeight
530:    If objUISettings.PdfToImage_WindowState = 0 Then
540:        Me.WindowState = FormWindowState.Normal
550:    Else
560:        Me.WindowState = FormWindowState.Maximized
570:    End If
580:    SetupToolTips()
590:    Me.Text = TOOLBARNAME & " : Convert PDF Pages to Images"

600:    Me.cmdSave.Enabled = False
610:    Me.tlpProgress.Visible = True
620:    BackgroundWorker1.RunWorkerAsync()

630:    Exit Sub
L0:
640:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.frmPdfToImage_Load")
    End Sub

    Private Sub SetupToolTips()
10:     On Error GoTo L0

20:     With TT
30:         .SetToolTip(Me.lvPages, "The thumbnail pages of the PDF document where you tick the checkbox for exporting the rasterized image files")
40:         .SetToolTip(Me.cboStartPage, "Choose the PDF page number from which the export of rasterized images will start")
50:         .SetToolTip(Me.cboEndPage, "Choose the PDF page number from which the export of rasterized images will end")

60:         .SetToolTip(Me.optAllPages, "This option will export all the pages of the PDF document to rasterized images")
70:         .SetToolTip(Me.optCustom, "This option will allow you to specify the start and end page of the PDF document for export of rasterized image files")
80:         .SetToolTip(Me.cboFormat, "This option allows you to choose the format or file type of the rasterized image hat will be exported from the PDF pages")

90:         .SetToolTip(Me.cboColorSpace, "Choose if the export of the rasterized images will be done in grayscale or in RGB color")
100:        .SetToolTip(Me.cboResolution, "The DPI resolution (96, 150, 220, 330) that will be used when rasterizing the images to your computer from the PDF")
110:        .SetToolTip(Me.tbCustomResolution, "The custom DPI that you can force the app to use when rasterizing the images to your computer from the PDF")

120:        .SetToolTip(Me.cmdSave, "Extract the rasterized images of the the chosen PDF pages and save it to files in your computer")
130:        .SetToolTip(Me.cmdExit, "Cancel the action and exit the application")

140:    End With

150:    Exit Sub
L0:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.SetupToolTips")
    End Sub


    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo L0
        ShowPages(e)
200:    Exit Sub
L0:
210:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Maximum is set before Value so Value is checked against the new
    ''' range. For example, 300 of 650 shows CInt(46.15) = 46 %.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo L0
20:     If TypeOf e.UserState Is mFileHandling.ProgressDialogUpdate Then
            Dim progress As mFileHandling.ProgressDialogUpdate
30:         progress = CType(e.UserState, mFileHandling.ProgressDialogUpdate)
40:         pb.Maximum = progress.Maximum
50:         pb.Value = e.ProgressPercentage
60:         Me.lblTitle.Text = progress.Text & " (" & CInt(pb.Value / pb.Maximum * 100) & " %)"
80:     End If
        ' Keeps conversion off while thumbnails are still loading. RunWorkerCompleted turns it
        ' back on.
        cmdSave.Enabled = False
90:     Exit Sub
L0:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' Runs after the worker finishes, is cancelled or fails. It restores the title that progress
    ''' updates overwrote.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
10:     On Error GoTo L0
20:     Me.BackgroundWorker1.Dispose()
30:     Me.cmdSave.Enabled = True
40:     Me.tlpProgress.Visible = False
50:     Me.lblTitle.Text = "Convert PDF Pages to Images - " & fncGetFileName(PdfFile) & " (" & CStr(intTotalPages) & " Pages)"
        If blnCloseWhenDone Then Me.Close()
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.BackgroundWorker1_RunWorkerCompleted")
    End Sub

    Private Function ChooseOutputFolder() As String
10:     On Error GoTo L0
20:     Dim functionReturnValue As String = ""
30:     FBD.ShowNewFolderButton = True
40:     If My.Computer.FileSystem.DirectoryExists(objUISettings.PdfToImage_Folder) Then
50:         FBD.SelectedPath = objUISettings.PdfToImage_Folder
60:     End If
70:     FBD.Description = "Choose the destination folder to save the images of PDF pages"
80:     If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
90:         functionReturnValue = FBD.SelectedPath
100:    End If
110:    Return functionReturnValue
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.ChooseOutputFolder")
    End Function

    ''' <summary>
    ''' Converts a page range with the user's format, DPI and colour space. The page combos are
    ''' read only when Custom is checked; All Pages runs from page 1 to the last. A blank End
    ''' Page passes 0, the case the warning label describes as running to the last page. A custom
    ''' resolution that is blank or under 10 is rejected before anything is rasterized.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo L0
        'validate start page
20:     If optCustom.Checked Then
30:         If cboStartPage.Text = "" Then
40:             lblWarning.Text = "Select a valid page number from the drop down where import of image will start"
50:             Exit Sub
            End If

            'validate end page
70:         If cboEndPage.Text <> "" AndAlso CInt(cboEndPage.Text) < CInt(cboStartPage.Text) Then
80:             lblWarning.Text = "End Page Number should be equal or greater than the chosen Start Page Number"
90:             Exit Sub
            End If
110:    End If

        'choose output folder - choose last save folder by default
120:    Dim strFolder As String = ""
130:    strFolder = ChooseOutputFolder()

140:    lblWarning.Visible = True
        'check if no folder has been chosen or don't export
150:    If Trim(strFolder) = "" Then
160:        lblWarning.Text = "Folder path cannot be empty"
170:        Exit Sub
        End If

        'check if folder is valid
190:    If Not My.Computer.FileSystem.DirectoryExists(Trim(strFolder)) Then
200:        lblWarning.Text = "Folder path is invalid"
210:        Exit Sub
        End If

        'check for a valid custom resolution in case it has been enabled
230:    If cboResolution.SelectedIndex = 4 AndAlso (tbCustomResolution.Text = "" OrElse CInt(tbCustomResolution.Text) < 10) Then
240:        lblWarning.Text = "Please specify a valid resolution value between 10 to 800"
250:        Exit Sub
        End If

270:    lblWarning.Text = "Please wait.. processing..."

        'proceed with export of PDF to image in output folder
280:    Dim fileFormat As String
290:    Dim iStartPage As Integer = If(optCustom.Checked, CInt(cboStartPage.Text), 1)
300:    Dim iEndPage As Integer = 0
310:    If optCustom.Checked AndAlso cboEndPage.Text <> "" Then
320:        iEndPage = CInt(cboEndPage.Text)
330:    End If

340:    rasterizer.StartPageNumber = iStartPage
350:    rasterizer.EndPageNumber = iEndPage

        'handle the resolution custom settings
360:    Dim iResolution As Integer
370:    If cboResolution.SelectedIndex = 4 Then
380:        iResolution = CInt(tbCustomResolution.Text)
390:    Else
400:        iResolution = CInt(cboResolution.Text)
410:    End If
420:    rasterizer.Resolution = iResolution

        'handle the color space
430:    If cboColorSpace.SelectedIndex = 0 Then
440:        rasterizer.ColorSpace = PdfRasterizerColorSpace.Rgb
450:    Else
460:        rasterizer.ColorSpace = PdfRasterizerColorSpace.GrayScale
470:    End If

490:    Select Case cboFormat.SelectedIndex
            ' Index 5 is "TIFF Mutlipage". The whole range is written as one .tiff named after the
            ' PDF, renamed by GetFileNamePathWithoutOverwriting if that name is taken.
            Case 5

                'convert the pdf pages to a tiff image
500:            Dim tiffs As Byte() = rasterizer.ConvertToTiff
510:            If Not tiffs Is Nothing Then
520:                Dim strFileName As String = ""
530:                strFileName = fncClearEndSlash(strFolder) & "\" & GetFileNameWithoutExtension(PdfFile) & ".tiff"
540:                strFileName = GetFileNamePathWithoutOverwriting(strFileName)
550:                System.IO.File.WriteAllBytes(strFileName, tiffs)
560:                If My.Computer.FileSystem.FileExists(strFileName) Then
570:                    Me.lblWarning.Text = "TiFF image file outputted in " & strFolder
580:                End If
590:            End If

600:        Case Else

610:            Dim strOutputFileExtn As String = ""
620:            Dim images As Image() = Nothing
630:            images = rasterizer.ConvertToImages
640:            fileFormat = cboFormat.Text
650:            Dim format As ImageFormat
660:            Select Case fileFormat
                    ' GIF and BMP both reach Case Else and are written as .bmp. Files are numbered
                    ' by image count, not page number, so a range starting at page 5 still gives
                    ' "<name> - 1.png" first.
                    Case "PNG"
670:                    format = ImageFormat.Png
680:                    strOutputFileExtn = ".png"
690:                Case "JPG", "JPEG"
700:                    format = ImageFormat.Jpeg
710:                    strOutputFileExtn = ".jpg"
720:                Case "TIFF"
730:                    format = ImageFormat.Tiff
740:                    strOutputFileExtn = ".tiff"
750:                Case Else 'bitmap or GIF is supported
760:                    format = (ImageFormat.Bmp)
770:                    strOutputFileExtn = ".bmp"
780:            End Select

790:            Dim strPDFFileNameWithoutExtn As String = GetFileNameWithoutExtension(PdfFile)
800:            Dim strOutputFile As String = ""
810:            Dim iCounter As Integer = 0
820:            For Each image In images
830:                iCounter = iCounter + 1
840:                strOutputFile = fncClearEndSlash(strFolder) & "\" & strPDFFileNameWithoutExtn & " - " & CStr(iCounter) & strOutputFileExtn
850:                strOutputFile = GetFileNamePathWithoutOverwriting(strOutputFile)
860:                SaveImageBytes(image, strOutputFile, format, 90)
870:            Next
880:            If iCounter > 0 Then
890:                Me.lblWarning.Text = CStr(iCounter) & " Image files outputted in " & strFolder
900:            End If

910:            For Each image In images
930:            Next
940:            images = Nothing

950:    End Select

960:    Exit Sub
L0:
970:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.cmdSave_Click")
    End Sub

    ''' <summary>
    ''' Called from FormClosing. A blank custom resolution makes CInt fail, which jumps to the
    ''' handler before SaveUIPdfToImage runs.
    ''' </summary>
    Private Sub SaveUISettings()
        'saves the user interface settings of this app wheh user resizes the application window
10:     On Error GoTo L0
900:    With objUISettings
910:        .PdfToImage_Format = cboFormat.SelectedIndex
920:        .PdfToImage_Resolution = cboResolution.SelectedIndex
930:        .intPdfToImage_CustomResolution = CInt(tbCustomResolution.Text)
940:        .PdfToImage_ColorSpace = cboColorSpace.SelectedIndex
950:        .PdfToImage_Folder = FBD.SelectedPath

            'set last window size: 
            '** current form size values can return normal settings even in Maximize State so we record them only in Normal window state
            '* - Use this.Width, this.Height for normal window mode. 
            '* - Never use this.Top or this.Left  to record setting as this returns the top left corner position of window if maximized
            '*      - Strategy: When form is maximized - maximize it by default but dont position the form by default as currently being implemented.
            '*      - just take the normal window  size for the width and height as they correctly return the window size unypdated from user
            'While calculating the window sizes of the application which involves the use of Me.Width or Me.Height or Me.Top or Me.Left properties:
            'Suggestion - do not update settings when the Window State is Maximized as these properties update themselves as the orignal window dimenions change
            'Remedial: Save window settings only if form is in normal mode
1010:       If Me.WindowState = FormWindowState.Normal Then 'form is in normal window mode but not maximized
1020:           objUISettings.PdfToImage_Form_Width = Me.Width
1030:           objUISettings.PdfToImage_Form_Height = Me.Height
1040:       End If
1050:       If Me.WindowState = FormWindowState.Maximized Then
1060:           objUISettings.PdfToImage_WindowState = 1
1070:       Else
1080:           objUISettings.PdfToImage_WindowState = 0
1090:       End If

1100:       .SaveUIPdfToImage()
1110:   End With

180:    Exit Sub
L0:
190:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.SaveUISettings")
    End Sub

    ''' <summary>
    ''' Only JPEG takes a quality value from 0 to 100; callers pass 90. If no JPEG encoder is found,
    ''' nothing is written. Other formats use the default encoder.
    ''' </summary>
    Sub SaveImageBytes(ByVal image As Image, ByVal filename As String, ByVal format As ImageFormat, Optional ByVal jpegQualityValue As Long = 50)
10:     On Error GoTo L0
20:     If format Is ImageFormat.Jpeg Then
30:         Dim codec As ImageCodecInfo = GetEncoder(ImageFormat.Jpeg)
            If codec IsNot Nothing Then
40:             Dim param As Encoder = Encoder.Quality
50:             Dim encoderParams As New EncoderParameters(1)
60:             Dim parameter As New EncoderParameter(param, jpegQualityValue)
70:             encoderParams.Param(0) = parameter
                ' Written through a stream, so that a path with "\" works under Mono, whose GDI+
                ' opens files by their name as given.
                Using objStream As IO.Stream = IO.File.Create(filename)
80:                 image.Save(objStream, codec, encoderParams)
                End Using
            End If
90:     Else
            Using objStream As IO.Stream = IO.File.Create(filename)
100:            image.Save(objStream, format)
            End Using
110:    End If
120:    Exit Sub
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.SaveImageBytes")
    End Sub

    ''' <summary>
    ''' Matches the encoder by FormatID against the format's Guid and returns Nothing when none is
    ''' registered.
    ''' </summary>
    Public Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
10:     On Error GoTo L0
20:     Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
30:     For Each codec As ImageCodecInfo In codecs
40:         If codec.FormatID = format.Guid Then
50:             Return codec
            End If
70:     Next
80:     Return Nothing
L0:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.GetEncoder")
    End Function

    ''' <summary>
    ''' Setting DialogResult closes a form shown with ShowDialog. FormClosing then saves settings.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The page combos are usable only with Custom. With All Pages they keep whatever start page
    ''' was last chosen.
    ''' </summary>
    Private Sub optCustom_CheckedChanged(sender As Object, e As EventArgs) Handles optCustom.CheckedChanged
        cboStartPage.Enabled = optCustom.Checked
        cboEndPage.Enabled = optCustom.Checked
    End Sub

    ''' <summary>
    ''' Index 4 is "Custom". The same index is tested in cmdSave_Click and the menu handler, so the
    ''' item order in Load must not change.
    ''' </summary>
    Private Sub cboResolution_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboResolution.SelectedIndexChanged
        If cboResolution.SelectedIndex = 4 Then
            Me.tbCustomResolution.Enabled = True
        Else
            Me.tbCustomResolution.Enabled = False
        End If
    End Sub

    Private Sub tbCustomResolution_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbCustomResolution.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Settings must be saved before DisposeAllObjects, because that sets objUISettings to Nothing.
    ''' </summary>
    Private Sub frmExtractImages_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo L0
        If BackgroundWorker1.IsBusy Then
            ' The worker still uses the rasterizer and the page list; the form closes when it completes.
            blnCloseWhenDone = True
            e.Cancel = True
            BackgroundWorker1.CancelAsync()
            Exit Sub
        End If
20:     SaveUISettings()
30:     DisposeAllObjects()

40:     Exit Sub
L0:
50:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.frmExtractImages_FormClosing")
    End Sub

    ''' <summary>
    ''' Frees the document and the thumbnail images. objUISettings is Nothing afterwards, so this
    ''' must run after SaveUISettings.
    ''' </summary>
    Private Sub DisposeAllObjects()
10:     On Error GoTo L0
20:     If docOriginalPdf IsNot Nothing Then
30:         docOriginalPdf.Close()
40:         docOriginalPdf = Nothing
50:     End If

60:     rasterizer = Nothing
70:     objUISettings = Nothing
80:     lvPages.Items.Clear()
90:     lvPages.Tag = ""
100:    ilPages.Images.Clear()
110:    ilPages.Tag = ""
120:    GC.Collect()
130:    Exit Sub
L0:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.DisposeAllObjects")
    End Sub


    ''' <summary>
    ''' CancelAsync only requests a stop. ShowPages sees it between batches, so the batch in
    ''' progress, up to 300 pages, still finishes.
    ''' </summary>
    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
10:     On Error GoTo L0

20:     BackgroundWorker1.CancelAsync()
30:     BackgroundWorker1.Dispose()
40:     Me.lblWarning.Visible = False
50:     Me.tlpProgress.Visible = False
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.cbCancel_Click")
    End Sub

    ''' <summary>
    ''' Rasterizes each selected item on its own, as page Index + 1. With "TIFF Mutlipage" and more
    ''' than one page selected, each page goes to a temp folder as TIFF and is then merged. For
    ''' example, selecting pages 3 and 7 writes "&lt;name&gt; - 3.tiff" and "&lt;name&gt; - 7.tiff"
    ''' there, then "&lt;name&gt; - 2 pages.tiff" in the chosen folder. With a single page selected,
    ''' the temp folder stays "" and the page is written straight out as "&lt;name&gt; - Page
    ''' n.tiff".
    ''' </summary>
    Private Sub ExtractImagesToToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExtractImagesToToolStripMenuItem.Click
10:     On Error GoTo L3
20:     If lvPages.SelectedItems Is Nothing Then Exit Sub
30:     If lvPages.SelectedItems.Count = 0 Then Exit Sub

40:     Dim strFolder As String = ""
50:     strFolder = ChooseOutputFolder()
60:     lblWarning.Visible = True
70:     If Trim(strFolder) = "" Then 'exit if Cancelled or no folder name is chosen
80:         Exit Sub
90:     End If

100:    If Not My.Computer.FileSystem.DirectoryExists(Trim(strFolder)) Then
110:        lblWarning.Text = "Folder path is invalid"
120:        Exit Sub
130:    End If

        'check for a valid custom resolution in case it has been enabled
140:    If cboResolution.SelectedIndex = 4 AndAlso (tbCustomResolution.Text = "" OrElse CInt(tbCustomResolution.Text) < 10) Then
150:        lblWarning.Text = "Please specify a valid resolution value between 10 to 800"
160:        Exit Sub
170:    End If

180:    lblWarning.Text = "Output Folder" & vbCrLf & strFolder & vbCrLf & "Please wait.. processing..."

        'proceed with export of PDF to image in output folder - store output filenames of each page export in a collection
190:    Dim tifFilesCollection As New Microsoft.VisualBasic.Collection
        Dim fileFormat As String

        'create a temporary folder for export of individual images
200:    Dim tempFolderPath As String = ""
210:    If cboFormat.SelectedIndex = 5 And lvPages.SelectedItems.Count > 1 Then
220:        tempFolderPath = GetWindowsTempEpoSubFolder()
230:    End If

        'export the pages to images
240:    Dim iStartPage As Integer
        Dim iEndPage As Integer
250:    For Each pageItem As ListViewItem In lvPages.SelectedItems
260:        iStartPage = pageItem.Index + 1
270:        iEndPage = pageItem.Index + 1

280:        rasterizer.StartPageNumber = iStartPage
290:        rasterizer.EndPageNumber = iEndPage

            'handle the resolution custom settings
300:        Dim iResolution As Integer
310:        If cboResolution.SelectedIndex = 4 Then
320:            iResolution = CInt(tbCustomResolution.Text)
330:        Else
340:            iResolution = CInt(cboResolution.Text)
350:        End If
360:        rasterizer.Resolution = iResolution

            'handle the color space
370:        If cboColorSpace.SelectedIndex = 0 Then
380:            rasterizer.ColorSpace = PdfRasterizerColorSpace.Rgb
390:        Else
400:            rasterizer.ColorSpace = PdfRasterizerColorSpace.GrayScale
410:        End If

            'handle the export of the images to individual files in output folder
420:        Dim strOutputFileExtn As String = ""
430:        Dim images As Image() = Nothing
440:        images = rasterizer.ConvertToImages
450:        fileFormat = cboFormat.Text
460:        Dim format As ImageFormat
470:        Select Case fileFormat
                ' Here GIF and both TIFF entries reach Case Else and are written as TIFF, whereas
                ' cmdSave_Click writes GIF as BMP.
                Case "PNG"
480:                format = ImageFormat.Png
490:                strOutputFileExtn = ".png"
500:            Case "JPG", "JPEG"
510:                format = ImageFormat.Jpeg
520:                strOutputFileExtn = ".jpg"
530:            Case "BMP"
540:                format = ImageFormat.Bmp
550:                strOutputFileExtn = ".bmp"
560:            Case Else 'bmp, tiff will be supported
570:                format = ImageFormat.Tiff
580:                strOutputFileExtn = ".tiff"
590:        End Select

600:        Dim strPdfFileNameWithoutExtn = GetFileNameWithoutExtension(PdfFile)
610:        Dim strOutputFile As String = ""
620:        For Each image In images
630:            If tempFolderPath = "" Then
640:                strOutputFile = fncClearEndSlash(strFolder) & "\" & strPdfFileNameWithoutExtn & " - Page " & pageItem.Index + 1 & strOutputFileExtn
650:            Else
660:                strOutputFile = fncClearEndSlash(tempFolderPath) & "\" & strPdfFileNameWithoutExtn & " - " & pageItem.Index + 1 & strOutputFileExtn
670:                tifFilesCollection.Add(strOutputFile)
680:            End If
690:            strOutputFile = GetFileNamePathWithoutOverwriting(strOutputFile)
700:            SaveImageBytes(image, strOutputFile, format, 90)
710:        Next

720:        For Each image In images
740:        Next
750:        images = Nothing
760:    Next

770:    If cboFormat.SelectedIndex = 5 Then
780:        If tifFilesCollection.Count > 1 Then
790:            Dim strMultipageTiffFileName As String = ""
800:            strMultipageTiffFileName = fncClearEndSlash(strFolder) & "\" & GetFileNameWithoutExtension(PdfFile) & " - " & CStr(tifFilesCollection.Count) & " pages.tiff"
810:            strMultipageTiffFileName = GetFileNamePathWithoutOverwriting(strMultipageTiffFileName)
820:            saveImageTIFF(strMultipageTiffFileName, tifFilesCollection)
                ' The temp files are deleted only after saveImageTIFF has run. A file that fails
                ' to delete is skipped and the loop continues.
                Dim fileToDelete As String
830:            For Each fileToDelete In tifFilesCollection
840:                If My.Computer.FileSystem.FileExists(fileToDelete) Then
850:                    On Error Resume Next
860:                    DeleteFileIOWithoutConfirmation(fileToDelete)
870:                    Err.Clear()
880:                End If
890:            Next
900:        End If
910:        tifFilesCollection.Clear()
920:        tifFilesCollection = Nothing
930:    End If

940:    Me.lblWarning.Text = ""
950:    Exit Sub
L3:
960:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.ExtractImagesFromSelectedPages")
    End Sub

    ''' <summary>
    ''' Acts only when exactly one page is selected.
    ''' </summary>
    Private Sub lvPages_DoubleClick(sender As Object, e As EventArgs) Handles lvPages.DoubleClick
10:     On Error GoTo L0
20:     If lvPages.SelectedItems Is Nothing Then Exit Sub
30:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
40:     If lvPages.SelectedItems.Count > 1 Then Exit Sub

50:     Dim iSelectpage As Integer = 0
60:     If lvPages.SelectedItems.Count = 1 Then
70:         iSelectpage = lvPages.SelectedItems(0).Index
            ' The zero-based item index is passed, one less than the page number.
            ViewPdfPage(docOriginalPdf, iSelectpage, fncGetFileName(PdfFile))
90:     End If

100:    Exit Sub
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage.lvPages_DoubleClick")
    End Sub

    ''' <summary>
    ''' Applies only to user resizes in Normal state, with an 800 x 600 minimum. Load accepts a
    ''' stored size down to 700 x 500, so such a window grows on its first resize.
    ''' </summary>
    Private Sub frmPdfToImage_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo L0
20:     If Me.WindowState = FormWindowState.Normal Then
30:         Dim intwidth As Integer = Me.Width
40:         Dim intheight As Integer = Me.Height
50:         If intwidth < 800 Then
60:             Me.Width = 800
70:         End If
80:         If intheight < 600 Then
90:             Me.Height = 600
100:        End If
110:    End If
120:    Exit Sub
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmPdfToImage_ResizeEnd")
    End Sub

End Class
