<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChoosePages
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChoosePages))
        Me.ilPages = New System.Windows.Forms.ImageList(Me.components)
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.lvPages = New System.Windows.Forms.ListView()
        Me.colThumbnail = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.cbUp = New System.Windows.Forms.Button()
        Me.cbDown = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.ilBlank = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilPages
        '
        Me.ilPages.ImageStream = CType(resources.GetObject("ilPages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilPages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilPages.Images.SetKeyName(0, "empty")
        '
        'ilFiles
        '
        Me.ilFiles.ImageStream = CType(resources.GetObject("ilFiles.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        Me.ilFiles.Images.SetKeyName(0, "pdf")
        Me.ilFiles.Images.SetKeyName(1, "down")
        Me.ilFiles.Images.SetKeyName(2, "up")
        Me.ilFiles.Images.SetKeyName(3, "remove")
        Me.ilFiles.Images.SetKeyName(4, "save")
        '
        'lvPages
        '
        Me.lvPages.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.lvPages.CheckBoxes = True
        Me.lvPages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colThumbnail})
        Me.lvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPages.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvPages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvPages.LargeImageList = Me.ilPages
        Me.lvPages.Location = New System.Drawing.Point(304, 37)
        Me.lvPages.Margin = New System.Windows.Forms.Padding(3, 3, 6, 3)
        Me.lvPages.MultiSelect = False
        Me.lvPages.Name = "lvPages"
        Me.lvPages.Size = New System.Drawing.Size(739, 498)
        Me.lvPages.TabIndex = 9
        Me.lvPages.TileSize = New System.Drawing.Size(1, 1)
        Me.lvPages.UseCompatibleStateImageBehavior = False
        '
        'colThumbnail
        '
        Me.colThumbnail.Text = "Pages"
        Me.colThumbnail.Width = 217
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "save"
        Me.cmdSave.ImageList = Me.ilFiles
        Me.cmdSave.Location = New System.Drawing.Point(53, 12)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(159, 32)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.Text = "Proceed"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(218, 12)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(159, 32)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lvFiles
        '
        Me.lvFiles.AutoArrange = False
        Me.lvFiles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileName})
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.Location = New System.Drawing.Point(38, 3)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.TableLayoutPanel2.SetRowSpan(Me.lvFiles, 4)
        Me.lvFiles.Size = New System.Drawing.Size(260, 498)
        Me.lvFiles.SmallImageList = Me.ilFiles
        Me.lvFiles.TabIndex = 15
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colFileName
        '
        Me.colFileName.Text = "File Name"
        Me.colFileName.Width = 232
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'lblWarning
        '
        Me.lblWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(3, 538)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(295, 70)
        Me.lblWarning.TabIndex = 16
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pb
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.pb, 2)
        Me.pb.Dock = System.Windows.Forms.DockStyle.Top
        Me.pb.Location = New System.Drawing.Point(3, 3)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(1043, 4)
        Me.pb.TabIndex = 17
        Me.pb.Visible = False
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(304, 10)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(742, 24)
        Me.lblCaption.TabIndex = 18
        Me.lblCaption.Text = "Check the pages to be included in the combined PDF file"
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(295, 24)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Choose a PDF to customize"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 301.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblWarning, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.pb, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCaption, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lvPages, 1, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1049, 608)
        Me.TableLayoutPanel1.TabIndex = 20
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.cbRemove, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cbUp, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cbDown, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lvFiles, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 34)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(301, 504)
        Me.TableLayoutPanel2.TabIndex = 21
        '
        'cbRemove
        '
        Me.cbRemove.ImageKey = "remove"
        Me.cbRemove.ImageList = Me.ilFiles
        Me.cbRemove.Location = New System.Drawing.Point(3, 73)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(28, 28)
        Me.cbRemove.TabIndex = 22
        Me.cbRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'cbUp
        '
        Me.cbUp.ImageKey = "up"
        Me.cbUp.ImageList = Me.ilFiles
        Me.cbUp.Location = New System.Drawing.Point(3, 3)
        Me.cbUp.Name = "cbUp"
        Me.cbUp.Size = New System.Drawing.Size(28, 28)
        Me.cbUp.TabIndex = 23
        Me.cbUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbUp.UseVisualStyleBackColor = True
        '
        'cbDown
        '
        Me.cbDown.ImageKey = "down"
        Me.cbDown.ImageList = Me.ilFiles
        Me.cbDown.Location = New System.Drawing.Point(3, 38)
        Me.cbDown.Name = "cbDown"
        Me.cbDown.Size = New System.Drawing.Size(28, 28)
        Me.cbDown.TabIndex = 24
        Me.cbDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDown.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdSave)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(658, 541)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(388, 64)
        Me.Panel1.TabIndex = 21
        '
        'ilBlank
        '
        Me.ilBlank.ImageStream = CType(resources.GetObject("ilBlank.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilBlank.TransparentColor = System.Drawing.Color.Transparent
        Me.ilBlank.Images.SetKeyName(0, "empty")
        '
        'frmChoosePages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1049, 608)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChoosePages"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Choose Pages of documents to merge into one PDF"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ilPages As System.Windows.Forms.ImageList
    Friend WithEvents ilFiles As System.Windows.Forms.ImageList
    Public WithEvents lvPages As System.Windows.Forms.ListView
    Friend WithEvents colThumbnail As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents colFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbRemove As System.Windows.Forms.Button
    Friend WithEvents cbUp As System.Windows.Forms.Button
    Friend WithEvents cbDown As System.Windows.Forms.Button
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents ilBlank As System.Windows.Forms.ImageList
End Class
