<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOCR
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOCR))
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdSaveAsPdf = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdSaveAsWord = New System.Windows.Forms.Button()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cboLangs = New System.Windows.Forms.ComboBox()
        Me.panelMain = New System.Windows.Forms.Panel()
        Me.picPage = New System.Windows.Forms.PictureBox()
        Me.timer_load = New System.Windows.Forms.Timer(Me.components)
        Me.chkOriginalSize = New System.Windows.Forms.CheckBox()
        Me.cmdSaveAsTxt = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbNvaigation = New System.Windows.Forms.ToolStrip()
        Me.cmdFirst2 = New System.Windows.Forms.ToolStripButton()
        Me.cmdPrevious2 = New System.Windows.Forms.ToolStripButton()
        Me.cboPages2 = New System.Windows.Forms.ToolStripComboBox()
        Me.cmdNext2 = New System.Windows.Forms.ToolStripButton()
        Me.cmdLast2 = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.panelMain.SuspendLayout()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbNvaigation.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(255, 24)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Choose a Language"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSaveAsPdf
        '
        Me.cmdSaveAsPdf.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSaveAsPdf.ImageKey = "pdf"
        Me.cmdSaveAsPdf.ImageList = Me.il16
        Me.cmdSaveAsPdf.Location = New System.Drawing.Point(107, 121)
        Me.cmdSaveAsPdf.Name = "cmdSaveAsPdf"
        Me.cmdSaveAsPdf.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsPdf.TabIndex = 3
        Me.cmdSaveAsPdf.Text = "Save as PDF (.pdf)"
        Me.cmdSaveAsPdf.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSaveAsPdf.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "pdf")
        Me.il16.Images.SetKeyName(1, "word")
        Me.il16.Images.SetKeyName(2, "txt")
        '
        'cmdSaveAsWord
        '
        Me.cmdSaveAsWord.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSaveAsWord.ImageKey = "word"
        Me.cmdSaveAsWord.ImageList = Me.il16
        Me.cmdSaveAsWord.Location = New System.Drawing.Point(107, 159)
        Me.cmdSaveAsWord.Name = "cmdSaveAsWord"
        Me.cmdSaveAsWord.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsWord.TabIndex = 4
        Me.cmdSaveAsWord.Text = "Save as Word (.docx)"
        Me.cmdSaveAsWord.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSaveAsWord.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(107, 268)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(164, 32)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Green
        Me.lblWarning.Location = New System.Drawing.Point(19, 72)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(252, 21)
        Me.lblWarning.TabIndex = 2
        Me.lblWarning.Text = "Please wait... OCR in process"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblWarning.Visible = False
        '
        'cboLangs
        '
        Me.cboLangs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLangs.FormattingEnabled = True
        Me.cboLangs.Location = New System.Drawing.Point(19, 38)
        Me.cboLangs.Name = "cboLangs"
        Me.cboLangs.Size = New System.Drawing.Size(252, 21)
        Me.cboLangs.TabIndex = 1
        '
        'panelMain
        '
        Me.panelMain.AutoScroll = True
        Me.panelMain.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.panelMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelMain.Controls.Add(Me.picPage)
        Me.panelMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(303, 73)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(478, 485)
        Me.panelMain.TabIndex = 4
        '
        'picPage
        '
        Me.picPage.BackColor = System.Drawing.SystemColors.Window
        Me.picPage.Location = New System.Drawing.Point(-1, -1)
        Me.picPage.Name = "picPage"
        Me.picPage.Size = New System.Drawing.Size(100, 100)
        Me.picPage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picPage.TabIndex = 0
        Me.picPage.TabStop = False
        Me.picPage.Visible = False
        '
        'timer_load
        '
        Me.timer_load.Interval = 500
        '
        'chkOriginalSize
        '
        Me.chkOriginalSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkOriginalSize.Location = New System.Drawing.Point(3, 3)
        Me.chkOriginalSize.Name = "chkOriginalSize"
        Me.chkOriginalSize.Size = New System.Drawing.Size(185, 18)
        Me.chkOriginalSize.TabIndex = 0
        Me.chkOriginalSize.Text = "Actual Size"
        Me.chkOriginalSize.UseVisualStyleBackColor = True
        '
        'cmdSaveAsTxt
        '
        Me.cmdSaveAsTxt.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSaveAsTxt.ImageKey = "txt"
        Me.cmdSaveAsTxt.ImageList = Me.il16
        Me.cmdSaveAsTxt.Location = New System.Drawing.Point(107, 197)
        Me.cmdSaveAsTxt.Name = "cmdSaveAsTxt"
        Me.cmdSaveAsTxt.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsTxt.TabIndex = 5
        Me.cmdSaveAsTxt.Text = "Save as Text (.txt)"
        Me.cmdSaveAsTxt.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSaveAsTxt.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(294, 30)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Convert images with text into machine-encoded text"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbNvaigation
        '
        Me.tbNvaigation.CanOverflow = False
        Me.tbNvaigation.Dock = System.Windows.Forms.DockStyle.None
        Me.tbNvaigation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbNvaigation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdFirst2, Me.cmdPrevious2, Me.cboPages2, Me.cmdNext2, Me.cmdLast2})
        Me.tbNvaigation.Location = New System.Drawing.Point(191, 0)
        Me.tbNvaigation.Name = "tbNvaigation"
        Me.tbNvaigation.Size = New System.Drawing.Size(177, 24)
        Me.tbNvaigation.TabIndex = 1
        Me.tbNvaigation.Text = "ToolStrip1"
        '
        'cmdFirst2
        '
        Me.cmdFirst2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFirst2.Image = CType(resources.GetObject("cmdFirst2.Image"), System.Drawing.Image)
        Me.cmdFirst2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFirst2.Name = "cmdFirst2"
        Me.cmdFirst2.Size = New System.Drawing.Size(23, 21)
        Me.cmdFirst2.Text = "ToolStripButton1"
        '
        'cmdPrevious2
        '
        Me.cmdPrevious2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrevious2.Image = CType(resources.GetObject("cmdPrevious2.Image"), System.Drawing.Image)
        Me.cmdPrevious2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrevious2.Name = "cmdPrevious2"
        Me.cmdPrevious2.Size = New System.Drawing.Size(23, 21)
        Me.cmdPrevious2.Text = "ToolStripButton2"
        '
        'cboPages2
        '
        Me.cboPages2.Name = "cboPages2"
        Me.cboPages2.Size = New System.Drawing.Size(80, 24)
        '
        'cmdNext2
        '
        Me.cmdNext2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNext2.Image = CType(resources.GetObject("cmdNext2.Image"), System.Drawing.Image)
        Me.cmdNext2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNext2.Name = "cmdNext2"
        Me.cmdNext2.Size = New System.Drawing.Size(23, 21)
        Me.cmdNext2.Text = "ToolStripButton3"
        '
        'cmdLast2
        '
        Me.cmdLast2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdLast2.Image = CType(resources.GetObject("cmdLast2.Image"), System.Drawing.Image)
        Me.cmdLast2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdLast2.Name = "cmdLast2"
        Me.cmdLast2.Size = New System.Drawing.Size(23, 21)
        Me.cmdLast2.Text = "ToolStripButton4"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFile, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.panelMain, 1, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(784, 561)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.tbNvaigation, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.chkOriginalSize, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(303, 43)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(478, 24)
        Me.TableLayoutPanel3.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.cmdSaveAsPdf)
        Me.Panel1.Controls.Add(Me.cmdSaveAsWord)
        Me.Panel1.Controls.Add(Me.cmdExit)
        Me.Panel1.Controls.Add(Me.lblWarning)
        Me.Panel1.Controls.Add(Me.cmdSaveAsTxt)
        Me.Panel1.Controls.Add(Me.cboLangs)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 73)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(294, 485)
        Me.Panel1.TabIndex = 3
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'lblFile
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblFile, 2)
        Me.lblFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFile.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFile.Location = New System.Drawing.Point(3, 0)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(778, 40)
        Me.lblFile.TabIndex = 0
        Me.lblFile.Text = "Optical character recognition (OCR)"
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmOCR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOCR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OCR to Pdf, Word, Text"
        Me.panelMain.ResumeLayout(False)
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbNvaigation.ResumeLayout(False)
        Me.tbNvaigation.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdSaveAsPdf As System.Windows.Forms.Button
    Friend WithEvents cmdSaveAsWord As System.Windows.Forms.Button
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cboLangs As System.Windows.Forms.ComboBox
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents picPage As System.Windows.Forms.PictureBox
    Friend WithEvents timer_load As System.Windows.Forms.Timer
    Friend WithEvents chkOriginalSize As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSaveAsTxt As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbNvaigation As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdFirst2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdPrevious2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboPages2 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents cmdNext2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdLast2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblFile As System.Windows.Forms.Label
End Class
