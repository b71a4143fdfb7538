<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPageNumber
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPageNumber))
        Me.chkAddPageNumber = New System.Windows.Forms.CheckBox()
        Me.gbPageNumber = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.optBottomRight = New System.Windows.Forms.RadioButton()
        Me.optBottomLeft = New System.Windows.Forms.RadioButton()
        Me.optTopLeft = New System.Windows.Forms.RadioButton()
        Me.optTopRight = New System.Windows.Forms.RadioButton()
        Me.optBottomCenter = New System.Windows.Forms.RadioButton()
        Me.optTopCenter = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.gbPageNumber.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAddPageNumber
        '
        Me.chkAddPageNumber.AutoSize = True
        Me.chkAddPageNumber.Location = New System.Drawing.Point(12, 12)
        Me.chkAddPageNumber.Name = "chkAddPageNumber"
        Me.chkAddPageNumber.Size = New System.Drawing.Size(113, 17)
        Me.chkAddPageNumber.TabIndex = 0
        Me.chkAddPageNumber.Text = "Add Page Number"
        Me.chkAddPageNumber.UseVisualStyleBackColor = True
        '
        'gbPageNumber
        '
        Me.gbPageNumber.Controls.Add(Me.Label10)
        Me.gbPageNumber.Controls.Add(Me.Label4)
        Me.gbPageNumber.Controls.Add(Me.optBottomRight)
        Me.gbPageNumber.Controls.Add(Me.optBottomLeft)
        Me.gbPageNumber.Controls.Add(Me.optTopLeft)
        Me.gbPageNumber.Controls.Add(Me.optTopRight)
        Me.gbPageNumber.Controls.Add(Me.optBottomCenter)
        Me.gbPageNumber.Controls.Add(Me.optTopCenter)
        Me.gbPageNumber.Location = New System.Drawing.Point(31, 24)
        Me.gbPageNumber.Name = "gbPageNumber"
        Me.gbPageNumber.Size = New System.Drawing.Size(316, 129)
        Me.gbPageNumber.TabIndex = 1
        Me.gbPageNumber.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(105, 15)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Bottom of Page"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 15)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Top of Page"
        '
        'optBottomRight
        '
        Me.optBottomRight.AutoSize = True
        Me.optBottomRight.Location = New System.Drawing.Point(206, 91)
        Me.optBottomRight.Name = "optBottomRight"
        Me.optBottomRight.Size = New System.Drawing.Size(50, 17)
        Me.optBottomRight.TabIndex = 7
        Me.optBottomRight.TabStop = True
        Me.optBottomRight.Text = "Right"
        Me.optBottomRight.UseVisualStyleBackColor = True
        '
        'optBottomLeft
        '
        Me.optBottomLeft.AutoSize = True
        Me.optBottomLeft.Location = New System.Drawing.Point(9, 91)
        Me.optBottomLeft.Name = "optBottomLeft"
        Me.optBottomLeft.Size = New System.Drawing.Size(43, 17)
        Me.optBottomLeft.TabIndex = 5
        Me.optBottomLeft.TabStop = True
        Me.optBottomLeft.Text = "Left"
        Me.optBottomLeft.UseVisualStyleBackColor = True
        '
        'optTopLeft
        '
        Me.optTopLeft.AutoSize = True
        Me.optTopLeft.Location = New System.Drawing.Point(9, 32)
        Me.optTopLeft.Name = "optTopLeft"
        Me.optTopLeft.Size = New System.Drawing.Size(43, 17)
        Me.optTopLeft.TabIndex = 1
        Me.optTopLeft.TabStop = True
        Me.optTopLeft.Text = "Left"
        Me.optTopLeft.UseVisualStyleBackColor = True
        '
        'optTopRight
        '
        Me.optTopRight.AutoSize = True
        Me.optTopRight.Location = New System.Drawing.Point(206, 32)
        Me.optTopRight.Name = "optTopRight"
        Me.optTopRight.Size = New System.Drawing.Size(50, 17)
        Me.optTopRight.TabIndex = 3
        Me.optTopRight.TabStop = True
        Me.optTopRight.Text = "Right"
        Me.optTopRight.UseVisualStyleBackColor = True
        '
        'optBottomCenter
        '
        Me.optBottomCenter.AutoSize = True
        Me.optBottomCenter.Location = New System.Drawing.Point(122, 91)
        Me.optBottomCenter.Name = "optBottomCenter"
        Me.optBottomCenter.Size = New System.Drawing.Size(56, 17)
        Me.optBottomCenter.TabIndex = 6
        Me.optBottomCenter.TabStop = True
        Me.optBottomCenter.Text = "Center"
        Me.optBottomCenter.UseVisualStyleBackColor = True
        '
        'optTopCenter
        '
        Me.optTopCenter.AutoSize = True
        Me.optTopCenter.Location = New System.Drawing.Point(122, 32)
        Me.optTopCenter.Name = "optTopCenter"
        Me.optTopCenter.Size = New System.Drawing.Size(56, 17)
        Me.optTopCenter.TabIndex = 2
        Me.optTopCenter.TabStop = True
        Me.optTopCenter.Text = "Center"
        Me.optTopCenter.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(-277, 172)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(666, 1)
        Me.Label1.TabIndex = 4
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(241, 191)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(110, 28)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.Text = "Cancel"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSave.ImageKey = "PDFsavePDF"
        Me.cmdSave.Location = New System.Drawing.Point(125, 191)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(110, 28)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.Text = "Insert"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'frmPageNumber
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(367, 241)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.chkAddPageNumber)
        Me.Controls.Add(Me.gbPageNumber)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPageNumber"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add Page Number"
        Me.gbPageNumber.ResumeLayout(False)
        Me.gbPageNumber.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAddPageNumber As System.Windows.Forms.CheckBox
    Friend WithEvents gbPageNumber As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents optBottomRight As System.Windows.Forms.RadioButton
    Friend WithEvents optBottomLeft As System.Windows.Forms.RadioButton
    Friend WithEvents optTopLeft As System.Windows.Forms.RadioButton
    Friend WithEvents optTopRight As System.Windows.Forms.RadioButton
    Friend WithEvents optBottomCenter As System.Windows.Forms.RadioButton
    Friend WithEvents optTopCenter As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdExit As Button
    Friend WithEvents cmdSave As Button
End Class
