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
        Me.lblHomePage = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.panelMain = New System.Windows.Forms.Panel()
        Me.picPage = New System.Windows.Forms.PictureBox()
        Me.timer_load = New System.Windows.Forms.Timer(Me.components)
        Me.chkOriginalSize = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdSaveAsTxt = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbNvaigation = New System.Windows.Forms.ToolStrip()
        Me.cmdFirst2 = New System.Windows.Forms.ToolStripButton()
        Me.cmdPrevious2 = New System.Windows.Forms.ToolStripButton()
        Me.cboPages2 = New System.Windows.Forms.ToolStripComboBox()
        Me.cmdNext2 = New System.Windows.Forms.ToolStripButton()
        Me.cmdLast2 = New System.Windows.Forms.ToolStripButton()
        Me.panelMain.SuspendLayout()
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tbNvaigation.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(13, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(255, 24)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Choose a Language"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSaveAsPdf
        '
        Me.cmdSaveAsPdf.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSaveAsPdf.ImageKey = "pdf"
        Me.cmdSaveAsPdf.ImageList = Me.il16
        Me.cmdSaveAsPdf.Location = New System.Drawing.Point(104, 180)
        Me.cmdSaveAsPdf.Name = "cmdSaveAsPdf"
        Me.cmdSaveAsPdf.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsPdf.TabIndex = 7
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
        Me.cmdSaveAsWord.Location = New System.Drawing.Point(104, 218)
        Me.cmdSaveAsWord.Name = "cmdSaveAsWord"
        Me.cmdSaveAsWord.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsWord.TabIndex = 8
        Me.cmdSaveAsWord.Text = "Save as Word (.docx)"
        Me.cmdSaveAsWord.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSaveAsWord.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(104, 327)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(164, 32)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Green
        Me.lblWarning.Location = New System.Drawing.Point(16, 131)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(252, 21)
        Me.lblWarning.TabIndex = 6
        Me.lblWarning.Text = "Please wait... OCR in process"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblWarning.Visible = False
        '
        'cboLangs
        '
        Me.cboLangs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLangs.FormattingEnabled = True
        Me.cboLangs.Location = New System.Drawing.Point(16, 97)
        Me.cboLangs.Name = "cboLangs"
        Me.cboLangs.Size = New System.Drawing.Size(252, 21)
        Me.cboLangs.TabIndex = 5
        '
        'lblHomePage
        '
        Me.lblHomePage.Location = New System.Drawing.Point(10, 34)
        Me.lblHomePage.Name = "lblHomePage"
        Me.lblHomePage.Size = New System.Drawing.Size(252, 20)
        Me.lblHomePage.TabIndex = 1
        Me.lblHomePage.TabStop = True
        Me.lblHomePage.Text = "Download OCR Language data files"
        Me.lblHomePage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(10, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(643, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "If your desired language is not listed in the drop-down list, you can download th" & _
    "e language OCR data from the link below."
        '
        'panelMain
        '
        Me.panelMain.AutoScroll = True
        Me.panelMain.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.panelMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelMain.Controls.Add(Me.picPage)
        Me.panelMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.panelMain.Location = New System.Drawing.Point(283, 97)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(389, 403)
        Me.panelMain.TabIndex = 11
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
        Me.chkOriginalSize.Location = New System.Drawing.Point(283, 76)
        Me.chkOriginalSize.Name = "chkOriginalSize"
        Me.chkOriginalSize.Size = New System.Drawing.Size(114, 18)
        Me.chkOriginalSize.TabIndex = 3
        Me.chkOriginalSize.Text = "Actual Size"
        Me.chkOriginalSize.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.lblHomePage)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 506)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(659, 114)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "NOTE"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(10, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(643, 44)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSaveAsTxt
        '
        Me.cmdSaveAsTxt.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSaveAsTxt.ImageKey = "txt"
        Me.cmdSaveAsTxt.ImageList = Me.il16
        Me.cmdSaveAsTxt.Location = New System.Drawing.Point(104, 256)
        Me.cmdSaveAsTxt.Name = "cmdSaveAsTxt"
        Me.cmdSaveAsTxt.Size = New System.Drawing.Size(164, 32)
        Me.cmdSaveAsTxt.TabIndex = 9
        Me.cmdSaveAsTxt.Text = "Save as Text (.txt)"
        Me.cmdSaveAsTxt.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSaveAsTxt.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(654, 24)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Optical character recognition (OCR)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(656, 24)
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
        Me.tbNvaigation.Location = New System.Drawing.Point(400, 70)
        Me.tbNvaigation.Name = "tbNvaigation"
        Me.tbNvaigation.Size = New System.Drawing.Size(177, 25)
        Me.tbNvaigation.TabIndex = 4
        Me.tbNvaigation.Text = "ToolStrip1"
        '
        'cmdFirst2
        '
        Me.cmdFirst2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFirst2.Image = CType(resources.GetObject("cmdFirst2.Image"), System.Drawing.Image)
        Me.cmdFirst2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFirst2.Name = "cmdFirst2"
        Me.cmdFirst2.Size = New System.Drawing.Size(23, 22)
        Me.cmdFirst2.Text = "ToolStripButton1"
        '
        'cmdPrevious2
        '
        Me.cmdPrevious2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrevious2.Image = CType(resources.GetObject("cmdPrevious2.Image"), System.Drawing.Image)
        Me.cmdPrevious2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrevious2.Name = "cmdPrevious2"
        Me.cmdPrevious2.Size = New System.Drawing.Size(23, 22)
        Me.cmdPrevious2.Text = "ToolStripButton2"
        '
        'cboPages2
        '
        Me.cboPages2.Name = "cboPages2"
        Me.cboPages2.Size = New System.Drawing.Size(80, 25)
        '
        'cmdNext2
        '
        Me.cmdNext2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNext2.Image = CType(resources.GetObject("cmdNext2.Image"), System.Drawing.Image)
        Me.cmdNext2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNext2.Name = "cmdNext2"
        Me.cmdNext2.Size = New System.Drawing.Size(23, 22)
        Me.cmdNext2.Text = "ToolStripButton3"
        '
        'cmdLast2
        '
        Me.cmdLast2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdLast2.Image = CType(resources.GetObject("cmdLast2.Image"), System.Drawing.Image)
        Me.cmdLast2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdLast2.Name = "cmdLast2"
        Me.cmdLast2.Size = New System.Drawing.Size(23, 22)
        Me.cmdLast2.Text = "ToolStripButton4"
        '
        'frmOCR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 632)
        Me.Controls.Add(Me.tbNvaigation)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdSaveAsTxt)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.chkOriginalSize)
        Me.Controls.Add(Me.panelMain)
        Me.Controls.Add(Me.cboLangs)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSaveAsWord)
        Me.Controls.Add(Me.cmdSaveAsPdf)
        Me.Controls.Add(Me.Label5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOCR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OCR to Pdf, Word, Text"
        Me.panelMain.ResumeLayout(False)
        CType(Me.picPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.tbNvaigation.ResumeLayout(False)
        Me.tbNvaigation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdSaveAsPdf As System.Windows.Forms.Button
    Friend WithEvents cmdSaveAsWord As System.Windows.Forms.Button
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cboLangs As System.Windows.Forms.ComboBox
    Friend WithEvents lblHomePage As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents picPage As System.Windows.Forms.PictureBox
    Friend WithEvents timer_load As Timer
    Friend WithEvents chkOriginalSize As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cmdSaveAsTxt As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents tbNvaigation As ToolStrip
    Friend WithEvents cmdFirst2 As ToolStripButton
    Friend WithEvents cmdPrevious2 As ToolStripButton
    Friend WithEvents cboPages2 As ToolStripComboBox
    Friend WithEvents cmdNext2 As ToolStripButton
    Friend WithEvents cmdLast2 As ToolStripButton

End Class
