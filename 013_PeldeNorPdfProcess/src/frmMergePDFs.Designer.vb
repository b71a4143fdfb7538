<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMergePDFs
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMergePDFs))
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdMerge = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbChooseFiles = New System.Windows.Forms.Button()
        Me.ilChooseFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colFile = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colSize = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colLocaton = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.colType = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.cbUp = New System.Windows.Forms.Button()
        Me.cbDown = New System.Windows.Forms.Button()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cbDelete = New System.Windows.Forms.Button()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.TimerChooseFiles = New System.Windows.Forms.Timer(Me.components)
        Me.tlpMain.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'ilFiles
        '
        Me.ilFiles.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFiles.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        '
        'lblWarning
        '
        Me.lblWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(3, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(509, 74)
        Me.lblWarning.TabIndex = 18
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(150, 6)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(142, 32)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdMerge
        '
        Me.cmdMerge.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdMerge.ImageKey = "save"
        Me.cmdMerge.ImageList = Me.il16
        Me.cmdMerge.Location = New System.Drawing.Point(2, 6)
        Me.cmdMerge.Name = "cmdMerge"
        Me.cmdMerge.Size = New System.Drawing.Size(142, 32)
        Me.cmdMerge.TabIndex = 16
        Me.cmdMerge.Text = "Merge All"
        Me.cmdMerge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdMerge.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "folder")
        Me.il16.Images.SetKeyName(1, "thumbnail")
        Me.il16.Images.SetKeyName(2, "showtwopages")
        Me.il16.Images.SetKeyName(3, "save")
        Me.il16.Images.SetKeyName(4, "upArrow")
        Me.il16.Images.SetKeyName(5, "downArrow")
        Me.il16.Images.SetKeyName(6, "delete")
        '
        'cbChooseFiles
        '
        Me.cbChooseFiles.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbChooseFiles.ImageKey = "office-docs.png"
        Me.cbChooseFiles.ImageList = Me.ilChooseFiles
        Me.cbChooseFiles.Location = New System.Drawing.Point(663, 3)
        Me.cbChooseFiles.Name = "cbChooseFiles"
        Me.cbChooseFiles.Size = New System.Drawing.Size(199, 28)
        Me.cbChooseFiles.TabIndex = 15
        Me.cbChooseFiles.Text = "Add files ..."
        Me.cbChooseFiles.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cbChooseFiles.UseVisualStyleBackColor = True
        '
        'ilChooseFiles
        '
        Me.ilChooseFiles.ImageStream = CType(resources.GetObject("ilChooseFiles.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ilChooseFiles.TransparentColor = System.Drawing.Color.Transparent
        Me.ilChooseFiles.Images.SetKeyName(0, "office-docs.png")
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(546, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Add files from your disk to this queue list for merging into this PDF"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvFiles
        '
        Me.lvFiles.AllowDrop = true
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFile, Me.colSize, Me.colLocaton, Me.colType})
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = true
        Me.lvFiles.Location = New System.Drawing.Point(3, 83)
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(865, 383)
        Me.lvFiles.SmallImageList = Me.ilFiles
        Me.lvFiles.TabIndex = 13
        Me.lvFiles.UseCompatibleStateImageBehavior = false
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colFile
        '
        Me.colFile.Text = "Name"
        Me.colFile.Width = 239
        '
        'colSize
        '
        Me.colSize.Text = "Size"
        Me.colSize.Width = 100
        '
        'colLocaton
        '
        Me.colLocaton.Text = "Location"
        Me.colLocaton.Width = 303
        '
        'colType
        '
        Me.colType.Text = "Type"
        Me.colType.Width = 166
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = true
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 16!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Gray
        Me.lblTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(865, 40)
        Me.lblTitle.TabIndex = 19
        Me.lblTitle.Text = "Combine multiple files to one PDF"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = true
        Me.BackgroundWorker1.WorkerSupportsCancellation = true
        '
        'pb
        '
        Me.pb.Dock = System.Windows.Forms.DockStyle.Top
        Me.pb.Location = New System.Drawing.Point(3, 472)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(865, 4)
        Me.pb.TabIndex = 20
        Me.pb.Visible = false
        '
        'cbUp
        '
        Me.cbUp.ImageKey = "upArrow"
        Me.cbUp.ImageList = Me.il16
        Me.cbUp.Location = New System.Drawing.Point(555, 3)
        Me.cbUp.Name = "cbUp"
        Me.cbUp.Size = New System.Drawing.Size(28, 28)
        Me.cbUp.TabIndex = 21
        Me.cbUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbUp.UseVisualStyleBackColor = True
        '
        'cbDown
        '
        Me.cbDown.ImageKey = "downArrow"
        Me.cbDown.ImageList = Me.il16
        Me.cbDown.Location = New System.Drawing.Point(591, 3)
        Me.cbDown.Name = "cbDown"
        Me.cbDown.Size = New System.Drawing.Size(28, 28)
        Me.cbDown.TabIndex = 22
        Me.cbDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDown.UseVisualStyleBackColor = True
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpMain.Controls.Add(Me.TableLayoutPanel2, 0, 4)
        Me.tlpMain.Controls.Add(Me.TableLayoutPanel1, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblTitle, 0, 0)
        Me.tlpMain.Controls.Add(Me.lvFiles, 0, 2)
        Me.tlpMain.Controls.Add(Me.pb, 0, 3)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 5
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 12!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80!))
        Me.tlpMain.Size = New System.Drawing.Size(871, 561)
        Me.tlpMain.TabIndex = 23
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 350!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblWarning, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 484)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(865, 74)
        Me.TableLayoutPanel2.TabIndex = 26
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdMerge)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(553, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(309, 68)
        Me.Panel1.TabIndex = 24
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cbDelete, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cbChooseFiles, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cbUp, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cbDown, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 43)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(865, 34)
        Me.TableLayoutPanel1.TabIndex = 26
        '
        'cbDelete
        '
        Me.cbDelete.ImageKey = "delete"
        Me.cbDelete.ImageList = Me.il16
        Me.cbDelete.Location = New System.Drawing.Point(627, 3)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(28, 28)
        Me.cbDelete.TabIndex = 23
        Me.cbDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'TimerChooseFiles
        '
        Me.TimerChooseFiles.Interval = 200
        '
        'frmMergePDFs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(871, 561)
        Me.Controls.Add(Me.tlpMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "frmMergePDFs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Combine multiple files to one PDF"
        Me.tlpMain.ResumeLayout(false)
        Me.tlpMain.PerformLayout
        Me.TableLayoutPanel2.ResumeLayout(false)
        Me.Panel1.ResumeLayout(false)
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents OFD As OpenFileDialog
    Friend WithEvents ilFiles As ImageList
    Friend WithEvents lblWarning As Label
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdMerge As Button
    Friend WithEvents cbChooseFiles As Button
    Friend WithEvents Label6 As Label
    Friend WithEvents lvFiles As ListView
    Friend WithEvents colFile As ColumnHeader
    Friend WithEvents colSize As ColumnHeader
    Friend WithEvents colLocaton As ColumnHeader
    Friend WithEvents lblTitle As Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents pb As ProgressBar
    Friend WithEvents il16 As ImageList
    Friend WithEvents ilChooseFiles As ImageList
    Friend WithEvents cbUp As Button
    Friend WithEvents cbDown As Button
    Friend WithEvents colType As ColumnHeader
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cbDelete As Button
    Friend WithEvents TT As ToolTip
    Friend WithEvents SFD As SaveFileDialog
    Friend WithEvents TimerChooseFiles As System.Windows.Forms.Timer
End Class
