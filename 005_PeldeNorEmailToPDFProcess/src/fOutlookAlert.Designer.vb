<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fOutlookAlert
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fOutlookAlert))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.StatusProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblStatusInner = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.DetailProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblStatusParent = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(336, 94)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(112, 28)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.ForeColor = System.Drawing.Color.Black
        Me.lblMessage.Location = New System.Drawing.Point(9, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(219, 26)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Please wait.... Processing"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusProgressBar
        '
        Me.StatusProgressBar.Location = New System.Drawing.Point(9, 26)
        Me.StatusProgressBar.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.StatusProgressBar.Name = "StatusProgressBar"
        Me.StatusProgressBar.Size = New System.Drawing.Size(439, 14)
        Me.StatusProgressBar.TabIndex = 2
        Me.StatusProgressBar.Value = 50
        '
        'lblStatusInner
        '
        Me.lblStatusInner.ForeColor = System.Drawing.Color.Black
        Me.lblStatusInner.Location = New System.Drawing.Point(9, 71)
        Me.lblStatusInner.Name = "lblStatusInner"
        Me.lblStatusInner.Size = New System.Drawing.Size(439, 20)
        Me.lblStatusInner.TabIndex = 4
        Me.lblStatusInner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'DetailProgressBar
        '
        Me.DetailProgressBar.Location = New System.Drawing.Point(9, 49)
        Me.DetailProgressBar.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DetailProgressBar.Name = "DetailProgressBar"
        Me.DetailProgressBar.Size = New System.Drawing.Size(439, 11)
        Me.DetailProgressBar.TabIndex = 3
        '
        'lblStatusParent
        '
        Me.lblStatusParent.BackColor = System.Drawing.Color.Transparent
        Me.lblStatusParent.ForeColor = System.Drawing.Color.Black
        Me.lblStatusParent.Location = New System.Drawing.Point(270, 0)
        Me.lblStatusParent.Name = "lblStatusParent"
        Me.lblStatusParent.Size = New System.Drawing.Size(175, 26)
        Me.lblStatusParent.TabIndex = 1
        Me.lblStatusParent.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fOutlookAlert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ClientSize = New System.Drawing.Size(457, 132)
        Me.Controls.Add(Me.DetailProgressBar)
        Me.Controls.Add(Me.StatusProgressBar)
        Me.Controls.Add(Me.lblStatusParent)
        Me.Controls.Add(Me.lblStatusInner)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdCancel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fOutlookAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Progress Status"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents StatusProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatusInner As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents DetailProgressBar As ProgressBar
    Friend WithEvents lblStatusParent As Label
End Class
