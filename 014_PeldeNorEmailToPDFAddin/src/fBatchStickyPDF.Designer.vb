<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fBatchStickyPDF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSelected
        '
        Me.lblSelected.Location = New System.Drawing.Point(12, 12)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.Size = New System.Drawing.Size(360, 36)
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(12, 56)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(360, 11)
        Me.pb.Visible = False
        '
        'cmdProcess
        '
        Me.cmdProcess.Location = New System.Drawing.Point(216, 78)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(75, 23)
        Me.cmdProcess.Text = "Proceed"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(297, 78)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        '
        'fBatchStickyPDF
        '
        Me.AcceptButton = Me.cmdProcess
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 113)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.pb)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fBatchStickyPDF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Email to PDF for Outlook"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblSelected As System.Windows.Forms.Label
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
