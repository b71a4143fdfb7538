<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fLicense
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTrialDays = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtRegisteredEmail = New System.Windows.Forms.TextBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdActivate = New System.Windows.Forms.Button()
        Me.cmdBuyNow = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTrialDays
        '
        Me.lblTrialDays.Location = New System.Drawing.Point(12, 12)
        Me.lblTrialDays.Name = "lblTrialDays"
        Me.lblTrialDays.Size = New System.Drawing.Size(400, 20)
        '
        'lblEmail
        '
        Me.lblEmail.Location = New System.Drawing.Point(12, 44)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(100, 20)
        Me.lblEmail.Text = "Email"
        '
        'txtRegisteredEmail
        '
        Me.txtRegisteredEmail.Location = New System.Drawing.Point(118, 41)
        Me.txtRegisteredEmail.Name = "txtRegisteredEmail"
        Me.txtRegisteredEmail.Size = New System.Drawing.Size(294, 20)
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(12, 72)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(100, 20)
        Me.lblKey.Text = "Licence key"
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(118, 69)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(294, 20)
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(12, 98)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(400, 34)
        '
        'cmdActivate
        '
        Me.cmdActivate.Location = New System.Drawing.Point(156, 140)
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.Size = New System.Drawing.Size(80, 23)
        Me.cmdActivate.Text = "Activate"
        '
        'cmdBuyNow
        '
        Me.cmdBuyNow.Location = New System.Drawing.Point(244, 140)
        Me.cmdBuyNow.Name = "cmdBuyNow"
        Me.cmdBuyNow.Size = New System.Drawing.Size(80, 23)
        Me.cmdBuyNow.Text = "Buy Now"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(332, 140)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(80, 23)
        Me.cmdExit.Text = "Exit"
        '
        'fLicense
        '
        Me.AcceptButton = Me.cmdActivate
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(424, 175)
        Me.Controls.Add(Me.lblTrialDays)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.txtRegisteredEmail)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.cmdActivate)
        Me.Controls.Add(Me.cmdBuyNow)
        Me.Controls.Add(Me.cmdExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fLicense"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTrialDays As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtRegisteredEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cmdActivate As System.Windows.Forms.Button
    Friend WithEvents cmdBuyNow As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
End Class
