<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebView))
        Me.ilFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.lvAttachments = New System.Windows.Forms.ListView()
        Me.colAttachmentName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAttachmentSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAttachmentDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsAttachments = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaaveAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.tlpAttachments = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpAttachmentsParent = New System.Windows.Forms.TableLayoutPanel()
        Me.tbHideAttachmentsPanel = New System.Windows.Forms.ToolStrip()
        Me.cmdHideAttachmentsPanel = New System.Windows.Forms.ToolStripButton()
        Me.tbAttachments = New System.Windows.Forms.ToolStrip()
        Me.cmdAddAttachments = New System.Windows.Forms.ToolStripButton()
        Me.cmdRemoveAttachments = New System.Windows.Forms.ToolStripButton()
        Me.cmdOpenAttachment = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSaveAttachmentsAs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSaveAllAttachmentsAs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tbShowAttachments = New System.Windows.Forms.ToolStrip()
        Me.cmdShowAttachments = New System.Windows.Forms.ToolStripButton()
        Me.tbZoom = New System.Windows.Forms.ToolStrip()
        Me.cmdZoomIn2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOriginalSize2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdZoomOut2 = New System.Windows.Forms.ToolStripButton()
        Me.tbGeneral = New System.Windows.Forms.ToolStrip()
        Me.cmdOpenPdf = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSaveACopy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HelpManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbZoomLabel = New System.Windows.Forms.ToolStrip()
        Me.lblZoom = New System.Windows.Forms.ToolStripLabel()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsAttachments.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.tlpAttachments.SuspendLayout()
        Me.tlpAttachmentsParent.SuspendLayout()
        Me.tbHideAttachmentsPanel.SuspendLayout()
        Me.tbAttachments.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.tbShowAttachments.SuspendLayout()
        Me.tbZoom.SuspendLayout()
        Me.tbGeneral.SuspendLayout()
        Me.tbZoomLabel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilFiles
        '
        Me.ilFiles.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFiles.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFiles.TransparentColor = System.Drawing.Color.Transparent
        '
        'WebView21
        '
        Me.WebView21.AllowExternalDrop = False
        Me.WebView21.CreationProperties = Nothing
        Me.WebView21.DefaultBackgroundColor = System.Drawing.Color.White
        Me.WebView21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebView21.Location = New System.Drawing.Point(0, 0)
        Me.WebView21.Margin = New System.Windows.Forms.Padding(2)
        Me.WebView21.Name = "WebView21"
        Me.WebView21.Size = New System.Drawing.Size(1449, 852)
        Me.WebView21.TabIndex = 2
        Me.WebView21.ZoomFactor = 1.0R
        '
        'lvAttachments
        '
        Me.lvAttachments.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvAttachments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colAttachmentName, Me.colAttachmentSize, Me.colAttachmentDescription})
        Me.lvAttachments.ContextMenuStrip = Me.cmsAttachments
        Me.lvAttachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvAttachments.FullRowSelect = True
        Me.lvAttachments.HideSelection = False
        Me.lvAttachments.Location = New System.Drawing.Point(3, 42)
        Me.lvAttachments.MultiSelect = False
        Me.lvAttachments.Name = "lvAttachments"
        Me.lvAttachments.Size = New System.Drawing.Size(555, 807)
        Me.lvAttachments.SmallImageList = Me.ilFiles
        Me.lvAttachments.TabIndex = 4
        Me.lvAttachments.UseCompatibleStateImageBehavior = False
        Me.lvAttachments.View = System.Windows.Forms.View.Details
        '
        'colAttachmentName
        '
        Me.colAttachmentName.Text = "Name"
        Me.colAttachmentName.Width = 225
        '
        'colAttachmentSize
        '
        Me.colAttachmentSize.Text = "Size"
        Me.colAttachmentSize.Width = 68
        '
        'colAttachmentDescription
        '
        Me.colAttachmentDescription.Text = "Description"
        Me.colAttachmentDescription.Width = 215
        '
        'cmsAttachments
        '
        Me.cmsAttachments.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsAttachments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.ToolStripMenuItem3, Me.SaveAsToolStripMenuItem, Me.SaaveAllToolStripMenuItem})
        Me.cmsAttachments.Name = "cmsAttachments"
        Me.cmsAttachments.Size = New System.Drawing.Size(116, 76)
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(112, 6)
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Image = CType(resources.GetObject("SaveAsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveAsToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        '
        'SaaveAllToolStripMenuItem
        '
        Me.SaaveAllToolStripMenuItem.Name = "SaaveAllToolStripMenuItem"
        Me.SaaveAllToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.SaaveAllToolStripMenuItem.Text = "Save All"
        '
        'splitMain
        '
        Me.tlpMain.SetColumnSpan(Me.splitMain, 3)
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(2, 34)
        Me.splitMain.Margin = New System.Windows.Forms.Padding(2)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.tlpAttachments)
        Me.splitMain.Panel1Collapsed = True
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.WebView21)
        Me.splitMain.Size = New System.Drawing.Size(1449, 852)
        Me.splitMain.SplitterDistance = 561
        Me.splitMain.SplitterWidth = 3
        Me.splitMain.TabIndex = 5
        '
        'tlpAttachments
        '
        Me.tlpAttachments.ColumnCount = 1
        Me.tlpAttachments.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAttachments.Controls.Add(Me.tlpAttachmentsParent, 0, 0)
        Me.tlpAttachments.Controls.Add(Me.lvAttachments, 0, 1)
        Me.tlpAttachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpAttachments.Location = New System.Drawing.Point(0, 0)
        Me.tlpAttachments.Margin = New System.Windows.Forms.Padding(2)
        Me.tlpAttachments.Name = "tlpAttachments"
        Me.tlpAttachments.RowCount = 2
        Me.tlpAttachments.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.tlpAttachments.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAttachments.Size = New System.Drawing.Size(561, 852)
        Me.tlpAttachments.TabIndex = 7
        '
        'tlpAttachmentsParent
        '
        Me.tlpAttachmentsParent.ColumnCount = 2
        Me.tlpAttachmentsParent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAttachmentsParent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpAttachmentsParent.Controls.Add(Me.tbHideAttachmentsPanel, 1, 0)
        Me.tlpAttachmentsParent.Controls.Add(Me.tbAttachments, 0, 0)
        Me.tlpAttachmentsParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpAttachmentsParent.Location = New System.Drawing.Point(2, 2)
        Me.tlpAttachmentsParent.Margin = New System.Windows.Forms.Padding(2)
        Me.tlpAttachmentsParent.Name = "tlpAttachmentsParent"
        Me.tlpAttachmentsParent.RowCount = 1
        Me.tlpAttachmentsParent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAttachmentsParent.Size = New System.Drawing.Size(557, 35)
        Me.tlpAttachmentsParent.TabIndex = 8
        '
        'tbHideAttachmentsPanel
        '
        Me.tbHideAttachmentsPanel.AutoSize = False
        Me.tbHideAttachmentsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbHideAttachmentsPanel.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbHideAttachmentsPanel.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tbHideAttachmentsPanel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdHideAttachmentsPanel})
        Me.tbHideAttachmentsPanel.Location = New System.Drawing.Point(517, 0)
        Me.tbHideAttachmentsPanel.Name = "tbHideAttachmentsPanel"
        Me.tbHideAttachmentsPanel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tbHideAttachmentsPanel.Size = New System.Drawing.Size(40, 35)
        Me.tbHideAttachmentsPanel.TabIndex = 9
        '
        'cmdHideAttachmentsPanel
        '
        Me.cmdHideAttachmentsPanel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdHideAttachmentsPanel.Image = CType(resources.GetObject("cmdHideAttachmentsPanel.Image"), System.Drawing.Image)
        Me.cmdHideAttachmentsPanel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdHideAttachmentsPanel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdHideAttachmentsPanel.Name = "cmdHideAttachmentsPanel"
        Me.cmdHideAttachmentsPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHideAttachmentsPanel.Size = New System.Drawing.Size(23, 32)
        Me.cmdHideAttachmentsPanel.Text = "Hide"
        '
        'tbAttachments
        '
        Me.tbAttachments.AutoSize = False
        Me.tbAttachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbAttachments.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbAttachments.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tbAttachments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddAttachments, Me.cmdRemoveAttachments, Me.cmdOpenAttachment, Me.ToolStripSeparator7, Me.cmdSaveAttachmentsAs, Me.ToolStripSeparator2, Me.cmdSaveAllAttachmentsAs, Me.ToolStripSeparator1})
        Me.tbAttachments.Location = New System.Drawing.Point(0, 0)
        Me.tbAttachments.Name = "tbAttachments"
        Me.tbAttachments.Size = New System.Drawing.Size(517, 35)
        Me.tbAttachments.TabIndex = 7
        Me.tbAttachments.Text = "ToolStrip1"
        '
        'cmdAddAttachments
        '
        Me.cmdAddAttachments.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdAddAttachments.Image = CType(resources.GetObject("cmdAddAttachments.Image"), System.Drawing.Image)
        Me.cmdAddAttachments.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdAddAttachments.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddAttachments.Name = "cmdAddAttachments"
        Me.cmdAddAttachments.Size = New System.Drawing.Size(23, 32)
        Me.cmdAddAttachments.Text = "ToolStripButton3"
        Me.cmdAddAttachments.Visible = False
        '
        'cmdRemoveAttachments
        '
        Me.cmdRemoveAttachments.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdRemoveAttachments.Image = CType(resources.GetObject("cmdRemoveAttachments.Image"), System.Drawing.Image)
        Me.cmdRemoveAttachments.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdRemoveAttachments.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRemoveAttachments.Name = "cmdRemoveAttachments"
        Me.cmdRemoveAttachments.Size = New System.Drawing.Size(23, 32)
        Me.cmdRemoveAttachments.Text = "ToolStripButton4"
        Me.cmdRemoveAttachments.Visible = False
        '
        'cmdOpenAttachment
        '
        Me.cmdOpenAttachment.Image = CType(resources.GetObject("cmdOpenAttachment.Image"), System.Drawing.Image)
        Me.cmdOpenAttachment.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOpenAttachment.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpenAttachment.Name = "cmdOpenAttachment"
        Me.cmdOpenAttachment.Size = New System.Drawing.Size(52, 32)
        Me.cmdOpenAttachment.Text = "View"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 35)
        '
        'cmdSaveAttachmentsAs
        '
        Me.cmdSaveAttachmentsAs.Image = CType(resources.GetObject("cmdSaveAttachmentsAs.Image"), System.Drawing.Image)
        Me.cmdSaveAttachmentsAs.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdSaveAttachmentsAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSaveAttachmentsAs.Name = "cmdSaveAttachmentsAs"
        Me.cmdSaveAttachmentsAs.Size = New System.Drawing.Size(67, 32)
        Me.cmdSaveAttachmentsAs.Text = "Save As"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 35)
        '
        'cmdSaveAllAttachmentsAs
        '
        Me.cmdSaveAllAttachmentsAs.Image = CType(resources.GetObject("cmdSaveAllAttachmentsAs.Image"), System.Drawing.Image)
        Me.cmdSaveAllAttachmentsAs.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdSaveAllAttachmentsAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSaveAllAttachmentsAs.Name = "cmdSaveAllAttachmentsAs"
        Me.cmdSaveAllAttachmentsAs.Size = New System.Drawing.Size(68, 32)
        Me.cmdSaveAllAttachmentsAs.Text = "Save All"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 3
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpMain.Controls.Add(Me.tbShowAttachments, 0, 2)
        Me.tlpMain.Controls.Add(Me.tbZoom, 2, 2)
        Me.tlpMain.Controls.Add(Me.splitMain, 0, 1)
        Me.tlpMain.Controls.Add(Me.tbGeneral, 0, 0)
        Me.tlpMain.Controls.Add(Me.tbZoomLabel, 1, 2)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(2)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tlpMain.Size = New System.Drawing.Size(1453, 920)
        Me.tlpMain.TabIndex = 6
        '
        'tbShowAttachments
        '
        Me.tbShowAttachments.AutoSize = False
        Me.tbShowAttachments.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbShowAttachments.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tbShowAttachments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdShowAttachments})
        Me.tbShowAttachments.Location = New System.Drawing.Point(0, 888)
        Me.tbShowAttachments.Name = "tbShowAttachments"
        Me.tbShowAttachments.Size = New System.Drawing.Size(200, 32)
        Me.tbShowAttachments.TabIndex = 8
        Me.tbShowAttachments.Text = "ToolStrip1"
        '
        'cmdShowAttachments
        '
        Me.cmdShowAttachments.Image = CType(resources.GetObject("cmdShowAttachments.Image"), System.Drawing.Image)
        Me.cmdShowAttachments.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdShowAttachments.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdShowAttachments.Name = "cmdShowAttachments"
        Me.cmdShowAttachments.Size = New System.Drawing.Size(101, 29)
        Me.cmdShowAttachments.Text = "Attachments"
        '
        'tbZoom
        '
        Me.tbZoom.AutoSize = False
        Me.tbZoom.CanOverflow = False
        Me.tbZoom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbZoom.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbZoom.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tbZoom.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdZoomIn2, Me.ToolStripSeparator3, Me.cmdOriginalSize2, Me.ToolStripSeparator4, Me.cmdZoomOut2})
        Me.tbZoom.Location = New System.Drawing.Point(1333, 888)
        Me.tbZoom.Name = "tbZoom"
        Me.tbZoom.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.tbZoom.Size = New System.Drawing.Size(120, 32)
        Me.tbZoom.TabIndex = 8
        '
        'cmdZoomIn2
        '
        Me.cmdZoomIn2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdZoomIn2.Image = CType(resources.GetObject("cmdZoomIn2.Image"), System.Drawing.Image)
        Me.cmdZoomIn2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdZoomIn2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomIn2.Name = "cmdZoomIn2"
        Me.cmdZoomIn2.Size = New System.Drawing.Size(30, 29)
        Me.cmdZoomIn2.Text = "ToolStripButton1"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 32)
        '
        'cmdOriginalSize2
        '
        Me.cmdOriginalSize2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOriginalSize2.Image = CType(resources.GetObject("cmdOriginalSize2.Image"), System.Drawing.Image)
        Me.cmdOriginalSize2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdOriginalSize2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOriginalSize2.Name = "cmdOriginalSize2"
        Me.cmdOriginalSize2.Size = New System.Drawing.Size(30, 29)
        Me.cmdOriginalSize2.Text = "ToolStripButton2"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 32)
        '
        'cmdZoomOut2
        '
        Me.cmdZoomOut2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdZoomOut2.Image = CType(resources.GetObject("cmdZoomOut2.Image"), System.Drawing.Image)
        Me.cmdZoomOut2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdZoomOut2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomOut2.Name = "cmdZoomOut2"
        Me.cmdZoomOut2.Size = New System.Drawing.Size(30, 29)
        Me.cmdZoomOut2.Text = "ToolStripButton3"
        '
        'tbGeneral
        '
        Me.tlpMain.SetColumnSpan(Me.tbGeneral, 3)
        Me.tbGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbGeneral.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOpenPdf, Me.ToolStripSeparator6, Me.cmdSaveACopy, Me.ToolStripSeparator8, Me.ToolStripButton1, Me.ToolStripSeparator5})
        Me.tbGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tbGeneral.Name = "tbGeneral"
        Me.tbGeneral.Size = New System.Drawing.Size(1453, 32)
        Me.tbGeneral.TabIndex = 9
        Me.tbGeneral.Text = "ToolStrip1"
        '
        'cmdOpenPdf
        '
        Me.cmdOpenPdf.Image = CType(resources.GetObject("cmdOpenPdf.Image"), System.Drawing.Image)
        Me.cmdOpenPdf.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpenPdf.Name = "cmdOpenPdf"
        Me.cmdOpenPdf.Size = New System.Drawing.Size(80, 29)
        Me.cmdOpenPdf.Text = "Open PDF"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 32)
        '
        'cmdSaveACopy
        '
        Me.cmdSaveACopy.Image = CType(resources.GetObject("cmdSaveACopy.Image"), System.Drawing.Image)
        Me.cmdSaveACopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSaveACopy.Name = "cmdSaveACopy"
        Me.cmdSaveACopy.Size = New System.Drawing.Size(91, 29)
        Me.cmdSaveACopy.Text = "Save a Copy"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpManualToolStripMenuItem, Me.ProductWebsiteToolStripMenuItem, Me.ToolStripMenuItem1, Me.AboutToolStripMenuItem})
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(61, 29)
        Me.ToolStripButton1.Text = "Help"
        '
        'HelpManualToolStripMenuItem
        '
        Me.HelpManualToolStripMenuItem.Name = "HelpManualToolStripMenuItem"
        Me.HelpManualToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.HelpManualToolStripMenuItem.Text = "Help Manual"
        '
        'ProductWebsiteToolStripMenuItem
        '
        Me.ProductWebsiteToolStripMenuItem.Name = "ProductWebsiteToolStripMenuItem"
        Me.ProductWebsiteToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.ProductWebsiteToolStripMenuItem.Text = "Product Website"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(158, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 32)
        '
        'tbZoomLabel
        '
        Me.tbZoomLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbZoomLabel.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbZoomLabel.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tbZoomLabel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblZoom})
        Me.tbZoomLabel.Location = New System.Drawing.Point(200, 888)
        Me.tbZoomLabel.Name = "tbZoomLabel"
        Me.tbZoomLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tbZoomLabel.Size = New System.Drawing.Size(1133, 32)
        Me.tbZoomLabel.TabIndex = 8
        Me.tbZoomLabel.Text = "ToolStrip2"
        '
        'lblZoom
        '
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblZoom.Size = New System.Drawing.Size(35, 29)
        Me.lblZoom.Text = "100%"
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'frmWebView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1453, 920)
        Me.Controls.Add(Me.tlpMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWebView"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "    PeldeNor PDF Reader"
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsAttachments.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.tlpAttachments.ResumeLayout(False)
        Me.tlpAttachmentsParent.ResumeLayout(False)
        Me.tbHideAttachmentsPanel.ResumeLayout(False)
        Me.tbHideAttachmentsPanel.PerformLayout()
        Me.tbAttachments.ResumeLayout(False)
        Me.tbAttachments.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tbShowAttachments.ResumeLayout(False)
        Me.tbShowAttachments.PerformLayout()
        Me.tbZoom.ResumeLayout(False)
        Me.tbZoom.PerformLayout()
        Me.tbGeneral.ResumeLayout(False)
        Me.tbGeneral.PerformLayout()
        Me.tbZoomLabel.ResumeLayout(False)
        Me.tbZoomLabel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ilFiles As ImageList
    Friend WithEvents WebView21 As Microsoft.Web.WebView2.WinForms.WebView2
    Friend WithEvents lvAttachments As ListView
    Friend WithEvents colAttachmentName As ColumnHeader
    Friend WithEvents colAttachmentDescription As ColumnHeader
    Friend WithEvents colAttachmentSize As ColumnHeader
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tbAttachments As ToolStrip
    Friend WithEvents cmdSaveAttachmentsAs As ToolStripButton
    Friend WithEvents cmdAddAttachments As ToolStripButton
    Friend WithEvents cmdRemoveAttachments As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents tbZoom As ToolStrip
    Friend WithEvents cmdZoomIn2 As ToolStripButton
    Friend WithEvents cmdOriginalSize2 As ToolStripButton
    Friend WithEvents cmdZoomOut2 As ToolStripButton
    Friend WithEvents tlpAttachments As TableLayoutPanel
    Friend WithEvents tbShowAttachments As ToolStrip
    Friend WithEvents cmdShowAttachments As ToolStripButton
    Friend WithEvents tbZoomLabel As ToolStrip
    Friend WithEvents lblZoom As ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents tlpAttachmentsParent As TableLayoutPanel
    Friend WithEvents tbHideAttachmentsPanel As ToolStrip
    Friend WithEvents cmdHideAttachmentsPanel As ToolStripButton
    Friend WithEvents cmdSaveAllAttachmentsAs As ToolStripButton
    Public WithEvents splitMain As SplitContainer
    Friend WithEvents SFD As SaveFileDialog
    Friend WithEvents FBD As FolderBrowserDialog
    Friend WithEvents OFD As OpenFileDialog
    Friend WithEvents cmsAttachments As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaaveAllToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tbGeneral As ToolStrip
    Friend WithEvents cmdOpenPdf As ToolStripButton
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents cmdSaveACopy As ToolStripButton
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents ToolStripButton1 As ToolStripDropDownButton
    Friend WithEvents HelpManualToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ProductWebsiteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents cmdOpenAttachment As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
End Class
