<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurity
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSecurity))
        Me.lblOpenPassword = New System.Windows.Forms.Label()
        Me.lblSecurity = New System.Windows.Forms.Label()
        Me.chkRequireOpenPassword = New System.Windows.Forms.CheckBox()
        Me.tbOpenPassword = New System.Windows.Forms.TextBox()
        Me.gbOpen = New System.Windows.Forms.GroupBox()
        Me.pb1 = New System.Windows.Forms.PictureBox()
        Me.lblOpenPasswordInfo = New System.Windows.Forms.Label()
        Me.gbPermissions = New System.Windows.Forms.GroupBox()
        Me.chkAllowQualityPrint = New System.Windows.Forms.CheckBox()
        Me.chkAllowFormFilling = New System.Windows.Forms.CheckBox()
        Me.chkAllowAccessibility = New System.Windows.Forms.CheckBox()
        Me.chkAllowAssembly = New System.Windows.Forms.CheckBox()
        Me.chkAllowAnnotation = New System.Windows.Forms.CheckBox()
        Me.pb2 = New System.Windows.Forms.PictureBox()
        Me.chkAllowCopy = New System.Windows.Forms.CheckBox()
        Me.chkAllowChanges = New System.Windows.Forms.CheckBox()
        Me.chkAllowPrinting = New System.Windows.Forms.CheckBox()
        Me.lblPermissionsPasswordInfo = New System.Windows.Forms.Label()
        Me.chkRestrictPDF = New System.Windows.Forms.CheckBox()
        Me.tbPermissionsPassword = New System.Windows.Forms.TextBox()
        Me.lblPermissionsPassword = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.il16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.cbNew = New System.Windows.Forms.Button()
        Me.cbSaveTemplate = New System.Windows.Forms.Button()
        Me.cboTemplates = New System.Windows.Forms.ComboBox()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelCurrentTemplate = New System.Windows.Forms.Panel()
        Me.tbTemplateName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PanelLoadTemplate = New System.Windows.Forms.Panel()
        Me.gbOpen.SuspendLayout()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPermissions.SuspendLayout()
        CType(Me.pb2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCurrentTemplate.SuspendLayout()
        Me.PanelLoadTemplate.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOpenPassword
        '
        Me.lblOpenPassword.Location = New System.Drawing.Point(6, 48)
        Me.lblOpenPassword.Name = "lblOpenPassword"
        Me.lblOpenPassword.Size = New System.Drawing.Size(166, 13)
        Me.lblOpenPassword.TabIndex = 1
        Me.lblOpenPassword.Text = "Document Open Password:"
        Me.lblOpenPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSecurity
        '
        Me.lblSecurity.AutoEllipsis = True
        Me.lblSecurity.Font = New System.Drawing.Font("Tahoma", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSecurity.ForeColor = System.Drawing.Color.Gray
        Me.lblSecurity.Location = New System.Drawing.Point(10, 9)
        Me.lblSecurity.Name = "lblSecurity"
        Me.lblSecurity.Size = New System.Drawing.Size(476, 22)
        Me.lblSecurity.TabIndex = 0
        Me.lblSecurity.Text = "PDF Security Settings"
        '
        'chkRequireOpenPassword
        '
        Me.chkRequireOpenPassword.Location = New System.Drawing.Point(9, 19)
        Me.chkRequireOpenPassword.Name = "chkRequireOpenPassword"
        Me.chkRequireOpenPassword.Size = New System.Drawing.Size(457, 17)
        Me.chkRequireOpenPassword.TabIndex = 0
        Me.chkRequireOpenPassword.Text = "Require a password to open the document"
        Me.chkRequireOpenPassword.UseVisualStyleBackColor = True
        '
        'tbOpenPassword
        '
        Me.tbOpenPassword.Location = New System.Drawing.Point(178, 45)
        Me.tbOpenPassword.Name = "tbOpenPassword"
        Me.tbOpenPassword.Size = New System.Drawing.Size(204, 20)
        Me.tbOpenPassword.TabIndex = 2
        '
        'gbOpen
        '
        Me.gbOpen.Controls.Add(Me.pb1)
        Me.gbOpen.Controls.Add(Me.lblOpenPasswordInfo)
        Me.gbOpen.Controls.Add(Me.chkRequireOpenPassword)
        Me.gbOpen.Controls.Add(Me.tbOpenPassword)
        Me.gbOpen.Controls.Add(Me.lblOpenPassword)
        Me.gbOpen.Location = New System.Drawing.Point(10, 93)
        Me.gbOpen.Name = "gbOpen"
        Me.gbOpen.Size = New System.Drawing.Size(472, 102)
        Me.gbOpen.TabIndex = 3
        Me.gbOpen.TabStop = False
        Me.gbOpen.Text = "Document Open"
        '
        'pb1
        '
        Me.pb1.Image = CType(resources.GetObject("pb1.Image"), System.Drawing.Image)
        Me.pb1.Location = New System.Drawing.Point(79, 77)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(16, 16)
        Me.pb1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb1.TabIndex = 37
        Me.pb1.TabStop = False
        '
        'lblOpenPasswordInfo
        '
        Me.lblOpenPasswordInfo.Location = New System.Drawing.Point(94, 80)
        Me.lblOpenPasswordInfo.Name = "lblOpenPasswordInfo"
        Me.lblOpenPasswordInfo.Size = New System.Drawing.Size(365, 13)
        Me.lblOpenPasswordInfo.TabIndex = 3
        Me.lblOpenPasswordInfo.Text = "This password will be required to open the PDF"
        Me.lblOpenPasswordInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbPermissions
        '
        Me.gbPermissions.Controls.Add(Me.chkAllowQualityPrint)
        Me.gbPermissions.Controls.Add(Me.chkAllowFormFilling)
        Me.gbPermissions.Controls.Add(Me.chkAllowAccessibility)
        Me.gbPermissions.Controls.Add(Me.chkAllowAssembly)
        Me.gbPermissions.Controls.Add(Me.chkAllowAnnotation)
        Me.gbPermissions.Controls.Add(Me.pb2)
        Me.gbPermissions.Controls.Add(Me.chkAllowCopy)
        Me.gbPermissions.Controls.Add(Me.chkAllowChanges)
        Me.gbPermissions.Controls.Add(Me.chkAllowPrinting)
        Me.gbPermissions.Controls.Add(Me.lblPermissionsPasswordInfo)
        Me.gbPermissions.Controls.Add(Me.chkRestrictPDF)
        Me.gbPermissions.Controls.Add(Me.tbPermissionsPassword)
        Me.gbPermissions.Controls.Add(Me.lblPermissionsPassword)
        Me.gbPermissions.Location = New System.Drawing.Point(10, 201)
        Me.gbPermissions.Name = "gbPermissions"
        Me.gbPermissions.Size = New System.Drawing.Size(472, 288)
        Me.gbPermissions.TabIndex = 5
        Me.gbPermissions.TabStop = False
        Me.gbPermissions.Text = "Permissions"
        '
        'chkAllowQualityPrint
        '
        Me.chkAllowQualityPrint.Location = New System.Drawing.Point(47, 206)
        Me.chkAllowQualityPrint.Name = "chkAllowQualityPrint"
        Me.chkAllowQualityPrint.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowQualityPrint.TabIndex = 8
        Me.chkAllowQualityPrint.Text = "Allow Quality Print"
        Me.chkAllowQualityPrint.UseVisualStyleBackColor = True
        '
        'chkAllowFormFilling
        '
        Me.chkAllowFormFilling.Location = New System.Drawing.Point(47, 183)
        Me.chkAllowFormFilling.Name = "chkAllowFormFilling"
        Me.chkAllowFormFilling.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowFormFilling.TabIndex = 7
        Me.chkAllowFormFilling.Text = "Allow Filling of form fields"
        Me.chkAllowFormFilling.UseVisualStyleBackColor = True
        '
        'chkAllowAccessibility
        '
        Me.chkAllowAccessibility.Location = New System.Drawing.Point(47, 160)
        Me.chkAllowAccessibility.Name = "chkAllowAccessibility"
        Me.chkAllowAccessibility.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowAccessibility.TabIndex = 6
        Me.chkAllowAccessibility.Text = "Allow Content Copying for Accessbility"
        Me.chkAllowAccessibility.UseVisualStyleBackColor = True
        '
        'chkAllowAssembly
        '
        Me.chkAllowAssembly.Location = New System.Drawing.Point(47, 137)
        Me.chkAllowAssembly.Name = "chkAllowAssembly"
        Me.chkAllowAssembly.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowAssembly.TabIndex = 5
        Me.chkAllowAssembly.Text = "Allow Assembly"
        Me.chkAllowAssembly.UseVisualStyleBackColor = True
        '
        'chkAllowAnnotation
        '
        Me.chkAllowAnnotation.Location = New System.Drawing.Point(47, 114)
        Me.chkAllowAnnotation.Name = "chkAllowAnnotation"
        Me.chkAllowAnnotation.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowAnnotation.TabIndex = 4
        Me.chkAllowAnnotation.Text = "Allow Annotations"
        Me.chkAllowAnnotation.UseVisualStyleBackColor = True
        '
        'pb2
        '
        Me.pb2.Image = CType(resources.GetObject("pb2.Image"), System.Drawing.Image)
        Me.pb2.Location = New System.Drawing.Point(76, 263)
        Me.pb2.Name = "pb2"
        Me.pb2.Size = New System.Drawing.Size(16, 16)
        Me.pb2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb2.TabIndex = 38
        Me.pb2.TabStop = False
        '
        'chkAllowCopy
        '
        Me.chkAllowCopy.Location = New System.Drawing.Point(47, 91)
        Me.chkAllowCopy.Name = "chkAllowCopy"
        Me.chkAllowCopy.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowCopy.TabIndex = 3
        Me.chkAllowCopy.Text = "Allow Copying of Text, Images and other Contents"
        Me.chkAllowCopy.UseVisualStyleBackColor = True
        '
        'chkAllowChanges
        '
        Me.chkAllowChanges.Location = New System.Drawing.Point(47, 68)
        Me.chkAllowChanges.Name = "chkAllowChanges"
        Me.chkAllowChanges.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowChanges.TabIndex = 2
        Me.chkAllowChanges.Text = "Allow Changes"
        Me.chkAllowChanges.UseVisualStyleBackColor = True
        '
        'chkAllowPrinting
        '
        Me.chkAllowPrinting.Location = New System.Drawing.Point(47, 45)
        Me.chkAllowPrinting.Name = "chkAllowPrinting"
        Me.chkAllowPrinting.Size = New System.Drawing.Size(410, 17)
        Me.chkAllowPrinting.TabIndex = 1
        Me.chkAllowPrinting.Text = "Allow Printing"
        Me.chkAllowPrinting.UseVisualStyleBackColor = True
        '
        'lblPermissionsPasswordInfo
        '
        Me.lblPermissionsPasswordInfo.Location = New System.Drawing.Point(94, 263)
        Me.lblPermissionsPasswordInfo.Name = "lblPermissionsPasswordInfo"
        Me.lblPermissionsPasswordInfo.Size = New System.Drawing.Size(369, 16)
        Me.lblPermissionsPasswordInfo.TabIndex = 11
        Me.lblPermissionsPasswordInfo.Text = "This password will be required to change Permission Settings"
        Me.lblPermissionsPasswordInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkRestrictPDF
        '
        Me.chkRestrictPDF.Location = New System.Drawing.Point(9, 19)
        Me.chkRestrictPDF.Name = "chkRestrictPDF"
        Me.chkRestrictPDF.Size = New System.Drawing.Size(457, 20)
        Me.chkRestrictPDF.TabIndex = 0
        Me.chkRestrictPDF.Text = "Restrict Editing and Printing of the PDF"
        Me.chkRestrictPDF.UseVisualStyleBackColor = True
        '
        'tbPermissionsPassword
        '
        Me.tbPermissionsPassword.Location = New System.Drawing.Point(178, 240)
        Me.tbPermissionsPassword.Name = "tbPermissionsPassword"
        Me.tbPermissionsPassword.Size = New System.Drawing.Size(204, 20)
        Me.tbPermissionsPassword.TabIndex = 10
        '
        'lblPermissionsPassword
        '
        Me.lblPermissionsPassword.Location = New System.Drawing.Point(6, 240)
        Me.lblPermissionsPassword.Name = "lblPermissionsPassword"
        Me.lblPermissionsPassword.Size = New System.Drawing.Size(166, 16)
        Me.lblPermissionsPassword.TabIndex = 9
        Me.lblPermissionsPassword.Text = "Change Permissions Password:"
        Me.lblPermissionsPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(376, 520)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(110, 28)
        Me.cmdExit.TabIndex = 8
        Me.cmdExit.Text = "Cancel"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "continue"
        Me.cmdSave.ImageList = Me.il16
        Me.cmdSave.Location = New System.Drawing.Point(260, 520)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(110, 28)
        Me.cmdSave.TabIndex = 7
        Me.cmdSave.Text = "Continue"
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
        'cbRemove
        '
        Me.cbRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRemove.ImageKey = "delete"
        Me.cbRemove.ImageList = Me.il16
        Me.cbRemove.Location = New System.Drawing.Point(399, 2)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(26, 24)
        Me.cbRemove.TabIndex = 4
        Me.cbRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'cbNew
        '
        Me.cbNew.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbNew.ImageKey = "new"
        Me.cbNew.ImageList = Me.il16
        Me.cbNew.Location = New System.Drawing.Point(369, 2)
        Me.cbNew.Name = "cbNew"
        Me.cbNew.Size = New System.Drawing.Size(26, 24)
        Me.cbNew.TabIndex = 3
        Me.cbNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbNew.UseVisualStyleBackColor = True
        '
        'cbSaveTemplate
        '
        Me.cbSaveTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSaveTemplate.ImageKey = "save"
        Me.cbSaveTemplate.ImageList = Me.il16
        Me.cbSaveTemplate.Location = New System.Drawing.Point(339, 2)
        Me.cbSaveTemplate.Name = "cbSaveTemplate"
        Me.cbSaveTemplate.Size = New System.Drawing.Size(26, 24)
        Me.cbSaveTemplate.TabIndex = 2
        Me.cbSaveTemplate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbSaveTemplate.UseVisualStyleBackColor = True
        '
        'cboTemplates
        '
        Me.cboTemplates.FormattingEnabled = True
        Me.cboTemplates.Location = New System.Drawing.Point(108, 3)
        Me.cboTemplates.Name = "cboTemplates"
        Me.cboTemplates.Size = New System.Drawing.Size(225, 21)
        Me.cboTemplates.TabIndex = 1
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(3, 6)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(99, 13)
        Me.lblTemplate.TabIndex = 0
        Me.lblTemplate.Text = "Load Profile"
        Me.lblTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Green
        Me.lblWarning.Location = New System.Drawing.Point(10, 74)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(472, 13)
        Me.lblWarning.TabIndex = 2
        Me.lblWarning.Text = "Choose a profile or type in a name to continue"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(-82, 505)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(666, 1)
        Me.Label4.TabIndex = 6
        '
        'PanelCurrentTemplate
        '
        Me.PanelCurrentTemplate.Controls.Add(Me.tbTemplateName)
        Me.PanelCurrentTemplate.Controls.Add(Me.Label8)
        Me.PanelCurrentTemplate.Location = New System.Drawing.Point(535, 173)
        Me.PanelCurrentTemplate.Name = "PanelCurrentTemplate"
        Me.PanelCurrentTemplate.Size = New System.Drawing.Size(433, 29)
        Me.PanelCurrentTemplate.TabIndex = 4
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
        'PanelLoadTemplate
        '
        Me.PanelLoadTemplate.Controls.Add(Me.lblTemplate)
        Me.PanelLoadTemplate.Controls.Add(Me.cboTemplates)
        Me.PanelLoadTemplate.Controls.Add(Me.cbSaveTemplate)
        Me.PanelLoadTemplate.Controls.Add(Me.cbNew)
        Me.PanelLoadTemplate.Controls.Add(Me.cbRemove)
        Me.PanelLoadTemplate.Location = New System.Drawing.Point(14, 41)
        Me.PanelLoadTemplate.Name = "PanelLoadTemplate"
        Me.PanelLoadTemplate.Size = New System.Drawing.Size(433, 30)
        Me.PanelLoadTemplate.TabIndex = 1
        Me.PanelLoadTemplate.TabStop = True
        '
        'frmSecurity
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(491, 571)
        Me.Controls.Add(Me.PanelLoadTemplate)
        Me.Controls.Add(Me.PanelCurrentTemplate)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.gbPermissions)
        Me.Controls.Add(Me.gbOpen)
        Me.Controls.Add(Me.lblSecurity)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecurity"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Password Security"
        Me.gbOpen.ResumeLayout(False)
        Me.gbOpen.PerformLayout()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPermissions.ResumeLayout(False)
        Me.gbPermissions.PerformLayout()
        CType(Me.pb2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCurrentTemplate.ResumeLayout(False)
        Me.PanelCurrentTemplate.PerformLayout()
        Me.PanelLoadTemplate.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblOpenPassword As System.Windows.Forms.Label
    Friend WithEvents lblSecurity As System.Windows.Forms.Label
    Public WithEvents chkRequireOpenPassword As System.Windows.Forms.CheckBox
    Public WithEvents tbOpenPassword As System.Windows.Forms.TextBox
    Friend WithEvents gbOpen As System.Windows.Forms.GroupBox
    Friend WithEvents lblOpenPasswordInfo As System.Windows.Forms.Label
    Friend WithEvents gbPermissions As System.Windows.Forms.GroupBox
    Public WithEvents chkAllowCopy As System.Windows.Forms.CheckBox
    Public WithEvents chkAllowChanges As System.Windows.Forms.CheckBox
    Public WithEvents chkAllowPrinting As System.Windows.Forms.CheckBox
    Friend WithEvents lblPermissionsPasswordInfo As System.Windows.Forms.Label
    Public WithEvents chkRestrictPDF As System.Windows.Forms.CheckBox
    Public WithEvents tbPermissionsPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPermissionsPassword As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents pb1 As System.Windows.Forms.PictureBox
    Friend WithEvents pb2 As System.Windows.Forms.PictureBox
    Public WithEvents chkAllowAssembly As System.Windows.Forms.CheckBox
    Public WithEvents chkAllowAnnotation As System.Windows.Forms.CheckBox
    Public WithEvents chkAllowFormFilling As System.Windows.Forms.CheckBox
    Public WithEvents chkAllowAccessibility As System.Windows.Forms.CheckBox
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents cbRemove As System.Windows.Forms.Button
    Friend WithEvents cbNew As System.Windows.Forms.Button
    Friend WithEvents cbSaveTemplate As System.Windows.Forms.Button
    Friend WithEvents cboTemplates As System.Windows.Forms.ComboBox
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PanelCurrentTemplate As System.Windows.Forms.Panel
    Friend WithEvents tbTemplateName As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PanelLoadTemplate As System.Windows.Forms.Panel
    Public WithEvents chkAllowQualityPrint As System.Windows.Forms.CheckBox
#End Region
End Class
