<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fProgress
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
        Me.lblFile = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.bwOCR = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'lblFile
        '
        Me.lblFile.AutoEllipsis = True
        Me.lblFile.Location = New System.Drawing.Point(12, 12)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(420, 20)
        Me.lblFile.TabIndex = 0
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 38)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(420, 20)
        Me.pbProgress.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(357, 68)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'bwOCR
        '
        Me.bwOCR.WorkerReportsProgress = True
        Me.bwOCR.WorkerSupportsCancellation = True
        '
        'fProgress
        '
        Me.ClientSize = New System.Drawing.Size(444, 106)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "fProgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OCR in progress..."
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents bwOCR As System.ComponentModel.BackgroundWorker
End Class
