<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.sbBar = New System.Windows.Forms.StatusStrip()
        Me.lblFilter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblPSTsOpened = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblLoadingFolder = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pbLoadingFolder = New System.Windows.Forms.ToolStripProgressBar()
        Me.cbCancelLoading = New System.Windows.Forms.ToolStripSplitButton()
        Me.tb = New System.Windows.Forms.ToolStrip()
        Me.cmdAddFiles = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddFolders = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClearList = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.cboLangs = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOcrToPdf = New System.Windows.Forms.ToolStripSplitButton()
        Me.cmdOcrToWord = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOcrToText = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHelp = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HelpManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.LicenseInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlpFolder = New System.Windows.Forms.TableLayoutPanel()
        Me.panelOCR = New System.Windows.Forms.Panel()
        Me.tlpOCR = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblHomePage = New System.Windows.Forms.LinkLabel()
        Me.tlpFolderTop = New System.Windows.Forms.TableLayoutPanel()
        Me.lblFolderName = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmsOCR = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveFromQueueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.sbBar.SuspendLayout()
        Me.tb.SuspendLayout()
        Me.tlpFolder.SuspendLayout()
        Me.panelOCR.SuspendLayout()
        Me.tlpOCR.SuspendLayout()
        Me.tlpFolderTop.SuspendLayout()
        Me.cmsOCR.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvFiles
        '
        Me.lvFiles.AllowColumnReorder = True
        Me.lvFiles.AllowDrop = True
        Me.lvFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(6, 30)
        Me.lvFiles.Margin = New System.Windows.Forms.Padding(6, 2, 6, 6)
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(1102, 602)
        Me.lvFiles.SmallImageList = Me.ilFiles
        Me.lvFiles.TabIndex = 1
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'ilFiles
        '
        Me.ilFiles.ImageStream = CType(resources.GetObject("ilFiles.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        Me.ilFiles.Images.SetKeyName(0, "pdf")
        '
        'sbBar
        '
        Me.sbBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblFilter, Me.lblPSTsOpened, Me.lblVersion, Me.lblLoadingFolder, Me.pbLoadingFolder, Me.cbCancelLoading})
        Me.sbBar.Location = New System.Drawing.Point(0, 772)
        Me.sbBar.Name = "sbBar"
        Me.sbBar.Size = New System.Drawing.Size(1114, 22)
        Me.sbBar.TabIndex = 2
        Me.sbBar.Text = "StatusStrip1"
        '
        'lblFilter
        '
        Me.lblFilter.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(0, 17)
        Me.lblFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPSTsOpened
        '
        Me.lblPSTsOpened.AutoSize = False
        Me.lblPSTsOpened.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.lblPSTsOpened.Name = "lblPSTsOpened"
        Me.lblPSTsOpened.Size = New System.Drawing.Size(200, 17)
        Me.lblPSTsOpened.Text = "Files in Queue List : None"
        Me.lblPSTsOpened.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(82, 17)
        Me.lblVersion.Text = "FREE VERSION"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLoadingFolder
        '
        Me.lblLoadingFolder.Name = "lblLoadingFolder"
        Me.lblLoadingFolder.Size = New System.Drawing.Size(117, 17)
        Me.lblLoadingFolder.Text = "Please wait... loading"
        Me.lblLoadingFolder.Visible = False
        '
        'pbLoadingFolder
        '
        Me.pbLoadingFolder.AutoSize = False
        Me.pbLoadingFolder.Name = "pbLoadingFolder"
        Me.pbLoadingFolder.Size = New System.Drawing.Size(250, 16)
        Me.pbLoadingFolder.Visible = False
        '
        'cbCancelLoading
        '
        Me.cbCancelLoading.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cbCancelLoading.Image = CType(resources.GetObject("cbCancelLoading.Image"), System.Drawing.Image)
        Me.cbCancelLoading.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cbCancelLoading.Name = "cbCancelLoading"
        Me.cbCancelLoading.Size = New System.Drawing.Size(59, 20)
        Me.cbCancelLoading.Text = "Cancel"
        Me.cbCancelLoading.Visible = False
        '
        'tb
        '
        Me.tb.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tb.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.tb.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddFiles, Me.ToolStripSeparator1, Me.cmdAddFolders, Me.ToolStripSeparator2, Me.cmdDelete, Me.ToolStripSeparator8, Me.cmdClearList, Me.ToolStripSeparator3, Me.ToolStripLabel1, Me.cboLangs, Me.ToolStripSeparator9, Me.cmdOcrToPdf, Me.ToolStripSeparator7, Me.cmdHelp})
        Me.tb.Location = New System.Drawing.Point(0, 0)
        Me.tb.Name = "tb"
        Me.tb.Size = New System.Drawing.Size(1114, 54)
        Me.tb.TabIndex = 0
        Me.tb.Text = "ToolStrip1"
        '
        'cmdAddFiles
        '
        Me.cmdAddFiles.Image = CType(resources.GetObject("cmdAddFiles.Image"), System.Drawing.Image)
        Me.cmdAddFiles.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdAddFiles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddFiles.Name = "cmdAddFiles"
        Me.cmdAddFiles.Size = New System.Drawing.Size(105, 51)
        Me.cmdAddFiles.Text = "Add Scanned files"
        Me.cmdAddFiles.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdAddFiles.ToolTipText = " Add files or documents to the queue list from your local or network drives"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 54)
        '
        'cmdAddFolders
        '
        Me.cmdAddFolders.Image = CType(resources.GetObject("cmdAddFolders.Image"), System.Drawing.Image)
        Me.cmdAddFolders.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdAddFolders.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddFolders.Name = "cmdAddFolders"
        Me.cmdAddFolders.Size = New System.Drawing.Size(69, 51)
        Me.cmdAddFolders.Text = "Add Folder"
        Me.cmdAddFolders.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdAddFolders.ToolTipText = "Add a folder containing files and documents to the queue list below from your loc" & _
    "al or network drives"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 54)
        '
        'cmdDelete
        '
        Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
        Me.cmdDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(54, 51)
        Me.cmdDelete.Text = "Remove"
        Me.cmdDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDelete.ToolTipText = "Remove the selected files from the queue list"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 54)
        '
        'cmdClearList
        '
        Me.cmdClearList.Image = CType(resources.GetObject("cmdClearList.Image"), System.Drawing.Image)
        Me.cmdClearList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClearList.Name = "cmdClearList"
        Me.cmdClearList.Size = New System.Drawing.Size(59, 51)
        Me.cmdClearList.Text = "Clear List"
        Me.cmdClearList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClearList.ToolTipText = "Clear all the files from the queue list to start with a new list"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 54)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(120, 51)
        Me.ToolStripLabel1.Text = "Select OCR Language"
        '
        'cboLangs
        '
        Me.cboLangs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLangs.Name = "cboLangs"
        Me.cboLangs.Size = New System.Drawing.Size(150, 54)
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 54)
        '
        'cmdOcrToPdf
        '
        Me.cmdOcrToPdf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOcrToWord, Me.cmdOcrToText})
        Me.cmdOcrToPdf.Image = CType(resources.GetObject("cmdOcrToPdf.Image"), System.Drawing.Image)
        Me.cmdOcrToPdf.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOcrToPdf.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOcrToPdf.Name = "cmdOcrToPdf"
        Me.cmdOcrToPdf.Size = New System.Drawing.Size(85, 51)
        Me.cmdOcrToPdf.Text = "OCR to PDF"
        Me.cmdOcrToPdf.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOcrToPdf.ToolTipText = "Combine the checked Files to One PDF file"
        '
        'cmdOcrToWord
        '
        Me.cmdOcrToWord.Image = CType(resources.GetObject("cmdOcrToWord.Image"), System.Drawing.Image)
        Me.cmdOcrToWord.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOcrToWord.Name = "cmdOcrToWord"
        Me.cmdOcrToWord.Size = New System.Drawing.Size(196, 38)
        Me.cmdOcrToWord.Text = "OCR to Word"
        '
        'cmdOcrToText
        '
        Me.cmdOcrToText.Image = CType(resources.GetObject("cmdOcrToText.Image"), System.Drawing.Image)
        Me.cmdOcrToText.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOcrToText.Name = "cmdOcrToText"
        Me.cmdOcrToText.Size = New System.Drawing.Size(196, 38)
        Me.cmdOcrToText.Text = "OCR to Text"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 54)
        '
        'cmdHelp
        '
        Me.cmdHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpManualToolStripMenuItem, Me.ProductWebsiteToolStripMenuItem, Me.ToolStripMenuItem8, Me.LicenseInformationToolStripMenuItem, Me.ToolStripMenuItem7, Me.AboutToolStripMenuItem})
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(45, 51)
        Me.cmdHelp.Text = "Help"
        Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'HelpManualToolStripMenuItem
        '
        Me.HelpManualToolStripMenuItem.Name = "HelpManualToolStripMenuItem"
        Me.HelpManualToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.HelpManualToolStripMenuItem.Text = "Help Manual"
        '
        'ProductWebsiteToolStripMenuItem
        '
        Me.ProductWebsiteToolStripMenuItem.Name = "ProductWebsiteToolStripMenuItem"
        Me.ProductWebsiteToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ProductWebsiteToolStripMenuItem.Text = "Product Website"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(176, 6)
        '
        'LicenseInformationToolStripMenuItem
        '
        Me.LicenseInformationToolStripMenuItem.Name = "LicenseInformationToolStripMenuItem"
        Me.LicenseInformationToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.LicenseInformationToolStripMenuItem.Text = "License Information"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(176, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'tlpFolder
        '
        Me.tlpFolder.ColumnCount = 1
        Me.tlpFolder.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFolder.Controls.Add(Me.lvFiles, 0, 1)
        Me.tlpFolder.Controls.Add(Me.panelOCR, 0, 2)
        Me.tlpFolder.Controls.Add(Me.tlpFolderTop, 0, 0)
        Me.tlpFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFolder.Location = New System.Drawing.Point(0, 54)
        Me.tlpFolder.Name = "tlpFolder"
        Me.tlpFolder.RowCount = 3
        Me.tlpFolder.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tlpFolder.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFolder.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlpFolder.Size = New System.Drawing.Size(1114, 718)
        Me.tlpFolder.TabIndex = 1
        '
        'panelOCR
        '
        Me.panelOCR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelOCR.Controls.Add(Me.tlpOCR)
        Me.panelOCR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelOCR.Location = New System.Drawing.Point(6, 641)
        Me.panelOCR.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.panelOCR.Name = "panelOCR"
        Me.panelOCR.Size = New System.Drawing.Size(1102, 71)
        Me.panelOCR.TabIndex = 2
        '
        'tlpOCR
        '
        Me.tlpOCR.ColumnCount = 1
        Me.tlpOCR.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpOCR.Controls.Add(Me.Label1, 0, 2)
        Me.tlpOCR.Controls.Add(Me.Label2, 0, 0)
        Me.tlpOCR.Controls.Add(Me.lblHomePage, 0, 1)
        Me.tlpOCR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpOCR.Location = New System.Drawing.Point(0, 0)
        Me.tlpOCR.Name = "tlpOCR"
        Me.tlpOCR.RowCount = 3
        Me.tlpOCR.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpOCR.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpOCR.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 66.66667!))
        Me.tlpOCR.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpOCR.Size = New System.Drawing.Size(1100, 69)
        Me.tlpOCR.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(3, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1094, 33)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(1094, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "NOTE: If your desired language is not listed in the drop-down list, you can downl" & _
    "oad the language OCR data from the link below."
        '
        'lblHomePage
        '
        Me.lblHomePage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHomePage.Location = New System.Drawing.Point(3, 16)
        Me.lblHomePage.Name = "lblHomePage"
        Me.lblHomePage.Size = New System.Drawing.Size(1094, 20)
        Me.lblHomePage.TabIndex = 1
        Me.lblHomePage.TabStop = True
        Me.lblHomePage.Text = "Download OCR Language data files"
        Me.lblHomePage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpFolderTop
        '
        Me.tlpFolderTop.ColumnCount = 2
        Me.tlpFolderTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFolderTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpFolderTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFolderTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFolderTop.Controls.Add(Me.lblFolderName, 0, 0)
        Me.tlpFolderTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFolderTop.Location = New System.Drawing.Point(0, 1)
        Me.tlpFolderTop.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.tlpFolderTop.Name = "tlpFolderTop"
        Me.tlpFolderTop.RowCount = 1
        Me.tlpFolderTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpFolderTop.Size = New System.Drawing.Size(1114, 27)
        Me.tlpFolderTop.TabIndex = 0
        '
        'lblFolderName
        '
        Me.lblFolderName.AutoSize = True
        Me.lblFolderName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFolderName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolderName.Location = New System.Drawing.Point(3, 0)
        Me.lblFolderName.Name = "lblFolderName"
        Me.lblFolderName.Size = New System.Drawing.Size(958, 27)
        Me.lblFolderName.TabIndex = 0
        Me.lblFolderName.Text = "List of scanned PDF or Image files to be OCR-ed to PDF"
        Me.lblFolderName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Multiselect = True
        '
        'cmsOCR
        '
        Me.cmsOCR.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.RemoveFromQueueToolStripMenuItem})
        Me.cmsOCR.Name = "cms"
        Me.cmsOCR.Size = New System.Drawing.Size(170, 48)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = CType(resources.GetObject("ToolStripMenuItem2.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(144, 22)
        Me.ToolStripMenuItem2.Text = "Perform OCR"
        '
        'RemoveFromQueueToolStripMenuItem
        '
        Me.RemoveFromQueueToolStripMenuItem.Name = "RemoveFromQueueToolStripMenuItem"
        Me.RemoveFromQueueToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.RemoveFromQueueToolStripMenuItem.Text = "Remove from Queue"
        '
        'fMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1114, 794)
        Me.Controls.Add(Me.tlpFolder)
        Me.Controls.Add(Me.tb)
        Me.Controls.Add(Me.sbBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fMain"
        Me.Text = "PeldeNor OCR to PDF"
        Me.sbBar.ResumeLayout(False)
        Me.sbBar.PerformLayout()
        Me.tb.ResumeLayout(False)
        Me.tb.PerformLayout()
        Me.tlpFolder.ResumeLayout(False)
        Me.panelOCR.ResumeLayout(False)
        Me.tlpOCR.ResumeLayout(False)
        Me.tlpOCR.PerformLayout()
        Me.tlpFolderTop.ResumeLayout(False)
        Me.tlpFolderTop.PerformLayout()
        Me.cmsOCR.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents sbBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tb As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdAddFiles As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tlpFolder As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpFolderTop As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HelpManualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProductWebsiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LicenseInformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddFolders As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblPSTsOpened As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblLoadingFolder As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pbLoadingFolder As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents cbCancelLoading As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents lblVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblFilter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ilFiles As System.Windows.Forms.ImageList
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsOCR As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveFromQueueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdClearList As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblFolderName As System.Windows.Forms.Label
    Friend WithEvents cboLangs As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents panelOCR As System.Windows.Forms.Panel
    Friend WithEvents tlpOCR As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblHomePage As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdOcrToPdf As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents cmdOcrToWord As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdOcrToText As System.Windows.Forms.ToolStripMenuItem

End Class
