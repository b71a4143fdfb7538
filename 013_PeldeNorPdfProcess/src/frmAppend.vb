''' <summary>
''' Two-button dialog where each click sets DialogResult, which closes the form when shown modally
''' and returns OK or Cancel to the caller.
''' </summary>
Public Class frmAppend
    Private Sub cmdContinue_Click(sender As Object, e As EventArgs) Handles cmdContinue.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

End Class
