''' <summary>
''' Shows the report of an unexpected error; Send mails it through Outlook.
''' </summary>
Public Class frmErrorReport

    Private Sub cmdSend_Click(sender As Object, e As EventArgs) Handles cmdSend.Click
        subOpenEmail(txtReport.Text)
        Close()
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub
End Class
