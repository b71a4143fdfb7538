''' <summary>
''' Sorting of the tools' file lists by a clicked column. The sort column's header text starts with
''' "> " (ascending) or "< " (descending); that prefix is the only record of the order.
''' </summary>
Public Module mListViewFunctions

    ''' <summary>
    ''' Sorts lvw by column intColumn: ascending for a new column, the other way round for the column
    ''' m_SortingColumn already sorts by. m_SortingColumn receives the column.
    ''' </summary>
    Public Sub lvwBooks_ColumnClick(ByVal lvw As ListView, ByRef m_SortingColumn As ColumnHeader, ByVal intColumn As Integer)
        Dim objColumn As ColumnHeader = lvw.Columns(intColumn)
        Dim blnDescending As Boolean = objColumn Is m_SortingColumn AndAlso objColumn.Text.StartsWith("> ")
        If m_SortingColumn IsNot Nothing AndAlso (m_SortingColumn.Text.StartsWith("> ") Or m_SortingColumn.Text.StartsWith("< ")) Then
            m_SortingColumn.Text = Mid(m_SortingColumn.Text, 3)
        End If
        objColumn.Text = IIf(blnDescending, "< ", "> ") & objColumn.Text
        m_SortingColumn = objColumn
        lvw.ListViewItemSorter = New ListViewColumnComparer(intColumn, blnDescending)
        lvw.Sort()
    End Sub

    Private Class ListViewColumnComparer
        Implements IComparer

        Private ReadOnly intColumn As Integer
        Private ReadOnly blnDescending As Boolean

        Public Sub New(ByVal intSortColumn As Integer, ByVal blnSortDescending As Boolean)
            intColumn = intSortColumn
            blnDescending = blnSortDescending
        End Sub

        Private Function ColumnText(ByVal objItem As Object) As String
            Dim objSubItems As ListViewItem.ListViewSubItemCollection = DirectCast(objItem, ListViewItem).SubItems
            Return IIf(intColumn < objSubItems.Count, objSubItems(intColumn).Text, "")
        End Function

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim intResult As Integer = String.Compare(ColumnText(x), ColumnText(y), True)
            Return IIf(blnDescending, -intResult, intResult)
        End Function
    End Class
End Module
