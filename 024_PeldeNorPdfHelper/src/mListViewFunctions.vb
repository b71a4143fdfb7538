''' <summary>
''' Sorting a details list view by a clicked column.
''' </summary>
Public Module mListViewFunctions

    ''' <summary>
    ''' Sorts the list by column intColumn: ascending when it is a new sort column, else in the
    ''' other order. The header of the sort column shows "&gt; " for ascending and "&lt; " for
    ''' descending; objSortingColumn holds the sort column.
    ''' </summary>
    Public Sub SortListViewByColumn(ByVal lvList As ListView, ByRef objSortingColumn As ColumnHeader, ByVal intColumn As Integer)
        Dim objNewColumn As ColumnHeader = lvList.Columns(intColumn)
        Dim enOrder As SortOrder = SortOrder.Ascending
        If objSortingColumn IsNot Nothing Then
            If objSortingColumn Is objNewColumn AndAlso objSortingColumn.Text.StartsWith("> ") Then enOrder = SortOrder.Descending
            objSortingColumn.Text = Mid(objSortingColumn.Text, 3)
        End If
        objSortingColumn = objNewColumn
        objSortingColumn.Text = If(enOrder = SortOrder.Ascending, "> ", "< ") & objSortingColumn.Text
        lvList.ListViewItemSorter = New ListViewItemComparer(intColumn, enOrder)
        lvList.Sort()
    End Sub

    Private Class ListViewItemComparer
        Implements IComparer

        Private ReadOnly intColumn As Integer
        Private ReadOnly enOrder As SortOrder

        Public Sub New(ByVal intSortColumn As Integer, ByVal enSortOrder As SortOrder)
            intColumn = intSortColumn
            enOrder = enSortOrder
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim intResult As Integer = String.Compare(CType(x, ListViewItem).SubItems(intColumn).Text, CType(y, ListViewItem).SubItems(intColumn).Text, StringComparison.CurrentCultureIgnoreCase)
            Return If(enOrder = SortOrder.Ascending, intResult, -intResult)
        End Function
    End Class
End Module
