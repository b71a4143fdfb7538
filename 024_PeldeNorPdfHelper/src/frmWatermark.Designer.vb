<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWatermark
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWatermark))
        Me.lblSecurity = New System.Windows.Forms.Label()
        Me.optText = New System.Windows.Forms.RadioButton()
        Me.optImage = New System.Windows.Forms.RadioButton()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbImagePath = New System.Windows.Forms.TextBox()
        Me.cbChooseImageFile = New System.Windows.Forms.Button()
        Me.cboFonts = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboSize = New System.Windows.Forms.ComboBox()
        Me.tbOpacity = New System.Windows.Forms.TrackBar()
        Me.cboOpacity = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbTexts = New System.Windows.Forms.TextBox()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.pb1 = New System.Windows.Forms.PictureBox()
        Me.lblOpenPasswordInfo = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.optBLACK = New System.Windows.Forms.RadioButton()
        Me.tlpColor = New System.Windows.Forms.TableLayoutPanel()
        Me.optYELLOW = New System.Windows.Forms.RadioButton()
        Me.optWHITE = New System.Windows.Forms.RadioButton()
        Me.optRED = New System.Windows.Forms.RadioButton()
        Me.optPINK = New System.Windows.Forms.RadioButton()
        Me.optORANGE = New System.Windows.Forms.RadioButton()
        Me.optMAGENTA = New System.Windows.Forms.RadioButton()
        Me.optLIGHT_GRAY = New System.Windows.Forms.RadioButton()
        Me.optGREEN = New System.Windows.Forms.RadioButton()
        Me.optGRAY = New System.Windows.Forms.RadioButton()
        Me.optDARK_GRAY = New System.Windows.Forms.RadioButton()
        Me.optCYAN = New System.Windows.Forms.RadioButton()
        Me.optBLUE = New System.Windows.Forms.RadioButton()
        Me.chkBold = New System.Windows.Forms.CheckBox()
        Me.chkItalics = New System.Windows.Forms.CheckBox()
        Me.panelText = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cboAngle = New System.Windows.Forms.ComboBox()
        Me.optCustom = New System.Windows.Forms.RadioButton()
        Me.opt45 = New System.Windows.Forms.RadioButton()
        Me.optNoRotation = New System.Windows.Forms.RadioButton()
        Me.opt45Minus = New System.Windows.Forms.RadioButton()
        Me.panelImage = New System.Windows.Forms.Panel()
        Me.logo = New System.Windows.Forms.PictureBox()
        Me.tbOpacityImage = New System.Windows.Forms.TrackBar()
        Me.cboOpacityImage = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.optNone = New System.Windows.Forms.RadioButton()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.cboTemplates = New System.Windows.Forms.ComboBox()
        Me.cbSaveTemplate = New System.Windows.Forms.Button()
        Me.cbNew = New System.Windows.Forms.Button()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.PanelLoadTemplate = New System.Windows.Forms.Panel()
        Me.PanelCurrentTemplate = New System.Windows.Forms.Panel()
        Me.tbTemplateName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        CType(Me.tbOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpColor.SuspendLayout()
        Me.panelText.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.panelImage.SuspendLayout()
        CType(Me.logo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOpacityImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLoadTemplate.SuspendLayout()
        Me.PanelCurrentTemplate.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSecurity
        '
        Me.lblSecurity.AutoEllipsis = True
        Me.lblSecurity.Font = New System.Drawing.Font("Tahoma", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSecurity.ForeColor = System.Drawing.Color.Gray
        Me.lblSecurity.Location = New System.Drawing.Point(12, 5)
        Me.lblSecurity.Name = "lblSecurity"
        Me.lblSecurity.Size = New System.Drawing.Size(590, 22)
        Me.lblSecurity.TabIndex = 0
        Me.lblSecurity.Text = "Add Watermark"
        '
        'optText
        '
        Me.optText.AutoSize = True
        Me.optText.Location = New System.Drawing.Point(28, 188)
        Me.optText.Name = "optText"
        Me.optText.Size = New System.Drawing.Size(115, 17)
        Me.optText.TabIndex = 7
        Me.optText.TabStop = True
        Me.optText.Text = "Text as Watermark"
        Me.optText.UseVisualStyleBackColor = True
        '
        'optImage
        '
        Me.optImage.AutoSize = True
        Me.optImage.Location = New System.Drawing.Point(28, 91)
        Me.optImage.Name = "optImage"
        Me.optImage.Size = New System.Drawing.Size(126, 17)
        Me.optImage.TabIndex = 4
        Me.optImage.TabStop = True
        Me.optImage.Text = " Image as Watermark"
        Me.optImage.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(485, 507)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(110, 28)
        Me.cmdExit.TabIndex = 11
        Me.cmdExit.Text = "Cancel"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "continue"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(369, 507)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(110, 28)
        Me.cmdSave.TabIndex = 10
        Me.cmdSave.Text = "Confirm"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'il16
        '
        Me.il16.ImageStream = CType(resources.GetObject("il16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il16.TransparentColor = System.Drawing.Color.Transparent
        Me.il16.Images.SetKeyName(0, "save")
        Me.il16.Images.SetKeyName(1, "new")
        Me.il16.Images.SetKeyName(2, "delete")
        Me.il16.Images.SetKeyName(3, "image")
        Me.il16.Images.SetKeyName(4, "continue")
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(139, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "File Name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbImagePath
        '
        Me.tbImagePath.Location = New System.Drawing.Point(157, 3)
        Me.tbImagePath.Name = "tbImagePath"
        Me.tbImagePath.ReadOnly = True
        Me.tbImagePath.Size = New System.Drawing.Size(330, 20)
        Me.tbImagePath.TabIndex = 1
        '
        'cbChooseImageFile
        '
        Me.cbChooseImageFile.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbChooseImageFile.ImageKey = "image"
        Me.cbChooseImageFile.ImageList = Me.il16
        Me.cbChooseImageFile.Location = New System.Drawing.Point(490, 1)
        Me.cbChooseImageFile.Name = "cbChooseImageFile"
        Me.cbChooseImageFile.Size = New System.Drawing.Size(26, 24)
        Me.cbChooseImageFile.TabIndex = 2
        Me.cbChooseImageFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbChooseImageFile.UseVisualStyleBackColor = True
        '
        'cboFonts
        '
        Me.cboFonts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFonts.FormattingEnabled = True
        Me.cboFonts.Location = New System.Drawing.Point(157, 142)
        Me.cboFonts.Name = "cboFonts"
        Me.cboFonts.Size = New System.Drawing.Size(205, 21)
        Me.cboFonts.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(2, 145)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Font:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(459, 145)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Size:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboSize
        '
        Me.cboSize.BackColor = System.Drawing.SystemColors.Window
        Me.cboSize.FormattingEnabled = True
        Me.cboSize.Location = New System.Drawing.Point(532, 142)
        Me.cboSize.MaxLength = 3
        Me.cboSize.Name = "cboSize"
        Me.cboSize.Size = New System.Drawing.Size(68, 21)
        Me.cboSize.TabIndex = 6
        '
        'tbOpacity
        '
        Me.tbOpacity.AutoSize = False
        Me.tbOpacity.LargeChange = 4
        Me.tbOpacity.Location = New System.Drawing.Point(155, 240)
        Me.tbOpacity.Maximum = 99
        Me.tbOpacity.Name = "tbOpacity"
        Me.tbOpacity.Size = New System.Drawing.Size(175, 35)
        Me.tbOpacity.TabIndex = 10
        Me.tbOpacity.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboOpacity
        '
        Me.cboOpacity.FormattingEnabled = True
        Me.cboOpacity.Location = New System.Drawing.Point(336, 240)
        Me.cboOpacity.MaxLength = 2
        Me.cboOpacity.Name = "cboOpacity"
        Me.cboOpacity.Size = New System.Drawing.Size(54, 21)
        Me.cboOpacity.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 243)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(147, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Opacity:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Location = New System.Drawing.Point(-12, 493)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(650, 2)
        Me.Label6.TabIndex = 9
        '
        'tbTexts
        '
        Me.tbTexts.AcceptsReturn = True
        Me.tbTexts.Location = New System.Drawing.Point(158, 7)
        Me.tbTexts.Multiline = True
        Me.tbTexts.Name = "tbTexts"
        Me.tbTexts.Size = New System.Drawing.Size(442, 129)
        Me.tbTexts.TabIndex = 0
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'pb1
        '
        Me.pb1.Image = CType(resources.GetObject("pb1.Image"), System.Drawing.Image)
        Me.pb1.Location = New System.Drawing.Point(164, 25)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(16, 16)
        Me.pb1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb1.TabIndex = 61
        Me.pb1.TabStop = False
        '
        'lblOpenPasswordInfo
        '
        Me.lblOpenPasswordInfo.Location = New System.Drawing.Point(183, 26)
        Me.lblOpenPasswordInfo.Name = "lblOpenPasswordInfo"
        Me.lblOpenPasswordInfo.Size = New System.Drawing.Size(296, 13)
        Me.lblOpenPasswordInfo.TabIndex = 3
        Me.lblOpenPasswordInfo.Text = "Image will be aligned in the center of each page"
        Me.lblOpenPasswordInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(2, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(147, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Fore Color:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optBLACK
        '
        Me.optBLACK.Appearance = System.Windows.Forms.Appearance.Button
        Me.optBLACK.BackColor = System.Drawing.Color.Black
        Me.optBLACK.Location = New System.Drawing.Point(1, 2)
        Me.optBLACK.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optBLACK.Name = "optBLACK"
        Me.optBLACK.Size = New System.Drawing.Size(28, 24)
        Me.optBLACK.TabIndex = 0
        Me.optBLACK.TabStop = True
        Me.optBLACK.UseVisualStyleBackColor = False
        '
        'tlpColor
        '
        Me.tlpColor.ColumnCount = 14
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpColor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpColor.Controls.Add(Me.optYELLOW, 12, 0)
        Me.tlpColor.Controls.Add(Me.optWHITE, 11, 0)
        Me.tlpColor.Controls.Add(Me.optRED, 10, 0)
        Me.tlpColor.Controls.Add(Me.optPINK, 9, 0)
        Me.tlpColor.Controls.Add(Me.optORANGE, 8, 0)
        Me.tlpColor.Controls.Add(Me.optMAGENTA, 7, 0)
        Me.tlpColor.Controls.Add(Me.optLIGHT_GRAY, 6, 0)
        Me.tlpColor.Controls.Add(Me.optGREEN, 5, 0)
        Me.tlpColor.Controls.Add(Me.optGRAY, 4, 0)
        Me.tlpColor.Controls.Add(Me.optDARK_GRAY, 3, 0)
        Me.tlpColor.Controls.Add(Me.optCYAN, 2, 0)
        Me.tlpColor.Controls.Add(Me.optBLUE, 1, 0)
        Me.tlpColor.Controls.Add(Me.optBLACK, 0, 0)
        Me.tlpColor.Location = New System.Drawing.Point(155, 169)
        Me.tlpColor.Name = "tlpColor"
        Me.tlpColor.RowCount = 1
        Me.tlpColor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpColor.Size = New System.Drawing.Size(390, 28)
        Me.tlpColor.TabIndex = 8
        Me.tlpColor.TabStop = True
        '
        'optYELLOW
        '
        Me.optYELLOW.Appearance = System.Windows.Forms.Appearance.Button
        Me.optYELLOW.BackColor = System.Drawing.Color.Yellow
        Me.optYELLOW.Location = New System.Drawing.Point(361, 2)
        Me.optYELLOW.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optYELLOW.Name = "optYELLOW"
        Me.optYELLOW.Size = New System.Drawing.Size(28, 24)
        Me.optYELLOW.TabIndex = 12
        Me.optYELLOW.TabStop = True
        Me.optYELLOW.UseVisualStyleBackColor = False
        '
        'optWHITE
        '
        Me.optWHITE.Appearance = System.Windows.Forms.Appearance.Button
        Me.optWHITE.BackColor = System.Drawing.Color.White
        Me.optWHITE.Location = New System.Drawing.Point(331, 2)
        Me.optWHITE.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optWHITE.Name = "optWHITE"
        Me.optWHITE.Size = New System.Drawing.Size(28, 24)
        Me.optWHITE.TabIndex = 11
        Me.optWHITE.TabStop = True
        Me.optWHITE.UseVisualStyleBackColor = False
        '
        'optRED
        '
        Me.optRED.Appearance = System.Windows.Forms.Appearance.Button
        Me.optRED.BackColor = System.Drawing.Color.Red
        Me.optRED.Location = New System.Drawing.Point(301, 2)
        Me.optRED.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optRED.Name = "optRED"
        Me.optRED.Size = New System.Drawing.Size(28, 24)
        Me.optRED.TabIndex = 10
        Me.optRED.TabStop = True
        Me.optRED.UseVisualStyleBackColor = False
        '
        'optPINK
        '
        Me.optPINK.Appearance = System.Windows.Forms.Appearance.Button
        Me.optPINK.BackColor = System.Drawing.Color.Pink
        Me.optPINK.Location = New System.Drawing.Point(271, 2)
        Me.optPINK.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optPINK.Name = "optPINK"
        Me.optPINK.Size = New System.Drawing.Size(28, 24)
        Me.optPINK.TabIndex = 9
        Me.optPINK.TabStop = True
        Me.optPINK.UseVisualStyleBackColor = False
        '
        'optORANGE
        '
        Me.optORANGE.Appearance = System.Windows.Forms.Appearance.Button
        Me.optORANGE.BackColor = System.Drawing.Color.Orange
        Me.optORANGE.Location = New System.Drawing.Point(241, 2)
        Me.optORANGE.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optORANGE.Name = "optORANGE"
        Me.optORANGE.Size = New System.Drawing.Size(28, 24)
        Me.optORANGE.TabIndex = 8
        Me.optORANGE.TabStop = True
        Me.optORANGE.UseVisualStyleBackColor = False
        '
        'optMAGENTA
        '
        Me.optMAGENTA.Appearance = System.Windows.Forms.Appearance.Button
        Me.optMAGENTA.BackColor = System.Drawing.Color.Magenta
        Me.optMAGENTA.Location = New System.Drawing.Point(211, 2)
        Me.optMAGENTA.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optMAGENTA.Name = "optMAGENTA"
        Me.optMAGENTA.Size = New System.Drawing.Size(28, 24)
        Me.optMAGENTA.TabIndex = 7
        Me.optMAGENTA.TabStop = True
        Me.optMAGENTA.UseVisualStyleBackColor = False
        '
        'optLIGHT_GRAY
        '
        Me.optLIGHT_GRAY.Appearance = System.Windows.Forms.Appearance.Button
        Me.optLIGHT_GRAY.BackColor = System.Drawing.Color.LightGray
        Me.optLIGHT_GRAY.Location = New System.Drawing.Point(181, 2)
        Me.optLIGHT_GRAY.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optLIGHT_GRAY.Name = "optLIGHT_GRAY"
        Me.optLIGHT_GRAY.Size = New System.Drawing.Size(28, 24)
        Me.optLIGHT_GRAY.TabIndex = 6
        Me.optLIGHT_GRAY.TabStop = True
        Me.optLIGHT_GRAY.UseVisualStyleBackColor = False
        '
        'optGREEN
        '
        Me.optGREEN.Appearance = System.Windows.Forms.Appearance.Button
        Me.optGREEN.BackColor = System.Drawing.Color.Green
        Me.optGREEN.Location = New System.Drawing.Point(151, 2)
        Me.optGREEN.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optGREEN.Name = "optGREEN"
        Me.optGREEN.Size = New System.Drawing.Size(28, 24)
        Me.optGREEN.TabIndex = 5
        Me.optGREEN.TabStop = True
        Me.optGREEN.UseVisualStyleBackColor = False
        '
        'optGRAY
        '
        Me.optGRAY.Appearance = System.Windows.Forms.Appearance.Button
        Me.optGRAY.BackColor = System.Drawing.Color.Gray
        Me.optGRAY.Location = New System.Drawing.Point(121, 2)
        Me.optGRAY.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optGRAY.Name = "optGRAY"
        Me.optGRAY.Size = New System.Drawing.Size(28, 24)
        Me.optGRAY.TabIndex = 4
        Me.optGRAY.TabStop = True
        Me.optGRAY.UseVisualStyleBackColor = False
        '
        'optDARK_GRAY
        '
        Me.optDARK_GRAY.Appearance = System.Windows.Forms.Appearance.Button
        Me.optDARK_GRAY.BackColor = System.Drawing.Color.DarkGray
        Me.optDARK_GRAY.Location = New System.Drawing.Point(91, 2)
        Me.optDARK_GRAY.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optDARK_GRAY.Name = "optDARK_GRAY"
        Me.optDARK_GRAY.Size = New System.Drawing.Size(28, 24)
        Me.optDARK_GRAY.TabIndex = 3
        Me.optDARK_GRAY.TabStop = True
        Me.optDARK_GRAY.UseVisualStyleBackColor = False
        '
        'optCYAN
        '
        Me.optCYAN.Appearance = System.Windows.Forms.Appearance.Button
        Me.optCYAN.BackColor = System.Drawing.Color.Cyan
        Me.optCYAN.Location = New System.Drawing.Point(61, 2)
        Me.optCYAN.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optCYAN.Name = "optCYAN"
        Me.optCYAN.Size = New System.Drawing.Size(28, 24)
        Me.optCYAN.TabIndex = 2
        Me.optCYAN.TabStop = True
        Me.optCYAN.UseVisualStyleBackColor = False
        '
        'optBLUE
        '
        Me.optBLUE.Appearance = System.Windows.Forms.Appearance.Button
        Me.optBLUE.BackColor = System.Drawing.Color.Blue
        Me.optBLUE.Location = New System.Drawing.Point(31, 2)
        Me.optBLUE.Margin = New System.Windows.Forms.Padding(1, 2, 0, 0)
        Me.optBLUE.Name = "optBLUE"
        Me.optBLUE.Size = New System.Drawing.Size(28, 24)
        Me.optBLUE.TabIndex = 1
        Me.optBLUE.TabStop = True
        Me.optBLUE.UseVisualStyleBackColor = False
        '
        'chkBold
        '
        Me.chkBold.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBold.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBold.Location = New System.Drawing.Point(365, 141)
        Me.chkBold.Name = "chkBold"
        Me.chkBold.Size = New System.Drawing.Size(28, 24)
        Me.chkBold.TabIndex = 3
        Me.chkBold.Text = "B"
        Me.chkBold.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkBold.UseVisualStyleBackColor = True
        '
        'chkItalics
        '
        Me.chkItalics.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkItalics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkItalics.Location = New System.Drawing.Point(395, 141)
        Me.chkItalics.Name = "chkItalics"
        Me.chkItalics.Size = New System.Drawing.Size(28, 24)
        Me.chkItalics.TabIndex = 4
        Me.chkItalics.Text = "I"
        Me.chkItalics.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkItalics.UseVisualStyleBackColor = True
        '
        'panelText
        '
        Me.panelText.Controls.Add(Me.Label4)
        Me.panelText.Controls.Add(Me.Panel3)
        Me.panelText.Controls.Add(Me.tbTexts)
        Me.panelText.Controls.Add(Me.chkItalics)
        Me.panelText.Controls.Add(Me.cboFonts)
        Me.panelText.Controls.Add(Me.chkBold)
        Me.panelText.Controls.Add(Me.Label1)
        Me.panelText.Controls.Add(Me.tlpColor)
        Me.panelText.Controls.Add(Me.Label2)
        Me.panelText.Controls.Add(Me.Label7)
        Me.panelText.Controls.Add(Me.cboSize)
        Me.panelText.Controls.Add(Me.tbOpacity)
        Me.panelText.Controls.Add(Me.cboOpacity)
        Me.panelText.Controls.Add(Me.Label5)
        Me.panelText.Location = New System.Drawing.Point(-5, 205)
        Me.panelText.Name = "panelText"
        Me.panelText.Size = New System.Drawing.Size(607, 285)
        Me.panelText.TabIndex = 8
        Me.panelText.TabStop = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(2, 210)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(147, 13)
        Me.Label4.TabIndex = 57
        Me.Label4.Text = "Rotation:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.cboAngle)
        Me.Panel3.Controls.Add(Me.optCustom)
        Me.Panel3.Controls.Add(Me.opt45)
        Me.Panel3.Controls.Add(Me.optNoRotation)
        Me.Panel3.Controls.Add(Me.opt45Minus)
        Me.Panel3.Location = New System.Drawing.Point(155, 203)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(445, 25)
        Me.Panel3.TabIndex = 56
        Me.Panel3.TabStop = True
        '
        'cboAngle
        '
        Me.cboAngle.FormattingEnabled = True
        Me.cboAngle.Location = New System.Drawing.Point(377, 2)
        Me.cboAngle.MaxLength = 3
        Me.cboAngle.Name = "cboAngle"
        Me.cboAngle.Size = New System.Drawing.Size(68, 21)
        Me.cboAngle.TabIndex = 4
        '
        'optCustom
        '
        Me.optCustom.AutoSize = True
        Me.optCustom.Location = New System.Drawing.Point(307, 3)
        Me.optCustom.Name = "optCustom"
        Me.optCustom.Size = New System.Drawing.Size(60, 17)
        Me.optCustom.TabIndex = 3
        Me.optCustom.TabStop = True
        Me.optCustom.Text = "Custom"
        Me.optCustom.UseVisualStyleBackColor = True
        '
        'opt45
        '
        Me.opt45.AutoSize = True
        Me.opt45.Location = New System.Drawing.Point(210, 3)
        Me.opt45.Name = "opt45"
        Me.opt45.Size = New System.Drawing.Size(37, 17)
        Me.opt45.TabIndex = 2
        Me.opt45.TabStop = True
        Me.opt45.Text = "45"
        Me.opt45.UseVisualStyleBackColor = True
        '
        'optNoRotation
        '
        Me.optNoRotation.AutoSize = True
        Me.optNoRotation.Location = New System.Drawing.Point(108, 3)
        Me.optNoRotation.Name = "optNoRotation"
        Me.optNoRotation.Size = New System.Drawing.Size(51, 17)
        Me.optNoRotation.TabIndex = 1
        Me.optNoRotation.TabStop = True
        Me.optNoRotation.Text = "None"
        Me.optNoRotation.UseVisualStyleBackColor = True
        '
        'opt45Minus
        '
        Me.opt45Minus.AutoSize = True
        Me.opt45Minus.Location = New System.Drawing.Point(5, 3)
        Me.opt45Minus.Name = "opt45Minus"
        Me.opt45Minus.Size = New System.Drawing.Size(40, 17)
        Me.opt45Minus.TabIndex = 0
        Me.opt45Minus.TabStop = True
        Me.opt45Minus.Text = "-45"
        Me.opt45Minus.UseVisualStyleBackColor = True
        '
        'panelImage
        '
        Me.panelImage.Controls.Add(Me.logo)
        Me.panelImage.Controls.Add(Me.tbOpacityImage)
        Me.panelImage.Controls.Add(Me.cboOpacityImage)
        Me.panelImage.Controls.Add(Me.Label9)
        Me.panelImage.Controls.Add(Me.tbImagePath)
        Me.panelImage.Controls.Add(Me.Label3)
        Me.panelImage.Controls.Add(Me.pb1)
        Me.panelImage.Controls.Add(Me.cbChooseImageFile)
        Me.panelImage.Controls.Add(Me.lblOpenPasswordInfo)
        Me.panelImage.Location = New System.Drawing.Point(-5, 114)
        Me.panelImage.Name = "panelImage"
        Me.panelImage.Size = New System.Drawing.Size(607, 68)
        Me.panelImage.TabIndex = 5
        Me.panelImage.TabStop = True
        '
        'logo
        '
        Me.logo.Location = New System.Drawing.Point(518, 0)
        Me.logo.Name = "logo"
        Me.logo.Size = New System.Drawing.Size(89, 65)
        Me.logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.logo.TabIndex = 68
        Me.logo.TabStop = False
        '
        'tbOpacityImage
        '
        Me.tbOpacityImage.AutoSize = False
        Me.tbOpacityImage.LargeChange = 4
        Me.tbOpacityImage.Location = New System.Drawing.Point(155, 45)
        Me.tbOpacityImage.Maximum = 99
        Me.tbOpacityImage.Name = "tbOpacityImage"
        Me.tbOpacityImage.Size = New System.Drawing.Size(178, 23)
        Me.tbOpacityImage.TabIndex = 5
        Me.tbOpacityImage.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboOpacityImage
        '
        Me.cboOpacityImage.FormattingEnabled = True
        Me.cboOpacityImage.Location = New System.Drawing.Point(339, 45)
        Me.cboOpacityImage.MaxLength = 2
        Me.cboOpacityImage.Name = "cboOpacityImage"
        Me.cboOpacityImage.Size = New System.Drawing.Size(54, 21)
        Me.cboOpacityImage.TabIndex = 6
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(11, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(140, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Opacity:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optNone
        '
        Me.optNone.AutoSize = True
        Me.optNone.Location = New System.Drawing.Point(28, 65)
        Me.optNone.Name = "optNone"
        Me.optNone.Size = New System.Drawing.Size(51, 17)
        Me.optNone.TabIndex = 3
        Me.optNone.TabStop = True
        Me.optNone.Text = "None"
        Me.optNone.UseVisualStyleBackColor = True
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(3, 6)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(120, 13)
        Me.lblTemplate.TabIndex = 0
        Me.lblTemplate.Text = "Load Profile"
        Me.lblTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboTemplates
        '
        Me.cboTemplates.FormattingEnabled = True
        Me.cboTemplates.Location = New System.Drawing.Point(129, 3)
        Me.cboTemplates.Name = "cboTemplates"
        Me.cboTemplates.Size = New System.Drawing.Size(205, 21)
        Me.cboTemplates.TabIndex = 1
        '
        'cbSaveTemplate
        '
        Me.cbSaveTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSaveTemplate.ImageKey = "save"
        Me.cbSaveTemplate.ImageList = Me.il16
        Me.cbSaveTemplate.Location = New System.Drawing.Point(338, 2)
        Me.cbSaveTemplate.Name = "cbSaveTemplate"
        Me.cbSaveTemplate.Size = New System.Drawing.Size(26, 24)
        Me.cbSaveTemplate.TabIndex = 2
        Me.cbSaveTemplate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbSaveTemplate.UseVisualStyleBackColor = True
        '
        'cbNew
        '
        Me.cbNew.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbNew.ImageKey = "new"
        Me.cbNew.ImageList = Me.il16
        Me.cbNew.Location = New System.Drawing.Point(368, 2)
        Me.cbNew.Name = "cbNew"
        Me.cbNew.Size = New System.Drawing.Size(26, 24)
        Me.cbNew.TabIndex = 3
        Me.cbNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbNew.UseVisualStyleBackColor = True
        '
        'cbRemove
        '
        Me.cbRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRemove.ImageKey = "delete"
        Me.cbRemove.ImageList = Me.il16
        Me.cbRemove.Location = New System.Drawing.Point(398, 2)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(26, 24)
        Me.cbRemove.TabIndex = 4
        Me.cbRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Green
        Me.lblWarning.Location = New System.Drawing.Point(157, 62)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(438, 13)
        Me.lblWarning.TabIndex = 2
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelLoadTemplate
        '
        Me.PanelLoadTemplate.Controls.Add(Me.cboTemplates)
        Me.PanelLoadTemplate.Controls.Add(Me.lblTemplate)
        Me.PanelLoadTemplate.Controls.Add(Me.cbRemove)
        Me.PanelLoadTemplate.Controls.Add(Me.cbSaveTemplate)
        Me.PanelLoadTemplate.Controls.Add(Me.cbNew)
        Me.PanelLoadTemplate.Location = New System.Drawing.Point(28, 30)
        Me.PanelLoadTemplate.Name = "PanelLoadTemplate"
        Me.PanelLoadTemplate.Size = New System.Drawing.Size(433, 29)
        Me.PanelLoadTemplate.TabIndex = 1
        Me.PanelLoadTemplate.TabStop = True
        '
        'PanelCurrentTemplate
        '
        Me.PanelCurrentTemplate.Controls.Add(Me.tbTemplateName)
        Me.PanelCurrentTemplate.Controls.Add(Me.Label8)
        Me.PanelCurrentTemplate.Location = New System.Drawing.Point(648, 157)
        Me.PanelCurrentTemplate.Name = "PanelCurrentTemplate"
        Me.PanelCurrentTemplate.Size = New System.Drawing.Size(433, 29)
        Me.PanelCurrentTemplate.TabIndex = 6
        Me.PanelCurrentTemplate.TabStop = True
        '
        'tbTemplateName
        '
        Me.tbTemplateName.BackColor = System.Drawing.SystemColors.Window
        Me.tbTemplateName.Location = New System.Drawing.Point(129, 0)
        Me.tbTemplateName.Name = "tbTemplateName"
        Me.tbTemplateName.Size = New System.Drawing.Size(287, 20)
        Me.tbTemplateName.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(3, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Profile Name"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmWatermark
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(615, 548)
        Me.Controls.Add(Me.PanelCurrentTemplate)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.PanelLoadTemplate)
        Me.Controls.Add(Me.optNone)
        Me.Controls.Add(Me.panelImage)
        Me.Controls.Add(Me.panelText)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.optText)
        Me.Controls.Add(Me.optImage)
        Me.Controls.Add(Me.lblSecurity)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWatermark"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PDF Watermark"
        CType(Me.tbOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpColor.ResumeLayout(False)
        Me.panelText.ResumeLayout(False)
        Me.panelText.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.panelImage.ResumeLayout(False)
        Me.panelImage.PerformLayout()
        CType(Me.logo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOpacityImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLoadTemplate.ResumeLayout(False)
        Me.PanelCurrentTemplate.ResumeLayout(False)
        Me.PanelCurrentTemplate.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSecurity As System.Windows.Forms.Label
    Public WithEvents optText As System.Windows.Forms.RadioButton
    Public WithEvents optImage As System.Windows.Forms.RadioButton
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents tbImagePath As System.Windows.Forms.TextBox
    Friend WithEvents cbChooseImageFile As System.Windows.Forms.Button
    Public WithEvents cboFonts As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cboSize As System.Windows.Forms.ComboBox
    Friend WithEvents tbOpacity As System.Windows.Forms.TrackBar
    Public WithEvents cboOpacity As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents tbTexts As System.Windows.Forms.TextBox
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pb1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblOpenPasswordInfo As System.Windows.Forms.Label
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents optBLACK As System.Windows.Forms.RadioButton
    Friend WithEvents tlpColor As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents optYELLOW As System.Windows.Forms.RadioButton
    Friend WithEvents optWHITE As System.Windows.Forms.RadioButton
    Friend WithEvents optRED As System.Windows.Forms.RadioButton
    Friend WithEvents optPINK As System.Windows.Forms.RadioButton
    Friend WithEvents optORANGE As System.Windows.Forms.RadioButton
    Friend WithEvents optMAGENTA As System.Windows.Forms.RadioButton
    Friend WithEvents optLIGHT_GRAY As System.Windows.Forms.RadioButton
    Friend WithEvents optGREEN As System.Windows.Forms.RadioButton
    Friend WithEvents optGRAY As System.Windows.Forms.RadioButton
    Friend WithEvents optDARK_GRAY As System.Windows.Forms.RadioButton
    Friend WithEvents optCYAN As System.Windows.Forms.RadioButton
    Friend WithEvents optBLUE As System.Windows.Forms.RadioButton
    Public WithEvents chkBold As System.Windows.Forms.CheckBox
    Public WithEvents chkItalics As System.Windows.Forms.CheckBox
    Friend WithEvents panelText As System.Windows.Forms.Panel
    Friend WithEvents panelImage As System.Windows.Forms.Panel
    Friend WithEvents optNone As System.Windows.Forms.RadioButton
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents cboTemplates As System.Windows.Forms.ComboBox
    Friend WithEvents cbSaveTemplate As System.Windows.Forms.Button
    Friend WithEvents cbNew As System.Windows.Forms.Button
    Friend WithEvents cbRemove As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents PanelLoadTemplate As System.Windows.Forms.Panel
    Friend WithEvents PanelCurrentTemplate As System.Windows.Forms.Panel
    Friend WithEvents tbTemplateName As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents logo As System.Windows.Forms.PictureBox
    Friend WithEvents tbOpacityImage As System.Windows.Forms.TrackBar
    Public WithEvents cboOpacityImage As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents cboAngle As System.Windows.Forms.ComboBox
    Friend WithEvents optCustom As System.Windows.Forms.RadioButton
    Friend WithEvents opt45 As System.Windows.Forms.RadioButton
    Friend WithEvents optNoRotation As System.Windows.Forms.RadioButton
    Friend WithEvents opt45Minus As System.Windows.Forms.RadioButton
End Class
