<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fAuto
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fAuto))
        Me.FrameNewFolder = New System.Windows.Forms.GroupBox()
        Me.cmdPickFolder = New System.Windows.Forms.Button()
        Me.frameNew = New System.Windows.Forms.GroupBox()
        Me.lblConfirm = New System.Windows.Forms.Label()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.gbDocumentNaming = New System.Windows.Forms.GroupBox()
        Me.lblSeparator4 = New System.Windows.Forms.Label()
        Me.lblSeparator3 = New System.Windows.Forms.Label()
        Me.lbl5thPart = New System.Windows.Forms.Label()
        Me.lbl4thPart = New System.Windows.Forms.Label()
        Me.cboSeparatorMail4 = New System.Windows.Forms.ComboBox()
        Me.cboMail5 = New System.Windows.Forms.ComboBox()
        Me.cboSeparatorMail3 = New System.Windows.Forms.ComboBox()
        Me.cboMail4 = New System.Windows.Forms.ComboBox()
        Me.lbl1stPart = New System.Windows.Forms.Label()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.cboMail1 = New System.Windows.Forms.ComboBox()
        Me.cboSeparatorMail = New System.Windows.Forms.ComboBox()
        Me.cboMail2 = New System.Windows.Forms.ComboBox()
        Me.cboSeparatorMail2 = New System.Windows.Forms.ComboBox()
        Me.cboMail3 = New System.Windows.Forms.ComboBox()
        Me.lbl2ndPart = New System.Windows.Forms.Label()
        Me.lblSeparator2 = New System.Windows.Forms.Label()
        Me.lbl3rdPart = New System.Windows.Forms.Label()
        Me.cmdBrowseFolder = New System.Windows.Forms.Button()
        Me.txtDestinationFolder = New System.Windows.Forms.TextBox()
        Me.lblDestinationFolder = New System.Windows.Forms.Label()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.lblDocumentFormat = New System.Windows.Forms.Label()
        Me.txtSelectedFolder = New System.Windows.Forms.TextBox()
        Me.lblSelectedFolderMailbox = New System.Windows.Forms.Label()
        Me.frameFolders = New System.Windows.Forms.GroupBox()
        Me.cmdRemoveFolder = New System.Windows.Forms.Button()
        Me.lvFolders = New System.Windows.Forms.ListBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.optRenameExistingFileAsBak = New System.Windows.Forms.RadioButton()
        Me.optKeepExistingPdf = New System.Windows.Forms.RadioButton()
        Me.optOverwritePdf = New System.Windows.Forms.RadioButton()
        Me.FrameNewFolder.SuspendLayout()
        Me.frameNew.SuspendLayout()
        Me.gbDocumentNaming.SuspendLayout()
        Me.frameFolders.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameNewFolder
        '
        Me.FrameNewFolder.Controls.Add(Me.cmdPickFolder)
        Me.FrameNewFolder.Location = New System.Drawing.Point(9, 6)
        Me.FrameNewFolder.Name = "FrameNewFolder"
        Me.FrameNewFolder.Size = New System.Drawing.Size(386, 65)
        Me.FrameNewFolder.TabIndex = 0
        Me.FrameNewFolder.TabStop = False
        Me.FrameNewFolder.Text = "Specify a new Mailbox/Folder to monitor for Automatic Export"
        '
        'cmdPickFolder
        '
        Me.cmdPickFolder.Image = My.Resources.Resources.ExchangeFolder
        Me.cmdPickFolder.Location = New System.Drawing.Point(9, 20)
        Me.cmdPickFolder.Name = "cmdPickFolder"
        Me.cmdPickFolder.Size = New System.Drawing.Size(182, 32)
        Me.cmdPickFolder.TabIndex = 0
        Me.cmdPickFolder.Text = "Select Folder ..."
        Me.cmdPickFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdPickFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdPickFolder.UseVisualStyleBackColor = True
        '
        'frameNew
        '
        Me.frameNew.Controls.Add(Me.GroupBox17)
        Me.frameNew.Controls.Add(Me.lblConfirm)
        Me.frameNew.Controls.Add(Me.cmdAddFolder)
        Me.frameNew.Controls.Add(Me.gbDocumentNaming)
        Me.frameNew.Controls.Add(Me.cmdBrowseFolder)
        Me.frameNew.Controls.Add(Me.txtDestinationFolder)
        Me.frameNew.Controls.Add(Me.lblDestinationFolder)
        Me.frameNew.Controls.Add(Me.cmbFormat)
        Me.frameNew.Controls.Add(Me.lblDocumentFormat)
        Me.frameNew.Controls.Add(Me.txtSelectedFolder)
        Me.frameNew.Controls.Add(Me.lblSelectedFolderMailbox)
        Me.frameNew.Location = New System.Drawing.Point(405, 6)
        Me.frameNew.Name = "frameNew"
        Me.frameNew.Size = New System.Drawing.Size(607, 424)
        Me.frameNew.TabIndex = 2
        Me.frameNew.TabStop = False
        Me.frameNew.Text = "Export Settings"
        '
        'lblConfirm
        '
        Me.lblConfirm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfirm.Location = New System.Drawing.Point(7, 377)
        Me.lblConfirm.Name = "lblConfirm"
        Me.lblConfirm.Size = New System.Drawing.Size(371, 36)
        Me.lblConfirm.TabIndex = 9
        Me.lblConfirm.Text = "Click 'Confirm' to add this folder/mailbox"
        Me.lblConfirm.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.Image = CType(resources.GetObject("cmdAddFolder.Image"), System.Drawing.Image)
        Me.cmdAddFolder.Location = New System.Drawing.Point(393, 377)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.Size = New System.Drawing.Size(204, 36)
        Me.cmdAddFolder.TabIndex = 10
        Me.cmdAddFolder.Text = "Confirm && Add Folder >>"
        Me.cmdAddFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAddFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        '
        'gbDocumentNaming
        '
        Me.gbDocumentNaming.Controls.Add(Me.lblSeparator4)
        Me.gbDocumentNaming.Controls.Add(Me.lblSeparator3)
        Me.gbDocumentNaming.Controls.Add(Me.lbl5thPart)
        Me.gbDocumentNaming.Controls.Add(Me.lbl4thPart)
        Me.gbDocumentNaming.Controls.Add(Me.cboSeparatorMail4)
        Me.gbDocumentNaming.Controls.Add(Me.cboMail5)
        Me.gbDocumentNaming.Controls.Add(Me.cboSeparatorMail3)
        Me.gbDocumentNaming.Controls.Add(Me.cboMail4)
        Me.gbDocumentNaming.Controls.Add(Me.lbl1stPart)
        Me.gbDocumentNaming.Controls.Add(Me.lblSeparator)
        Me.gbDocumentNaming.Controls.Add(Me.cboMail1)
        Me.gbDocumentNaming.Controls.Add(Me.cboSeparatorMail)
        Me.gbDocumentNaming.Controls.Add(Me.cboMail2)
        Me.gbDocumentNaming.Controls.Add(Me.cboSeparatorMail2)
        Me.gbDocumentNaming.Controls.Add(Me.cboMail3)
        Me.gbDocumentNaming.Controls.Add(Me.lbl2ndPart)
        Me.gbDocumentNaming.Controls.Add(Me.lblSeparator2)
        Me.gbDocumentNaming.Controls.Add(Me.lbl3rdPart)
        Me.gbDocumentNaming.Location = New System.Drawing.Point(147, 110)
        Me.gbDocumentNaming.Name = "gbDocumentNaming"
        Me.gbDocumentNaming.Size = New System.Drawing.Size(221, 250)
        Me.gbDocumentNaming.TabIndex = 7
        Me.gbDocumentNaming.TabStop = False
        Me.gbDocumentNaming.Text = "Document Naming Scheme"
        '
        'lblSeparator4
        '
        Me.lblSeparator4.AutoSize = True
        Me.lblSeparator4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator4.Location = New System.Drawing.Point(6, 199)
        Me.lblSeparator4.Name = "lblSeparator4"
        Me.lblSeparator4.Size = New System.Drawing.Size(55, 13)
        Me.lblSeparator4.TabIndex = 14
        Me.lblSeparator4.Text = "Separator"
        '
        'lblSeparator3
        '
        Me.lblSeparator3.AutoSize = True
        Me.lblSeparator3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator3.Location = New System.Drawing.Point(6, 148)
        Me.lblSeparator3.Name = "lblSeparator3"
        Me.lblSeparator3.Size = New System.Drawing.Size(55, 13)
        Me.lblSeparator3.TabIndex = 10
        Me.lblSeparator3.Text = "Separator"
        '
        'lbl5thPart
        '
        Me.lbl5thPart.AutoSize = True
        Me.lbl5thPart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl5thPart.Location = New System.Drawing.Point(9, 223)
        Me.lbl5thPart.Name = "lbl5thPart"
        Me.lbl5thPart.Size = New System.Drawing.Size(46, 13)
        Me.lbl5thPart.TabIndex = 16
        Me.lbl5thPart.Text = "5th part"
        '
        'lbl4thPart
        '
        Me.lbl4thPart.AutoSize = True
        Me.lbl4thPart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4thPart.Location = New System.Drawing.Point(8, 173)
        Me.lbl4thPart.Name = "lbl4thPart"
        Me.lbl4thPart.Size = New System.Drawing.Size(46, 13)
        Me.lbl4thPart.TabIndex = 12
        Me.lbl4thPart.Text = "4th part"
        '
        'cboSeparatorMail4
        '
        Me.cboSeparatorMail4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparatorMail4.FormattingEnabled = True
        Me.cboSeparatorMail4.Location = New System.Drawing.Point(70, 195)
        Me.cboSeparatorMail4.Name = "cboSeparatorMail4"
        Me.cboSeparatorMail4.Size = New System.Drawing.Size(110, 21)
        Me.cboSeparatorMail4.TabIndex = 15
        '
        'cboMail5
        '
        Me.cboMail5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMail5.FormattingEnabled = True
        Me.cboMail5.Location = New System.Drawing.Point(70, 220)
        Me.cboMail5.Name = "cboMail5"
        Me.cboMail5.Size = New System.Drawing.Size(141, 21)
        Me.cboMail5.TabIndex = 17
        '
        'cboSeparatorMail3
        '
        Me.cboSeparatorMail3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparatorMail3.FormattingEnabled = True
        Me.cboSeparatorMail3.Location = New System.Drawing.Point(70, 145)
        Me.cboSeparatorMail3.Name = "cboSeparatorMail3"
        Me.cboSeparatorMail3.Size = New System.Drawing.Size(110, 21)
        Me.cboSeparatorMail3.TabIndex = 11
        '
        'cboMail4
        '
        Me.cboMail4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMail4.FormattingEnabled = True
        Me.cboMail4.Location = New System.Drawing.Point(70, 170)
        Me.cboMail4.Name = "cboMail4"
        Me.cboMail4.Size = New System.Drawing.Size(141, 21)
        Me.cboMail4.TabIndex = 13
        '
        'lbl1stPart
        '
        Me.lbl1stPart.AutoSize = True
        Me.lbl1stPart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl1stPart.Location = New System.Drawing.Point(6, 24)
        Me.lbl1stPart.Name = "lbl1stPart"
        Me.lbl1stPart.Size = New System.Drawing.Size(45, 13)
        Me.lbl1stPart.TabIndex = 0
        Me.lbl1stPart.Text = "1st part"
        '
        'lblSeparator
        '
        Me.lblSeparator.AutoSize = True
        Me.lblSeparator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator.Location = New System.Drawing.Point(9, 50)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(55, 13)
        Me.lblSeparator.TabIndex = 2
        Me.lblSeparator.Text = "Separator"
        '
        'cboMail1
        '
        Me.cboMail1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMail1.FormattingEnabled = True
        Me.cboMail1.Location = New System.Drawing.Point(70, 20)
        Me.cboMail1.Name = "cboMail1"
        Me.cboMail1.Size = New System.Drawing.Size(141, 21)
        Me.cboMail1.TabIndex = 1
        '
        'cboSeparatorMail
        '
        Me.cboSeparatorMail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparatorMail.FormattingEnabled = True
        Me.cboSeparatorMail.Location = New System.Drawing.Point(70, 45)
        Me.cboSeparatorMail.Name = "cboSeparatorMail"
        Me.cboSeparatorMail.Size = New System.Drawing.Size(110, 21)
        Me.cboSeparatorMail.TabIndex = 3
        '
        'cboMail2
        '
        Me.cboMail2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMail2.FormattingEnabled = True
        Me.cboMail2.Location = New System.Drawing.Point(70, 70)
        Me.cboMail2.Name = "cboMail2"
        Me.cboMail2.Size = New System.Drawing.Size(141, 21)
        Me.cboMail2.TabIndex = 5
        '
        'cboSeparatorMail2
        '
        Me.cboSeparatorMail2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparatorMail2.FormattingEnabled = True
        Me.cboSeparatorMail2.Location = New System.Drawing.Point(70, 95)
        Me.cboSeparatorMail2.Name = "cboSeparatorMail2"
        Me.cboSeparatorMail2.Size = New System.Drawing.Size(110, 21)
        Me.cboSeparatorMail2.TabIndex = 7
        '
        'cboMail3
        '
        Me.cboMail3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMail3.FormattingEnabled = True
        Me.cboMail3.Location = New System.Drawing.Point(70, 120)
        Me.cboMail3.Name = "cboMail3"
        Me.cboMail3.Size = New System.Drawing.Size(141, 21)
        Me.cboMail3.TabIndex = 9
        '
        'lbl2ndPart
        '
        Me.lbl2ndPart.AutoSize = True
        Me.lbl2ndPart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2ndPart.Location = New System.Drawing.Point(9, 73)
        Me.lbl2ndPart.Name = "lbl2ndPart"
        Me.lbl2ndPart.Size = New System.Drawing.Size(48, 13)
        Me.lbl2ndPart.TabIndex = 4
        Me.lbl2ndPart.Text = "2nd part"
        '
        'lblSeparator2
        '
        Me.lblSeparator2.AutoSize = True
        Me.lblSeparator2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator2.Location = New System.Drawing.Point(9, 98)
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.Size = New System.Drawing.Size(55, 13)
        Me.lblSeparator2.TabIndex = 6
        Me.lblSeparator2.Text = "Separator"
        '
        'lbl3rdPart
        '
        Me.lbl3rdPart.AutoSize = True
        Me.lbl3rdPart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3rdPart.Location = New System.Drawing.Point(9, 123)
        Me.lbl3rdPart.Name = "lbl3rdPart"
        Me.lbl3rdPart.Size = New System.Drawing.Size(46, 13)
        Me.lbl3rdPart.TabIndex = 8
        Me.lbl3rdPart.Text = "3rd part"
        '
        'cmdBrowseFolder
        '
        Me.cmdBrowseFolder.Image = My.Resources.Resources.OpenFolder
        Me.cmdBrowseFolder.Location = New System.Drawing.Point(563, 72)
        Me.cmdBrowseFolder.Name = "cmdBrowseFolder"
        Me.cmdBrowseFolder.Size = New System.Drawing.Size(34, 25)
        Me.cmdBrowseFolder.TabIndex = 6
        Me.cmdBrowseFolder.UseVisualStyleBackColor = True
        '
        'txtDestinationFolder
        '
        Me.txtDestinationFolder.Location = New System.Drawing.Point(147, 74)
        Me.txtDestinationFolder.Name = "txtDestinationFolder"
        Me.txtDestinationFolder.Size = New System.Drawing.Size(410, 21)
        Me.txtDestinationFolder.TabIndex = 5
        '
        'lblDestinationFolder
        '
        Me.lblDestinationFolder.Location = New System.Drawing.Point(4, 77)
        Me.lblDestinationFolder.Name = "lblDestinationFolder"
        Me.lblDestinationFolder.Size = New System.Drawing.Size(137, 13)
        Me.lblDestinationFolder.TabIndex = 4
        Me.lblDestinationFolder.Text = "Output Folder"
        Me.lblDestinationFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbFormat
        '
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Location = New System.Drawing.Point(147, 47)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(450, 21)
        Me.cmbFormat.TabIndex = 3
        '
        'lblDocumentFormat
        '
        Me.lblDocumentFormat.Location = New System.Drawing.Point(12, 50)
        Me.lblDocumentFormat.Name = "lblDocumentFormat"
        Me.lblDocumentFormat.Size = New System.Drawing.Size(129, 13)
        Me.lblDocumentFormat.TabIndex = 2
        Me.lblDocumentFormat.Text = "PDF Type"
        Me.lblDocumentFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSelectedFolder
        '
        Me.txtSelectedFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtSelectedFolder.Location = New System.Drawing.Point(147, 20)
        Me.txtSelectedFolder.Name = "txtSelectedFolder"
        Me.txtSelectedFolder.Size = New System.Drawing.Size(450, 21)
        Me.txtSelectedFolder.TabIndex = 1
        '
        'lblSelectedFolderMailbox
        '
        Me.lblSelectedFolderMailbox.Location = New System.Drawing.Point(9, 23)
        Me.lblSelectedFolderMailbox.Name = "lblSelectedFolderMailbox"
        Me.lblSelectedFolderMailbox.Size = New System.Drawing.Size(132, 18)
        Me.lblSelectedFolderMailbox.TabIndex = 0
        Me.lblSelectedFolderMailbox.Text = "Selected folder/mailbox"
        Me.lblSelectedFolderMailbox.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frameFolders
        '
        Me.frameFolders.Controls.Add(Me.cmdRemoveFolder)
        Me.frameFolders.Controls.Add(Me.lvFolders)
        Me.frameFolders.Location = New System.Drawing.Point(9, 77)
        Me.frameFolders.Name = "frameFolders"
        Me.frameFolders.Size = New System.Drawing.Size(386, 353)
        Me.frameFolders.TabIndex = 1
        Me.frameFolders.TabStop = False
        Me.frameFolders.Text = "Monitored folders (Click to display the corresponding settings)"
        '
        'cmdRemoveFolder
        '
        Me.cmdRemoveFolder.Image = My.Resources.Resources.folder_delete
        Me.cmdRemoveFolder.Location = New System.Drawing.Point(342, 25)
        Me.cmdRemoveFolder.Name = "cmdRemoveFolder"
        Me.cmdRemoveFolder.Size = New System.Drawing.Size(34, 28)
        Me.cmdRemoveFolder.TabIndex = 1
        Me.cmdRemoveFolder.UseVisualStyleBackColor = True
        '
        'lvFolders
        '
        Me.lvFolders.FormattingEnabled = True
        Me.lvFolders.HorizontalScrollbar = True
        Me.lvFolders.Location = New System.Drawing.Point(6, 24)
        Me.lvFolders.Name = "lvFolders"
        Me.lvFolders.ScrollAlwaysVisible = True
        Me.lvFolders.Size = New System.Drawing.Size(330, 316)
        Me.lvFolders.TabIndex = 0
        '
        'cmdSave
        '
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.Location = New System.Drawing.Point(878, 447)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(134, 36)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(738, 447)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(134, 36)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "E&xit"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(6, 450)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(726, 33)
        Me.lblWarning.TabIndex = 3
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.optRenameExistingFileAsBak)
        Me.GroupBox17.Controls.Add(Me.optKeepExistingPdf)
        Me.GroupBox17.Controls.Add(Me.optOverwritePdf)
        Me.GroupBox17.Location = New System.Drawing.Point(374, 110)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(221, 250)
        Me.GroupBox17.TabIndex = 8
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Overwrite Policy"
        '
        'optRenameExistingFileAsBak
        '
        Me.optRenameExistingFileAsBak.AutoSize = True
        Me.optRenameExistingFileAsBak.Location = New System.Drawing.Point(9, 50)
        Me.optRenameExistingFileAsBak.Name = "optRenameExistingFileAsBak"
        Me.optRenameExistingFileAsBak.Size = New System.Drawing.Size(183, 17)
        Me.optRenameExistingFileAsBak.TabIndex = 1
        Me.optRenameExistingFileAsBak.TabStop = True
        Me.optRenameExistingFileAsBak.Text = "Rename existing file as _BAK.pdf"
        Me.optRenameExistingFileAsBak.UseVisualStyleBackColor = True
        '
        'optKeepExistingPdf
        '
        Me.optKeepExistingPdf.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.optKeepExistingPdf.Location = New System.Drawing.Point(9, 76)
        Me.optKeepExistingPdf.Name = "optKeepExistingPdf"
        Me.optKeepExistingPdf.Size = New System.Drawing.Size(206, 44)
        Me.optKeepExistingPdf.TabIndex = 2
        Me.optKeepExistingPdf.TabStop = True
        Me.optKeepExistingPdf.Text = "Keep existing file and use iterative numbering"
        Me.optKeepExistingPdf.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.optKeepExistingPdf.UseVisualStyleBackColor = True
        '
        'optOverwritePdf
        '
        Me.optOverwritePdf.AutoSize = True
        Me.optOverwritePdf.Location = New System.Drawing.Point(9, 24)
        Me.optOverwritePdf.Name = "optOverwritePdf"
        Me.optOverwritePdf.Size = New System.Drawing.Size(130, 17)
        Me.optOverwritePdf.TabIndex = 0
        Me.optOverwritePdf.TabStop = True
        Me.optOverwritePdf.Text = "Overwrite existing file"
        Me.optOverwritePdf.UseVisualStyleBackColor = True
        '
        'fAuto
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1021, 510)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.frameFolders)
        Me.Controls.Add(Me.frameNew)
        Me.Controls.Add(Me.FrameNewFolder)
        Me.Controls.Add(Me.lblWarning)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fAuto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Automatic Export"
        Me.FrameNewFolder.ResumeLayout(False)
        Me.frameNew.ResumeLayout(False)
        Me.frameNew.PerformLayout()
        Me.gbDocumentNaming.ResumeLayout(False)
        Me.gbDocumentNaming.PerformLayout()
        Me.frameFolders.ResumeLayout(False)
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameNewFolder As System.Windows.Forms.GroupBox
    Friend WithEvents cmdPickFolder As System.Windows.Forms.Button
    Friend WithEvents frameNew As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBrowseFolder As System.Windows.Forms.Button
    Friend WithEvents txtDestinationFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblDestinationFolder As System.Windows.Forms.Label
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblDocumentFormat As System.Windows.Forms.Label
    Friend WithEvents txtSelectedFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblSelectedFolderMailbox As System.Windows.Forms.Label
    Friend WithEvents frameFolders As System.Windows.Forms.GroupBox
    Friend WithEvents cboMail1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboSeparatorMail As System.Windows.Forms.ComboBox
    Friend WithEvents cboMail2 As System.Windows.Forms.ComboBox
    Friend WithEvents lbl1stPart As System.Windows.Forms.Label
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    Friend WithEvents lbl2ndPart As System.Windows.Forms.Label
    Friend WithEvents cmdAddFolder As System.Windows.Forms.Button
    Friend WithEvents lblConfirm As System.Windows.Forms.Label
    Friend WithEvents cmdRemoveFolder As System.Windows.Forms.Button
    Friend WithEvents lvFolders As System.Windows.Forms.ListBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cboSeparatorMail2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSeparator2 As System.Windows.Forms.Label
    Friend WithEvents cboMail3 As System.Windows.Forms.ComboBox
    Friend WithEvents lbl3rdPart As System.Windows.Forms.Label
    Friend WithEvents gbDocumentNaming As System.Windows.Forms.GroupBox
    Friend WithEvents lblSeparator4 As System.Windows.Forms.Label
    Friend WithEvents lblSeparator3 As System.Windows.Forms.Label
    Friend WithEvents lbl5thPart As System.Windows.Forms.Label
    Friend WithEvents lbl4thPart As System.Windows.Forms.Label
    Friend WithEvents cboSeparatorMail4 As System.Windows.Forms.ComboBox
    Friend WithEvents cboMail5 As System.Windows.Forms.ComboBox
    Friend WithEvents cboSeparatorMail3 As System.Windows.Forms.ComboBox
    Friend WithEvents cboMail4 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents optRenameExistingFileAsBak As System.Windows.Forms.RadioButton
    Friend WithEvents optKeepExistingPdf As System.Windows.Forms.RadioButton
    Friend WithEvents optOverwritePdf As System.Windows.Forms.RadioButton
End Class
