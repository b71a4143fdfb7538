''' <summary>
''' The Apply click closes the dialog when shown modally, returning OK to its caller.
''' </summary>
Public Class frmBookmarks
    Private Sub cbApply_Click(sender As Object, e As EventArgs) Handles cbApply.Click
        DialogResult = DialogResult.OK
    End Sub
End Class
