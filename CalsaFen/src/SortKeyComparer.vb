''' <summary>
''' Orders ControlWrapper items by the value each returns from GetTabIndex, so sorts that take this
''' comparer follow that order; the interface's Compare entry point simply forwards to CompareItems.
''' </summary>
Friend Class SortKeyComparer
    Implements IComparer(Of ControlWrapper)

    Friend Function CompareItems(ByVal first As ControlWrapper, ByVal second As ControlWrapper) As Integer
        Dim result As Integer = 0
        ' A Nothing on either side, or both arguments being the same instance, leaves result at 0,
        ' so such pairs count as equal and GetTabIndex is never called on Nothing.
        If Not first Is Nothing And Not second Is Nothing AndAlso Not (first Is second) Then
            Dim firstIndex As Integer = first.GetTabIndex()
            Dim secondIndex As Integer = second.GetTabIndex()
            result = FilterHelper.CompareInts(firstIndex, secondIndex)
        End If
        Return result
    End Function

    Private Function Compare(ByVal first As ControlWrapper, ByVal second As ControlWrapper) As Integer Implements System.Collections.Generic.IComparer(Of ControlWrapper).Compare
        Return Me.CompareItems(first, second)
    End Function
End Class
