<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgress))
		Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
		Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.lblStatusInner = New System.Windows.Forms.Label()
		Me.pb = New System.Windows.Forms.ProgressBar()
		Me.pb2 = New System.Windows.Forms.ProgressBar()
		Me.tlpTop = New System.Windows.Forms.TableLayoutPanel()
		Me.lblStatusParent = New System.Windows.Forms.Label()
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.lblFile = New System.Windows.Forms.Label()
		Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
		Me.tlpMain.SuspendLayout()
		Me.tlpBottom.SuspendLayout()
		Me.tlpTop.SuspendLayout()
		Me.SuspendLayout()
		'
		'tlpMain
		'
		Me.tlpMain.ColumnCount = 1
		Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 4)
		Me.tlpMain.Controls.Add(Me.lblStatusInner, 0, 3)
		Me.tlpMain.Controls.Add(Me.pb, 0, 1)
		Me.tlpMain.Controls.Add(Me.pb2, 0, 2)
		Me.tlpMain.Controls.Add(Me.tlpTop, 0, 0)
		Me.tlpMain.Controls.Add(Me.lblFile, 0, 5)
		Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tlpMain.Location = New System.Drawing.Point(0, 0)
		Me.tlpMain.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.tlpMain.Name = "tlpMain"
		Me.tlpMain.RowCount = 6
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3.0!))
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpMain.Size = New System.Drawing.Size(457, 132)
		Me.tlpMain.TabIndex = 0
		'
		'tlpBottom
		'
		Me.tlpBottom.ColumnCount = 2
		Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
		Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.tlpBottom.Controls.Add(Me.cmdCancel, 1, 0)
		Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tlpBottom.Location = New System.Drawing.Point(0, 59)
		Me.tlpBottom.Margin = New System.Windows.Forms.Padding(0)
		Me.tlpBottom.Name = "tlpBottom"
		Me.tlpBottom.RowCount = 1
		Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpBottom.Size = New System.Drawing.Size(457, 20)
		Me.tlpBottom.TabIndex = 4
		'
		'cmdCancel
		'
		Me.cmdCancel.Location = New System.Drawing.Point(357, 0)
		Me.cmdCancel.Margin = New System.Windows.Forms.Padding(0)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(100, 20)
		Me.cmdCancel.TabIndex = 0
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'lblStatusInner
		'
		Me.lblStatusInner.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblStatusInner.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStatusInner.Location = New System.Drawing.Point(3, 43)
		Me.lblStatusInner.Name = "lblStatusInner"
		Me.lblStatusInner.Size = New System.Drawing.Size(451, 16)
		Me.lblStatusInner.TabIndex = 3
		Me.lblStatusInner.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'pb
		'
		Me.pb.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pb.Location = New System.Drawing.Point(0, 32)
		Me.pb.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
		Me.pb.Name = "pb"
		Me.pb.Size = New System.Drawing.Size(457, 5)
		Me.pb.TabIndex = 1
		'
		'pb2
		'
		Me.pb2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pb2.Location = New System.Drawing.Point(0, 40)
		Me.pb2.Margin = New System.Windows.Forms.Padding(0)
		Me.pb2.Name = "pb2"
		Me.pb2.Size = New System.Drawing.Size(457, 3)
		Me.pb2.TabIndex = 2
		'
		'tlpTop
		'
		Me.tlpTop.ColumnCount = 2
		Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.0!))
		Me.tlpTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 73.0!))
		Me.tlpTop.Controls.Add(Me.lblStatusParent, 1, 0)
		Me.tlpTop.Controls.Add(Me.lblMessage, 0, 0)
		Me.tlpTop.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tlpTop.Location = New System.Drawing.Point(0, 0)
		Me.tlpTop.Margin = New System.Windows.Forms.Padding(0)
		Me.tlpTop.Name = "tlpTop"
		Me.tlpTop.RowCount = 1
		Me.tlpTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpTop.Size = New System.Drawing.Size(457, 32)
		Me.tlpTop.TabIndex = 0
		'
		'lblStatusParent
		'
		Me.lblStatusParent.BackColor = System.Drawing.Color.Transparent
		Me.lblStatusParent.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblStatusParent.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStatusParent.Location = New System.Drawing.Point(126, 0)
		Me.lblStatusParent.Name = "lblStatusParent"
		Me.lblStatusParent.Size = New System.Drawing.Size(328, 32)
		Me.lblStatusParent.TabIndex = 1
		Me.lblStatusParent.Text = "File 1 of 1"
		Me.lblStatusParent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblMessage
		'
		Me.lblMessage.AutoSize = True
		Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMessage.Location = New System.Drawing.Point(3, 0)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.Size = New System.Drawing.Size(117, 32)
		Me.lblMessage.TabIndex = 0
		Me.lblMessage.Text = "Processing to Pdf..."
		Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblFile
		'
		Me.lblFile.Location = New System.Drawing.Point(3, 79)
		Me.lblFile.Name = "lblFile"
		Me.lblFile.Size = New System.Drawing.Size(451, 53)
		Me.lblFile.TabIndex = 5
		Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'BackgroundWorker1
		'
		Me.BackgroundWorker1.WorkerReportsProgress = True
		Me.BackgroundWorker1.WorkerSupportsCancellation = True
		'
		'frmProgress
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(457, 132)
		Me.Controls.Add(Me.tlpMain)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmProgress"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Progress Status"
		Me.TopMost = True
		Me.tlpMain.ResumeLayout(False)
		Me.tlpBottom.ResumeLayout(False)
		Me.tlpTop.ResumeLayout(False)
		Me.tlpTop.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents tlpBottom As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents lblMessage As System.Windows.Forms.Label
	Friend WithEvents lblStatusInner As System.Windows.Forms.Label
	Friend WithEvents pb As System.Windows.Forms.ProgressBar
	Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
	Friend WithEvents pb2 As System.Windows.Forms.ProgressBar
	Friend WithEvents tlpTop As TableLayoutPanel
	Friend WithEvents lblStatusParent As Label
	Friend WithEvents lblFile As Label
End Class
