Partial Class frmShellOptions
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShellOptions))
        Me.lblSingle = New System.Windows.Forms.Label()
        Me.optSingleSameFolder = New System.Windows.Forms.RadioButton()
        Me.optSingleCustomFolder = New System.Windows.Forms.RadioButton()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.panelSingleFile = New System.Windows.Forms.Panel()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblSingleFilePDF = New System.Windows.Forms.Label()
        Me.optSingleXSubFolder = New System.Windows.Forms.RadioButton()
        Me.optSingleConvertedSubFolder = New System.Windows.Forms.RadioButton()
        Me.optSingleAsEmailAttachment = New System.Windows.Forms.RadioButton()
        Me.tbSinglePDFName = New System.Windows.Forms.TextBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.panelMultipleFiles = New System.Windows.Forms.Panel()
        Me.PictureBox20 = New System.Windows.Forms.PictureBox()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.PictureBox18 = New System.Windows.Forms.PictureBox()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.lblMultipleFilesOnePDF = New System.Windows.Forms.Label()
        Me.lblMultipleFilesSeparatePDFs = New System.Windows.Forms.Label()
        Me.optMultipleSeparateEmailAttachment = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFEmailAttachment = New System.Windows.Forms.RadioButton()
        Me.tbOnePDFName = New System.Windows.Forms.TextBox()
        Me.optMultipleOnePDFCustomFolder = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFConvertedSubfolder = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparatePDFSameFolder = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparateConvertedSubFolder = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFSameFolder = New System.Windows.Forms.RadioButton()
        Me.lblMultiple = New System.Windows.Forms.Label()
        Me.optMultipleSeparateCustomFolder = New System.Windows.Forms.RadioButton()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colModified = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFolder = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.lblDivider = New System.Windows.Forms.Label()
        Me.panelZip = New System.Windows.Forms.Panel()
        Me.PictureBox25 = New System.Windows.Forms.PictureBox()
        Me.PictureBox26 = New System.Windows.Forms.PictureBox()
        Me.PictureBox27 = New System.Windows.Forms.PictureBox()
        Me.PictureBox28 = New System.Windows.Forms.PictureBox()
        Me.PictureBox24 = New System.Windows.Forms.PictureBox()
        Me.PictureBox23 = New System.Windows.Forms.PictureBox()
        Me.PictureBox22 = New System.Windows.Forms.PictureBox()
        Me.PictureBox21 = New System.Windows.Forms.PictureBox()
        Me.lblZipFileToPDFMerge = New System.Windows.Forms.Label()
        Me.lblZipFileToPDFSeparate = New System.Windows.Forms.Label()
        Me.optMultipleOnePDFEmailAttachmentZIP = New System.Windows.Forms.RadioButton()
        Me.tbOnePDFNameZIP = New System.Windows.Forms.TextBox()
        Me.optMultipleSeparateEmailAttachmentZIP = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFCustomFolderZIP = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFXSubfolderZIP = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparateXSubFolderZIP = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFSameFolderZIP = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparatePDFSameFolderZIP = New System.Windows.Forms.RadioButton()
        Me.lblZip = New System.Windows.Forms.Label()
        Me.optMultipleSeparateCustomFolderZIP = New System.Windows.Forms.RadioButton()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.chkShowOutput = New System.Windows.Forms.CheckBox()
        Me.lblWarningMultiple = New System.Windows.Forms.Label()
        Me.panelTIFF = New System.Windows.Forms.Panel()
        Me.PictureBox33 = New System.Windows.Forms.PictureBox()
        Me.PictureBox34 = New System.Windows.Forms.PictureBox()
        Me.PictureBox35 = New System.Windows.Forms.PictureBox()
        Me.PictureBox36 = New System.Windows.Forms.PictureBox()
        Me.PictureBox29 = New System.Windows.Forms.PictureBox()
        Me.PictureBox30 = New System.Windows.Forms.PictureBox()
        Me.PictureBox31 = New System.Windows.Forms.PictureBox()
        Me.PictureBox32 = New System.Windows.Forms.PictureBox()
        Me.lblTIFFToPDFMerge = New System.Windows.Forms.Label()
        Me.optMultipleOnePDFEmailAttachmentTIFF = New System.Windows.Forms.RadioButton()
        Me.tbOnePDFNameTIFF = New System.Windows.Forms.TextBox()
        Me.lblTIFFToPDFSeparate = New System.Windows.Forms.Label()
        Me.lblTIFF = New System.Windows.Forms.Label()
        Me.optMultipleOnePDFCustomFolderTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparateEmailAttachmentTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparatePDFSameFolderTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFXSubfolderTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparateXSubFolderTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleSeparateCustomFolderTIFF = New System.Windows.Forms.RadioButton()
        Me.optMultipleOnePDFSameFolderTIFF = New System.Windows.Forms.RadioButton()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.st = New System.Windows.Forms.StatusStrip()
        Me.tsQueue = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsPasswordApplied = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsWatermarkApplied = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsBatesApplied = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.tlpFiles = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblIssue = New System.Windows.Forms.Label()
        Me.PanelTB = New System.Windows.Forms.Panel()
        Me.cbAdd = New System.Windows.Forms.Button()
        Me.cbUp = New System.Windows.Forms.Button()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.cbDown = New System.Windows.Forms.Button()
        Me.tlpLeft = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpContinue = New System.Windows.Forms.TableLayoutPanel()
        Me.lblOkDivider = New System.Windows.Forms.Label()
        Me.panelControls = New System.Windows.Forms.Panel()
        Me.chkNewUpdate = New System.Windows.Forms.LinkLabel()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.panelSettings = New System.Windows.Forms.Panel()
        Me.lblPurchase = New System.Windows.Forms.LinkLabel()
        Me.lblHelp = New System.Windows.Forms.LinkLabel()
        Me.cmdLicense = New System.Windows.Forms.Button()
        Me.cmdAbout = New System.Windows.Forms.Button()
        Me.lblFAQs = New System.Windows.Forms.LinkLabel()
        Me.lblHomePage = New System.Windows.Forms.LinkLabel()
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.panelPDF = New System.Windows.Forms.Panel()
        Me.tlpOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.llRemoveBates = New System.Windows.Forms.LinkLabel()
        Me.cmdBates = New System.Windows.Forms.Button()
        Me.llRemoveWatermark = New System.Windows.Forms.LinkLabel()
        Me.llRemoveSecurity = New System.Windows.Forms.LinkLabel()
        Me.cmdSecurity = New System.Windows.Forms.Button()
        Me.cmdWatermark = New System.Windows.Forms.Button()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelSingleFile.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelMultipleFiles.SuspendLayout()
        CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelZip.SuspendLayout()
        CType(Me.PictureBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelTIFF.SuspendLayout()
        CType(Me.PictureBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpMain.SuspendLayout()
        Me.st.SuspendLayout()
        Me.tlpFiles.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        Me.PanelTB.SuspendLayout()
        Me.tlpLeft.SuspendLayout()
        Me.tlpContinue.SuspendLayout()
        Me.panelControls.SuspendLayout()
        Me.panelSettings.SuspendLayout()
        Me.panelPDF.SuspendLayout()
        Me.tlpOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSingle
        '
        Me.lblSingle.AutoEllipsis = True
        Me.lblSingle.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSingle.ForeColor = System.Drawing.Color.DimGray
        Me.lblSingle.Location = New System.Drawing.Point(4, 6)
        Me.lblSingle.Name = "lblSingle"
        Me.lblSingle.Size = New System.Drawing.Size(406, 22)
        Me.lblSingle.TabIndex = 0
        Me.lblSingle.Text = "Single File to PDF"
        Me.lblSingle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optSingleSameFolder
        '
        Me.optSingleSameFolder.Location = New System.Drawing.Point(30, 60)
        Me.optSingleSameFolder.Name = "optSingleSameFolder"
        Me.optSingleSameFolder.Size = New System.Drawing.Size(184, 18)
        Me.optSingleSameFolder.TabIndex = 2
        Me.optSingleSameFolder.TabStop = True
        Me.optSingleSameFolder.Text = "Source Folder"
        Me.optSingleSameFolder.UseVisualStyleBackColor = True
        '
        'optSingleCustomFolder
        '
        Me.optSingleCustomFolder.Location = New System.Drawing.Point(30, 138)
        Me.optSingleCustomFolder.Name = "optSingleCustomFolder"
        Me.optSingleCustomFolder.Size = New System.Drawing.Size(184, 18)
        Me.optSingleCustomFolder.TabIndex = 6
        Me.optSingleCustomFolder.TabStop = True
        Me.optSingleCustomFolder.Text = "Custom Folder..."
        Me.optSingleCustomFolder.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "folder")
        Me.il16.Images.SetKeyName(1, "order")
        Me.il16.Images.SetKeyName(2, "rename")
        Me.il16.Images.SetKeyName(3, "PDFsavePDF")
        Me.il16.Images.SetKeyName(4, "down")
        Me.il16.Images.SetKeyName(5, "up")
        Me.il16.Images.SetKeyName(6, "remove")
        Me.il16.Images.SetKeyName(7, "add")
        Me.il16.Images.SetKeyName(8, "Watermark")
        Me.il16.Images.SetKeyName(9, "password")
        Me.il16.Images.SetKeyName(10, "PasswordApplied")
        Me.il16.Images.SetKeyName(11, "WatermarkApplied")
        Me.il16.Images.SetKeyName(12, "NoPassword")
        Me.il16.Images.SetKeyName(13, "NoWatermark")
        Me.il16.Images.SetKeyName(14, "settings")
        Me.il16.Images.SetKeyName(15, "Continue")
        Me.il16.Images.SetKeyName(16, "key")
        Me.il16.Images.SetKeyName(17, "doc")
        Me.il16.Images.SetKeyName(18, "Bates")
        Me.il16.Images.SetKeyName(19, "BatesApplied")
        Me.il16.Images.SetKeyName(20, "NoBates")
        '
        'panelSingleFile
        '
        Me.panelSingleFile.Controls.Add(Me.PictureBox5)
        Me.panelSingleFile.Controls.Add(Me.PictureBox4)
        Me.panelSingleFile.Controls.Add(Me.PictureBox3)
        Me.panelSingleFile.Controls.Add(Me.PictureBox2)
        Me.panelSingleFile.Controls.Add(Me.PictureBox1)
        Me.panelSingleFile.Controls.Add(Me.lblSingleFilePDF)
        Me.panelSingleFile.Controls.Add(Me.optSingleXSubFolder)
        Me.panelSingleFile.Controls.Add(Me.optSingleConvertedSubFolder)
        Me.panelSingleFile.Controls.Add(Me.optSingleAsEmailAttachment)
        Me.panelSingleFile.Controls.Add(Me.tbSinglePDFName)
        Me.panelSingleFile.Controls.Add(Me.optSingleSameFolder)
        Me.panelSingleFile.Controls.Add(Me.lblSingle)
        Me.panelSingleFile.Controls.Add(Me.optSingleCustomFolder)
        Me.panelSingleFile.Controls.Add(Me.PictureBox8)
        Me.panelSingleFile.Location = New System.Drawing.Point(0, 272)
        Me.panelSingleFile.Name = "panelSingleFile"
        Me.panelSingleFile.Size = New System.Drawing.Size(420, 260)
        Me.panelSingleFile.TabIndex = 2
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox5.Location = New System.Drawing.Point(8, 164)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 34
        Me.PictureBox5.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.folder_explore
        Me.PictureBox4.Location = New System.Drawing.Point(8, 138)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 33
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.folder_add
        Me.PictureBox3.Location = New System.Drawing.Point(8, 112)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 32
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.folder_star
        Me.PictureBox2.Location = New System.Drawing.Point(8, 86)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 31
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.folder_home
        Me.PictureBox1.Location = New System.Drawing.Point(8, 62)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 30
        Me.PictureBox1.TabStop = False
        '
        'lblSingleFilePDF
        '
        Me.lblSingleFilePDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSingleFilePDF.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblSingleFilePDF.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSingleFilePDF.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSingleFilePDF.Location = New System.Drawing.Point(0, 34)
        Me.lblSingleFilePDF.Name = "lblSingleFilePDF"
        Me.lblSingleFilePDF.Size = New System.Drawing.Size(417, 17)
        Me.lblSingleFilePDF.TabIndex = 1
        Me.lblSingleFilePDF.Text = "Save as PDF in"
        Me.lblSingleFilePDF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optSingleXSubFolder
        '
        Me.optSingleXSubFolder.Location = New System.Drawing.Point(30, 112)
        Me.optSingleXSubFolder.Name = "optSingleXSubFolder"
        Me.optSingleXSubFolder.Size = New System.Drawing.Size(184, 18)
        Me.optSingleXSubFolder.TabIndex = 5
        Me.optSingleXSubFolder.TabStop = True
        Me.optSingleXSubFolder.Text = "'X' Subfolder"
        Me.optSingleXSubFolder.UseVisualStyleBackColor = True
        '
        'optSingleConvertedSubFolder
        '
        Me.optSingleConvertedSubFolder.Location = New System.Drawing.Point(30, 86)
        Me.optSingleConvertedSubFolder.Name = "optSingleConvertedSubFolder"
        Me.optSingleConvertedSubFolder.Size = New System.Drawing.Size(184, 18)
        Me.optSingleConvertedSubFolder.TabIndex = 4
        Me.optSingleConvertedSubFolder.TabStop = True
        Me.optSingleConvertedSubFolder.Text = "Subfolder 'Converted'"
        Me.optSingleConvertedSubFolder.UseVisualStyleBackColor = True
        '
        'optSingleAsEmailAttachment
        '
        Me.optSingleAsEmailAttachment.Location = New System.Drawing.Point(30, 164)
        Me.optSingleAsEmailAttachment.Name = "optSingleAsEmailAttachment"
        Me.optSingleAsEmailAttachment.Size = New System.Drawing.Size(184, 18)
        Me.optSingleAsEmailAttachment.TabIndex = 7
        Me.optSingleAsEmailAttachment.TabStop = True
        Me.optSingleAsEmailAttachment.Text = "Email"
        Me.optSingleAsEmailAttachment.UseVisualStyleBackColor = True
        '
        'tbSinglePDFName
        '
        Me.tbSinglePDFName.Location = New System.Drawing.Point(220, 61)
        Me.tbSinglePDFName.Name = "tbSinglePDFName"
        Me.tbSinglePDFName.Size = New System.Drawing.Size(220, 20)
        Me.tbSinglePDFName.TabIndex = 3
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(320, 131)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox8.TabIndex = 36
        Me.PictureBox8.TabStop = False
        '
        'panelMultipleFiles
        '
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox20)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox19)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox18)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox17)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox16)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox15)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox14)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox13)
        Me.panelMultipleFiles.Controls.Add(Me.lblMultipleFilesOnePDF)
        Me.panelMultipleFiles.Controls.Add(Me.lblMultipleFilesSeparatePDFs)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleSeparateEmailAttachment)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleOnePDFEmailAttachment)
        Me.panelMultipleFiles.Controls.Add(Me.tbOnePDFName)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleOnePDFCustomFolder)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleOnePDFConvertedSubfolder)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleSeparatePDFSameFolder)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleSeparateConvertedSubFolder)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleOnePDFSameFolder)
        Me.panelMultipleFiles.Controls.Add(Me.lblMultiple)
        Me.panelMultipleFiles.Controls.Add(Me.optMultipleSeparateCustomFolder)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox7)
        Me.panelMultipleFiles.Controls.Add(Me.PictureBox6)
        Me.panelMultipleFiles.Location = New System.Drawing.Point(0, 0)
        Me.panelMultipleFiles.Margin = New System.Windows.Forms.Padding(0)
        Me.panelMultipleFiles.Name = "panelMultipleFiles"
        Me.panelMultipleFiles.Size = New System.Drawing.Size(421, 263)
        Me.panelMultipleFiles.TabIndex = 0
        '
        'PictureBox20
        '
        Me.PictureBox20.Image = My.Resources.Resources.folder_explore
        Me.PictureBox20.Location = New System.Drawing.Point(9, 240)
        Me.PictureBox20.Name = "PictureBox20"
        Me.PictureBox20.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox20.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox20.TabIndex = 44
        Me.PictureBox20.TabStop = False
        '
        'PictureBox19
        '
        Me.PictureBox19.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox19.Location = New System.Drawing.Point(8, 217)
        Me.PictureBox19.Name = "PictureBox19"
        Me.PictureBox19.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox19.TabIndex = 43
        Me.PictureBox19.TabStop = False
        '
        'PictureBox18
        '
        Me.PictureBox18.Image = My.Resources.Resources.folder_star
        Me.PictureBox18.Location = New System.Drawing.Point(9, 193)
        Me.PictureBox18.Name = "PictureBox18"
        Me.PictureBox18.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox18.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox18.TabIndex = 42
        Me.PictureBox18.TabStop = False
        '
        'PictureBox17
        '
        Me.PictureBox17.Image = My.Resources.Resources.folder_home
        Me.PictureBox17.Location = New System.Drawing.Point(8, 170)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox17.TabIndex = 41
        Me.PictureBox17.TabStop = False
        '
        'PictureBox16
        '
        Me.PictureBox16.Image = My.Resources.Resources.folder_explore
        Me.PictureBox16.Location = New System.Drawing.Point(7, 119)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox16.TabIndex = 40
        Me.PictureBox16.TabStop = False
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox15.Location = New System.Drawing.Point(7, 97)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox15.TabIndex = 39
        Me.PictureBox15.TabStop = False
        '
        'PictureBox14
        '
        Me.PictureBox14.Image = My.Resources.Resources.folder_star
        Me.PictureBox14.Location = New System.Drawing.Point(7, 75)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox14.TabIndex = 38
        Me.PictureBox14.TabStop = False
        '
        'PictureBox13
        '
        Me.PictureBox13.Image = My.Resources.Resources.folder_home
        Me.PictureBox13.Location = New System.Drawing.Point(7, 53)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox13.TabIndex = 37
        Me.PictureBox13.TabStop = False
        '
        'lblMultipleFilesOnePDF
        '
        Me.lblMultipleFilesOnePDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultipleFilesOnePDF.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblMultipleFilesOnePDF.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMultipleFilesOnePDF.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMultipleFilesOnePDF.Location = New System.Drawing.Point(0, 150)
        Me.lblMultipleFilesOnePDF.Name = "lblMultipleFilesOnePDF"
        Me.lblMultipleFilesOnePDF.Size = New System.Drawing.Size(420, 17)
        Me.lblMultipleFilesOnePDF.TabIndex = 6
        Me.lblMultipleFilesOnePDF.Text = "Combine All to One PDF in"
        Me.lblMultipleFilesOnePDF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMultipleFilesSeparatePDFs
        '
        Me.lblMultipleFilesSeparatePDFs.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultipleFilesSeparatePDFs.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblMultipleFilesSeparatePDFs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMultipleFilesSeparatePDFs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMultipleFilesSeparatePDFs.Location = New System.Drawing.Point(0, 33)
        Me.lblMultipleFilesSeparatePDFs.Name = "lblMultipleFilesSeparatePDFs"
        Me.lblMultipleFilesSeparatePDFs.Size = New System.Drawing.Size(421, 17)
        Me.lblMultipleFilesSeparatePDFs.TabIndex = 1
        Me.lblMultipleFilesSeparatePDFs.Text = "Save to Separate PDFs in"
        Me.lblMultipleFilesSeparatePDFs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleSeparateEmailAttachment
        '
        Me.optMultipleSeparateEmailAttachment.Location = New System.Drawing.Point(31, 98)
        Me.optMultipleSeparateEmailAttachment.Name = "optMultipleSeparateEmailAttachment"
        Me.optMultipleSeparateEmailAttachment.Size = New System.Drawing.Size(64, 17)
        Me.optMultipleSeparateEmailAttachment.TabIndex = 4
        Me.optMultipleSeparateEmailAttachment.TabStop = True
        Me.optMultipleSeparateEmailAttachment.Text = "Email"
        Me.optMultipleSeparateEmailAttachment.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFEmailAttachment
        '
        Me.optMultipleOnePDFEmailAttachment.Location = New System.Drawing.Point(30, 215)
        Me.optMultipleOnePDFEmailAttachment.Name = "optMultipleOnePDFEmailAttachment"
        Me.optMultipleOnePDFEmailAttachment.Size = New System.Drawing.Size(61, 17)
        Me.optMultipleOnePDFEmailAttachment.TabIndex = 10
        Me.optMultipleOnePDFEmailAttachment.TabStop = True
        Me.optMultipleOnePDFEmailAttachment.Text = "Email"
        Me.optMultipleOnePDFEmailAttachment.UseVisualStyleBackColor = True
        '
        'tbOnePDFName
        '
        Me.tbOnePDFName.Location = New System.Drawing.Point(187, 174)
        Me.tbOnePDFName.Name = "tbOnePDFName"
        Me.tbOnePDFName.Size = New System.Drawing.Size(223, 20)
        Me.tbOnePDFName.TabIndex = 8
        '
        'optMultipleOnePDFCustomFolder
        '
        Me.optMultipleOnePDFCustomFolder.Location = New System.Drawing.Point(31, 238)
        Me.optMultipleOnePDFCustomFolder.Name = "optMultipleOnePDFCustomFolder"
        Me.optMultipleOnePDFCustomFolder.Size = New System.Drawing.Size(180, 17)
        Me.optMultipleOnePDFCustomFolder.TabIndex = 11
        Me.optMultipleOnePDFCustomFolder.TabStop = True
        Me.optMultipleOnePDFCustomFolder.Text = "Custom Folder..."
        Me.optMultipleOnePDFCustomFolder.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFConvertedSubfolder
        '
        Me.optMultipleOnePDFConvertedSubfolder.Location = New System.Drawing.Point(31, 192)
        Me.optMultipleOnePDFConvertedSubfolder.Name = "optMultipleOnePDFConvertedSubfolder"
        Me.optMultipleOnePDFConvertedSubfolder.Size = New System.Drawing.Size(143, 17)
        Me.optMultipleOnePDFConvertedSubfolder.TabIndex = 9
        Me.optMultipleOnePDFConvertedSubfolder.TabStop = True
        Me.optMultipleOnePDFConvertedSubfolder.Text = "Subfolder 'Converted'"
        Me.optMultipleOnePDFConvertedSubfolder.UseVisualStyleBackColor = True
        '
        'optMultipleSeparatePDFSameFolder
        '
        Me.optMultipleSeparatePDFSameFolder.Location = New System.Drawing.Point(30, 52)
        Me.optMultipleSeparatePDFSameFolder.Name = "optMultipleSeparatePDFSameFolder"
        Me.optMultipleSeparatePDFSameFolder.Size = New System.Drawing.Size(104, 17)
        Me.optMultipleSeparatePDFSameFolder.TabIndex = 2
        Me.optMultipleSeparatePDFSameFolder.TabStop = True
        Me.optMultipleSeparatePDFSameFolder.Text = "Source Folder"
        Me.optMultipleSeparatePDFSameFolder.UseVisualStyleBackColor = True
        '
        'optMultipleSeparateConvertedSubFolder
        '
        Me.optMultipleSeparateConvertedSubFolder.Location = New System.Drawing.Point(30, 75)
        Me.optMultipleSeparateConvertedSubFolder.Name = "optMultipleSeparateConvertedSubFolder"
        Me.optMultipleSeparateConvertedSubFolder.Size = New System.Drawing.Size(135, 17)
        Me.optMultipleSeparateConvertedSubFolder.TabIndex = 3
        Me.optMultipleSeparateConvertedSubFolder.TabStop = True
        Me.optMultipleSeparateConvertedSubFolder.Text = "Subfolder 'Converted'"
        Me.optMultipleSeparateConvertedSubFolder.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFSameFolder
        '
        Me.optMultipleOnePDFSameFolder.Location = New System.Drawing.Point(30, 171)
        Me.optMultipleOnePDFSameFolder.Name = "optMultipleOnePDFSameFolder"
        Me.optMultipleOnePDFSameFolder.Size = New System.Drawing.Size(101, 17)
        Me.optMultipleOnePDFSameFolder.TabIndex = 7
        Me.optMultipleOnePDFSameFolder.TabStop = True
        Me.optMultipleOnePDFSameFolder.Text = "Source Folder"
        Me.optMultipleOnePDFSameFolder.UseVisualStyleBackColor = True
        '
        'lblMultiple
        '
        Me.lblMultiple.AutoEllipsis = True
        Me.lblMultiple.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMultiple.ForeColor = System.Drawing.Color.DimGray
        Me.lblMultiple.Location = New System.Drawing.Point(4, 4)
        Me.lblMultiple.Name = "lblMultiple"
        Me.lblMultiple.Size = New System.Drawing.Size(406, 22)
        Me.lblMultiple.TabIndex = 0
        Me.lblMultiple.Text = "Multiple Files to PDF"
        Me.lblMultiple.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleSeparateCustomFolder
        '
        Me.optMultipleSeparateCustomFolder.Location = New System.Drawing.Point(31, 121)
        Me.optMultipleSeparateCustomFolder.Name = "optMultipleSeparateCustomFolder"
        Me.optMultipleSeparateCustomFolder.Size = New System.Drawing.Size(107, 17)
        Me.optMultipleSeparateCustomFolder.TabIndex = 5
        Me.optMultipleSeparateCustomFolder.TabStop = True
        Me.optMultipleSeparateCustomFolder.Text = "Custom Folder..."
        Me.optMultipleSeparateCustomFolder.UseVisualStyleBackColor = True
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(320, 78)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox7.TabIndex = 36
        Me.PictureBox7.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(320, 200)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox6.TabIndex = 35
        Me.PictureBox6.TabStop = False
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(118, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(82, 28)
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.Text = "Cancel"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'ilFiles
        '
        Me.ilFiles.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFiles.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        '
        'lvFiles
        '
        Me.lvFiles.AllowColumnReorder = True
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileName, Me.colSize, Me.colModified, Me.colFolder})
        Me.lvFiles.AllowDrop = True
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(33, 27)
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(579, 405)
        Me.lvFiles.SmallImageList = Me.ilFiles
        Me.lvFiles.TabIndex = 2
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colFileName
        '
        Me.colFileName.Name = "colFileName"
        Me.colFileName.Text = "File Name"
        Me.colFileName.Width = 200
        '
        'colSize
        '
        Me.colSize.Name = "colSize"
        Me.colSize.Text = "Size"
        Me.colSize.Width = 100
        '
        'colModified
        '
        Me.colModified.Name = "colModified"
        Me.colModified.Text = "Modified"
        Me.colModified.Width = 200
        '
        'colFolder
        '
        Me.colFolder.Name = "colFolder"
        Me.colFolder.Text = "Folder"
        Me.colFolder.Width = 200
        '
        'lblFiles
        '
        Me.lblFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFiles.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFiles.ForeColor = System.Drawing.Color.DimGray
        Me.lblFiles.Location = New System.Drawing.Point(0, 0)
        Me.lblFiles.Margin = New System.Windows.Forms.Padding(0)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(307, 24)
        Me.lblFiles.TabIndex = 0
        Me.lblFiles.Text = "Files in Queue"
        Me.lblFiles.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDivider
        '
        Me.lblDivider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDivider.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblDivider.Location = New System.Drawing.Point(420, 0)
        Me.lblDivider.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDivider.Name = "lblDivider"
        Me.lblDivider.Size = New System.Drawing.Size(1, 435)
        Me.lblDivider.TabIndex = 1
        '
        'panelZip
        '
        Me.panelZip.Controls.Add(Me.PictureBox25)
        Me.panelZip.Controls.Add(Me.PictureBox26)
        Me.panelZip.Controls.Add(Me.PictureBox27)
        Me.panelZip.Controls.Add(Me.PictureBox28)
        Me.panelZip.Controls.Add(Me.PictureBox24)
        Me.panelZip.Controls.Add(Me.PictureBox23)
        Me.panelZip.Controls.Add(Me.PictureBox22)
        Me.panelZip.Controls.Add(Me.PictureBox21)
        Me.panelZip.Controls.Add(Me.lblZipFileToPDFMerge)
        Me.panelZip.Controls.Add(Me.lblZipFileToPDFSeparate)
        Me.panelZip.Controls.Add(Me.optMultipleOnePDFEmailAttachmentZIP)
        Me.panelZip.Controls.Add(Me.tbOnePDFNameZIP)
        Me.panelZip.Controls.Add(Me.optMultipleSeparateEmailAttachmentZIP)
        Me.panelZip.Controls.Add(Me.optMultipleOnePDFCustomFolderZIP)
        Me.panelZip.Controls.Add(Me.optMultipleOnePDFXSubfolderZIP)
        Me.panelZip.Controls.Add(Me.optMultipleSeparateXSubFolderZIP)
        Me.panelZip.Controls.Add(Me.optMultipleOnePDFSameFolderZIP)
        Me.panelZip.Controls.Add(Me.optMultipleSeparatePDFSameFolderZIP)
        Me.panelZip.Controls.Add(Me.lblZip)
        Me.panelZip.Controls.Add(Me.optMultipleSeparateCustomFolderZIP)
        Me.panelZip.Controls.Add(Me.PictureBox10)
        Me.panelZip.Controls.Add(Me.PictureBox9)
        Me.panelZip.Location = New System.Drawing.Point(432, 3)
        Me.panelZip.Name = "panelZip"
        Me.panelZip.Size = New System.Drawing.Size(420, 260)
        Me.panelZip.TabIndex = 1
        '
        'PictureBox25
        '
        Me.PictureBox25.Image = My.Resources.Resources.folder_explore
        Me.PictureBox25.Location = New System.Drawing.Point(6, 236)
        Me.PictureBox25.Name = "PictureBox25"
        Me.PictureBox25.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox25.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox25.TabIndex = 46
        Me.PictureBox25.TabStop = False
        '
        'PictureBox26
        '
        Me.PictureBox26.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox26.Location = New System.Drawing.Point(6, 214)
        Me.PictureBox26.Name = "PictureBox26"
        Me.PictureBox26.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox26.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox26.TabIndex = 45
        Me.PictureBox26.TabStop = False
        '
        'PictureBox27
        '
        Me.PictureBox27.Image = My.Resources.Resources.folder_add
        Me.PictureBox27.Location = New System.Drawing.Point(6, 190)
        Me.PictureBox27.Name = "PictureBox27"
        Me.PictureBox27.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox27.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox27.TabIndex = 44
        Me.PictureBox27.TabStop = False
        '
        'PictureBox28
        '
        Me.PictureBox28.Image = My.Resources.Resources.folder_home
        Me.PictureBox28.Location = New System.Drawing.Point(6, 168)
        Me.PictureBox28.Name = "PictureBox28"
        Me.PictureBox28.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox28.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox28.TabIndex = 43
        Me.PictureBox28.TabStop = False
        '
        'PictureBox24
        '
        Me.PictureBox24.Image = My.Resources.Resources.folder_explore
        Me.PictureBox24.Location = New System.Drawing.Point(6, 121)
        Me.PictureBox24.Name = "PictureBox24"
        Me.PictureBox24.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox24.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox24.TabIndex = 42
        Me.PictureBox24.TabStop = False
        '
        'PictureBox23
        '
        Me.PictureBox23.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox23.Location = New System.Drawing.Point(6, 99)
        Me.PictureBox23.Name = "PictureBox23"
        Me.PictureBox23.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox23.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox23.TabIndex = 41
        Me.PictureBox23.TabStop = False
        '
        'PictureBox22
        '
        Me.PictureBox22.Image = My.Resources.Resources.folder_add
        Me.PictureBox22.Location = New System.Drawing.Point(6, 75)
        Me.PictureBox22.Name = "PictureBox22"
        Me.PictureBox22.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox22.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox22.TabIndex = 40
        Me.PictureBox22.TabStop = False
        '
        'PictureBox21
        '
        Me.PictureBox21.Image = My.Resources.Resources.folder_home
        Me.PictureBox21.Location = New System.Drawing.Point(6, 53)
        Me.PictureBox21.Name = "PictureBox21"
        Me.PictureBox21.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox21.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox21.TabIndex = 39
        Me.PictureBox21.TabStop = False
        '
        'lblZipFileToPDFMerge
        '
        Me.lblZipFileToPDFMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblZipFileToPDFMerge.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblZipFileToPDFMerge.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZipFileToPDFMerge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZipFileToPDFMerge.Location = New System.Drawing.Point(0, 147)
        Me.lblZipFileToPDFMerge.Name = "lblZipFileToPDFMerge"
        Me.lblZipFileToPDFMerge.Size = New System.Drawing.Size(417, 17)
        Me.lblZipFileToPDFMerge.TabIndex = 6
        Me.lblZipFileToPDFMerge.Text = "Combine All to One PDF in"
        Me.lblZipFileToPDFMerge.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblZipFileToPDFSeparate
        '
        Me.lblZipFileToPDFSeparate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblZipFileToPDFSeparate.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblZipFileToPDFSeparate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZipFileToPDFSeparate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblZipFileToPDFSeparate.Location = New System.Drawing.Point(0, 32)
        Me.lblZipFileToPDFSeparate.Name = "lblZipFileToPDFSeparate"
        Me.lblZipFileToPDFSeparate.Size = New System.Drawing.Size(417, 17)
        Me.lblZipFileToPDFSeparate.TabIndex = 1
        Me.lblZipFileToPDFSeparate.Text = "Save to Separate PDFs in"
        Me.lblZipFileToPDFSeparate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleOnePDFEmailAttachmentZIP
        '
        Me.optMultipleOnePDFEmailAttachmentZIP.Location = New System.Drawing.Point(28, 213)
        Me.optMultipleOnePDFEmailAttachmentZIP.Name = "optMultipleOnePDFEmailAttachmentZIP"
        Me.optMultipleOnePDFEmailAttachmentZIP.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFEmailAttachmentZIP.TabIndex = 10
        Me.optMultipleOnePDFEmailAttachmentZIP.TabStop = True
        Me.optMultipleOnePDFEmailAttachmentZIP.Text = "Email"
        Me.optMultipleOnePDFEmailAttachmentZIP.UseVisualStyleBackColor = True
        '
        'tbOnePDFNameZIP
        '
        Me.tbOnePDFNameZIP.Location = New System.Drawing.Point(216, 167)
        Me.tbOnePDFNameZIP.Name = "tbOnePDFNameZIP"
        Me.tbOnePDFNameZIP.Size = New System.Drawing.Size(198, 20)
        Me.tbOnePDFNameZIP.TabIndex = 8
        '
        'optMultipleSeparateEmailAttachmentZIP
        '
        Me.optMultipleSeparateEmailAttachmentZIP.Location = New System.Drawing.Point(28, 98)
        Me.optMultipleSeparateEmailAttachmentZIP.Name = "optMultipleSeparateEmailAttachmentZIP"
        Me.optMultipleSeparateEmailAttachmentZIP.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateEmailAttachmentZIP.TabIndex = 4
        Me.optMultipleSeparateEmailAttachmentZIP.TabStop = True
        Me.optMultipleSeparateEmailAttachmentZIP.Text = "Email"
        Me.optMultipleSeparateEmailAttachmentZIP.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFCustomFolderZIP
        '
        Me.optMultipleOnePDFCustomFolderZIP.Location = New System.Drawing.Point(28, 236)
        Me.optMultipleOnePDFCustomFolderZIP.Name = "optMultipleOnePDFCustomFolderZIP"
        Me.optMultipleOnePDFCustomFolderZIP.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFCustomFolderZIP.TabIndex = 11
        Me.optMultipleOnePDFCustomFolderZIP.TabStop = True
        Me.optMultipleOnePDFCustomFolderZIP.Text = "Custom Folder..."
        Me.optMultipleOnePDFCustomFolderZIP.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFXSubfolderZIP
        '
        Me.optMultipleOnePDFXSubfolderZIP.AutoEllipsis = True
        Me.optMultipleOnePDFXSubfolderZIP.Location = New System.Drawing.Point(28, 190)
        Me.optMultipleOnePDFXSubfolderZIP.Name = "optMultipleOnePDFXSubfolderZIP"
        Me.optMultipleOnePDFXSubfolderZIP.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFXSubfolderZIP.TabIndex = 9
        Me.optMultipleOnePDFXSubfolderZIP.TabStop = True
        Me.optMultipleOnePDFXSubfolderZIP.Text = "'X' Subfolder"
        Me.optMultipleOnePDFXSubfolderZIP.UseVisualStyleBackColor = True
        '
        'optMultipleSeparateXSubFolderZIP
        '
        Me.optMultipleSeparateXSubFolderZIP.AutoEllipsis = True
        Me.optMultipleSeparateXSubFolderZIP.Location = New System.Drawing.Point(28, 75)
        Me.optMultipleSeparateXSubFolderZIP.Name = "optMultipleSeparateXSubFolderZIP"
        Me.optMultipleSeparateXSubFolderZIP.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateXSubFolderZIP.TabIndex = 3
        Me.optMultipleSeparateXSubFolderZIP.TabStop = True
        Me.optMultipleSeparateXSubFolderZIP.Text = "'X' Subfolder"
        Me.optMultipleSeparateXSubFolderZIP.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFSameFolderZIP
        '
        Me.optMultipleOnePDFSameFolderZIP.Location = New System.Drawing.Point(28, 167)
        Me.optMultipleOnePDFSameFolderZIP.Name = "optMultipleOnePDFSameFolderZIP"
        Me.optMultipleOnePDFSameFolderZIP.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFSameFolderZIP.TabIndex = 7
        Me.optMultipleOnePDFSameFolderZIP.TabStop = True
        Me.optMultipleOnePDFSameFolderZIP.Text = "Source Folder"
        Me.optMultipleOnePDFSameFolderZIP.UseVisualStyleBackColor = True
        '
        'optMultipleSeparatePDFSameFolderZIP
        '
        Me.optMultipleSeparatePDFSameFolderZIP.Location = New System.Drawing.Point(28, 52)
        Me.optMultipleSeparatePDFSameFolderZIP.Name = "optMultipleSeparatePDFSameFolderZIP"
        Me.optMultipleSeparatePDFSameFolderZIP.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparatePDFSameFolderZIP.TabIndex = 2
        Me.optMultipleSeparatePDFSameFolderZIP.TabStop = True
        Me.optMultipleSeparatePDFSameFolderZIP.Text = "Source Folder"
        Me.optMultipleSeparatePDFSameFolderZIP.UseVisualStyleBackColor = True
        '
        'lblZip
        '
        Me.lblZip.AutoEllipsis = True
        Me.lblZip.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZip.ForeColor = System.Drawing.Color.DimGray
        Me.lblZip.Location = New System.Drawing.Point(4, 2)
        Me.lblZip.Name = "lblZip"
        Me.lblZip.Size = New System.Drawing.Size(410, 22)
        Me.lblZip.TabIndex = 0
        Me.lblZip.Text = "Zip File to PDF"
        Me.lblZip.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleSeparateCustomFolderZIP
        '
        Me.optMultipleSeparateCustomFolderZIP.Location = New System.Drawing.Point(28, 121)
        Me.optMultipleSeparateCustomFolderZIP.Name = "optMultipleSeparateCustomFolderZIP"
        Me.optMultipleSeparateCustomFolderZIP.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateCustomFolderZIP.TabIndex = 5
        Me.optMultipleSeparateCustomFolderZIP.TabStop = True
        Me.optMultipleSeparateCustomFolderZIP.Text = "Custom Folder..."
        Me.optMultipleSeparateCustomFolderZIP.UseVisualStyleBackColor = True
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(323, 106)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox10.TabIndex = 38
        Me.PictureBox10.TabStop = False
        '
        'PictureBox9
        '
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(323, 221)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox9.TabIndex = 37
        Me.PictureBox9.TabStop = False
        '
        'chkShowOutput
        '
        Me.chkShowOutput.Location = New System.Drawing.Point(3, 36)
        Me.chkShowOutput.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.chkShowOutput.Name = "chkShowOutput"
        Me.chkShowOutput.Size = New System.Drawing.Size(197, 17)
        Me.chkShowOutput.TabIndex = 2
        Me.chkShowOutput.Text = "Show Output Folder"
        Me.chkShowOutput.UseVisualStyleBackColor = True
        '
        'lblWarningMultiple
        '
        Me.lblWarningMultiple.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWarningMultiple.ForeColor = System.Drawing.Color.Red
        Me.lblWarningMultiple.Location = New System.Drawing.Point(3, 400)
        Me.lblWarningMultiple.Name = "lblWarningMultiple"
        Me.lblWarningMultiple.Size = New System.Drawing.Size(414, 35)
        Me.lblWarningMultiple.TabIndex = 3
        Me.lblWarningMultiple.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panelTIFF
        '
        Me.panelTIFF.Controls.Add(Me.PictureBox33)
        Me.panelTIFF.Controls.Add(Me.PictureBox34)
        Me.panelTIFF.Controls.Add(Me.PictureBox35)
        Me.panelTIFF.Controls.Add(Me.PictureBox36)
        Me.panelTIFF.Controls.Add(Me.PictureBox29)
        Me.panelTIFF.Controls.Add(Me.PictureBox30)
        Me.panelTIFF.Controls.Add(Me.PictureBox31)
        Me.panelTIFF.Controls.Add(Me.PictureBox32)
        Me.panelTIFF.Controls.Add(Me.lblTIFFToPDFMerge)
        Me.panelTIFF.Controls.Add(Me.optMultipleOnePDFEmailAttachmentTIFF)
        Me.panelTIFF.Controls.Add(Me.tbOnePDFNameTIFF)
        Me.panelTIFF.Controls.Add(Me.lblTIFFToPDFSeparate)
        Me.panelTIFF.Controls.Add(Me.lblTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleOnePDFCustomFolderTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleSeparateEmailAttachmentTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleSeparatePDFSameFolderTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleOnePDFXSubfolderTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleSeparateXSubFolderTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleSeparateCustomFolderTIFF)
        Me.panelTIFF.Controls.Add(Me.optMultipleOnePDFSameFolderTIFF)
        Me.panelTIFF.Controls.Add(Me.PictureBox11)
        Me.panelTIFF.Controls.Add(Me.PictureBox12)
        Me.panelTIFF.Location = New System.Drawing.Point(432, 274)
        Me.panelTIFF.Name = "panelTIFF"
        Me.panelTIFF.Size = New System.Drawing.Size(420, 260)
        Me.panelTIFF.TabIndex = 3
        '
        'PictureBox33
        '
        Me.PictureBox33.Image = My.Resources.Resources.folder_explore
        Me.PictureBox33.Location = New System.Drawing.Point(6, 233)
        Me.PictureBox33.Name = "PictureBox33"
        Me.PictureBox33.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox33.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox33.TabIndex = 54
        Me.PictureBox33.TabStop = False
        '
        'PictureBox34
        '
        Me.PictureBox34.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox34.Location = New System.Drawing.Point(6, 211)
        Me.PictureBox34.Name = "PictureBox34"
        Me.PictureBox34.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox34.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox34.TabIndex = 53
        Me.PictureBox34.TabStop = False
        '
        'PictureBox35
        '
        Me.PictureBox35.Image = My.Resources.Resources.folder_add
        Me.PictureBox35.Location = New System.Drawing.Point(6, 187)
        Me.PictureBox35.Name = "PictureBox35"
        Me.PictureBox35.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox35.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox35.TabIndex = 52
        Me.PictureBox35.TabStop = False
        '
        'PictureBox36
        '
        Me.PictureBox36.Image = My.Resources.Resources.folder_home
        Me.PictureBox36.Location = New System.Drawing.Point(6, 165)
        Me.PictureBox36.Name = "PictureBox36"
        Me.PictureBox36.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox36.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox36.TabIndex = 51
        Me.PictureBox36.TabStop = False
        '
        'PictureBox29
        '
        Me.PictureBox29.Image = My.Resources.Resources.folder_explore
        Me.PictureBox29.Location = New System.Drawing.Point(6, 120)
        Me.PictureBox29.Name = "PictureBox29"
        Me.PictureBox29.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox29.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox29.TabIndex = 50
        Me.PictureBox29.TabStop = False
        '
        'PictureBox30
        '
        Me.PictureBox30.Image = My.Resources.Resources.mail_attach_3
        Me.PictureBox30.Location = New System.Drawing.Point(6, 98)
        Me.PictureBox30.Name = "PictureBox30"
        Me.PictureBox30.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox30.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox30.TabIndex = 49
        Me.PictureBox30.TabStop = False
        '
        'PictureBox31
        '
        Me.PictureBox31.Image = My.Resources.Resources.folder_add
        Me.PictureBox31.Location = New System.Drawing.Point(6, 74)
        Me.PictureBox31.Name = "PictureBox31"
        Me.PictureBox31.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox31.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox31.TabIndex = 48
        Me.PictureBox31.TabStop = False
        '
        'PictureBox32
        '
        Me.PictureBox32.Image = My.Resources.Resources.folder_home
        Me.PictureBox32.Location = New System.Drawing.Point(6, 52)
        Me.PictureBox32.Name = "PictureBox32"
        Me.PictureBox32.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox32.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox32.TabIndex = 47
        Me.PictureBox32.TabStop = False
        '
        'lblTIFFToPDFMerge
        '
        Me.lblTIFFToPDFMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTIFFToPDFMerge.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblTIFFToPDFMerge.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTIFFToPDFMerge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTIFFToPDFMerge.Location = New System.Drawing.Point(0, 145)
        Me.lblTIFFToPDFMerge.Name = "lblTIFFToPDFMerge"
        Me.lblTIFFToPDFMerge.Size = New System.Drawing.Size(417, 17)
        Me.lblTIFFToPDFMerge.TabIndex = 6
        Me.lblTIFFToPDFMerge.Text = "Combine All to One PDF in"
        Me.lblTIFFToPDFMerge.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleOnePDFEmailAttachmentTIFF
        '
        Me.optMultipleOnePDFEmailAttachmentTIFF.Location = New System.Drawing.Point(28, 211)
        Me.optMultipleOnePDFEmailAttachmentTIFF.Name = "optMultipleOnePDFEmailAttachmentTIFF"
        Me.optMultipleOnePDFEmailAttachmentTIFF.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFEmailAttachmentTIFF.TabIndex = 10
        Me.optMultipleOnePDFEmailAttachmentTIFF.TabStop = True
        Me.optMultipleOnePDFEmailAttachmentTIFF.Text = "Email"
        Me.optMultipleOnePDFEmailAttachmentTIFF.UseVisualStyleBackColor = True
        '
        'tbOnePDFNameTIFF
        '
        Me.tbOnePDFNameTIFF.Location = New System.Drawing.Point(216, 163)
        Me.tbOnePDFNameTIFF.Name = "tbOnePDFNameTIFF"
        Me.tbOnePDFNameTIFF.Size = New System.Drawing.Size(197, 20)
        Me.tbOnePDFNameTIFF.TabIndex = 8
        '
        'lblTIFFToPDFSeparate
        '
        Me.lblTIFFToPDFSeparate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTIFFToPDFSeparate.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.lblTIFFToPDFSeparate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTIFFToPDFSeparate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTIFFToPDFSeparate.Location = New System.Drawing.Point(0, 32)
        Me.lblTIFFToPDFSeparate.Name = "lblTIFFToPDFSeparate"
        Me.lblTIFFToPDFSeparate.Size = New System.Drawing.Size(417, 17)
        Me.lblTIFFToPDFSeparate.TabIndex = 1
        Me.lblTIFFToPDFSeparate.Text = "Save to Separate PDFs in"
        Me.lblTIFFToPDFSeparate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTIFF
        '
        Me.lblTIFF.AutoEllipsis = True
        Me.lblTIFF.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTIFF.ForeColor = System.Drawing.Color.DimGray
        Me.lblTIFF.Location = New System.Drawing.Point(4, 2)
        Me.lblTIFF.Name = "lblTIFF"
        Me.lblTIFF.Size = New System.Drawing.Size(409, 22)
        Me.lblTIFF.TabIndex = 0
        Me.lblTIFF.Text = "MultiPage TIFF to PDF"
        Me.lblTIFF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'optMultipleOnePDFCustomFolderTIFF
        '
        Me.optMultipleOnePDFCustomFolderTIFF.Location = New System.Drawing.Point(28, 234)
        Me.optMultipleOnePDFCustomFolderTIFF.Name = "optMultipleOnePDFCustomFolderTIFF"
        Me.optMultipleOnePDFCustomFolderTIFF.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFCustomFolderTIFF.TabIndex = 11
        Me.optMultipleOnePDFCustomFolderTIFF.TabStop = True
        Me.optMultipleOnePDFCustomFolderTIFF.Text = "Custom Folder..."
        Me.optMultipleOnePDFCustomFolderTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleSeparateEmailAttachmentTIFF
        '
        Me.optMultipleSeparateEmailAttachmentTIFF.Location = New System.Drawing.Point(28, 97)
        Me.optMultipleSeparateEmailAttachmentTIFF.Name = "optMultipleSeparateEmailAttachmentTIFF"
        Me.optMultipleSeparateEmailAttachmentTIFF.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateEmailAttachmentTIFF.TabIndex = 4
        Me.optMultipleSeparateEmailAttachmentTIFF.TabStop = True
        Me.optMultipleSeparateEmailAttachmentTIFF.Text = "Email"
        Me.optMultipleSeparateEmailAttachmentTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleSeparatePDFSameFolderTIFF
        '
        Me.optMultipleSeparatePDFSameFolderTIFF.Location = New System.Drawing.Point(28, 51)
        Me.optMultipleSeparatePDFSameFolderTIFF.Name = "optMultipleSeparatePDFSameFolderTIFF"
        Me.optMultipleSeparatePDFSameFolderTIFF.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparatePDFSameFolderTIFF.TabIndex = 2
        Me.optMultipleSeparatePDFSameFolderTIFF.TabStop = True
        Me.optMultipleSeparatePDFSameFolderTIFF.Text = "Source Folder"
        Me.optMultipleSeparatePDFSameFolderTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFXSubfolderTIFF
        '
        Me.optMultipleOnePDFXSubfolderTIFF.AutoEllipsis = True
        Me.optMultipleOnePDFXSubfolderTIFF.Location = New System.Drawing.Point(28, 188)
        Me.optMultipleOnePDFXSubfolderTIFF.Name = "optMultipleOnePDFXSubfolderTIFF"
        Me.optMultipleOnePDFXSubfolderTIFF.Size = New System.Drawing.Size(181, 17)
        Me.optMultipleOnePDFXSubfolderTIFF.TabIndex = 9
        Me.optMultipleOnePDFXSubfolderTIFF.TabStop = True
        Me.optMultipleOnePDFXSubfolderTIFF.Text = "'X' Subfolder"
        Me.optMultipleOnePDFXSubfolderTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleSeparateXSubFolderTIFF
        '
        Me.optMultipleSeparateXSubFolderTIFF.AutoEllipsis = True
        Me.optMultipleSeparateXSubFolderTIFF.Location = New System.Drawing.Point(28, 74)
        Me.optMultipleSeparateXSubFolderTIFF.Name = "optMultipleSeparateXSubFolderTIFF"
        Me.optMultipleSeparateXSubFolderTIFF.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateXSubFolderTIFF.TabIndex = 3
        Me.optMultipleSeparateXSubFolderTIFF.TabStop = True
        Me.optMultipleSeparateXSubFolderTIFF.Text = "'X' Sub-Folder"
        Me.optMultipleSeparateXSubFolderTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleSeparateCustomFolderTIFF
        '
        Me.optMultipleSeparateCustomFolderTIFF.Location = New System.Drawing.Point(28, 120)
        Me.optMultipleSeparateCustomFolderTIFF.Name = "optMultipleSeparateCustomFolderTIFF"
        Me.optMultipleSeparateCustomFolderTIFF.Size = New System.Drawing.Size(279, 17)
        Me.optMultipleSeparateCustomFolderTIFF.TabIndex = 5
        Me.optMultipleSeparateCustomFolderTIFF.TabStop = True
        Me.optMultipleSeparateCustomFolderTIFF.Text = "Custom Folder..."
        Me.optMultipleSeparateCustomFolderTIFF.UseVisualStyleBackColor = True
        '
        'optMultipleOnePDFSameFolderTIFF
        '
        Me.optMultipleOnePDFSameFolderTIFF.Location = New System.Drawing.Point(28, 164)
        Me.optMultipleOnePDFSameFolderTIFF.Name = "optMultipleOnePDFSameFolderTIFF"
        Me.optMultipleOnePDFSameFolderTIFF.Size = New System.Drawing.Size(171, 17)
        Me.optMultipleOnePDFSameFolderTIFF.TabIndex = 7
        Me.optMultipleOnePDFSameFolderTIFF.TabStop = True
        Me.optMultipleOnePDFSameFolderTIFF.Text = "Source Folder"
        Me.optMultipleOnePDFSameFolderTIFF.UseVisualStyleBackColor = True
        '
        'PictureBox11
        '
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(323, 110)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox11.TabIndex = 39
        Me.PictureBox11.TabStop = False
        '
        'PictureBox12
        '
        Me.PictureBox12.Image = CType(resources.GetObject("PictureBox12.Image"), System.Drawing.Image)
        Me.PictureBox12.Location = New System.Drawing.Point(323, 225)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(90, 32)
        Me.PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox12.TabIndex = 40
        Me.PictureBox12.TabStop = False
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 3
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 420.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.st, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpFiles, 2, 0)
        Me.tlpMain.Controls.Add(Me.tlpLeft, 0, 0)
        Me.tlpMain.Controls.Add(Me.lblDivider, 1, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Size = New System.Drawing.Size(1040, 455)
        Me.tlpMain.TabIndex = 0
        '
        'st
        '
        Me.tlpMain.SetColumnSpan(Me.st, 3)
        Me.st.Dock = System.Windows.Forms.DockStyle.Fill
        Me.st.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsQueue, Me.tsPasswordApplied, Me.tsWatermarkApplied, Me.tsBatesApplied, Me.tsProgress})
        Me.st.Location = New System.Drawing.Point(0, 435)
        Me.st.Name = "st"
        Me.st.Size = New System.Drawing.Size(1040, 20)
        Me.st.TabIndex = 3
        Me.st.Text = "StatusStrip1"
        '
        'tsQueue
        '
        Me.tsQueue.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsQueue.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.tsQueue.ForeColor = System.Drawing.Color.Gray
        Me.tsQueue.Name = "tsQueue"
        Me.tsQueue.Size = New System.Drawing.Size(115, 15)
        Me.tsQueue.Text = "X Files in the Queue"
        '
        'tsPasswordApplied
        '
        Me.tsPasswordApplied.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsPasswordApplied.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsPasswordApplied.ForeColor = System.Drawing.Color.Gray
        Me.tsPasswordApplied.Name = "tsPasswordApplied"
        Me.tsPasswordApplied.Size = New System.Drawing.Size(99, 15)
        Me.tsPasswordApplied.Text = "No Password Set"
        '
        'tsWatermarkApplied
        '
        Me.tsWatermarkApplied.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsWatermarkApplied.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsWatermarkApplied.ForeColor = System.Drawing.Color.Gray
        Me.tsWatermarkApplied.Name = "tsWatermarkApplied"
        Me.tsWatermarkApplied.Size = New System.Drawing.Size(107, 15)
        Me.tsWatermarkApplied.Text = "No Watermark Set"
        '
        'tsBatesApplied
        '
        Me.tsBatesApplied.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsBatesApplied.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.tsBatesApplied.ForeColor = System.Drawing.Color.Gray
        Me.tsBatesApplied.Name = "tsBatesApplied"
        Me.tsBatesApplied.Size = New System.Drawing.Size(77, 15)
        Me.tsBatesApplied.Text = "No Bates Set"
        '
        'tsProgress
        '
        Me.tsProgress.AutoSize = False
        Me.tsProgress.Name = "tsProgress"
        Me.tsProgress.Size = New System.Drawing.Size(400, 14)
        Me.tsProgress.Visible = False
        '
        'tlpFiles
        '
        Me.tlpFiles.ColumnCount = 2
        Me.tlpFiles.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpFiles.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFiles.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpFiles.Controls.Add(Me.PanelTB, 0, 1)
        Me.tlpFiles.Controls.Add(Me.lvFiles, 1, 1)
        Me.tlpFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFiles.Location = New System.Drawing.Point(425, 0)
        Me.tlpFiles.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpFiles.Name = "tlpFiles"
        Me.tlpFiles.RowCount = 2
        Me.tlpFiles.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpFiles.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFiles.Size = New System.Drawing.Size(615, 435)
        Me.tlpFiles.TabIndex = 2
        '
        'tlpHeader
        '
        Me.tlpHeader.ColumnCount = 2
        Me.tlpFiles.SetColumnSpan(Me.tlpHeader, 2)
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpHeader.Controls.Add(Me.lblFiles, 0, 0)
        Me.tlpHeader.Controls.Add(Me.lblIssue, 1, 0)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(0, 0)
        Me.tlpHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 1
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpHeader.Size = New System.Drawing.Size(615, 24)
        Me.tlpHeader.TabIndex = 0
        '
        'lblIssue
        '
        Me.lblIssue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIssue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblIssue.Location = New System.Drawing.Point(307, 0)
        Me.lblIssue.Margin = New System.Windows.Forms.Padding(0)
        Me.lblIssue.Name = "lblIssue"
        Me.lblIssue.Size = New System.Drawing.Size(308, 24)
        Me.lblIssue.TabIndex = 1
        Me.lblIssue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelTB
        '
        Me.PanelTB.Controls.Add(Me.cbAdd)
        Me.PanelTB.Controls.Add(Me.cbUp)
        Me.PanelTB.Controls.Add(Me.cbRemove)
        Me.PanelTB.Controls.Add(Me.cbDown)
        Me.PanelTB.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelTB.Location = New System.Drawing.Point(0, 24)
        Me.PanelTB.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelTB.Name = "PanelTB"
        Me.PanelTB.Size = New System.Drawing.Size(30, 411)
        Me.PanelTB.TabIndex = 1
        '
        'cbAdd
        '
        Me.cbAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbAdd.ImageKey = "add"
        Me.cbAdd.ImageList = Me.il16
        Me.cbAdd.Location = New System.Drawing.Point(0, 3)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(28, 28)
        Me.cbAdd.TabIndex = 0
        Me.cbAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbUp
        '
        Me.cbUp.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbUp.ImageKey = "up"
        Me.cbUp.ImageList = Me.il16
        Me.cbUp.Location = New System.Drawing.Point(0, 76)
        Me.cbUp.Name = "cbUp"
        Me.cbUp.Size = New System.Drawing.Size(28, 28)
        Me.cbUp.TabIndex = 2
        Me.cbUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbUp.UseVisualStyleBackColor = True
        '
        'cbRemove
        '
        Me.cbRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRemove.ImageKey = "remove"
        Me.cbRemove.ImageList = Me.il16
        Me.cbRemove.Location = New System.Drawing.Point(0, 35)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(28, 28)
        Me.cbRemove.TabIndex = 1
        Me.cbRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'cbDown
        '
        Me.cbDown.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDown.ImageKey = "down"
        Me.cbDown.ImageList = Me.il16
        Me.cbDown.Location = New System.Drawing.Point(0, 109)
        Me.cbDown.Name = "cbDown"
        Me.cbDown.Size = New System.Drawing.Size(28, 28)
        Me.cbDown.TabIndex = 3
        Me.cbDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbDown.UseVisualStyleBackColor = True
        '
        'tlpLeft
        '
        Me.tlpLeft.ColumnCount = 1
        Me.tlpLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeft.Controls.Add(Me.tlpContinue, 0, 2)
        Me.tlpLeft.Controls.Add(Me.panelPDF, 0, 0)
        Me.tlpLeft.Controls.Add(Me.lblWarningMultiple, 0, 3)
        Me.tlpLeft.Controls.Add(Me.tlpOptions, 0, 1)
        Me.tlpLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLeft.Location = New System.Drawing.Point(0, 0)
        Me.tlpLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpLeft.Name = "tlpLeft"
        Me.tlpLeft.RowCount = 4
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 260.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tlpLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeft.Size = New System.Drawing.Size(420, 435)
        Me.tlpLeft.TabIndex = 0
        '
        'tlpContinue
        '
        Me.tlpContinue.ColumnCount = 2
        Me.tlpContinue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpContinue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpContinue.Controls.Add(Me.lblOkDivider, 0, 0)
        Me.tlpContinue.Controls.Add(Me.panelControls, 1, 1)
        Me.tlpContinue.Controls.Add(Me.panelSettings, 0, 1)
        Me.tlpContinue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpContinue.Location = New System.Drawing.Point(0, 310)
        Me.tlpContinue.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpContinue.Name = "tlpContinue"
        Me.tlpContinue.RowCount = 2
        Me.tlpContinue.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.tlpContinue.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpContinue.Size = New System.Drawing.Size(420, 90)
        Me.tlpContinue.TabIndex = 2
        '
        'lblOkDivider
        '
        Me.lblOkDivider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpContinue.SetColumnSpan(Me.lblOkDivider, 2)
        Me.lblOkDivider.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblOkDivider.Location = New System.Drawing.Point(0, 0)
        Me.lblOkDivider.Margin = New System.Windows.Forms.Padding(0)
        Me.lblOkDivider.Name = "lblOkDivider"
        Me.lblOkDivider.Size = New System.Drawing.Size(420, 1)
        Me.lblOkDivider.TabIndex = 0
        '
        'panelControls
        '
        Me.panelControls.Controls.Add(Me.chkNewUpdate)
        Me.panelControls.Controls.Add(Me.cmdSave)
        Me.panelControls.Controls.Add(Me.chkShowOutput)
        Me.panelControls.Controls.Add(Me.cmdExit)
        Me.panelControls.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelControls.Location = New System.Drawing.Point(210, 4)
        Me.panelControls.Margin = New System.Windows.Forms.Padding(0)
        Me.panelControls.Name = "panelControls"
        Me.panelControls.Size = New System.Drawing.Size(210, 86)
        Me.panelControls.TabIndex = 2
        '
        'chkNewUpdate
        '
        Me.chkNewUpdate.Location = New System.Drawing.Point(0, 65)
        Me.chkNewUpdate.Name = "chkNewUpdate"
        Me.chkNewUpdate.Size = New System.Drawing.Size(202, 20)
        Me.chkNewUpdate.TabIndex = 3
        Me.chkNewUpdate.TabStop = True
        Me.chkNewUpdate.Text = "Check for New Update"
        Me.chkNewUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "Continue"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(1, 2)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(112, 28)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "Continue"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'panelSettings
        '
        Me.panelSettings.Controls.Add(Me.lblPurchase)
        Me.panelSettings.Controls.Add(Me.lblHelp)
        Me.panelSettings.Controls.Add(Me.cmdLicense)
        Me.panelSettings.Controls.Add(Me.cmdAbout)
        Me.panelSettings.Controls.Add(Me.lblFAQs)
        Me.panelSettings.Controls.Add(Me.lblHomePage)
        Me.panelSettings.Controls.Add(Me.cmdSettings)
        Me.panelSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelSettings.Location = New System.Drawing.Point(0, 4)
        Me.panelSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.panelSettings.Name = "panelSettings"
        Me.panelSettings.Size = New System.Drawing.Size(210, 86)
        Me.panelSettings.TabIndex = 1
        '
        'lblPurchase
        '
        Me.lblPurchase.Location = New System.Drawing.Point(134, 65)
        Me.lblPurchase.Name = "lblPurchase"
        Me.lblPurchase.Size = New System.Drawing.Size(68, 20)
        Me.lblPurchase.TabIndex = 6
        Me.lblPurchase.TabStop = True
        Me.lblPurchase.Text = "Purchase"
        Me.lblPurchase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(134, 45)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(48, 20)
        Me.lblHelp.TabIndex = 4
        Me.lblHelp.TabStop = True
        Me.lblHelp.Text = "Help"
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdLicense
        '
        Me.cmdLicense.ImageKey = "key"
        Me.cmdLicense.ImageList = Me.il16
        Me.cmdLicense.Location = New System.Drawing.Point(5, 58)
        Me.cmdLicense.Name = "cmdLicense"
        Me.cmdLicense.Size = New System.Drawing.Size(111, 26)
        Me.cmdLicense.TabIndex = 5
        Me.cmdLicense.Text = "License..."
        Me.cmdLicense.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLicense.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdLicense.UseVisualStyleBackColor = True
        '
        'cmdAbout
        '
        Me.cmdAbout.Location = New System.Drawing.Point(5, 30)
        Me.cmdAbout.Name = "cmdAbout"
        Me.cmdAbout.Size = New System.Drawing.Size(111, 26)
        Me.cmdAbout.TabIndex = 3
        Me.cmdAbout.Text = "About"
        Me.cmdAbout.UseVisualStyleBackColor = True
        '
        'lblFAQs
        '
        Me.lblFAQs.Location = New System.Drawing.Point(134, 25)
        Me.lblFAQs.Name = "lblFAQs"
        Me.lblFAQs.Size = New System.Drawing.Size(48, 20)
        Me.lblFAQs.TabIndex = 2
        Me.lblFAQs.TabStop = True
        Me.lblFAQs.Text = "FAQs"
        Me.lblFAQs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHomePage
        '
        Me.lblHomePage.Location = New System.Drawing.Point(134, 5)
        Me.lblHomePage.Name = "lblHomePage"
        Me.lblHomePage.Size = New System.Drawing.Size(68, 20)
        Me.lblHomePage.TabIndex = 1
        Me.lblHomePage.TabStop = True
        Me.lblHomePage.Text = "HomePage"
        Me.lblHomePage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSettings
        '
        Me.cmdSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSettings.ImageKey = "settings"
        Me.cmdSettings.ImageList = Me.il16
        Me.cmdSettings.Location = New System.Drawing.Point(5, 2)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(112, 26)
        Me.cmdSettings.TabIndex = 0
        Me.cmdSettings.Text = "Settings..."
        Me.cmdSettings.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'panelPDF
        '
        Me.panelPDF.Controls.Add(Me.panelMultipleFiles)
        Me.panelPDF.Controls.Add(Me.panelSingleFile)
        Me.panelPDF.Controls.Add(Me.panelZip)
        Me.panelPDF.Controls.Add(Me.panelTIFF)
        Me.panelPDF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelPDF.Location = New System.Drawing.Point(0, 0)
        Me.panelPDF.Margin = New System.Windows.Forms.Padding(0)
        Me.panelPDF.Name = "panelPDF"
        Me.panelPDF.Size = New System.Drawing.Size(420, 260)
        Me.panelPDF.TabIndex = 0
        '
        'tlpOptions
        '
        Me.tlpOptions.ColumnCount = 4
        Me.tlpOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 134.0!))
        Me.tlpOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 134.0!))
        Me.tlpOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.tlpOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpOptions.Controls.Add(Me.llRemoveBates, 2, 1)
        Me.tlpOptions.Controls.Add(Me.cmdBates, 2, 0)
        Me.tlpOptions.Controls.Add(Me.llRemoveWatermark, 1, 1)
        Me.tlpOptions.Controls.Add(Me.llRemoveSecurity, 0, 1)
        Me.tlpOptions.Controls.Add(Me.cmdSecurity, 0, 0)
        Me.tlpOptions.Controls.Add(Me.cmdWatermark, 1, 0)
        Me.tlpOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpOptions.Location = New System.Drawing.Point(0, 260)
        Me.tlpOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpOptions.Name = "tlpOptions"
        Me.tlpOptions.RowCount = 2
        Me.tlpOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.tlpOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpOptions.Size = New System.Drawing.Size(420, 50)
        Me.tlpOptions.TabIndex = 1
        '
        'llRemoveBates
        '
        Me.llRemoveBates.AutoEllipsis = True
        Me.llRemoveBates.Dock = System.Windows.Forms.DockStyle.Top
        Me.llRemoveBates.Location = New System.Drawing.Point(271, 34)
        Me.llRemoveBates.Name = "llRemoveBates"
        Me.llRemoveBates.Size = New System.Drawing.Size(139, 20)
        Me.llRemoveBates.TabIndex = 45
        Me.llRemoveBates.TabStop = True
        Me.llRemoveBates.Text = "Remove"
        Me.llRemoveBates.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdBates
        '
        Me.cmdBates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdBates.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdBates.ImageKey = "Bates"
        Me.cmdBates.ImageList = Me.il16
        Me.cmdBates.Location = New System.Drawing.Point(271, 3)
        Me.cmdBates.Name = "cmdBates"
        Me.cmdBates.Size = New System.Drawing.Size(139, 28)
        Me.cmdBates.TabIndex = 45
        Me.cmdBates.Text = "Bates Numbering..."
        Me.cmdBates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdBates.UseVisualStyleBackColor = True
        '
        'llRemoveWatermark
        '
        Me.llRemoveWatermark.AutoEllipsis = True
        Me.llRemoveWatermark.Dock = System.Windows.Forms.DockStyle.Top
        Me.llRemoveWatermark.Location = New System.Drawing.Point(137, 34)
        Me.llRemoveWatermark.Name = "llRemoveWatermark"
        Me.llRemoveWatermark.Size = New System.Drawing.Size(128, 20)
        Me.llRemoveWatermark.TabIndex = 3
        Me.llRemoveWatermark.TabStop = True
        Me.llRemoveWatermark.Text = "Remove"
        Me.llRemoveWatermark.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'llRemoveSecurity
        '
        Me.llRemoveSecurity.AutoEllipsis = True
        Me.llRemoveSecurity.Dock = System.Windows.Forms.DockStyle.Top
        Me.llRemoveSecurity.Location = New System.Drawing.Point(3, 34)
        Me.llRemoveSecurity.Name = "llRemoveSecurity"
        Me.llRemoveSecurity.Size = New System.Drawing.Size(128, 20)
        Me.llRemoveSecurity.TabIndex = 2
        Me.llRemoveSecurity.TabStop = True
        Me.llRemoveSecurity.Text = "Remove"
        Me.llRemoveSecurity.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdSecurity
        '
        Me.cmdSecurity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdSecurity.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSecurity.ImageKey = "password"
        Me.cmdSecurity.ImageList = Me.il16
        Me.cmdSecurity.Location = New System.Drawing.Point(3, 3)
        Me.cmdSecurity.Name = "cmdSecurity"
        Me.cmdSecurity.Size = New System.Drawing.Size(128, 28)
        Me.cmdSecurity.TabIndex = 0
        Me.cmdSecurity.Text = "Security..."
        Me.cmdSecurity.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSecurity.UseVisualStyleBackColor = True
        '
        'cmdWatermark
        '
        Me.cmdWatermark.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdWatermark.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdWatermark.ImageKey = "Watermark"
        Me.cmdWatermark.ImageList = Me.il16
        Me.cmdWatermark.Location = New System.Drawing.Point(137, 3)
        Me.cmdWatermark.Name = "cmdWatermark"
        Me.cmdWatermark.Size = New System.Drawing.Size(128, 28)
        Me.cmdWatermark.TabIndex = 1
        Me.cmdWatermark.Text = "Watermark..."
        Me.cmdWatermark.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdWatermark.UseVisualStyleBackColor = True
        '
        'frmShellOptions
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(1040, 455)
        Me.Controls.Add(Me.tlpMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmShellOptions"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PeldeNor PDF Converter"
        Me.panelSingleFile.ResumeLayout(False)
        Me.panelSingleFile.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelMultipleFiles.ResumeLayout(False)
        Me.panelMultipleFiles.PerformLayout()
        CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelZip.ResumeLayout(False)
        Me.panelZip.PerformLayout()
        CType(Me.PictureBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelTIFF.ResumeLayout(False)
        Me.panelTIFF.PerformLayout()
        CType(Me.PictureBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.st.ResumeLayout(False)
        Me.st.PerformLayout()
        Me.tlpFiles.ResumeLayout(False)
        Me.tlpHeader.ResumeLayout(False)
        Me.PanelTB.ResumeLayout(False)
        Me.tlpLeft.ResumeLayout(False)
        Me.tlpContinue.ResumeLayout(False)
        Me.panelControls.ResumeLayout(False)
        Me.panelSettings.ResumeLayout(False)
        Me.panelPDF.ResumeLayout(False)
        Me.tlpOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
