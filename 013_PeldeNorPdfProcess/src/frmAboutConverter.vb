''' <summary>
''' The About box of the edition that runs (APP_TITLE): its version and licence state.
''' </summary>
Public Class frmAboutConverter

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "About " & APP_TITLE
        lblTitle.Text = APP_TITLE
        lblVersion.Text = "Version " & fncAppVersion()
        subGetLicense()
        If blnRegistered Then
            lblLicense.Text = "Licensed to " & strRegisteredEmail
        Else
            lblLicense.Text = "Trial version: " & intRemainingdays & " days remaining"
        End If
    End Sub
End Class
