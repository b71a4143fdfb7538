''' <summary>
''' The licence window: the days left of the trial, or who the add-in is registered to, and the
''' activation of a key through the licence server.
''' </summary>
Public Class fLicense

    Private Sub fLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        subGetLicense()
        Me.Text = IIf(blnRegistered, LANG_LICENSE_INFORMATION, LANG_REGISTER)
        If blnRegistered Then
            lblTrialDays.Text = "Registered to " & strRegisteredEmail & " (" & strLicensedKey & ")"
        Else
            lblTrialDays.Text = intRemainingdays & " days are left of the trial of " & TOOLBARNAME & "."
        End If
        txtRegisteredEmail.Enabled = Not blnRegistered
        txtCode.Enabled = Not blnRegistered
        cmdActivate.Enabled = Not blnRegistered
    End Sub

    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click
        If Trim(txtRegisteredEmail.Text) = "" Or Trim(txtCode.Text) = "" Then
            lblWarning.Text = "Enter the email and the key of your licence."
            Exit Sub
        End If
        Dim strAnswer As String = fncActivateLicense(Trim(txtRegisteredEmail.Text), Trim(txtCode.Text))
        If blnRegistered Then
            PopupMessage("The licence was activated. Thank you for registering " & TOOLBARNAME & ".")
            Me.Close()
        ElseIf strAnswer = "" Then
            lblWarning.Text = "The licence server could not be reached."
        Else
            lblWarning.Text = strAnswer
        End If
    End Sub

    Private Sub cmdBuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuyNow.Click
        mUrl.PurchaseUrl()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub
End Class
