''' <summary>
''' Tree view of a collection: items are nodes, and an item added under a node becomes its child.
''' </summary>
Friend Class TreeNodeFactory
    Inherits GridView

    ''' <summary>
    ''' Created in CreateView, and its AfterSelect and DoubleClick handlers are hooked through
    ''' Handles, so every member that reads it needs CreateView to have run first.
    ''' </summary>
    Private WithEvents _tree As TreeView

    ''' <summary>
    ''' Adds a node for dataItem under parent, or at the top level of tree when parent is Nothing.
    ''' </summary>
    Friend Shared Function CreateNode(ByVal tree As TreeView, ByVal parent As TreeNode, ByVal dataItem As IDataItem) As TreeNode
        Dim node As New TreeNode(dataItem.Title)
        node.Tag = dataItem
        If parent Is Nothing Then
            tree.Nodes.Add(node)
        Else
            parent.Nodes.Add(node)
        End If
        Return node
    End Function

    Protected Overrides Sub CreateView(ByVal imageList As ImageList)
        _tree = New TreeView()
        _tree.Dock = DockStyle.Fill
        _tree.HideSelection = False
        _tree.ImageList = imageList
        ' Check boxes appear only when IsToggleable holds, and AddItem and AddNodeItems read or
        ' write Checked only under the same test.
        _tree.CheckBoxes = IsToggleable
        _tree.Sorted = (Style = Definitions.EditorStyle.SortedList)
        Me.Controls.Add(_tree)
    End Sub

    Friend Overrides ReadOnly Property TreeView() As Control
        Get
            Return _tree
        End Get
    End Property

    Friend Overrides Function AddItem(ByVal item As IExportable, ByVal parent As Object, ByVal index As Integer, ByVal location As AddInSupport.ItemHandle, ByVal origin As Definitions.ItemOrigin, ByVal selection As Definitions.ItemSelection) As IListCursor
        Dim node As New TreeNode(GetItemTexts(item)(0))
        node.Tag = item
        If IsToggleable AndAlso TypeOf item Is IToggleable Then
            node.Checked = DirectCast(item, IToggleable).IsEnabled
        End If
        ' Any parent that is not a TreeNode, including Nothing, puts the node at the top level.
        Dim nodes As TreeNodeCollection = _tree.Nodes
        If TypeOf parent Is TreeNode Then
            nodes = DirectCast(parent, TreeNode).Nodes
        End If
        ' An index from 0 to Count inserts there, with Count meaning the end. Otherwise an on-top
        ' add goes right after the checked siblings: with 5 siblings of which 2 are checked, it is
        ' inserted at index 2.
        If index >= 0 AndAlso index <= nodes.Count Then
            nodes.Insert(index, node)
        ElseIf location = AddInSupport.ItemHandle.il_OnTop Then
            nodes.Insert(nodes.Cast(Of TreeNode)().Count(Function(n) n.Checked), node)
        Else
            nodes.Add(node)
        End If
        ' Setting SelectedNode raises AfterSelect, which refreshes the active commands.
        If selection = Definitions.ItemSelection.Select Then
            _tree.SelectedNode = node
            node.EnsureVisible()
        End If
        Return New ItemCursor(node)
    End Function

    Friend Overrides Sub ClearItems()
        _tree.Nodes.Clear()
    End Sub

    Friend Overrides Sub FilterItems(ByVal children As IList, ByVal filterMode As Definitions.ItemRemoval)
        ' Gathers every item in the tree into children, depth first and parents before their
        ' children.
        AddNodeItems(_tree.Nodes, children)
    End Sub

    Private Sub AddNodeItems(ByVal nodes As TreeNodeCollection, ByVal children As IList)
        For Each node As TreeNode In nodes
            ' Nodes whose Tag is not IExportable, such as group nodes, are not added, but their
            ' children are still visited.
            If TypeOf node.Tag Is IExportable Then
                If IsToggleable AndAlso TypeOf node.Tag Is IToggleable Then
                    ' The check box state is copied back into the item before it is collected.
                    DirectCast(node.Tag, IToggleable).IsEnabled = node.Checked
                End If
                children.Add(node.Tag)
            End If
            AddNodeItems(node.Nodes, children)
        Next
    End Sub

    Protected Overrides Function GetSelectedItem() As IListCursor
        ' A selected group node without an IExportable tag counts as no selection.
        If _tree.SelectedNode Is Nothing OrElse Not TypeOf _tree.SelectedNode.Tag Is IExportable Then
            Return Nothing
        End If
        Return New ItemCursor(_tree.SelectedNode)
    End Function

    ''' <summary>
    ''' A group node is the parent of a new item; a selected item gives its own position, whose
    ''' parent node is then used.
    ''' </summary>
    Protected Overrides Function GetSelectedParent() As Object
        Dim node As TreeNode = _tree.SelectedNode
        ' An item node comes back wrapped in an ItemCursor, a group node as the TreeNode itself,
        ' and Nothing when no node is selected.
        If node IsNot Nothing AndAlso TypeOf node.Tag Is IExportable Then
            Return New ItemCursor(node)
        End If
        Return node
    End Function

    Protected Overrides Sub MoveSelectedItem(ByVal offset As Integer)
        Dim node As TreeNode = _tree.SelectedNode
        If node Is Nothing Then
            Return
        End If
        Dim nodes As TreeNodeCollection = _tree.Nodes
        If node.Parent IsNot Nothing Then
            nodes = node.Parent.Nodes
        End If
        ' An offset of -1 moves the node up one place. A target outside the sibling range, such as
        ' -1 on the first node, leaves the tree unchanged.
        Dim newIndex As Integer = node.Index + offset
        If newIndex >= 0 AndAlso newIndex < nodes.Count Then
            node.Remove()
            nodes.Insert(newIndex, node)
            ' The node is selected again after it has been removed and reinserted at its new
            ' position.
            _tree.SelectedNode = node
        End If
    End Sub

    Private Sub Tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles _tree.AfterSelect
        SetActiveCommands()
    End Sub

    Private Sub Tree_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _tree.DoubleClick
        EditSelectedItem()
    End Sub

End Class
