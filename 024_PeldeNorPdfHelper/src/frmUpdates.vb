''' <summary>
''' Presents a yes/no dialog whose Yes button sets DialogResult to Yes, which closes a modally shown
''' form and returns Yes to its caller.
''' </summary>
Public Class frmUpdates

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        DialogResult = Windows.Forms.DialogResult.Yes
    End Sub

    ''' <summary>
    ''' Closing without setting a result makes ShowDialog return Cancel, not No.
    ''' </summary>
    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Close()
    End Sub

    Private Sub frmUpdates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TopMost = False
    End Sub
End Class
