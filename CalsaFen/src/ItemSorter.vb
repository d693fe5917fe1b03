Imports System.Windows.Forms

''' <summary>
''' Orders the rows of a list by the text of one column, then by the text of a second column for
''' rows that are equal in the first, in ascending or descending order.
''' </summary>
Friend NotInheritable Class ItemSorter
    Implements IComparer

    Private ReadOnly _columnIndex As Integer
    Private ReadOnly _firstLevelColumnIndex As Integer
    Private ReadOnly _order As SortOrder

    Friend Sub New(ByVal columnIndex As Integer, ByVal firstLevelColumnIndex As Integer, ByVal order As SortOrder)
        _columnIndex = columnIndex
        _firstLevelColumnIndex = firstLevelColumnIndex
        _order = order
    End Sub

    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim first As ListViewItem = DirectCast(x, ListViewItem)
        Dim second As ListViewItem = DirectCast(y, ListViewItem)

        Dim result As Integer = String.Compare(CellText(first, _columnIndex), CellText(second, _columnIndex), StringComparison.CurrentCultureIgnoreCase)
        If result = 0 AndAlso _firstLevelColumnIndex <> _columnIndex Then
            result = String.Compare(CellText(first, _firstLevelColumnIndex), CellText(second, _firstLevelColumnIndex), StringComparison.CurrentCultureIgnoreCase)
        End If
        If _order = SortOrder.Descending Then result = -result
        Return result
    End Function

    Private Shared Function CellText(ByVal item As ListViewItem, ByVal columnIndex As Integer) As String
        If columnIndex >= 0 AndAlso columnIndex < item.SubItems.Count Then
            Return item.SubItems(columnIndex).Text
        End If
        Return ""
    End Function

End Class
