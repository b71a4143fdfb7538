<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fOutlookAlert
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
        Me.ImgMsnBG = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.LblOptions = New System.Windows.Forms.Label()
        Me.TmrMove = New System.Windows.Forms.Timer(Me.components)
        Me.TmrUnload = New System.Windows.Forms.Timer(Me.components)
        Me.lblMessage = New System.Windows.Forms.Label()
        CType(Me.ImgMsnBG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImgMsnBG
        '
        Me.ImgMsnBG.Image = My.Resources.Resources.popup
        Me.ImgMsnBG.Location = New System.Drawing.Point(0, 0)
        Me.ImgMsnBG.Name = "ImgMsnBG"
        Me.ImgMsnBG.Size = New System.Drawing.Size(329, 74)
        Me.ImgMsnBG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ImgMsnBG.TabIndex = 0
        Me.ImgMsnBG.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(253, 45)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(65, 21)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'LblOptions
        '
        Me.LblOptions.BackColor = System.Drawing.Color.Transparent
        Me.LblOptions.Location = New System.Drawing.Point(117, 77)
        Me.LblOptions.Name = "LblOptions"
        Me.LblOptions.Size = New System.Drawing.Size(100, 23)
        Me.LblOptions.TabIndex = 2
        '
        'TmrMove
        '
        Me.TmrMove.Enabled = True
        '
        'TmrUnload
        '
        Me.TmrUnload.Interval = 10000
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Location = New System.Drawing.Point(12, 9)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(306, 17)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Preparing Conversion... Please Wait..."
        '
        'fOutlookAlert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 91)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.LblOptions)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ImgMsnBG)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "fOutlookAlert"
        Me.ShowInTaskbar = False
        Me.Text = "fOutlookAlert"
        Me.TopMost = True
        CType(Me.ImgMsnBG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImgMsnBG As PictureBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents LblOptions As Label
    Friend WithEvents TmrMove As Timer
    Friend WithEvents TmrUnload As Timer
    Friend WithEvents lblMessage As Label
End Class
