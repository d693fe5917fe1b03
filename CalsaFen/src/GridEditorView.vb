''' <summary>
''' List view of a collection: one row per item, with the item type's columns; toggleable items
''' get a check box.
''' </summary>
Friend Class GridEditorView
    Inherits GridView

    ''' <summary>
    ''' Declared WithEvents so the selection and double-click handlers below attach to the list that
    ''' CreateView builds.
    ''' </summary>
    Private WithEvents _list As ListView

    Protected Overrides Sub CreateView(ByVal imageList As ImageList)
        _list = New ListView()
        _list.Dock = DockStyle.Fill
        _list.View = View.Details
        _list.FullRowSelect = True
        _list.HideSelection = False
        _list.MultiSelect = False
        _list.SmallImageList = imageList
        ' Check boxes appear only for toggleable editors; AddItem and FilterItems test
        ' IsToggleable again before reading or writing them.
        _list.CheckBoxes = IsToggleable
        If Style = Definitions.EditorStyle.SortedList Then
            _list.Sorting = SortOrder.Ascending
        End If
        Dim titles As List(Of String) = GetColumnTitles()
        ' An item type without a CategoryNames attribute gives no titles, so one blank column is
        ' added to give the row text a place in Details view.
        If titles.Count = 0 Then
            titles.Add("")
        End If
        For Each title As String In titles
            _list.Columns.Add(title, 150)
        Next
        Me.Controls.Add(_list)
    End Sub

    Friend Overrides ReadOnly Property TreeView() As Control
        Get
            Return _list
        End Get
    End Property

    Friend Overrides Function AddItem(ByVal item As IExportable, ByVal parent As Object, ByVal index As Integer, ByVal location As AddInSupport.ItemHandle, ByVal origin As Definitions.ItemOrigin, ByVal selection As Definitions.ItemSelection) As IListCursor
        Dim row As New ListViewItem(GetItemTexts(item))
        row.Tag = item
        If IsToggleable AndAlso TypeOf item Is IToggleable Then
            row.Checked = DirectCast(item, IToggleable).IsEnabled
        End If
        ' An index from 0 to Count inserts there, and Count itself appends; -1 falls through to
        ' the location.
        If index >= 0 AndAlso index <= _list.Items.Count Then
            _list.Items.Insert(index, row)
        ElseIf location = AddInSupport.ItemHandle.il_OnTop Then
            ' On top means just after the checked rows: with two checked rows the new row goes to
            ' index 2. Without check boxes the count is 0, so it goes first.
            _list.Items.Insert(_list.CheckedItems.Count, row)
        Else
            _list.Items.Add(row)
        End If
        If selection = Definitions.ItemSelection.Select Then
            ' The selection is replaced and the row focused and scrolled into view.
            _list.SelectedItems.Clear()
            row.Selected = True
            row.Focused = True
            row.EnsureVisible()
        End If
        Return New ItemCursor(row)
    End Function

    Friend Overrides Sub ClearItems()
        _list.Items.Clear()
    End Sub

    Friend Overrides Sub FilterItems(ByVal children As IList, ByVal filterMode As Definitions.ItemRemoval)
        For Each row As ListViewItem In _list.Items
            If IsToggleable AndAlso TypeOf row.Tag Is IToggleable Then
                ' Check boxes are written back into each item before it is collected.
                DirectCast(row.Tag, IToggleable).IsEnabled = row.Checked
            End If
            children.Add(row.Tag)
        Next
    End Sub

    Protected Overrides Function GetSelectedItem() As IListCursor
        If _list.SelectedItems.Count = 0 Then
            Return Nothing
        End If
        Return New ItemCursor(_list.SelectedItems(0))
    End Function

    Protected Overrides Function GetSelectedParent() As Object
        ' A flat list has no parents, so Add always puts the new item at the top level.
        Return Nothing
    End Function

    Protected Overrides Sub MoveSelectedItem(ByVal offset As Integer)
        If _list.SelectedItems.Count = 0 Then
            Return
        End If
        Dim row As ListViewItem = _list.SelectedItems(0)
        ' Row 0 moved by -1 gives -1, which is out of range, so nothing moves.
        Dim newIndex As Integer = row.Index + offset
        If newIndex >= 0 AndAlso newIndex < _list.Items.Count Then
            _list.Items.Remove(row)
            _list.Items.Insert(newIndex, row)
            row.Selected = True
            row.EnsureVisible()
        End If
    End Sub

    Private Sub List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _list.SelectedIndexChanged
        ' Re-queries the toolbar, whose Edit, Remove and Move buttons depend on having a
        ' selection.
        SetActiveCommands()
    End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _list.DoubleClick
        EditSelectedItem()
    End Sub

End Class
