<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtractImages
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExtractImages))
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog
        Me.gbRight = New System.Windows.Forms.GroupBox
        Me.lblOutputFolder = New System.Windows.Forms.Label
        Me.tbCustomResolution = New System.Windows.Forms.TextBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboResolution = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboFormat = New System.Windows.Forms.ComboBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.pb = New System.Windows.Forms.ProgressBar
        Me.Label2 = New System.Windows.Forms.Label
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        Me.lvPages = New System.Windows.Forms.ListView
        Me.colPages = New System.Windows.Forms.ColumnHeader
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExtractImagesToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ilPages = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel
        Me.tlpLeft = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.chkAll = New System.Windows.Forms.CheckBox
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel
        Me.cbCancel = New System.Windows.Forms.Button
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbRight.SuspendLayout()
        Me.cms.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.tlpLeft.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tlpProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "folder")
        Me.il16.Images.SetKeyName(1, "thumbnail")
        Me.il16.Images.SetKeyName(2, "showtwopages")
        Me.il16.Images.SetKeyName(3, "save")
        '
        'gbRight
        '
        Me.gbRight.Controls.Add(Me.lblOutputFolder)
        Me.gbRight.Controls.Add(Me.tbCustomResolution)
        Me.gbRight.Controls.Add(Me.lblWarning)
        Me.gbRight.Controls.Add(Me.Label3)
        Me.gbRight.Controls.Add(Me.cboResolution)
        Me.gbRight.Controls.Add(Me.Label1)
        Me.gbRight.Controls.Add(Me.cboFormat)
        Me.gbRight.Controls.Add(Me.cmdSave)
        Me.gbRight.Controls.Add(Me.cmdExit)
        Me.gbRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbRight.Location = New System.Drawing.Point(370, 93)
        Me.gbRight.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.gbRight.Name = "gbRight"
        Me.gbRight.Size = New System.Drawing.Size(288, 474)
        Me.gbRight.TabIndex = 14
        Me.gbRight.TabStop = False
        Me.gbRight.Text = "Images Extraction Settings"
        '
        'lblOutputFolder
        '
        Me.lblOutputFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOutputFolder.Location = New System.Drawing.Point(11, 209)
        Me.lblOutputFolder.Name = "lblOutputFolder"
        Me.lblOutputFolder.Size = New System.Drawing.Size(261, 47)
        Me.lblOutputFolder.TabIndex = 35
        Me.lblOutputFolder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbCustomResolution
        '
        Me.tbCustomResolution.Location = New System.Drawing.Point(144, 82)
        Me.tbCustomResolution.Name = "tbCustomResolution"
        Me.tbCustomResolution.Size = New System.Drawing.Size(128, 20)
        Me.tbCustomResolution.TabIndex = 21
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(11, 256)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(261, 47)
        Me.lblWarning.TabIndex = 34
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Resolution (DPI)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboResolution
        '
        Me.cboResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboResolution.FormattingEnabled = True
        Me.cboResolution.Location = New System.Drawing.Point(144, 55)
        Me.cboResolution.Name = "cboResolution"
        Me.cboResolution.Size = New System.Drawing.Size(128, 21)
        Me.cboResolution.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Image Format"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFormat
        '
        Me.cboFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormat.FormattingEnabled = True
        Me.cboFormat.Location = New System.Drawing.Point(144, 28)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(128, 21)
        Me.cboFormat.TabIndex = 5
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "save"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(112, 121)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(160, 32)
        Me.cmdSave.TabIndex = 32
        Me.cmdSave.Text = "Extract All Images"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(112, 160)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(160, 32)
        Me.cmdExit.TabIndex = 33
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Gray
        Me.lblTitle.Location = New System.Drawing.Point(3, 23)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(652, 37)
        Me.lblTitle.TabIndex = 30
        Me.lblTitle.Text = "Extract Images from PDF"
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(3, 3)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(582, 4)
        Me.pb.TabIndex = 35
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(33, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(622, 24)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Summary: Images Count Per Page"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'lvPages
        '
        Me.lvPages.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.lvPages.CheckBoxes = True
        Me.lvPages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPages})
        Me.lvPages.ContextMenuStrip = Me.cms
        Me.lvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPages.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvPages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvPages.LargeImageList = Me.ilPages
        Me.lvPages.Location = New System.Drawing.Point(6, 93)
        Me.lvPages.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.lvPages.Name = "lvPages"
        Me.lvPages.Size = New System.Drawing.Size(352, 474)
        Me.lvPages.TabIndex = 37
        Me.lvPages.TileSize = New System.Drawing.Size(1, 1)
        Me.lvPages.UseCompatibleStateImageBehavior = False
        '
        'colPages
        '
        Me.colPages.Text = "Pages"
        Me.colPages.Width = 200
        '
        'cms
        '
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExtractImagesToToolStripMenuItem})
        Me.cms.Name = "cms"
        Me.cms.Size = New System.Drawing.Size(166, 26)
        '
        'ExtractImagesToToolStripMenuItem
        '
        Me.ExtractImagesToToolStripMenuItem.Name = "ExtractImagesToToolStripMenuItem"
        Me.ExtractImagesToToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ExtractImagesToToolStripMenuItem.Text = "Extract Images to"
        '
        'ilPages
        '
        Me.ilPages.ImageStream = CType(resources.GetObject("ilPages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilPages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilPages.Images.SetKeyName(0, "empty")
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.tlpMain.Controls.Add(Me.lvPages, 0, 1)
        Me.tlpMain.Controls.Add(Me.gbRight, 1, 1)
        Me.tlpMain.Controls.Add(Me.tlpLeft, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Size = New System.Drawing.Size(664, 573)
        Me.tlpMain.TabIndex = 38
        '
        'tlpLeft
        '
        Me.tlpLeft.ColumnCount = 1
        Me.tlpMain.SetColumnSpan(Me.tlpLeft, 2)
        Me.tlpLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeft.Controls.Add(Me.TableLayoutPanel1, 0, 2)
        Me.tlpLeft.Controls.Add(Me.lblTitle, 0, 1)
        Me.tlpLeft.Controls.Add(Me.tlpProgress, 0, 0)
        Me.tlpLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLeft.Location = New System.Drawing.Point(3, 3)
        Me.tlpLeft.Name = "tlpLeft"
        Me.tlpLeft.RowCount = 3
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpLeft.Size = New System.Drawing.Size(658, 84)
        Me.tlpLeft.TabIndex = 39
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.chkAll, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 60)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(658, 24)
        Me.TableLayoutPanel1.TabIndex = 35
        '
        'chkAll
        '
        Me.chkAll.AutoSize = True
        Me.chkAll.Location = New System.Drawing.Point(9, 3)
        Me.chkAll.Margin = New System.Windows.Forms.Padding(9, 3, 3, 3)
        Me.chkAll.Name = "chkAll"
        Me.chkAll.Size = New System.Drawing.Size(15, 14)
        Me.chkAll.TabIndex = 36
        Me.chkAll.UseVisualStyleBackColor = True
        '
        'tlpProgress
        '
        Me.tlpProgress.ColumnCount = 2
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tlpProgress.Controls.Add(Me.cbCancel, 1, 0)
        Me.tlpProgress.Controls.Add(Me.pb, 0, 0)
        Me.tlpProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpProgress.Location = New System.Drawing.Point(0, 0)
        Me.tlpProgress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpProgress.Name = "tlpProgress"
        Me.tlpProgress.RowCount = 1
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpProgress.Size = New System.Drawing.Size(658, 20)
        Me.tlpProgress.TabIndex = 36
        '
        'cbCancel
        '
        Me.cbCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbCancel.Location = New System.Drawing.Point(591, 0)
        Me.cbCancel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(64, 20)
        Me.cbCancel.TabIndex = 37
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'frmExtractImages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(664, 573)
        Me.Controls.Add(Me.tlpMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExtractImages"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Extract Images from PDF"
        Me.gbRight.ResumeLayout(False)
        Me.gbRight.PerformLayout()
        Me.cms.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpLeft.ResumeLayout(False)
        Me.tlpLeft.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tlpProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents gbRight As System.Windows.Forms.GroupBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents tbCustomResolution As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboResolution As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Public WithEvents lvPages As System.Windows.Forms.ListView
    Friend WithEvents colPages As System.Windows.Forms.ColumnHeader
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpLeft As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ilPages As System.Windows.Forms.ImageList
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkAll As System.Windows.Forms.CheckBox
    Friend WithEvents tlpProgress As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents lblOutputFolder As System.Windows.Forms.Label
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExtractImagesToToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TT As System.Windows.Forms.ToolTip
End Class
