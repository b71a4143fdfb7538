' Shows a progress window for a conversion job and runs that job on a background worker. Loading
' the form places it in the bottom-right corner of the screen and starts the worker. The worker
' chooses a processing routine from WorkMode and passes it the worker and its event arguments. The
' window's bars and labels change as progress is reported. Cancelling or finishing disposes the
' worker and closes the form, and temporary files are deleted only when the job was cancelled.
Imports PeldeNor.EmailToPDFHelper.mFileHandling
Imports PeldeNor.EmailToPDFHelper.mErrorHandling
Imports PeldeNor.EmailToPDFProcess.mMain

Public Class fOutlookAlert

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
10:
        Try
20:
            ' The numeric labels let Erl report which step failed to the error handler.
            Select Case WorkMode
                Case eBatchMode.eBatchPDF
30:
                    ProcessMultipleConversionToPdfs(BackgroundWorker1, e)
40:
                Case eBatchMode.eSinglePDF
50:
                    ProcessSinglePdfConversion(BackgroundWorker1, e)
60:
                Case eBatchMode.eConvertAttachmentToPdf
70:
                    ProcessAttachmentToPdfConversion(BackgroundWorker1, e)
80:
                Case eBatchMode.eSinglePDFEmbed
90:
                    ProcessSinglePdfEmbedding(BackgroundWorker1, e)
100:
                Case eBatchMode.eBatchPDFEmbed
110:
                    ProcessMultipleConversionToPdfEmbed(BackgroundWorker1, e)
120:
                ' Unknown modes do no work, so the worker completes normally and the form closes
                ' with OK.
                Case Else
130:
                    'do nothing, as this might cause issue, rather handle it gracefully
            End Select
140:
        Catch ex As Exception
150:
            subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fOutlookAlert.BackgroundWorker1_DoWork")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' CancelAsync only requests a stop; while the worker is busy, the cleanup is left to
        ' RunWorkerCompleted, which handles the cancelled case.
        BackgroundWorker1.CancelAsync()
        If BackgroundWorker1.IsBusy Then Exit Sub
        BackgroundWorker1.Dispose()
        DeleteTempFilesFolders(WorkMode, SourceFile)
        Me.Close()
    End Sub

    Private Sub fOutlookAlert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
10:     On Error GoTo L0
60:     Me.SetDesktopLocation(My.Computer.Screen.WorkingArea.Right - Me.Width, My.Computer.Screen.WorkingArea.Bottom - Me.Height)
70:     BackgroundWorker1.RunWorkerAsync()
80:     Exit Sub
L0:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fOutlookAlert.fOutlookAlert_Load")
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If TypeOf e.UserState Is ControlWithText Then
            Dim tCWT As ControlWithText = CType(e.UserState, ControlWithText)
            ' Each report sets either the overall bar or the detail bar, depending on
            ' InnerProgressBar.
            If tCWT.InnerProgressBar = False Then
                ' Maximum is set before Value because a ProgressBar rejects a Value above its
                ' current Maximum.
                Me.StatusProgressBar.Maximum = tCWT.Maximum
                Me.StatusProgressBar.Value = e.ProgressPercentage
                ' For example, Value 3 with Maximum 4 gives 3 / 4 * 100 = 75, so the title reads
                ' "Progress Status (75 %)".
                Me.Text = "Progress Status (" & CInt(Me.StatusProgressBar.Value / Me.StatusProgressBar.Maximum * 100) & " %)"
                DetailProgressBar.Visible = False
                lblStatusInner.Visible = False
                lblStatusParent.Text = tCWT.Text

                ' If OutputFolder is empty, the inner label stays hidden, because it was hidden
                ' just above.
                If tCWT.OutputFolder <> "" Then
                    lblStatusInner.Text = "Output Folder: " & tCWT.OutputFolder
                    lblStatusInner.Visible = True
                End If

            Else
                DetailProgressBar.Maximum = tCWT.Maximum
                DetailProgressBar.Visible = True
                DetailProgressBar.Value = e.ProgressPercentage
                lblStatusInner.Text = tCWT.Text
                lblStatusInner.Visible = True
            End If

        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The job is over, so cancelling is no longer offered.
        cmdCancel.Visible = False
        If e.Cancelled Then
            BackgroundWorker1.Dispose()
            DeleteTempFilesFolders(WorkMode, SourceFile)
            Me.Close()
            Exit Sub
        End If
        BackgroundWorker1.Dispose()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
