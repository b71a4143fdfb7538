<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPdfToImage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPdfToImage))
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.ilPages = New System.Windows.Forms.ImageList(Me.components)
        Me.lvPages = New System.Windows.Forms.ListView()
        Me.colThumbnail = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExtractImagesToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpLeft = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.tbCustomResolution = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.optCustom = New System.Windows.Forms.RadioButton()
        Me.optAllPages = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboEndPage = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboStartPage = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboColorSpace = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboResolution = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboFormat = New System.Windows.Forms.ComboBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.cms.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.tlpLeft.SuspendLayout()
        Me.tlpProgress.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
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
        'ilPages
        '
        Me.ilPages.ImageStream = CType(resources.GetObject("ilPages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilPages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilPages.Images.SetKeyName(0, "empty")
        '
        'lvPages
        '
        Me.lvPages.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.lvPages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvPages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colThumbnail})
        Me.lvPages.ContextMenuStrip = Me.cms
        Me.lvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPages.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvPages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvPages.LargeImageList = Me.ilPages
        Me.lvPages.Location = New System.Drawing.Point(6, 64)
        Me.lvPages.Margin = New System.Windows.Forms.Padding(6, 6, 3, 6)
        Me.lvPages.Name = "lvPages"
        Me.lvPages.Size = New System.Drawing.Size(393, 507)
        Me.lvPages.TabIndex = 35
        Me.lvPages.TileSize = New System.Drawing.Size(1, 1)
        Me.lvPages.UseCompatibleStateImageBehavior = False
        '
        'colThumbnail
        '
        Me.colThumbnail.Text = "Pages"
        Me.colThumbnail.Width = 130
        '
        'cms
        '
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExtractImagesToToolStripMenuItem})
        Me.cms.Name = "cms"
        Me.cms.Size = New System.Drawing.Size(271, 26)
        '
        'ExtractImagesToToolStripMenuItem
        '
        Me.ExtractImagesToToolStripMenuItem.Name = "ExtractImagesToToolStripMenuItem"
        Me.ExtractImagesToToolStripMenuItem.Size = New System.Drawing.Size(270, 22)
        Me.ExtractImagesToToolStripMenuItem.Text = "Save Selected PDF Pages to Images ..."
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 320.0!))
        Me.tlpMain.Controls.Add(Me.tlpLeft, 0, 0)
        Me.tlpMain.Controls.Add(Me.GroupBox2, 1, 1)
        Me.tlpMain.Controls.Add(Me.lvPages, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Size = New System.Drawing.Size(722, 577)
        Me.tlpMain.TabIndex = 36
        '
        'tlpLeft
        '
        Me.tlpLeft.ColumnCount = 1
        Me.tlpMain.SetColumnSpan(Me.tlpLeft, 2)
        Me.tlpLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeft.Controls.Add(Me.lblTitle, 0, 1)
        Me.tlpLeft.Controls.Add(Me.tlpProgress, 0, 0)
        Me.tlpLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLeft.Location = New System.Drawing.Point(3, 3)
        Me.tlpLeft.Name = "tlpLeft"
        Me.tlpLeft.RowCount = 2
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeft.Size = New System.Drawing.Size(716, 52)
        Me.tlpLeft.TabIndex = 40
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
        Me.lblTitle.Size = New System.Drawing.Size(710, 29)
        Me.lblTitle.TabIndex = 30
        Me.lblTitle.Text = "Convert PDF Pages to Images"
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
        Me.tlpProgress.Size = New System.Drawing.Size(716, 20)
        Me.tlpProgress.TabIndex = 36
        '
        'cbCancel
        '
        Me.cbCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbCancel.Location = New System.Drawing.Point(649, 0)
        Me.cbCancel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(64, 20)
        Me.cbCancel.TabIndex = 37
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'pb
        '
        Me.pb.Dock = System.Windows.Forms.DockStyle.Top
        Me.pb.Location = New System.Drawing.Point(3, 3)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(640, 4)
        Me.pb.TabIndex = 35
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.lblWarning)
        Me.GroupBox2.Controls.Add(Me.cmdExit)
        Me.GroupBox2.Controls.Add(Me.cmdSave)
        Me.GroupBox2.Controls.Add(Me.tbCustomResolution)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.optCustom)
        Me.GroupBox2.Controls.Add(Me.optAllPages)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.cboEndPage)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.cboStartPage)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.cboColorSpace)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.cboResolution)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.cboFormat)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(408, 61)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(308, 510)
        Me.GroupBox2.TabIndex = 14
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Images Export Settings"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Green
        Me.Label2.Location = New System.Drawing.Point(6, 411)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(296, 65)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "TIP: To save only few pages to images, select those thumbnail pages and right-cli" &
    "ck and choose 'Save Selected PDF Pages to Images ...'"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(23, 257)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(261, 60)
        Me.lblWarning.TabIndex = 29
        Me.lblWarning.Text = "NOTE: To export all pages after the Start page,  leave End Page unselected."
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(136, 367)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(148, 32)
        Me.cmdExit.TabIndex = 33
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "save"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(136, 329)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(148, 32)
        Me.cmdSave.TabIndex = 32
        Me.cmdSave.Text = "Convert to Images"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'tbCustomResolution
        '
        Me.tbCustomResolution.Location = New System.Drawing.Point(156, 224)
        Me.tbCustomResolution.Name = "tbCustomResolution"
        Me.tbCustomResolution.Size = New System.Drawing.Size(128, 20)
        Me.tbCustomResolution.TabIndex = 21
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(20, 19)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 13)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Pages"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optCustom
        '
        Me.optCustom.AutoSize = True
        Me.optCustom.Location = New System.Drawing.Point(156, 42)
        Me.optCustom.Name = "optCustom"
        Me.optCustom.Size = New System.Drawing.Size(72, 17)
        Me.optCustom.TabIndex = 19
        Me.optCustom.TabStop = True
        Me.optCustom.Text = "Custom ..."
        Me.optCustom.UseVisualStyleBackColor = True
        '
        'optAllPages
        '
        Me.optAllPages.AutoSize = True
        Me.optAllPages.Location = New System.Drawing.Point(156, 17)
        Me.optAllPages.Name = "optAllPages"
        Me.optAllPages.Size = New System.Drawing.Size(69, 17)
        Me.optAllPages.TabIndex = 18
        Me.optAllPages.TabStop = True
        Me.optAllPages.Text = "All Pages"
        Me.optAllPages.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(20, 101)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "To End Page"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboEndPage
        '
        Me.cboEndPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEndPage.FormattingEnabled = True
        Me.cboEndPage.Location = New System.Drawing.Point(156, 98)
        Me.cboEndPage.Name = "cboEndPage"
        Me.cboEndPage.Size = New System.Drawing.Size(128, 21)
        Me.cboEndPage.TabIndex = 14
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(20, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "From Start Page"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboStartPage
        '
        Me.cboStartPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartPage.FormattingEnabled = True
        Me.cboStartPage.Location = New System.Drawing.Point(156, 65)
        Me.cboStartPage.Name = "cboStartPage"
        Me.cboStartPage.Size = New System.Drawing.Size(128, 21)
        Me.cboStartPage.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(20, 167)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Color Space"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboColorSpace
        '
        Me.cboColorSpace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColorSpace.FormattingEnabled = True
        Me.cboColorSpace.Location = New System.Drawing.Point(156, 164)
        Me.cboColorSpace.Name = "cboColorSpace"
        Me.cboColorSpace.Size = New System.Drawing.Size(128, 21)
        Me.cboColorSpace.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(20, 200)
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
        Me.cboResolution.Location = New System.Drawing.Point(156, 197)
        Me.cboResolution.Name = "cboResolution"
        Me.cboResolution.Size = New System.Drawing.Size(128, 21)
        Me.cboResolution.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 134)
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
        Me.cboFormat.Location = New System.Drawing.Point(156, 131)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(128, 21)
        Me.cboFormat.TabIndex = 5
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'frmPdfToImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(722, 577)
        Me.Controls.Add(Me.tlpMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPdfToImage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Convert PDF Pages to Images"
        Me.cms.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpLeft.ResumeLayout(False)
        Me.tlpLeft.PerformLayout()
        Me.tlpProgress.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FBD As FolderBrowserDialog
    Friend WithEvents il16 As ImageList
    Friend WithEvents tlpMain As TableLayoutPanel
    Public WithEvents lvPages As ListView
    Friend WithEvents colThumbnail As ColumnHeader
    Friend WithEvents ilPages As ImageList
    Friend WithEvents tlpLeft As TableLayoutPanel
    Friend WithEvents lblTitle As Label
    Friend WithEvents tlpProgress As TableLayoutPanel
    Friend WithEvents cbCancel As Button
    Friend WithEvents pb As ProgressBar
    Friend WithEvents cms As ContextMenuStrip
    Friend WithEvents ExtractImagesToToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lblWarning As Label
    Friend WithEvents cmdExit As Button
    Friend WithEvents cmdSave As Button
    Public WithEvents tbCustomResolution As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents optCustom As RadioButton
    Friend WithEvents optAllPages As RadioButton
    Friend WithEvents Label7 As Label
    Friend WithEvents cboEndPage As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cboStartPage As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents cboColorSpace As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cboResolution As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cboFormat As ComboBox
    Friend WithEvents TT As ToolTip
End Class
