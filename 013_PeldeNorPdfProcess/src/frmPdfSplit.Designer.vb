Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPdfSplit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPdfSplit))
        Me.lblTick = New System.Windows.Forms.Label()
        Me.tbSplit = New System.Windows.Forms.TextBox()
        Me.cmdSplitPlus = New System.Windows.Forms.Button()
        Me.cmdSplitMinus = New System.Windows.Forms.Button()
        Me.lvPages = New System.Windows.Forms.ListView()
        Me.colPage = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSplit = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colBookmark = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ilPages = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdSplitPDFs = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tlp1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.tlp2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cboSeeBookmarks = New System.Windows.Forms.Button()
        Me.optPageRanges = New System.Windows.Forms.RadioButton()
        Me.optPageBookmarks = New System.Windows.Forms.RadioButton()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlp1.SuspendLayout()
        Me.tlpProgress.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.tlp2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTick
        '
        Me.lblTick.AutoSize = True
        Me.lblTick.Location = New System.Drawing.Point(3, 9)
        Me.lblTick.Name = "lblTick"
        Me.lblTick.Size = New System.Drawing.Size(425, 13)
        Me.lblTick.TabIndex = 1
        Me.lblTick.Text = "Tick the corressponding checkbox of the pages below to mark splitting of new docu" &
    "ment"
        '
        'tbSplit
        '
        Me.tbSplit.Location = New System.Drawing.Point(296, 6)
        Me.tbSplit.Name = "tbSplit"
        Me.tbSplit.Size = New System.Drawing.Size(65, 20)
        Me.tbSplit.TabIndex = 2
        Me.tbSplit.Text = "1"
        Me.tbSplit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdSplitPlus
        '
        Me.cmdSplitPlus.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSplitPlus.Location = New System.Drawing.Point(368, 0)
        Me.cmdSplitPlus.Name = "cmdSplitPlus"
        Me.cmdSplitPlus.Size = New System.Drawing.Size(32, 32)
        Me.cmdSplitPlus.TabIndex = 3
        Me.cmdSplitPlus.Text = "+"
        Me.cmdSplitPlus.UseVisualStyleBackColor = True
        '
        'cmdSplitMinus
        '
        Me.cmdSplitMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSplitMinus.Location = New System.Drawing.Point(258, 0)
        Me.cmdSplitMinus.Name = "cmdSplitMinus"
        Me.cmdSplitMinus.Size = New System.Drawing.Size(32, 32)
        Me.cmdSplitMinus.TabIndex = 1
        Me.cmdSplitMinus.Text = "-"
        Me.cmdSplitMinus.UseVisualStyleBackColor = True
        '
        'lvPages
        '
        Me.lvPages.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.lvPages.CheckBoxes = True
        Me.lvPages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPage, Me.colSplit, Me.colBookmark})
        Me.lvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPages.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvPages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvPages.Location = New System.Drawing.Point(6, 149)
        Me.lvPages.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.lvPages.MultiSelect = False
        Me.lvPages.Name = "lvPages"
        Me.lvPages.Size = New System.Drawing.Size(826, 406)
        Me.lvPages.SmallImageList = Me.ilPages
        Me.lvPages.TabIndex = 4
        Me.lvPages.TileSize = New System.Drawing.Size(1, 1)
        Me.lvPages.UseCompatibleStateImageBehavior = False
        Me.lvPages.View = System.Windows.Forms.View.Details
        '
        'colPage
        '
        Me.colPage.Text = "Pages"
        Me.colPage.Width = 200
        '
        'colSplit
        '
        Me.colSplit.Text = ""
        Me.colSplit.Width = 400
        '
        'colBookmark
        '
        Me.colBookmark.Text = "Bookmark"
        Me.colBookmark.Width = 350
        '
        'ilPages
        '
        Me.ilPages.ImageStream = CType(resources.GetObject("ilPages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilPages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilPages.Images.SetKeyName(0, "empty")
        '
        'cmdSplitPDFs
        '
        Me.cmdSplitPDFs.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdSplitPDFs.ImageKey = "split"
        Me.cmdSplitPDFs.ImageList = Me.il16
        Me.cmdSplitPDFs.Location = New System.Drawing.Point(622, 14)
        Me.cmdSplitPDFs.Margin = New System.Windows.Forms.Padding(3, 14, 10, 14)
        Me.cmdSplitPDFs.Name = "cmdSplitPDFs"
        Me.cmdSplitPDFs.Size = New System.Drawing.Size(206, 32)
        Me.cmdSplitPDFs.TabIndex = 1
        Me.cmdSplitPDFs.Text = "Split (X PDFs)"
        Me.cmdSplitPDFs.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSplitPDFs.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSplitPDFs.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "remove")
        Me.il16.Images.SetKeyName(1, "folder")
        Me.il16.Images.SetKeyName(2, "rotate-left.png")
        Me.il16.Images.SetKeyName(3, "otate-right.png")
        Me.il16.Images.SetKeyName(4, "split")
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.DimGray
        Me.lblTitle.Location = New System.Drawing.Point(3, 20)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(832, 30)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Split and separate PDF pages into multiple files"
        '
        'tlp1
        '
        Me.tlp1.ColumnCount = 1
        Me.tlp1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp1.Controls.Add(Me.tlpProgress, 0, 0)
        Me.tlp1.Controls.Add(Me.lvPages, 0, 4)
        Me.tlp1.Controls.Add(Me.Panel2, 0, 3)
        Me.tlp1.Controls.Add(Me.tlp2, 0, 2)
        Me.tlp1.Controls.Add(Me.lblTitle, 0, 1)
        Me.tlp1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp1.Location = New System.Drawing.Point(0, 0)
        Me.tlp1.Name = "tlp1"
        Me.tlp1.RowCount = 5
        Me.tlp1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlp1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tlp1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.tlp1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp1.Size = New System.Drawing.Size(838, 561)
        Me.tlp1.TabIndex = 0
        '
        'tlpProgress
        '
        Me.tlpProgress.ColumnCount = 2
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlpProgress.Controls.Add(Me.cmdCancel, 1, 0)
        Me.tlpProgress.Controls.Add(Me.pb, 0, 0)
        Me.tlpProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpProgress.Location = New System.Drawing.Point(0, 0)
        Me.tlpProgress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpProgress.Name = "tlpProgress"
        Me.tlpProgress.RowCount = 1
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.Size = New System.Drawing.Size(838, 20)
        Me.tlpProgress.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdCancel.Location = New System.Drawing.Point(758, 0)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 20)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'pb
        '
        Me.pb.Dock = System.Windows.Forms.DockStyle.Top
        Me.pb.Location = New System.Drawing.Point(3, 3)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(752, 6)
        Me.pb.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lblWarning)
        Me.Panel2.Controls.Add(Me.lblTick)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 113)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(832, 30)
        Me.Panel2.TabIndex = 3
        '
        'lblWarning
        '
        Me.lblWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.DimGray
        Me.lblWarning.Location = New System.Drawing.Point(0, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(832, 30)
        Me.lblWarning.TabIndex = 0
        Me.lblWarning.Text = "Please wait... loading thumbnail pages"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlp2
        '
        Me.tlp2.ColumnCount = 2
        Me.tlp2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlp2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp2.Controls.Add(Me.Panel1, 0, 0)
        Me.tlp2.Controls.Add(Me.cmdSplitPDFs, 1, 0)
        Me.tlp2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp2.Location = New System.Drawing.Point(0, 50)
        Me.tlp2.Margin = New System.Windows.Forms.Padding(0)
        Me.tlp2.Name = "tlp2"
        Me.tlp2.RowCount = 1
        Me.tlp2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp2.Size = New System.Drawing.Size(838, 60)
        Me.tlp2.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cboSeeBookmarks)
        Me.Panel1.Controls.Add(Me.optPageRanges)
        Me.Panel1.Controls.Add(Me.optPageBookmarks)
        Me.Panel1.Controls.Add(Me.cmdUpdate)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmdSplitPlus)
        Me.Panel1.Controls.Add(Me.cmdSplitMinus)
        Me.Panel1.Controls.Add(Me.tbSplit)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(476, 54)
        Me.Panel1.TabIndex = 0
        '
        'cboSeeBookmarks
        '
        Me.cboSeeBookmarks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSeeBookmarks.Location = New System.Drawing.Point(130, 26)
        Me.cboSeeBookmarks.Name = "cboSeeBookmarks"
        Me.cboSeeBookmarks.Size = New System.Drawing.Size(100, 24)
        Me.cboSeeBookmarks.TabIndex = 6
        Me.cboSeeBookmarks.Text = "See Bookmarks"
        Me.cboSeeBookmarks.UseVisualStyleBackColor = True
        '
        'optPageRanges
        '
        Me.optPageRanges.AutoSize = True
        Me.optPageRanges.Location = New System.Drawing.Point(9, 7)
        Me.optPageRanges.Name = "optPageRanges"
        Me.optPageRanges.Size = New System.Drawing.Size(92, 17)
        Me.optPageRanges.TabIndex = 0
        Me.optPageRanges.TabStop = True
        Me.optPageRanges.Text = "Split by Pages"
        Me.optPageRanges.UseVisualStyleBackColor = True
        '
        'optPageBookmarks
        '
        Me.optPageBookmarks.AutoSize = True
        Me.optPageBookmarks.Location = New System.Drawing.Point(9, 30)
        Me.optPageBookmarks.Name = "optPageBookmarks"
        Me.optPageBookmarks.Size = New System.Drawing.Size(115, 17)
        Me.optPageBookmarks.TabIndex = 5
        Me.optPageBookmarks.TabStop = True
        Me.optPageBookmarks.Text = "Split by Bookmarks"
        Me.optPageBookmarks.UseVisualStyleBackColor = True
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.Location = New System.Drawing.Point(296, 27)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(65, 24)
        Me.cmdUpdate.TabIndex = 7
        Me.cmdUpdate.Text = "Update"
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(413, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "pages"
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(1153, 113)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(127, 137)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'frmPdfSplit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(838, 561)
        Me.Controls.Add(Me.tlp1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPdfSplit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Split PDF into many files"
        Me.tlp1.ResumeLayout(False)
        Me.tlp1.PerformLayout()
        Me.tlpProgress.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.tlp2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblTick As Label
    Friend WithEvents tbSplit As TextBox
    Friend WithEvents cmdSplitPlus As Button
    Friend WithEvents cmdSplitMinus As Button
    Public WithEvents lvPages As ListView
    Friend WithEvents colPage As ColumnHeader
    Friend WithEvents colSplit As ColumnHeader
    Friend WithEvents cmdSplitPDFs As Button
    Friend WithEvents lblTitle As Label
    Friend WithEvents tlp1 As TableLayoutPanel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents tlp2 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents il16 As ImageList
    Friend WithEvents ilPages As ImageList
    Friend WithEvents Label3 As Label
    Friend WithEvents OFD As OpenFileDialog
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents lblWarning As Label
    Friend WithEvents BackgroundWorker1 As BackgroundWorker
    Friend WithEvents tlpProgress As TableLayoutPanel
    Friend WithEvents cmdCancel As Button
    Friend WithEvents pb As ProgressBar
    Friend WithEvents cmdUpdate As Button
    Friend WithEvents colBookmark As ColumnHeader
    Friend WithEvents optPageRanges As RadioButton
    Friend WithEvents optPageBookmarks As RadioButton
    Friend WithEvents TT As ToolTip
    Friend WithEvents cboSeeBookmarks As Button
End Class
