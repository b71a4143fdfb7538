<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fBatchExport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fBatchExport))
        Me.txtDestinationFolder = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lblNamingScheme = New System.Windows.Forms.Label()
        Me.txtGenericName = New System.Windows.Forms.TextBox()
        Me.optNamingGeneric = New System.Windows.Forms.RadioButton()
        Me.optNamingMetadata = New System.Windows.Forms.RadioButton()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.lblGeneric = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSpecifyFolder = New System.Windows.Forms.GroupBox()
        Me.gbForward = New System.Windows.Forms.GroupBox()
        Me.lblSpecifyFolder.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtDestinationFolder
        '
        Me.txtDestinationFolder.Location = New System.Drawing.Point(12, 29)
        Me.txtDestinationFolder.Name = "txtDestinationFolder"
        Me.txtDestinationFolder.Size = New System.Drawing.Size(477, 21)
        Me.txtDestinationFolder.TabIndex = 0
        '
        'cmdBrowse
        '
        Me.cmdBrowse.AutoSize = True
        Me.cmdBrowse.Location = New System.Drawing.Point(495, 29)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(35, 23)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'lblNamingScheme
        '
        Me.lblNamingScheme.AutoSize = True
        Me.lblNamingScheme.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblNamingScheme.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNamingScheme.Location = New System.Drawing.Point(12, 140)
        Me.lblNamingScheme.Name = "lblNamingScheme"
        Me.lblNamingScheme.Size = New System.Drawing.Size(200, 13)
        Me.lblNamingScheme.TabIndex = 2
        Me.lblNamingScheme.Text = "Specify document naming scheme"
        '
        'txtGenericName
        '
        Me.txtGenericName.Location = New System.Drawing.Point(43, 190)
        Me.txtGenericName.Name = "txtGenericName"
        Me.txtGenericName.Size = New System.Drawing.Size(250, 21)
        Me.txtGenericName.TabIndex = 4
        '
        'optNamingGeneric
        '
        Me.optNamingGeneric.AutoSize = True
        Me.optNamingGeneric.Location = New System.Drawing.Point(24, 167)
        Me.optNamingGeneric.Name = "optNamingGeneric"
        Me.optNamingGeneric.Size = New System.Drawing.Size(121, 17)
        Me.optNamingGeneric.TabIndex = 3
        Me.optNamingGeneric.TabStop = True
        Me.optNamingGeneric.Text = "Use a Generic Name"
        Me.optNamingGeneric.UseVisualStyleBackColor = True
        '
        'optNamingMetadata
        '
        Me.optNamingMetadata.AutoSize = True
        Me.optNamingMetadata.Location = New System.Drawing.Point(24, 235)
        Me.optNamingMetadata.Name = "optNamingMetadata"
        Me.optNamingMetadata.Size = New System.Drawing.Size(157, 17)
        Me.optNamingMetadata.TabIndex = 6
        Me.optNamingMetadata.TabStop = True
        Me.optNamingMetadata.Text = "Use Outlook Item Metadata"
        Me.optNamingMetadata.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(15, 312)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(403, 18)
        Me.lblWarning.TabIndex = 8
        Me.lblWarning.Visible = False
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(15, 342)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(403, 11)
        Me.pb.TabIndex = 10
        Me.pb.Visible = False
        '
        'lblGeneric
        '
        Me.lblGeneric.AutoSize = True
        Me.lblGeneric.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGeneric.Location = New System.Drawing.Point(307, 192)
        Me.lblGeneric.Name = "lblGeneric"
        Me.lblGeneric.Size = New System.Drawing.Size(158, 13)
        Me.lblGeneric.TabIndex = 5
        Me.lblGeneric.Text = "Generic1.pdf, Generic2.pdf....."
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(517, 342)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(133, 28)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "E&xit"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdProcess
        '
        Me.cmdProcess.Image = CType(resources.GetObject("cmdProcess.Image"), System.Drawing.Image)
        Me.cmdProcess.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdProcess.Location = New System.Drawing.Point(517, 302)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(133, 28)
        Me.cmdProcess.TabIndex = 9
        Me.cmdProcess.Text = "Process"
        Me.cmdProcess.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdProcess.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(40, 265)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(314, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Configurable under Output Settings > File Naming && Automation"
        '
        'lblSpecifyFolder
        '
        Me.lblSpecifyFolder.Controls.Add(Me.txtDestinationFolder)
        Me.lblSpecifyFolder.Controls.Add(Me.cmdBrowse)
        Me.lblSpecifyFolder.Location = New System.Drawing.Point(12, 12)
        Me.lblSpecifyFolder.Name = "lblSpecifyFolder"
        Me.lblSpecifyFolder.Size = New System.Drawing.Size(658, 98)
        Me.lblSpecifyFolder.TabIndex = 0
        Me.lblSpecifyFolder.TabStop = False
        Me.lblSpecifyFolder.Text = "Specify the destination folder to save all the documents"
        '
        'gbForward
        '
        Me.gbForward.Location = New System.Drawing.Point(12, 12)
        Me.gbForward.Name = "gbForward"
        Me.gbForward.Size = New System.Drawing.Size(658, 104)
        Me.gbForward.TabIndex = 1
        Me.gbForward.TabStop = False
        Me.gbForward.Text = "Forward Options"
        '
        'fBatchExport
        '
        Me.AcceptButton = Me.cmdProcess
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(681, 435)
        Me.Controls.Add(Me.lblSpecifyFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.gbForward)
        Me.Controls.Add(Me.lblNamingScheme)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.txtGenericName)
        Me.Controls.Add(Me.lblGeneric)
        Me.Controls.Add(Me.optNamingGeneric)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.optNamingMetadata)
        Me.Controls.Add(Me.pb)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fBatchExport"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Batch Export"
        Me.lblSpecifyFolder.ResumeLayout(False)
        Me.lblSpecifyFolder.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDestinationFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblNamingScheme As System.Windows.Forms.Label
    Friend WithEvents txtGenericName As System.Windows.Forms.TextBox
    Friend WithEvents optNamingGeneric As System.Windows.Forms.RadioButton
    Friend WithEvents optNamingMetadata As System.Windows.Forms.RadioButton
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents lblGeneric As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyFolder As System.Windows.Forms.GroupBox
    Friend WithEvents gbForward As System.Windows.Forms.GroupBox
End Class
