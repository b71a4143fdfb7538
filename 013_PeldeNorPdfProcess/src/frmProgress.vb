''' <summary>
''' Shows a progress dialog while a PDF job runs on a BackgroundWorker. Loading the form starts the
''' worker, and DoWork hands it to ToPDF or ToPDFAppend depending on the shared
''' PdfHelper.mSettings.ActionType. Those routines report through ControlWithText objects, which
''' drive an outer bar for the whole job and an inner bar for the current file. When the worker
''' ends, even after Cancel, RunWorkerCompleted clears ProcessedPDFFiles and closes the dialog with
''' OK.
''' </summary>
Public Class frmProgress

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		' The form closes in RunWorkerCompleted, once the file being converted is done, so the caller
		' doesn't go on (and clear the settings) while the worker still uses them.
		BackgroundWorker1.CancelAsync()
		BackgroundWorker1.Dispose()

	End Sub

	''' <summary>
	''' Moves progress dialog to bottom right hand corner when shown.
	''' </summary>
	''' <remarks></remarks>
	Private Sub frmProgressDialog2_Load(sender As Object, e As EventArgs) Handles Me.Load
		' Pumps pending messages and repaints so the dialog is drawn before it is moved and the
		' work starts.
		System.Windows.Forms.Application.DoEvents()
		Me.Refresh()
		' Places the form flush with the working area's bottom-right corner, e.g. Right 1920 and
		' Width 400 give X 1520.
		Me.SetDesktopLocation(My.Computer.Screen.WorkingArea.Right - Me.Width, My.Computer.Screen.WorkingArea.Bottom - Me.Height)
		' Started only from Load, so the controls the worker reports to already exist.
		Call BackgroundWorker1.RunWorkerAsync()
	End Sub

	''' <summary>
	''' Runs on a worker thread. Every action except the append goes through ToPDF;
	''' an unlisted action type does nothing.
	''' </summary>
	Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

10:		On Error GoTo Err_Handler

20:		Select Case PdfHelper.mSettings.ActionType
			Case PdfHelper.mSettings.enActionType.Merge, PdfHelper.mSettings.enActionType.PdfCombine
30:				Call ToPDF(BackgroundWorker1, e, lblFile)
40:
			' The only action that is routed to ToPDFAppend.
			Case PdfHelper.mSettings.enActionType.PdfAppend
50:				Call ToPDFAppend(BackgroundWorker1, e, lblFile)
60:
			Case PdfHelper.mSettings.enActionType.Convert, PdfHelper.mSettings.enActionType.PdfQuick, PdfHelper.mSettings.enActionType.PdfEmail, PdfHelper.mSettings.enActionType.PdfAutomation
70:				Call ToPDF(BackgroundWorker1, e, lblFile)
80:
			Case PdfHelper.mSettings.enActionType.ConvertToPdfa
90:				Call ToPDF(BackgroundWorker1, e, lblFile)
100:
			Case PdfHelper.mSettings.enActionType.ExtractText
110:				Call ToPDF(BackgroundWorker1, e, lblFile)
1001:
			Case PdfHelper.mSettings.enActionType.AddMetaDataTags
1101:				Call ToPDF(BackgroundWorker1, e, lblFile)
120:
		End Select

130:		Exit Sub

' Erl gives the numbered line that failed, which is why the statements carry line numbers.
Err_Handler:
140:		PdfHelper.mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fProgressBar.BackgroundWorker1_DoWork")
	End Sub

	''' <summary>
	''' Runs on the UI thread; a UserState that isn't a ControlWithText is ignored.
	''' </summary>
	Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
10:		On Error GoTo Err_Handler

20:		If (TypeOf (e.UserState) Is PdfHelper.mFileHandling.ControlWithText) Then
30:			Dim cwt As PdfHelper.mFileHandling.ControlWithText = e.UserState
40:			If cwt.InnerProgressBar = False Then
50:				pb.Maximum = cwt.Maximum
60:				pb.Value = e.ProgressPercentage
				' A value of 3 with a Maximum of 4 shows 75 %.
				Me.Text = "Progress Status" & " (" & CInt(pb.Value / pb.Maximum * 100) & " %)"
70:				pb2.Visible = False
80:				lblFile.Visible = False
90:				lblStatusParent.Text = cwt.Text
100:
			Else
110:				pb2.Maximum = cwt.Maximum
120:				pb2.Visible = True
130:				pb2.Value = e.ProgressPercentage
				' The inner bar and file label show progress for the current file and stay hidden
				' during outer-bar updates.
				lblFile.Text = cwt.Text
				lblFile.Visible = True
140:
150:
160:
			End If
170:
		End If
180:		Exit Sub

Err_Handler:
190:		PdfHelper.mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fProgressBar.BackgroundWorker1_ProgressChanged")
	End Sub

	Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
		ProcessedPDFFiles = ""
		cmdCancel.Visible = False
		BackgroundWorker1.Dispose()
		' Set to OK without checking e.Cancelled or e.Error.
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

End Class
