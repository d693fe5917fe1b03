''' <summary>
''' The list an import fills: a runner that reads items from somewhere else (a folder of
''' snippets, another program's templates) clears it, adds each item it finds, and tells it when
''' it is done. Every item comes in checked, so that the user unchecks what not to take.
''' </summary>
Friend NotInheritable Class CommandContext

    Private ReadOnly _list As CheckedListBox

    Friend Sub New(ByVal list As CheckedListBox)
        _list = list
    End Sub

    ''' <summary>
    ''' Empties the list.
    ''' </summary>
    Friend Sub ClearItems()
        _list.Items.Clear()
    End Sub

    ''' <summary>
    ''' Adds item at index (at the end for -1, or when location asks for the top or the bottom);
    ''' selection Select also selects it.
    ''' </summary>
    Friend Sub AddItem(ByVal item As IExportable, ByVal parent As Object, ByVal index As Integer, ByVal location As AddInSupport.ItemHandle, ByVal origin As Definitions.ItemOrigin, ByVal selection As Definitions.ItemSelection)
        If location = AddInSupport.ItemHandle.il_OnTop Then
            index = 0
        ElseIf location = AddInSupport.ItemHandle.il_AtBottom OrElse index < 0 OrElse index > _list.Items.Count Then
            index = _list.Items.Count
        End If
        _list.Items.Insert(index, item)
        _list.SetItemChecked(index, True)
        If selection = Definitions.ItemSelection.Select Then
            _list.SelectedIndex = index
        End If
    End Sub

    ''' <summary>
    ''' The runner has added all its items: the first one is selected when none is.
    ''' </summary>
    Friend Sub EndLoading()
        If _list.SelectedIndex < 0 AndAlso _list.Items.Count > 0 Then
            _list.SelectedIndex = 0
        End If
    End Sub

End Class
