''' <summary>
''' Lets the user choose and order the files (or emails) that go into the PDF. With a folder in
''' Tag, OK writes the checked files, in their order, to ReorderList.txt in that folder.
''' </summary>
Public Class frmOrder
    ''' <summary>
    ''' The list holds emails rather than files.
    ''' </summary>
    Public blnEmailsChoice As Boolean
    ''' <summary>
    ''' The PDF is forwarded by mail, under the name in txtOnePDFName.
    ''' </summary>
    Public blnForward As Boolean

    Private Sub frmOrder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not blnEmailsChoice Then lblFiles.Text = "Total Files (" & lvFiles.Items.Count & ")"
    End Sub

    Private Sub MoveSelectedItem(ByVal intStep As Integer)
        If lvFiles.SelectedItems.Count <> 1 Then Exit Sub
        Dim lviItem As ListViewItem = lvFiles.SelectedItems(0)
        Dim intIndex As Integer = lviItem.Index + intStep
        If intIndex < 0 Or intIndex >= lvFiles.Items.Count Then Exit Sub
        lvFiles.Items.Remove(lviItem)
        lvFiles.Items.Insert(intIndex, lviItem)
        lviItem.Selected = True
        lvFiles.Select()
    End Sub

    Private Sub cmdUp_Click(sender As Object, e As EventArgs) Handles cmdUp.Click
        MoveSelectedItem(-1)
    End Sub

    Private Sub cmdDown_Click(sender As Object, e As EventArgs) Handles cmdDown.Click
        MoveSelectedItem(1)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L0
        If lvFiles.CheckedItems.Count = 0 Then
            MsgBox("Please check at least one item to continue.", MsgBoxStyle.Information, TOOLBARNAME)
            Exit Sub
        End If
        If CStr(Tag) <> "" Then
            Dim strFiles As String = Join(lvFiles.CheckedItems.Cast(Of ListViewItem).Select(Function(i) i.Name).ToArray, vbNewLine)
            My.Computer.FileSystem.WriteAllText(fncClearEndSlash(CStr(Tag)) & "\ReorderList.txt", strFiles, False)
        End If
        DialogResult = DialogResult.OK
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmOrder.cmdOK_Click")
    End Sub
End Class
