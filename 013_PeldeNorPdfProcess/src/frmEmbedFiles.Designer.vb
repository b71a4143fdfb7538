<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmbedFiles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEmbedFiles))
        Me.lvNewFiles = New System.Windows.Forms.ListView()
        Me.colFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDesc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colLocaton = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsNew = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddDescriptionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.cbChooseFiles = New System.Windows.Forms.Button()
        Me.ilChooseFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lvExistingFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExtractAndSaveSelectedFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtractAllFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveSelectedFileFromPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblExtractFiles = New System.Windows.Forms.Label()
        Me.cbDelete = New System.Windows.Forms.Button()
        Me.cbSaveAll = New System.Windows.Forms.Button()
        Me.cbSave = New System.Windows.Forms.Button()
        Me.lblEmbedFiles = New System.Windows.Forms.Label()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.cbDeleteNew = New System.Windows.Forms.Button()
        Me.cbAddDescription = New System.Windows.Forms.Button()
        Me.lblPdf = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmsNew.SuspendLayout()
        Me.cms.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvNewFiles
        '
        Me.lvNewFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFile, Me.colSize, Me.colDesc, Me.colLocaton})
        Me.lvNewFiles.ContextMenuStrip = Me.cmsNew
        Me.lvNewFiles.FullRowSelect = True
        Me.lvNewFiles.HideSelection = False
        Me.lvNewFiles.Location = New System.Drawing.Point(22, 586)
        Me.lvNewFiles.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.lvNewFiles.Name = "lvNewFiles"
        Me.lvNewFiles.Size = New System.Drawing.Size(1184, 353)
        Me.lvNewFiles.SmallImageList = Me.ilFiles
        Me.lvNewFiles.TabIndex = 1
        Me.lvNewFiles.UseCompatibleStateImageBehavior = False
        Me.lvNewFiles.View = System.Windows.Forms.View.Details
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
        'colDesc
        '
        Me.colDesc.Text = "Description"
        Me.colDesc.Width = 263
        '
        'colLocaton
        '
        Me.colLocaton.Text = "Location"
        Me.colLocaton.Width = 174
        '
        'cmsNew
        '
        Me.cmsNew.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsNew.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDescriptionToolStripMenuItem, Me.RemoveToolStripMenuItem})
        Me.cmsNew.Name = "cmsNew"
        Me.cmsNew.Size = New System.Drawing.Size(250, 68)
        '
        'AddDescriptionToolStripMenuItem
        '
        Me.AddDescriptionToolStripMenuItem.Name = "AddDescriptionToolStripMenuItem"
        Me.AddDescriptionToolStripMenuItem.Size = New System.Drawing.Size(249, 32)
        Me.AddDescriptionToolStripMenuItem.Text = "Add Description"
        '
        'RemoveToolStripMenuItem
        '
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(249, 32)
        Me.RemoveToolStripMenuItem.Text = "Remove from Queue"
        '
        'ilFiles
        '
        Me.ilFiles.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFiles.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        '
        'cbChooseFiles
        '
        Me.cbChooseFiles.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbChooseFiles.ImageKey = "office-docs.png"
        Me.cbChooseFiles.ImageList = Me.ilChooseFiles
        Me.cbChooseFiles.Location = New System.Drawing.Point(926, 528)
        Me.cbChooseFiles.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbChooseFiles.Name = "cbChooseFiles"
        Me.cbChooseFiles.Size = New System.Drawing.Size(284, 49)
        Me.cbChooseFiles.TabIndex = 9
        Me.cbChooseFiles.Text = "Insert files ..."
        Me.cbChooseFiles.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cbChooseFiles.UseVisualStyleBackColor = True
        '
        'ilChooseFiles
        '
        Me.ilChooseFiles.ImageStream = CType(resources.GetObject("ilChooseFiles.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilChooseFiles.TransparentColor = System.Drawing.Color.Transparent
        Me.ilChooseFiles.Images.SetKeyName(0, "office-docs.png")
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(996, 966)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(213, 49)
        Me.cmdExit.TabIndex = 11
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "savePdf"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(774, 968)
        Me.cmdSave.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(213, 49)
        Me.cmdSave.TabIndex = 10
        Me.cmdSave.Text = "Save Pdf"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "folder")
        Me.il16.Images.SetKeyName(1, "thumbnail")
        Me.il16.Images.SetKeyName(2, "showtwopages")
        Me.il16.Images.SetKeyName(3, "save")
        Me.il16.Images.SetKeyName(4, "upArrow")
        Me.il16.Images.SetKeyName(5, "downArrow")
        Me.il16.Images.SetKeyName(6, "delete")
        Me.il16.Images.SetKeyName(7, "savePdf")
        Me.il16.Images.SetKeyName(8, "comment")
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(18, 966)
        Me.lblWarning.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(747, 63)
        Me.lblWarning.TabIndex = 12
        '
        'lvExistingFiles
        '
        Me.lvExistingFiles.BackColor = System.Drawing.SystemColors.Info
        Me.lvExistingFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvExistingFiles.ContextMenuStrip = Me.cms
        Me.lvExistingFiles.FullRowSelect = True
        Me.lvExistingFiles.HideSelection = False
        Me.lvExistingFiles.Location = New System.Drawing.Point(22, 120)
        Me.lvExistingFiles.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.lvExistingFiles.Name = "lvExistingFiles"
        Me.lvExistingFiles.Size = New System.Drawing.Size(1184, 344)
        Me.lvExistingFiles.SmallImageList = Me.ilFiles
        Me.lvExistingFiles.TabIndex = 13
        Me.lvExistingFiles.UseCompatibleStateImageBehavior = False
        Me.lvExistingFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 250
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Size"
        Me.ColumnHeader2.Width = 130
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Description"
        Me.ColumnHeader3.Width = 324
        '
        'cms
        '
        Me.cms.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExtractAndSaveSelectedFileToolStripMenuItem, Me.ExtractAllFilesToolStripMenuItem, Me.ToolStripMenuItem1, Me.RemoveSelectedFileFromPDFToolStripMenuItem})
        Me.cms.Name = "cms"
        Me.cms.Size = New System.Drawing.Size(327, 106)
        '
        'ExtractAndSaveSelectedFileToolStripMenuItem
        '
        Me.ExtractAndSaveSelectedFileToolStripMenuItem.Name = "ExtractAndSaveSelectedFileToolStripMenuItem"
        Me.ExtractAndSaveSelectedFileToolStripMenuItem.Size = New System.Drawing.Size(326, 32)
        Me.ExtractAndSaveSelectedFileToolStripMenuItem.Text = "Extract and Save selected file"
        '
        'ExtractAllFilesToolStripMenuItem
        '
        Me.ExtractAllFilesToolStripMenuItem.Name = "ExtractAllFilesToolStripMenuItem"
        Me.ExtractAllFilesToolStripMenuItem.Size = New System.Drawing.Size(326, 32)
        Me.ExtractAllFilesToolStripMenuItem.Text = "Extract All Files"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(323, 6)
        '
        'RemoveSelectedFileFromPDFToolStripMenuItem
        '
        Me.RemoveSelectedFileFromPDFToolStripMenuItem.Name = "RemoveSelectedFileFromPDFToolStripMenuItem"
        Me.RemoveSelectedFileFromPDFToolStripMenuItem.Size = New System.Drawing.Size(326, 32)
        Me.RemoveSelectedFileFromPDFToolStripMenuItem.Text = "Remove selected file from PDF"
        '
        'lblExtractFiles
        '
        Me.lblExtractFiles.AutoSize = True
        Me.lblExtractFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExtractFiles.ForeColor = System.Drawing.Color.Gray
        Me.lblExtractFiles.Location = New System.Drawing.Point(20, 83)
        Me.lblExtractFiles.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblExtractFiles.Name = "lblExtractFiles"
        Me.lblExtractFiles.Size = New System.Drawing.Size(459, 26)
        Me.lblExtractFiles.TabIndex = 20
        Me.lblExtractFiles.Text = "Extract or Remove existing files from PDF"
        Me.lblExtractFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbDelete
        '
        Me.cbDelete.ImageKey = "delete"
        Me.cbDelete.ImageList = Me.il16
        Me.cbDelete.Location = New System.Drawing.Point(1094, 68)
        Me.cbDelete.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbDelete.Name = "cbDelete"
        Me.cbDelete.Size = New System.Drawing.Size(116, 43)
        Me.cbDelete.TabIndex = 25
        Me.cbDelete.Text = "Delete"
        Me.cbDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDelete.UseVisualStyleBackColor = True
        '
        'cbSaveAll
        '
        Me.cbSaveAll.ImageKey = "save"
        Me.cbSaveAll.ImageList = Me.il16
        Me.cbSaveAll.Location = New System.Drawing.Point(926, 68)
        Me.cbSaveAll.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbSaveAll.Name = "cbSaveAll"
        Me.cbSaveAll.Size = New System.Drawing.Size(159, 43)
        Me.cbSaveAll.TabIndex = 24
        Me.cbSaveAll.Text = "Extract All"
        Me.cbSaveAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbSaveAll.UseVisualStyleBackColor = True
        '
        'cbSave
        '
        Me.cbSave.ImageKey = "save"
        Me.cbSave.ImageList = Me.il16
        Me.cbSave.Location = New System.Drawing.Point(808, 68)
        Me.cbSave.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbSave.Name = "cbSave"
        Me.cbSave.Size = New System.Drawing.Size(108, 43)
        Me.cbSave.TabIndex = 26
        Me.cbSave.Text = "Extract"
        Me.cbSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbSave.UseVisualStyleBackColor = True
        '
        'lblEmbedFiles
        '
        Me.lblEmbedFiles.AutoSize = True
        Me.lblEmbedFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmbedFiles.ForeColor = System.Drawing.Color.Gray
        Me.lblEmbedFiles.Location = New System.Drawing.Point(20, 549)
        Me.lblEmbedFiles.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEmbedFiles.Name = "lblEmbedFiles"
        Me.lblEmbedFiles.Size = New System.Drawing.Size(254, 26)
        Me.lblEmbedFiles.TabIndex = 27
        Me.lblEmbedFiles.Text = "Insert new files to PDF"
        Me.lblEmbedFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbDeleteNew
        '
        Me.cbDeleteNew.ImageKey = "delete"
        Me.cbDeleteNew.ImageList = Me.il16
        Me.cbDeleteNew.Location = New System.Drawing.Point(801, 528)
        Me.cbDeleteNew.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbDeleteNew.Name = "cbDeleteNew"
        Me.cbDeleteNew.Size = New System.Drawing.Size(116, 46)
        Me.cbDeleteNew.TabIndex = 29
        Me.cbDeleteNew.Text = "Delete"
        Me.cbDeleteNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDeleteNew.UseVisualStyleBackColor = True
        '
        'cbAddDescription
        '
        Me.cbAddDescription.ImageKey = "comment"
        Me.cbAddDescription.ImageList = Me.il16
        Me.cbAddDescription.Location = New System.Drawing.Point(680, 529)
        Me.cbAddDescription.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbAddDescription.Name = "cbAddDescription"
        Me.cbAddDescription.Size = New System.Drawing.Size(112, 46)
        Me.cbAddDescription.TabIndex = 30
        Me.cbAddDescription.Text = "Edit ..."
        Me.cbAddDescription.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbAddDescription.UseVisualStyleBackColor = True
        '
        'lblPdf
        '
        Me.lblPdf.AutoSize = True
        Me.lblPdf.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPdf.ForeColor = System.Drawing.Color.Gray
        Me.lblPdf.Location = New System.Drawing.Point(18, 8)
        Me.lblPdf.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPdf.Name = "lblPdf"
        Me.lblPdf.Size = New System.Drawing.Size(130, 30)
        Me.lblPdf.TabIndex = 31
        Me.lblPdf.Text = "Some.pdf"
        Me.lblPdf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEmbedFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1227, 1091)
        Me.Controls.Add(Me.lblPdf)
        Me.Controls.Add(Me.cbAddDescription)
        Me.Controls.Add(Me.cbDeleteNew)
        Me.Controls.Add(Me.lblEmbedFiles)
        Me.Controls.Add(Me.cbSave)
        Me.Controls.Add(Me.cbDelete)
        Me.Controls.Add(Me.cbSaveAll)
        Me.Controls.Add(Me.lblExtractFiles)
        Me.Controls.Add(Me.lvExistingFiles)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cbChooseFiles)
        Me.Controls.Add(Me.lvNewFiles)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEmbedFiles"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Embed, Extract, Remove Files in PDF"
        Me.cmsNew.ResumeLayout(False)
        Me.cms.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvNewFiles As System.Windows.Forms.ListView
    Friend WithEvents colFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbChooseFiles As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ilFiles As System.Windows.Forms.ImageList
    Friend WithEvents colLocaton As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents colSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvExistingFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblExtractFiles As System.Windows.Forms.Label
    Friend WithEvents ilChooseFiles As System.Windows.Forms.ImageList
    Friend WithEvents cbDelete As System.Windows.Forms.Button
    Friend WithEvents cbSaveAll As System.Windows.Forms.Button
    Friend WithEvents cbSave As System.Windows.Forms.Button
    Friend WithEvents lblEmbedFiles As System.Windows.Forms.Label
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExtractAndSaveSelectedFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExtractAllFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RemoveSelectedFileFromPDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cbDeleteNew As System.Windows.Forms.Button
    Friend WithEvents cbAddDescription As System.Windows.Forms.Button
    Friend WithEvents cmsNew As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddDescriptionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblPdf As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
End Class
