''' <summary>
''' Modal confirmation dialog whose Continue and Cancel buttons close it by setting DialogResult to
''' OK or Cancel.
''' </summary>
Public Class fCombineAll

    Private Sub cmdContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContinue.Click

        DialogResult = DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
