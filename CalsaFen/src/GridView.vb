''' <summary>
''' The item view inside a CollectionEditorControl: shows the items of a collection and adds the
''' Add, Edit, Remove, Move up and Move down buttons to the editor's toolbar. GridEditorView shows
''' them as a list, TreeNodeFactory as a tree.
''' </summary>
Friend MustInherit Class GridView
    Inherits UserControl

    Private Const CommandAdd As String = "ID_BUTTON_ADD_ITEM"
    Private Const CommandEdit As String = "ID_BUTTON_EDIT_ITEM"
    Private Const CommandRemove As String = "ID_BUTTON_REMOVE_ITEM"
    Private Const CommandMoveUp As String = "ID_BUTTON_MOVE_UP_ITEM"
    Private Const CommandMoveDown As String = "ID_BUTTON_MOVE_DOWN_ITEM"

    Private _host As AddInHost
    Private _owner As CollectionEditorControl
    Private WithEvents _toolbar As ToolbarManager
    Private _itemType As Type
    Private _style As Definitions.EditorStyle
    Private _editKind As Definitions.EditKind
    Private _editable As Boolean = True

    Friend Sub Initialize(ByVal host As AddInHost, ByVal owner As CollectionEditorControl, ByVal toolbar As ToolbarManager, ByVal itemType As Type, ByVal imageList As ImageList, ByVal style As Definitions.EditorStyle, ByVal editKind As Definitions.EditKind)
        _host = host
        _owner = owner
        _toolbar = toolbar
        _itemType = itemType
        _style = style
        _editKind = editKind
        CreateView(imageList)
    End Sub

    Protected ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property

    Protected ReadOnly Property Style() As Definitions.EditorStyle
        Get
            Return _style
        End Get
    End Property

    ''' <summary>
    ''' True when the items show a check box that switches IToggleable.IsEnabled.
    ''' </summary>
    Protected ReadOnly Property IsToggleable() As Boolean
        Get
            Return _editKind = Definitions.EditKind.Toggleable
        End Get
    End Property

    ''' <summary>
    ''' Column titles of the item type, from its CategoryNames attribute; empty without one.
    ''' </summary>
    Protected Function GetColumnTitles() As List(Of String)
        Dim result As New List(Of String)
        If _itemType IsNot Nothing Then
            For Each attribute As CategoryNamesAttribute In _itemType.GetCustomAttributes(GetType(CategoryNamesAttribute), True)
                If attribute.Names IsNot Nothing Then
                    For Each key As String In attribute.Names
                        result.Add(_host.GetString(key))
                    Next
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The texts an item shows: its IItemProvider values, else its IDataItem key, else its ToString.
    ''' </summary>
    Protected Shared Function GetItemTexts(ByVal item As IExportable) As String()
        If TypeOf item Is IItemProvider Then
            Dim values As Object() = DirectCast(item, IItemProvider).GetColumnValues()
            If values IsNot Nothing Then
                Dim texts(values.Length - 1) As String
                For i As Integer = 0 To values.Length - 1
                    texts(i) = Convert.ToString(values(i))
                Next
                Return texts
            End If
        End If
        If TypeOf item Is IDataItem Then Return New String() {DirectCast(item, IDataItem).Key}
        Return New String() {Convert.ToString(item)}
    End Function

    Protected MustOverride Sub CreateView(ByVal imageList As ImageList)

    ''' <summary>
    ''' The control that shows the items: a ListView or a TreeView.
    ''' </summary>
    Friend MustOverride ReadOnly Property TreeView() As Control

    ''' <summary>
    ''' Adds an item under parent (Nothing for the top level), at index when it is 0 or more, else
    ''' on top or at the bottom as location says. Returns the position of the new item.
    ''' </summary>
    Friend MustOverride Function AddItem(ByVal item As IExportable, ByVal parent As Object, ByVal index As Integer, ByVal location As AddInSupport.ItemHandle, ByVal origin As Definitions.ItemOrigin, ByVal selection As Definitions.ItemSelection) As IListCursor

    Friend Function AddItem(ByVal item As IExportable, ByVal placement As Definitions.ItemPlacement) As IListCursor
        Return AddItem(item, Nothing, -1, AddInSupport.ItemHandle.il_AtBottom, Definitions.ItemOrigin.Added, Definitions.ItemSelection.None)
    End Function

    ''' <summary>
    ''' Removes every item.
    ''' </summary>
    Friend MustOverride Sub ClearItems()

    ''' <summary>
    ''' Adds the items, in the order shown, to children. Check boxes are written back into
    ''' IToggleable.IsEnabled first.
    ''' </summary>
    Friend MustOverride Sub FilterItems(ByVal children As IList, ByVal filterMode As Definitions.ItemRemoval)

    ''' <summary>
    ''' The position of the selected item, or Nothing.
    ''' </summary>
    Protected MustOverride Function GetSelectedItem() As IListCursor

    ''' <summary>
    ''' The object under which a new item goes, taken from the selection (Nothing for a list).
    ''' </summary>
    Protected MustOverride Function GetSelectedParent() As Object

    ''' <summary>
    ''' Moves the selected item up (-1) or down (+1) among its siblings.
    ''' </summary>
    Protected MustOverride Sub MoveSelectedItem(ByVal offset As Integer)

    Friend Sub Clear()
        ClearItems()
        _toolbar = Nothing
    End Sub

    Friend Sub SetEditable(ByVal editable As Boolean)
        _editable = editable
        SetActiveCommands()
    End Sub

    Friend Sub BeginToolbarSetup()
        Dim flags As Definitions.CommandFlags = Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.PopupWithSelection
        _toolbar.GetItems().AddItem(CommandAdd, "TextAdd", 0, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, flags Or Definitions.CommandFlags.PopupWithoutSelection)
        _toolbar.GetItems().AddItem(CommandEdit, "TextEdit", 1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, flags)
        _toolbar.GetItems().AddItem(CommandRemove, "TextRemove", 2, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, flags)
        If _style <> Definitions.EditorStyle.SortedList Then
            _toolbar.GetItems().AddItem(CommandMoveUp, "TextMoveUp", 3, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, flags)
            _toolbar.GetItems().AddItem(CommandMoveDown, "TextMoveDown", 6, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, flags)
        End If
    End Sub

    Friend Sub EndToolbarSetup()
        SetActiveCommands()
    End Sub

    Friend Sub SetActiveCommands()
        If _toolbar IsNot Nothing Then
            _toolbar.QueryItemStates()
        End If
    End Sub

    Private Sub Toolbar_ItemStateQuery(ByVal commandId As String, ByRef enabled As Boolean) Handles _toolbar.ItemStateQuery
        Dim hasSelection As Boolean = GetSelectedItem() IsNot Nothing
        Select Case commandId
            Case CommandAdd
                enabled = _editable
            Case CommandEdit
                enabled = hasSelection
            Case CommandRemove, CommandMoveUp, CommandMoveDown
                enabled = _editable AndAlso hasSelection
        End Select
    End Sub

    Private Sub Toolbar_ItemClicked(ByVal commandId As String) Handles _toolbar.ItemClicked
        Select Case commandId
            Case CommandAdd
                _owner.AddNewItem(GetSelectedParent(), AddInSupport.ItemHandle.il_AtBottom, Nothing)
            Case CommandEdit
                EditSelectedItem()
            Case CommandRemove
                Dim cursor As IListCursor = GetSelectedItem()
                If cursor IsNot Nothing Then
                    cursor.Remove()
                End If
            Case CommandMoveUp
                MoveSelectedItem(-1)
            Case CommandMoveDown
                MoveSelectedItem(1)
        End Select
        SetActiveCommands()
    End Sub

    ''' <summary>
    ''' Double-click and Enter open the selected item.
    ''' </summary>
    Protected Sub EditSelectedItem()
        Dim cursor As IListCursor = GetSelectedItem()
        If cursor IsNot Nothing Then
            _owner.EditItem(cursor)
        End If
    End Sub

    ''' <summary>
    ''' The position of one item of a GridView: a ListViewItem or a TreeNode whose Tag is the item.
    ''' As an IReviewChild it gives the node the item sits under.
    ''' </summary>
    Protected Class ItemCursor
        Implements IListCursor, IReviewChild

        Private _entry As Object

        Friend Sub New(ByVal entry As Object)
            _entry = entry
        End Sub

        Private ReadOnly Property Index() As Integer Implements IListCursor.Index
            Get
                If TypeOf _entry Is ListViewItem Then
                    Return DirectCast(_entry, ListViewItem).Index
                End If
                Return DirectCast(_entry, TreeNode).Index
            End Get
        End Property

        Private ReadOnly Property Current() As IExportable Implements IListCursor.Current
            Get
                If TypeOf _entry Is ListViewItem Then
                    Return TryCast(DirectCast(_entry, ListViewItem).Tag, IExportable)
                End If
                Return TryCast(DirectCast(_entry, TreeNode).Tag, IExportable)
            End Get
        End Property

        ''' <summary>
        ''' A replaced item goes back at its own index, so the location only matters for a new one.
        ''' </summary>
        Private ReadOnly Property InsertLocation() As AddInSupport.ItemHandle Implements IListCursor.InsertLocation
            Get
                Return AddInSupport.ItemHandle.il_AtBottom
            End Get
        End Property

        ''' <summary>
        ''' The parent node of a tree item; Nothing for a list item or a top-level node.
        ''' </summary>
        Private ReadOnly Property ParentNode() As Object Implements IListCursor.ParentNode, IReviewChild.Parent
            Get
                If TypeOf _entry Is TreeNode Then
                    Return DirectCast(_entry, TreeNode).Parent
                End If
                Return Nothing
            End Get
        End Property

        Private Sub Remove() Implements IListCursor.Remove
            If TypeOf _entry Is ListViewItem Then
                DirectCast(_entry, ListViewItem).Remove()
            Else
                DirectCast(_entry, TreeNode).Remove()
            End If
        End Sub
    End Class

End Class
