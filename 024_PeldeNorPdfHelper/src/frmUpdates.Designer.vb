<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdates))
        Me.wb = New System.Windows.Forms.WebBrowser()
        Me.cmdNo = New System.Windows.Forms.Button()
        Me.cmdYes = New System.Windows.Forms.Button()
        Me.lblProceed = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'wb
        '
        Me.wb.Location = New System.Drawing.Point(12, 103)
        Me.wb.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wb.Name = "wb"
        Me.wb.Size = New System.Drawing.Size(623, 239)
        Me.wb.TabIndex = 0
        '
        'cmdNo
        '
        Me.cmdNo.Image = CType(resources.GetObject("cmdNo.Image"), System.Drawing.Image)
        Me.cmdNo.Location = New System.Drawing.Point(528, 60)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(107, 28)
        Me.cmdNo.TabIndex = 2
        Me.cmdNo.Text = "No"
        Me.cmdNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdNo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdNo.UseVisualStyleBackColor = True
        '
        'cmdYes
        '
        Me.cmdYes.Image = CType(resources.GetObject("cmdYes.Image"), System.Drawing.Image)
        Me.cmdYes.Location = New System.Drawing.Point(415, 60)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(107, 28)
        Me.cmdYes.TabIndex = 3
        Me.cmdYes.Text = "Yes"
        Me.cmdYes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdYes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdYes.UseVisualStyleBackColor = True
        '
        'lblProceed
        '
        Me.lblProceed.Location = New System.Drawing.Point(9, 9)
        Me.lblProceed.Name = "lblProceed"
        Me.lblProceed.Size = New System.Drawing.Size(624, 48)
        Me.lblProceed.TabIndex = 4
        Me.lblProceed.Text = "A new version is available ([DATE])! Would you like to download and upgrade to th" & _
    "is new version? [LF]"
        Me.lblProceed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmUpdates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 354)
        Me.Controls.Add(Me.lblProceed)
        Me.Controls.Add(Me.cmdYes)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.wb)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "New Version Available"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents wb As System.Windows.Forms.WebBrowser
    Friend WithEvents cmdNo As System.Windows.Forms.Button
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Public WithEvents lblProceed As System.Windows.Forms.Label
End Class
