<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fProcessAllItems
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
        Me.lblNew = New System.Windows.Forms.Label()
        Me.lstNew = New System.Windows.Forms.ListBox()
        Me.lblNew2 = New System.Windows.Forms.Label()
        Me.optNew1 = New System.Windows.Forms.RadioButton()
        Me.optNew2 = New System.Windows.Forms.RadioButton()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.cmdProceed = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblNew
        '
        Me.lblNew.AutoSize = True
        Me.lblNew.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNew.Location = New System.Drawing.Point(6, 9)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(444, 13)
        Me.lblNew.TabIndex = 0
        Me.lblNew.Text = "You have added new Outlook folders for automatic generation of Documents: "
        '
        'lstNew
        '
        Me.lstNew.FormattingEnabled = True
        Me.lstNew.Location = New System.Drawing.Point(8, 38)
        Me.lstNew.Name = "lstNew"
        Me.lstNew.Size = New System.Drawing.Size(507, 82)
        Me.lstNew.TabIndex = 0
        '
        'lblNew2
        '
        Me.lblNew2.AutoSize = True
        Me.lblNew2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNew2.Location = New System.Drawing.Point(6, 134)
        Me.lblNew2.Name = "lblNew2"
        Me.lblNew2.Size = New System.Drawing.Size(396, 13)
        Me.lblNew2.TabIndex = 2
        Me.lblNew2.Text = "What do you want to do with the existing items in these Outlook/Mailbox folders?" & _
    ""
        '
        'optNew1
        '
        Me.optNew1.AutoSize = True
        Me.optNew1.Checked = True
        Me.optNew1.Location = New System.Drawing.Point(27, 161)
        Me.optNew1.Name = "optNew1"
        Me.optNew1.Size = New System.Drawing.Size(467, 17)
        Me.optNew1.TabIndex = 1
        Me.optNew1.TabStop = True
        Me.optNew1.Text = "Process and generate documents from the items under the above Outlook folders/mail" & _
    "boxes"
        Me.optNew1.UseVisualStyleBackColor = True
        '
        'optNew2
        '
        Me.optNew2.AutoSize = True
        Me.optNew2.Location = New System.Drawing.Point(27, 196)
        Me.optNew2.Name = "optNew2"
        Me.optNew2.Size = New System.Drawing.Size(78, 17)
        Me.optNew2.TabIndex = 2
        Me.optNew2.Text = "Do Nothing"
        Me.optNew2.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(13, 237)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(490, 17)
        Me.lblWarning.TabIndex = 5
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(12, 266)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(491, 10)
        Me.pb.TabIndex = 6
        Me.pb.Visible = False
        '
        'cmdProceed
        '
        Me.cmdProceed.Location = New System.Drawing.Point(521, 38)
        Me.cmdProceed.Name = "cmdProceed"
        Me.cmdProceed.Size = New System.Drawing.Size(140, 27)
        Me.cmdProceed.TabIndex = 3
        Me.cmdProceed.Text = "Proceed"
        Me.cmdProceed.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(521, 71)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(140, 27)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fProcessAllItems
        '
        Me.AcceptButton = Me.cmdProceed
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(668, 288)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdProceed)
        Me.Controls.Add(Me.pb)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.optNew2)
        Me.Controls.Add(Me.optNew1)
        Me.Controls.Add(Me.lblNew2)
        Me.Controls.Add(Me.lstNew)
        Me.Controls.Add(Me.lblNew)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fProcessAllItems"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "What do you want to do?"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents lstNew As System.Windows.Forms.ListBox
    Friend WithEvents lblNew2 As System.Windows.Forms.Label
    Friend WithEvents optNew1 As System.Windows.Forms.RadioButton
    Friend WithEvents optNew2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdProceed As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
