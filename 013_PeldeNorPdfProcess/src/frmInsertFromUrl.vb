' Collects a web address and page layout options, converts that page to a PDF with SelectPdf's
' HtmlToPdf on a background worker, and saves the result to a temporary file whose path is left in
' pdfTempFile. The caller sets intCurrentPageNumber and intTotalPdfPages, then calls
' subIntializeSettings to fill the controls from the saved UI settings. cmdSave_Click copies the
' chosen options into the shared converter, saves them back to the settings and starts the worker.
' DoWork converts and saves the page, and RunWorkerCompleted turns the outcome into DialogResult
' OK or Cancel. The chosen insertion position is only stored in the settings; it is not applied
' here.
Imports PeldeNor.PdfHelper
Imports PeldeNor.PdfHelper.mFileHandling
Imports SelectPdf

Public Class frmInsertFromUrl
    ''' <summary>
    ''' Shown in the current-page option label and used as the starting text of cboPages, so it must
    ''' be set before subIntializeSettings runs.
    ''' </summary>
    Public intCurrentPageNumber As Integer = 0
    ''' <summary>
    ''' Page count used to fill cboPages with 1 to N; with 0 the list stays empty.
    ''' </summary>
    Public intTotalPdfPages As Integer = 0
    ''' <summary>
    ''' Trimmed address set in cmdSave_Click and read by DoWork on the worker thread.
    ''' </summary>
    Private strUrl As String = ""
    ''' <summary>
    ''' Its options are set on the UI thread in cmdSave_Click, then it is used by DoWork, which sets
    ''' it to Nothing after a successful save.
    ''' </summary>
    Private converter As New HtmlToPdf()
    ''' <summary>
    ''' Empty until DoWork saves the converted page; after an OK result the caller reads the saved
    ''' PDF's path from here.
    ''' </summary>
    Public pdfTempFile As String = ""

    ''' <summary>
    ''' Restores each control from the stored settings: combo indices come straight from the saved
    ''' values, and position codes 0 to 3 check first, last, current or custom. Any other code
    ''' leaves no option checked.
    ''' </summary>
    Sub subIntializeSettings()
10:     On Error GoTo L0
20:     Call mSettings.objUISettings.ReadUIInsertPageFromUrl()
30:     With Me.cboPageSize
40:         .Items.Clear()
50:         .Items.Add("Letter")
60:         .Items.Add("Legal")
70:         .Items.Add("A2")
80:         .Items.Add("A3")
90:         .Items.Add("A4")
100:        .Items.Add("A5")
110:        .Items.Add("A6")
120:        .Items.Add("B4")
130:        .Items.Add("B5")
140:        .Items.Add("Tabloid - 11x17")
150:        .Items.Add("")
160:    End With
170:    Me.cboPageSize.SelectedIndex = mSettings.objUISettings.InsertPageFromUrl_intPageSize
180:    With Me.cboPageOrientation
190:        .Items.Add("Portrait")
200:        .Items.Add("Landscape")
210:    End With
220:    Me.cboPageOrientation.SelectedIndex = mSettings.objUISettings.InsertPageFromUrl_intPageOrientation
230:    Me.tbWidth.Text = mSettings.objUISettings.InsertPageFromUrl_intPageWidth
240:    Me.tbHeight.Text = mSettings.objUISettings.InsertPageFromUrl_intPageHeight
250:    Me.optCurrentPage.Text += " (Page " & Me.intCurrentPageNumber & ")"

260:    Select Case mSettings.objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition
            ' These codes match the order in which cmdSave_Click stores the checked option.
            Case 0
270:            optFirstPage.Checked = True
280:        Case 1
290:            optLastPage.Checked = True
300:        Case 2
310:            optCurrentPage.Checked = True
320:        Case 3
330:            optCustomPage.Checked = True
340:    End Select

350:    For i As Integer = 1 To Me.intTotalPdfPages
360:        With Me.cboPages
370:            .Items.Add(i)
380:        End With
390:    Next
400:    Me.cboPages.Text = Me.intCurrentPageNumber
410:    SetupToolTips()
420:    GoTo L1
' Erl() returns the numeric label of the failing statement, so the 10, 20, ... labels tell the
' global handler which step failed.
L0:
430:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.subIntializeSettings")
' Shared exit; the GoTo L1 before the handler keeps a normal run from reaching the error report.
L1:
    End Sub

    ''' <summary>
    ''' Attaches hover help to every input and button through the form's ToolTip component.
    ''' </summary>
    Private Sub SetupToolTips()
10:     On Error GoTo L0
20:     With Me.TT
30:         .SetToolTip(tbURL, "The URL website that will be converted to PDF page for insertion to an existing PDF file")
40:         .SetToolTip(cboPageSize, "The list of page size that are supported when creating the PDF pages from the website")
50:         .SetToolTip(cboPageOrientation, "Choose between Portrait and Landscape orientation when creating the PDF pages from the website")
60:         .SetToolTip(tbWidth, "The width of the page to be used in the PDF page after generating it from the website")
70:         .SetToolTip(tbHeight, "The height of the page to be used in the PDF page after generating it from the website")
90:         .SetToolTip(optFirstPage, "Check this option to insert the pages of the chosen URL in the beginning of the PDF file")
100:        .SetToolTip(optLastPage, "Check this option to insert the pages of the chosen URL in the end of the PDF file")
110:        .SetToolTip(optCurrentPage, "Check this option to insert the pages of the chosen URL in the current page of the PDF file")
120:        .SetToolTip(optCustomPage, "Check this option to insert the pages of the chosen URL in my selected position of of the PDF file")
130:        .SetToolTip(cboPages, "The list of all pages of the original PDF file. Choose one to which the pages of the chosen URL will be inserted to")
140:        .SetToolTip(cmdSave, "Insert the PDF pages of the website to the PDF file and save it permanently")
150:        .SetToolTip(cmdCancel, "Cancel and exit the application")
160:    End With
170:    GoTo L1
L0:
180:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.SetupToolTips")
L1:
    End Sub

    ''' <summary>
    ''' Runs off the UI thread, so it reports through ReportProgress instead of touching controls.
    ''' The value 1 with a maximum of 1 makes the bar show 100% while the conversion runs.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:     On Error GoTo L0
20:     Dim strMsg As String = ""
30:     strMsg = "Preparing pages from " & Me.strUrl & "..."
40:     BackgroundWorker1.ReportProgress(1, New ProgressDialogUpdate(strMsg, 1))

50:     Dim pdf As PdfDocument = Nothing
60:     pdf = converter.ConvertUrl(Me.strUrl)
        ' A CancelAsync from the Cancel button is only seen here, after ConvertUrl has returned.
        ' The document is then closed unsaved, and e.Cancel marks the run cancelled.
        If BackgroundWorker1.CancellationPending Then
            pdf.Close()
            e.Cancel = True
            GoTo L1
        End If
70:     Me.pdfTempFile = fncClearEndSlash(GetWindowsTempEpoSubFolder) & "\" & GenerateRandomString(7) & ".pdf"
80:     pdf.Save(Me.pdfTempFile)
        ' Closed only after Save, so the file is complete before the document is released.
        pdf.Close()
        ' This is the only path that sets Result to True. If an error goes to the handler instead,
        ' Result stays Nothing and RunWorkerCompleted chooses Cancel.
        e.Result = True

90:     converter = Nothing

100:    GoTo L1
L0:
110:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.BackgroundWorker1_DoWork")
L1:
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The caption shows the message, and the title shows the percentage,
    ''' for example value 1 over maximum 1 gives CInt(1 / 1 * 100) = 100 %.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:     On Error GoTo L0
20:     If TypeOf e.UserState Is ProgressDialogUpdate Then
30:         Dim oProgress As ProgressDialogUpdate = e.UserState
            ' The message text comes from the ProgressDialogUpdate built in DoWork.
            Me.lblCaption.Text = oProgress.Text
40:         Me.pb.Maximum = oProgress.Maximum
50:         Me.pb.Value = e.ProgressPercentage
60:         Me.Text = "Progress Status (" & CInt(Me.pb.Value / Me.pb.Maximum * 100) & " %)"
70:         Me.pb.Visible = True
80:     End If
90:     GoTo L1
L0:
100:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.BackgroundWorker1_ProgressChanged")
L1:
    End Sub

    ''' <summary>
    ''' Turns the worker's outcome into the form's DialogResult; only an uncancelled run without
    ''' error whose Result equals True gives OK.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        On Error GoTo L0
        'End Task 
20:     Me.cmdCancel.Visible = False
30:     Me.BackgroundWorker1.Dispose()
40:     If e.Cancelled OrElse e.Error IsNot Nothing OrElse Not True.Equals(e.Result) Then
            ' On a form shown with ShowDialog, setting DialogResult closes it, and the caller sees
            ' Cancel.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            ' The caller can now read the converted file from pdfTempFile.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

90:     GoTo L1
L0:
100:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.BackgroundWorker1_RunWorkerCompleted")
L1:
    End Sub

    ''' <summary>
    ''' Checks the address, copies size, orientation and page width and height into the converter,
    ''' saves them, then starts the worker. A blank height becomes 0, while a non-numeric width
    ''' makes CInt raise, so the handler runs and the worker is never started.
    ''' </summary>
    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
10:     On Error GoTo L0

20:     strUrl = Trim(tbURL.Text)
30:     If strUrl = "" Then
            ' The dialog stays open so the user can correct the address.
            lblWarning.Text = "Enter a valid URL"
            Exit Sub
        End If
40:     converter.Options.PdfPageSize = GetSelectPdfPageSizeFromComboBox(cboPageSize.SelectedIndex)
50:     converter.Options.PdfPageOrientation = CType(cboPageOrientation.SelectedIndex, PdfPageOrientation)
60:     converter.Options.WebPageWidth = CInt(tbWidth.Text)
70:     converter.Options.WebPageHeight = If(Trim(tbHeight.Text) = "", 0, CInt(tbHeight.Text))
80:     mSettings.objUISettings.InsertPageFromUrl_intPageSize = cboPageSize.SelectedIndex
90:     mSettings.objUISettings.InsertPageFromUrl_intPageOrientation = cboPageOrientation.SelectedIndex
100:    mSettings.objUISettings.InsertPageFromUrl_intPageWidth = CInt(tbWidth.Text)
110:    mSettings.objUISettings.InsertPageFromUrl_intPageHeight = If(Trim(tbHeight.Text) = "", 0, CInt(tbHeight.Text))
120:    If optFirstPage.Checked Then
130:        mSettings.objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition = 0
140:    ElseIf optLastPage.Checked Then
150:        mSettings.objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition = 1
160:    ElseIf optCurrentPage.Checked Then
170:        mSettings.objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition = 2
180:    Else
190:        mSettings.objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition = 3
200:    End If
210:    mSettings.objUISettings.SaveUIInsertPagefromUrl()
220:    Me.BackgroundWorker1.RunWorkerAsync()

230:    GoTo L1
L0:
240:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmInsertFromUrl.cmdSave_Click")
L1:
    End Sub

    ''' <summary>
    ''' Requests cancellation of any running conversion and closes the dialog as Cancel right away.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.BackgroundWorker1.CancelAsync()
        Me.BackgroundWorker1.Dispose()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' cboPages is enabled only when True is passed, meaning a custom position was chosen.
    ''' </summary>
    Private Sub choosePageOptions(ByVal blnCustomPage As Boolean)
        Me.cboPages.Enabled = blnCustomPage
    End Sub

    ''' <summary>
    ''' Passes the inverse of this option's checked state, so checking it disables the page list.
    ''' </summary>
    Private Sub optFirstPaage_CheckedChanged(sender As Object, e As System.EventArgs) Handles optFirstPage.CheckedChanged
        choosePageOptions(Not Me.optFirstPage.Checked)
    End Sub

    Private Sub optLastPage_CheckedChanged(sender As Object, e As System.EventArgs) Handles optLastPage.CheckedChanged
        choosePageOptions(Not Me.optLastPage.Checked)
    End Sub

    Private Sub optCurrentPage_CheckedChanged(sender As Object, e As System.EventArgs) Handles optCurrentPage.CheckedChanged
        choosePageOptions(Not Me.optCurrentPage.Checked)
    End Sub

    Private Sub optCustomPage_CheckedChanged(sender As Object, e As System.EventArgs) Handles optCustomPage.CheckedChanged
        ' This is the only option whose checked state enables the page list directly.
        choosePageOptions(Me.optCustomPage.Checked)
    End Sub
End Class
