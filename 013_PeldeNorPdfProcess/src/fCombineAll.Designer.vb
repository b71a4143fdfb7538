<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fCombineAll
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fCombineAll))
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.lblForOutlookMailItem = New System.Windows.Forms.Label()
        Me.optCombine = New System.Windows.Forms.RadioButton()
        Me.optEmbed = New System.Windows.Forms.RadioButton()
        Me.chkChoosePages = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(15, 34)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 27
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(15, 90)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 26
        Me.PictureBox2.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(431, 145)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(132, 32)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        Me.cmdContinue.Image = CType(resources.GetObject("cmdContinue.Image"), System.Drawing.Image)
        Me.cmdContinue.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdContinue.Location = New System.Drawing.Point(293, 145)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(132, 32)
        Me.cmdContinue.TabIndex = 3
        Me.cmdContinue.Text = "&Continue"
        Me.cmdContinue.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdContinue.UseVisualStyleBackColor = True
        '
        'lblForOutlookMailItem
        '
        Me.lblForOutlookMailItem.AutoSize = True
        Me.lblForOutlookMailItem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblForOutlookMailItem.Location = New System.Drawing.Point(12, 9)
        Me.lblForOutlookMailItem.Name = "lblForOutlookMailItem"
        Me.lblForOutlookMailItem.Size = New System.Drawing.Size(111, 13)
        Me.lblForOutlookMailItem.TabIndex = 0
        Me.lblForOutlookMailItem.Text = "Choose a PDF type"
        '
        'optCombine
        '
        Me.optCombine.AutoSize = True
        Me.optCombine.Checked = True
        Me.optCombine.Location = New System.Drawing.Point(53, 39)
        Me.optCombine.Name = "optCombine"
        Me.optCombine.Size = New System.Drawing.Size(296, 17)
        Me.optCombine.TabIndex = 1
        Me.optCombine.TabStop = True
        Me.optCombine.Text = "Convert and combine all files into one continuous PDF file"
        Me.optCombine.UseVisualStyleBackColor = True
        '
        'optEmbed
        '
        Me.optEmbed.AutoSize = True
        Me.optEmbed.Location = New System.Drawing.Point(53, 99)
        Me.optEmbed.Name = "optEmbed"
        Me.optEmbed.Size = New System.Drawing.Size(260, 17)
        Me.optEmbed.TabIndex = 2
        Me.optEmbed.Text = "Embed and Assemble the files into a PDF Portfolio"
        Me.optEmbed.UseVisualStyleBackColor = True
        '
        'chkChoosePages
        '
        Me.chkChoosePages.AutoSize = True
        Me.chkChoosePages.Location = New System.Drawing.Point(78, 62)
        Me.chkChoosePages.Name = "chkChoosePages"
        Me.chkChoosePages.Size = New System.Drawing.Size(172, 17)
        Me.chkChoosePages.TabIndex = 28
        Me.chkChoosePages.Text = "Let me choose pages to merge"
        Me.chkChoosePages.UseVisualStyleBackColor = True
        '
        'fCombineAll
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 194)
        Me.Controls.Add(Me.chkChoosePages)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.lblForOutlookMailItem)
        Me.Controls.Add(Me.optCombine)
        Me.Controls.Add(Me.optEmbed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fCombineAll"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Combine into One PDF"
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdContinue As Button
    Friend WithEvents lblForOutlookMailItem As Label
    Friend WithEvents optCombine As RadioButton
    Friend WithEvents optEmbed As RadioButton
    Friend WithEvents chkChoosePages As CheckBox
End Class
