<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewAutoFolder
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewAutoFolder))
        Me.il17 = New System.Windows.Forms.ImageList(Me.components)
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.ckhActive = New System.Windows.Forms.CheckBox()
        Me.cmdChooseOutputFolder = New System.Windows.Forms.Button()
        Me.tbOutputFolder = New System.Windows.Forms.TextBox()
        Me.lblOutputFolder = New System.Windows.Forms.Label()
        Me.txtNewExtension = New System.Windows.Forms.TextBox()
        Me.lbExtensions = New System.Windows.Forms.ListBox()
        Me.lblEnterDotNote = New System.Windows.Forms.Label()
        Me.cmdAddNewExtension = New System.Windows.Forms.Button()
        Me.cmdRemoveExtensions = New System.Windows.Forms.Button()
        Me.lblExtensions = New System.Windows.Forms.Label()
        Me.cmdChooseSourceFolder = New System.Windows.Forms.Button()
        Me.tbSourceFolder = New System.Windows.Forms.TextBox()
        Me.lblSourceFolder = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'il17
        '
        Me.il17.ImageStream = CType(resources.GetObject("il17.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il17.TransparentColor = System.Drawing.Color.Transparent
        Me.il17.Images.SetKeyName(0, "save")
        Me.il17.Images.SetKeyName(1, "delete")
        Me.il17.Images.SetKeyName(2, "folder_source")
        Me.il17.Images.SetKeyName(3, "folder_output")
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(329, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(291, 42)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "If no extensions are provided, every file type will be converted to PDF"
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(329, 180)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(291, 78)
        Me.lblWarning.TabIndex = 29
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(181, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Enter information for PDF Automation"
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "save"
        Me.cmdSave.ImageList = Me.il17
        Me.cmdSave.Location = New System.Drawing.Point(384, 427)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(115, 28)
        Me.cmdSave.TabIndex = 34
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(505, 427)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(115, 28)
        Me.cmdExit.TabIndex = 35
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'ckhActive
        '
        Me.ckhActive.AutoSize = True
        Me.ckhActive.Checked = True
        Me.ckhActive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckhActive.Location = New System.Drawing.Point(106, 372)
        Me.ckhActive.Name = "ckhActive"
        Me.ckhActive.Size = New System.Drawing.Size(56, 17)
        Me.ckhActive.TabIndex = 33
        Me.ckhActive.Text = "Active"
        Me.ckhActive.UseVisualStyleBackColor = True
        '
        'cmdChooseOutputFolder
        '
        Me.cmdChooseOutputFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdChooseOutputFolder.ImageKey = "folder_output"
        Me.cmdChooseOutputFolder.ImageList = Me.il17
        Me.cmdChooseOutputFolder.Location = New System.Drawing.Point(505, 343)
        Me.cmdChooseOutputFolder.Name = "cmdChooseOutputFolder"
        Me.cmdChooseOutputFolder.Size = New System.Drawing.Size(115, 27)
        Me.cmdChooseOutputFolder.TabIndex = 32
        Me.cmdChooseOutputFolder.Text = "Choose..."
        Me.cmdChooseOutputFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdChooseOutputFolder.UseVisualStyleBackColor = True
        '
        'tbOutputFolder
        '
        Me.tbOutputFolder.Location = New System.Drawing.Point(106, 346)
        Me.tbOutputFolder.Name = "tbOutputFolder"
        Me.tbOutputFolder.Size = New System.Drawing.Size(393, 20)
        Me.tbOutputFolder.TabIndex = 31
        '
        'lblOutputFolder
        '
        Me.lblOutputFolder.AutoSize = True
        Me.lblOutputFolder.Location = New System.Drawing.Point(27, 349)
        Me.lblOutputFolder.Name = "lblOutputFolder"
        Me.lblOutputFolder.Size = New System.Drawing.Size(71, 13)
        Me.lblOutputFolder.TabIndex = 30
        Me.lblOutputFolder.Text = "Output Folder"
        '
        'txtNewExtension
        '
        Me.txtNewExtension.Location = New System.Drawing.Point(106, 61)
        Me.txtNewExtension.Name = "txtNewExtension"
        Me.txtNewExtension.Size = New System.Drawing.Size(217, 20)
        Me.txtNewExtension.TabIndex = 23
        '
        'lbExtensions
        '
        Me.lbExtensions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbExtensions.FormattingEnabled = True
        Me.lbExtensions.Location = New System.Drawing.Point(106, 87)
        Me.lbExtensions.Name = "lbExtensions"
        Me.lbExtensions.Size = New System.Drawing.Size(217, 249)
        Me.lbExtensions.Sorted = True
        Me.lbExtensions.TabIndex = 27
        '
        'lblEnterDotNote
        '
        Me.lblEnterDotNote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnterDotNote.Location = New System.Drawing.Point(4, 100)
        Me.lblEnterDotNote.Name = "lblEnterDotNote"
        Me.lblEnterDotNote.Size = New System.Drawing.Size(96, 98)
        Me.lblEnterDotNote.TabIndex = 26
        Me.lblEnterDotNote.Text = "NOTE: Enter an extension names without the dot (.) E.g., txt"
        '
        'cmdAddNewExtension
        '
        Me.cmdAddNewExtension.Image = CType(resources.GetObject("cmdAddNewExtension.Image"), System.Drawing.Image)
        Me.cmdAddNewExtension.Location = New System.Drawing.Point(329, 61)
        Me.cmdAddNewExtension.Name = "cmdAddNewExtension"
        Me.cmdAddNewExtension.Size = New System.Drawing.Size(121, 27)
        Me.cmdAddNewExtension.TabIndex = 24
        Me.cmdAddNewExtension.Text = "Add"
        Me.cmdAddNewExtension.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAddNewExtension.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAddNewExtension.UseVisualStyleBackColor = True
        '
        'cmdRemoveExtensions
        '
        Me.cmdRemoveExtensions.ImageKey = "delete"
        Me.cmdRemoveExtensions.ImageList = Me.il17
        Me.cmdRemoveExtensions.Location = New System.Drawing.Point(329, 94)
        Me.cmdRemoveExtensions.Name = "cmdRemoveExtensions"
        Me.cmdRemoveExtensions.Size = New System.Drawing.Size(121, 28)
        Me.cmdRemoveExtensions.TabIndex = 25
        Me.cmdRemoveExtensions.Text = "Remove"
        Me.cmdRemoveExtensions.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdRemoveExtensions.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdRemoveExtensions.UseVisualStyleBackColor = True
        '
        'lblExtensions
        '
        Me.lblExtensions.Location = New System.Drawing.Point(7, 61)
        Me.lblExtensions.Name = "lblExtensions"
        Me.lblExtensions.Size = New System.Drawing.Size(93, 39)
        Me.lblExtensions.TabIndex = 22
        Me.lblExtensions.Text = "Process these extensions only"
        '
        'cmdChooseSourceFolder
        '
        Me.cmdChooseSourceFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdChooseSourceFolder.ImageKey = "folder_source"
        Me.cmdChooseSourceFolder.ImageList = Me.il17
        Me.cmdChooseSourceFolder.Location = New System.Drawing.Point(505, 27)
        Me.cmdChooseSourceFolder.Name = "cmdChooseSourceFolder"
        Me.cmdChooseSourceFolder.Size = New System.Drawing.Size(115, 27)
        Me.cmdChooseSourceFolder.TabIndex = 21
        Me.cmdChooseSourceFolder.Text = "Choose..."
        Me.cmdChooseSourceFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdChooseSourceFolder.UseVisualStyleBackColor = True
        '
        'tbSourceFolder
        '
        Me.tbSourceFolder.Location = New System.Drawing.Point(106, 30)
        Me.tbSourceFolder.Name = "tbSourceFolder"
        Me.tbSourceFolder.Size = New System.Drawing.Size(393, 20)
        Me.tbSourceFolder.TabIndex = 20
        '
        'lblSourceFolder
        '
        Me.lblSourceFolder.AutoSize = True
        Me.lblSourceFolder.Location = New System.Drawing.Point(27, 33)
        Me.lblSourceFolder.Name = "lblSourceFolder"
        Me.lblSourceFolder.Size = New System.Drawing.Size(63, 13)
        Me.lblSourceFolder.TabIndex = 19
        Me.lblSourceFolder.Text = "Input Folder"
        '
        'frmNewAutoFolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 470)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.ckhActive)
        Me.Controls.Add(Me.cmdChooseOutputFolder)
        Me.Controls.Add(Me.tbOutputFolder)
        Me.Controls.Add(Me.lblOutputFolder)
        Me.Controls.Add(Me.txtNewExtension)
        Me.Controls.Add(Me.lbExtensions)
        Me.Controls.Add(Me.lblEnterDotNote)
        Me.Controls.Add(Me.cmdAddNewExtension)
        Me.Controls.Add(Me.cmdRemoveExtensions)
        Me.Controls.Add(Me.lblExtensions)
        Me.Controls.Add(Me.cmdChooseSourceFolder)
        Me.Controls.Add(Me.tbSourceFolder)
        Me.Controls.Add(Me.lblSourceFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewAutoFolder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Customize folder for PDF Automation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents il17 As System.Windows.Forms.ImageList
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents ckhActive As System.Windows.Forms.CheckBox
    Friend WithEvents cmdChooseOutputFolder As System.Windows.Forms.Button
    Friend WithEvents tbOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblOutputFolder As System.Windows.Forms.Label
    Friend WithEvents txtNewExtension As System.Windows.Forms.TextBox
    Friend WithEvents lbExtensions As System.Windows.Forms.ListBox
    Friend WithEvents lblEnterDotNote As System.Windows.Forms.Label
    Friend WithEvents cmdAddNewExtension As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveExtensions As System.Windows.Forms.Button
    Friend WithEvents lblExtensions As System.Windows.Forms.Label
    Friend WithEvents cmdChooseSourceFolder As System.Windows.Forms.Button
    Friend WithEvents tbSourceFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblSourceFolder As System.Windows.Forms.Label

End Class
