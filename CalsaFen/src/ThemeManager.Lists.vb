Partial Friend Class ThemeManager

    ''' <summary>
    ''' Detaches the themed image lists from a list view that goes away, so the shared lists are
    ''' neither kept alive by it nor disposed with it.
    ''' </summary>
    Friend Sub ReleaseListView(ByVal lv As ListView)
        If lv IsNot Nothing Then
            lv.SmallImageList = Nothing
            lv.LargeImageList = Nothing
            lv.StateImageList = Nothing
        End If
    End Sub

End Class
