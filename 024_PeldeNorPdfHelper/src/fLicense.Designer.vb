<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fLicense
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
        Me.lblLicenseDesc = New System.Windows.Forms.Label()
        Me.lblTrialDays = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtRegisteredEmail = New System.Windows.Forms.TextBox()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.cmdBuyNow = New System.Windows.Forms.Button()
        Me.cmdActivate = New System.Windows.Forms.Button()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.frameLicenseTrial = New System.Windows.Forms.Panel()
        Me.lblFailedMessage = New System.Windows.Forms.Label()
        Me.frameLicenseRegistered = New System.Windows.Forms.Panel()
        Me.lblSuccess = New System.Windows.Forms.Label()
        Me.cmdChangeLicense = New System.Windows.Forms.Button()
        Me.lblActivatedDate = New System.Windows.Forms.Label()
        Me.txtEdition = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.txtLicenseKey = New System.Windows.Forms.Label()
        Me.txtRegisteredUser = New System.Windows.Forms.Label()
        Me.lblRegisteredTo = New System.Windows.Forms.Label()
        Me.lblRegisteredVersion = New System.Windows.Forms.Label()
        Me.frameLicenseTrial.SuspendLayout()
        Me.frameLicenseRegistered.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLicenseDesc
        '
        Me.lblLicenseDesc.Location = New System.Drawing.Point(3, 0)
        Me.lblLicenseDesc.Name = "lblLicenseDesc"
        Me.lblLicenseDesc.Size = New System.Drawing.Size(491, 60)
        Me.lblLicenseDesc.TabIndex = 0
        Me.lblLicenseDesc.Text = "This product can be evaluated for 30 days before you decide if the application mee" & _
    "ts your requirements. To use the application further, you need a valid license."
        Me.lblLicenseDesc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTrialDays
        '
        Me.lblTrialDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrialDays.Location = New System.Drawing.Point(5, 68)
        Me.lblTrialDays.Name = "lblTrialDays"
        Me.lblTrialDays.Size = New System.Drawing.Size(489, 29)
        Me.lblTrialDays.TabIndex = 1
        Me.lblTrialDays.Text = "You have 30 days left to evaluate the product."
        Me.lblTrialDays.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblEmail
        '
        Me.lblEmail.Location = New System.Drawing.Point(15, 137)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(111, 19)
        Me.lblEmail.TabIndex = 2
        Me.lblEmail.Text = "Registered Email :"
        Me.lblEmail.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtRegisteredEmail
        '
        Me.txtRegisteredEmail.Location = New System.Drawing.Point(131, 136)
        Me.txtRegisteredEmail.Name = "txtRegisteredEmail"
        Me.txtRegisteredEmail.Size = New System.Drawing.Size(243, 20)
        Me.txtRegisteredEmail.TabIndex = 0
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(132, 162)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(242, 20)
        Me.txtCode.TabIndex = 1
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(10, 162)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(116, 13)
        Me.lblKey.TabIndex = 5
        Me.lblKey.Text = "Registration Key :"
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(13, 97)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(481, 32)
        Me.lblWarning.TabIndex = 6
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdBuyNow
        '
        Me.cmdBuyNow.Location = New System.Drawing.Point(383, 162)
        Me.cmdBuyNow.Name = "cmdBuyNow"
        Me.cmdBuyNow.Size = New System.Drawing.Size(111, 27)
        Me.cmdBuyNow.TabIndex = 3
        Me.cmdBuyNow.Text = "Purchase a License"
        Me.cmdBuyNow.UseVisualStyleBackColor = True
        '
        'cmdActivate
        '
        Me.cmdActivate.Location = New System.Drawing.Point(383, 130)
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.Size = New System.Drawing.Size(111, 27)
        Me.cmdActivate.TabIndex = 2
        Me.cmdActivate.Text = "Activate"
        Me.cmdActivate.UseVisualStyleBackColor = True
        '
        'lblNote
        '
        Me.lblNote.ForeColor = System.Drawing.Color.Green
        Me.lblNote.Location = New System.Drawing.Point(12, 291)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(482, 19)
        Me.lblNote.TabIndex = 9
        Me.lblNote.Text = "NOTE: Registration requires a live connection to our server!"
        Me.lblNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frameLicenseTrial
        '
        Me.frameLicenseTrial.Controls.Add(Me.lblFailedMessage)
        Me.frameLicenseTrial.Controls.Add(Me.lblNote)
        Me.frameLicenseTrial.Controls.Add(Me.lblLicenseDesc)
        Me.frameLicenseTrial.Controls.Add(Me.cmdActivate)
        Me.frameLicenseTrial.Controls.Add(Me.lblTrialDays)
        Me.frameLicenseTrial.Controls.Add(Me.cmdBuyNow)
        Me.frameLicenseTrial.Controls.Add(Me.lblEmail)
        Me.frameLicenseTrial.Controls.Add(Me.lblWarning)
        Me.frameLicenseTrial.Controls.Add(Me.txtRegisteredEmail)
        Me.frameLicenseTrial.Controls.Add(Me.lblKey)
        Me.frameLicenseTrial.Controls.Add(Me.txtCode)
        Me.frameLicenseTrial.Location = New System.Drawing.Point(0, 0)
        Me.frameLicenseTrial.Name = "frameLicenseTrial"
        Me.frameLicenseTrial.Size = New System.Drawing.Size(501, 330)
        Me.frameLicenseTrial.TabIndex = 0
        '
        'lblFailedMessage
        '
        Me.lblFailedMessage.ForeColor = System.Drawing.Color.Red
        Me.lblFailedMessage.Location = New System.Drawing.Point(3, 203)
        Me.lblFailedMessage.Name = "lblFailedMessage"
        Me.lblFailedMessage.Size = New System.Drawing.Size(491, 72)
        Me.lblFailedMessage.TabIndex = 12
        Me.lblFailedMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frameLicenseRegistered
        '
        Me.frameLicenseRegistered.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.frameLicenseRegistered.Controls.Add(Me.lblSuccess)
        Me.frameLicenseRegistered.Controls.Add(Me.cmdChangeLicense)
        Me.frameLicenseRegistered.Controls.Add(Me.lblActivatedDate)
        Me.frameLicenseRegistered.Controls.Add(Me.txtEdition)
        Me.frameLicenseRegistered.Controls.Add(Me.cmdExit)
        Me.frameLicenseRegistered.Controls.Add(Me.txtLicenseKey)
        Me.frameLicenseRegistered.Controls.Add(Me.txtRegisteredUser)
        Me.frameLicenseRegistered.Controls.Add(Me.lblRegisteredTo)
        Me.frameLicenseRegistered.Controls.Add(Me.lblRegisteredVersion)
        Me.frameLicenseRegistered.Location = New System.Drawing.Point(6, 341)
        Me.frameLicenseRegistered.Name = "frameLicenseRegistered"
        Me.frameLicenseRegistered.Size = New System.Drawing.Size(495, 290)
        Me.frameLicenseRegistered.TabIndex = 11
        Me.frameLicenseRegistered.Visible = False
        '
        'lblSuccess
        '
        Me.lblSuccess.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblSuccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSuccess.Location = New System.Drawing.Point(136, 194)
        Me.lblSuccess.Name = "lblSuccess"
        Me.lblSuccess.Size = New System.Drawing.Size(267, 74)
        Me.lblSuccess.TabIndex = 14
        '
        'cmdChangeLicense
        '
        Me.cmdChangeLicense.Location = New System.Drawing.Point(139, 142)
        Me.cmdChangeLicense.Name = "cmdChangeLicense"
        Me.cmdChangeLicense.Size = New System.Drawing.Size(106, 27)
        Me.cmdChangeLicense.TabIndex = 13
        Me.cmdChangeLicense.Text = "Change license"
        Me.cmdChangeLicense.UseVisualStyleBackColor = True
        '
        'lblActivatedDate
        '
        Me.lblActivatedDate.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblActivatedDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActivatedDate.Location = New System.Drawing.Point(136, 34)
        Me.lblActivatedDate.Name = "lblActivatedDate"
        Me.lblActivatedDate.Size = New System.Drawing.Size(267, 19)
        Me.lblActivatedDate.TabIndex = 12
        '
        'txtEdition
        '
        Me.txtEdition.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtEdition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEdition.Location = New System.Drawing.Point(137, 106)
        Me.txtEdition.Name = "txtEdition"
        Me.txtEdition.Size = New System.Drawing.Size(266, 19)
        Me.txtEdition.TabIndex = 10
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(251, 142)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(106, 27)
        Me.cmdExit.TabIndex = 9
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'txtLicenseKey
        '
        Me.txtLicenseKey.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtLicenseKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicenseKey.Location = New System.Drawing.Point(137, 81)
        Me.txtLicenseKey.Name = "txtLicenseKey"
        Me.txtLicenseKey.Size = New System.Drawing.Size(266, 25)
        Me.txtLicenseKey.TabIndex = 5
        '
        'txtRegisteredUser
        '
        Me.txtRegisteredUser.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtRegisteredUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegisteredUser.Location = New System.Drawing.Point(137, 62)
        Me.txtRegisteredUser.Name = "txtRegisteredUser"
        Me.txtRegisteredUser.Size = New System.Drawing.Size(266, 19)
        Me.txtRegisteredUser.TabIndex = 4
        '
        'lblRegisteredTo
        '
        Me.lblRegisteredTo.Location = New System.Drawing.Point(19, 62)
        Me.lblRegisteredTo.Name = "lblRegisteredTo"
        Me.lblRegisteredTo.Size = New System.Drawing.Size(111, 25)
        Me.lblRegisteredTo.TabIndex = 3
        Me.lblRegisteredTo.Text = "Registered To:"
        Me.lblRegisteredTo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRegisteredVersion
        '
        Me.lblRegisteredVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegisteredVersion.Location = New System.Drawing.Point(10, 11)
        Me.lblRegisteredVersion.Name = "lblRegisteredVersion"
        Me.lblRegisteredVersion.Size = New System.Drawing.Size(123, 23)
        Me.lblRegisteredVersion.TabIndex = 2
        Me.lblRegisteredVersion.Text = "Registered Version"
        '
        'fLicense
        '
        Me.AcceptButton = Me.cmdActivate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(507, 332)
        Me.Controls.Add(Me.frameLicenseRegistered)
        Me.Controls.Add(Me.frameLicenseTrial)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fLicense"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register 'PDF Converter'"
        Me.TopMost = True
        Me.frameLicenseTrial.ResumeLayout(False)
        Me.frameLicenseTrial.PerformLayout()
        Me.frameLicenseRegistered.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLicenseDesc As System.Windows.Forms.Label
    Friend WithEvents lblTrialDays As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtRegisteredEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents cmdBuyNow As System.Windows.Forms.Button
    Friend WithEvents cmdActivate As System.Windows.Forms.Button
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents frameLicenseTrial As System.Windows.Forms.Panel
    Friend WithEvents frameLicenseRegistered As System.Windows.Forms.Panel
    Friend WithEvents lblRegisteredTo As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredVersion As System.Windows.Forms.Label
    Friend WithEvents txtLicenseKey As System.Windows.Forms.Label
    Friend WithEvents txtRegisteredUser As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblFailedMessage As System.Windows.Forms.Label
    Friend WithEvents lblSuccess As System.Windows.Forms.Label
    Friend WithEvents cmdChangeLicense As System.Windows.Forms.Button
    Friend WithEvents lblActivatedDate As System.Windows.Forms.Label
    Friend WithEvents txtEdition As System.Windows.Forms.Label
End Class
