''' <summary>
''' Hosts a list or tree editor for a collection of exportable items, adds or edits them through an
''' item dialog, and exports or imports them from toolbar buttons. DisplayCollection must run first:
''' it stores the settings the other methods read, creates the editor control for the chosen style,
''' builds the toolbar and grid, then fills in the items. Adding and editing raise ItemAction, so a
''' handler can supply an argument that is passed to the dialog. An accepted edit replaces the item
''' at its old parent and index. The m_IsEditable flag is shared state that picks the dialog mode
''' and enables the export and import buttons.
''' </summary>
Friend Class CollectionEditorControl
    Inherits UserControl

    ''' <summary>
    ''' These command ids are used to register the buttons in CreateToolbar and to match commands in
    ''' the state-query and click handlers, so all three places must use the same values.
    ''' </summary>
    Const CommandTextExport As String = "ID_BUTTON_EXPORT_ITEMS"
    Const CommandTextImport As String = "ID_BUTTON_IMPORT_ITEMS"
    ''' <summary>
    ''' Raised before an add or an edit; the argument is ByRef, so a handler can set the value that
    ''' is later handed to ShowItemDialog.
    ''' </summary>
    Friend Event ItemAction As ItemActionHandler
    ''' <summary>
    ''' Raised on every refill, after the old items are cleared and before the new ones are added.
    ''' </summary>
    Friend Event ContentChanged As ContentChangedHandler
    Private m_Host As AddInHost
    ''' <summary>
    ''' Passed on to the XML clone made before an edit and to the export/import runner.
    ''' </summary>
    Private m_ExecutionFlags As ExecutionFlags
    Private m_OptionsPage As IOptionsPage
    Private m_ImplementationType As Type
    Private m_ContextName As String
    Private m_ConditionTypes As Definitions.ConditionTypes
    Private m_ItemName As String
    Private m_ItemsName As String
    Private m_ItemType As Type
    ''' <summary>
    ''' When either type is Nothing, CreateToolbar does not create the matching button.
    ''' </summary>
    Private m_ExportType As Type
    Private m_ImportType As Type
    ''' <summary>
    ''' Set from the editor style in DisplayCollection, and also handed to the export/import runner.
    ''' </summary>
    Private m_EditorType As Type
    ''' <summary>
    ''' Only stored here and forwarded to the export/import runner.
    ''' </summary>
    Private m_ItemFactory As NodeItemFactory
    Private m_EditorControl As UserControl
    ''' <summary>
    ''' Toggleable when the item type implements IToggleable; the grid receives it in Initialize.
    ''' </summary>
    Private m_EditKind As Definitions.EditKind
    Private m_ImageList As ImageList
    Private m_ExportFileType As String
    Private m_EditorStyle As Definitions.EditorStyle
    ''' <summary>
    ''' True by default, so items open as editable and the export/import buttons are enabled until
    ''' SetEditable(False).
    ''' </summary>
    Private m_IsEditable As Boolean = True
    ''' <summary>
    ''' Declared WithEvents so the m_Toolbar_* handlers bind to whatever toolbar is assigned;
    ''' setting the field to Nothing in ClearCollection unhooks them.
    ''' </summary>
    Private WithEvents m_Toolbar As ToolbarManager
    Private WithEvents m_Grid As GridView

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Every argument is stored first because later steps such as CreateToolbar and the fill read
    ''' the fields. Any exception is shown through the host, and the rest of the setup is skipped.
    ''' </summary>
    Friend Sub DisplayCollection(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal optionsPage As IOptionsPage, ByVal contextName As String, ByVal itemName As String, ByVal itemsName As String, ByVal itemType As Type, ByVal exportFileType As String, ByVal title As String, ByVal editorStyle As Definitions.EditorStyle, ByVal items As IList, ByVal conditionTypes As Definitions.ConditionTypes, ByVal imageList As ImageList, ByVal implementationType As Type, ByVal exportType As Type, ByVal importType As Type, ByVal itemFactory As NodeItemFactory)
        Try
            m_Host = host
            m_ExecutionFlags = flags
            Me.m_OptionsPage = optionsPage
            Me.m_ImplementationType = implementationType
            Me.m_ContextName = contextName
            Me.m_ItemName = itemName
            Me.m_ItemsName = itemsName
            Me.m_ItemType = itemType
            Me.m_ConditionTypes = conditionTypes
            Me.m_ImageList = imageList
            Me.m_ExportFileType = exportFileType
            Me.m_EditorStyle = editorStyle
            Me.m_ExportType = exportType
            Me.m_ImportType = importType

            ' List, SortedList and CheckedList styles use GridEditorView; FlatTree and NodeTree
            ' use TreeNodeFactory.
            Select Case editorStyle
                Case Definitions.EditorStyle.List, Definitions.EditorStyle.SortedList, Definitions.EditorStyle.CheckedList
                    Me.m_EditorType = GetType(GridEditorView)
                Case Definitions.EditorStyle.FlatTree, Definitions.EditorStyle.NodeTree
                    Me.m_EditorType = GetType(TreeNodeFactory)
            End Select

            ' Instantiate the concrete editor
            m_EditorControl = CType(Activator.CreateInstance(Me.m_EditorType), UserControl)
            ' The new editor is registered with the host's theme manager before it is placed and
            ' initialized.
            m_Host.ThemeManager.AddThemedControl(Me, m_EditorControl)

            ' Place the editor below the toolbar
            m_EditorControl.Top = Me.ToolStripButtons.Bottom
            ' The editor fills the area under the toolbar. For example, a 400x300 client area with
            ' the toolbar ending at 25 gives an editor at (0,25) sized 400x275. The four-side
            ' anchor keeps it that size relative to the control as the control resizes.
            m_EditorControl.Left = 0
            m_EditorControl.Height = Me.ClientSize.Height - m_EditorControl.Top
            m_EditorControl.Width = Me.ClientSize.Width - m_EditorControl.Left
            m_EditorControl.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
            ' Puts the editor right after the toolbar in tab order.
            m_EditorControl.TabIndex = Me.ToolStripButtons.TabIndex + 1

            If GetType(IToggleable).IsAssignableFrom(itemType) Then
                Me.m_EditKind = Definitions.EditKind.Toggleable
            Else
                Me.m_EditKind = Definitions.EditKind.Standard
            End If
            ' The toolbar must exist before the grid's Initialize receives it and before
            ' CreateToolbar adds buttons to it.
            Me.m_Toolbar = New ToolbarManager(m_Host, Me.m_ContextName, Me.ToolStripButtons, Definitions.ImageKind.ExplanationPanel, Definitions.ToolbarMode.Standard)
            ' Initialize the editor
            Me.m_Grid = CType(m_EditorControl, GridView)
            ' The grid is initialized before CreateToolbar because CreateToolbar brackets its work
            ' with the grid's Begin/EndToolbarSetup.
            Me.m_Grid.Initialize(host, Me, Me.m_Toolbar, itemType, imageList, editorStyle, Me.m_EditKind)
            Me.CreateToolbar()
            Me.m_ItemFactory = itemFactory

            ' Fill the list
            FillCollectionTreeview(items)

            ' Reapplies m_IsEditable, so a SetEditable call made before DisplayCollection still
            ' takes effect.
            Me.m_Grid.SetEditable(Me.m_IsEditable)
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the toolbar menus and drops both references. After this, ClearTree, SetEditable and
    ''' FilterCollectionItems do nothing with the grid, but AddItem and the fill paths use m_Grid
    ''' directly, so DisplayCollection must run again first.
    ''' </summary>
    Friend Sub ClearCollection()
        If Me.m_Toolbar IsNot Nothing Then
            Me.m_Toolbar.DisposeMenus()
            Me.m_Toolbar = Nothing
        End If
        If Me.m_Grid IsNot Nothing Then
            Me.m_Grid.Clear()
            Me.m_Grid = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Nothing before DisplayCollection and after ClearCollection.
    ''' </summary>
    Friend ReadOnly Property CollectionEditor() As GridView
        Get
            Return Me.m_Grid
        End Get
    End Property

    ''' <summary>
    ''' Every element is cast to IExportable by the For Each. Sorted puts each item on top,
    ''' OrderDefined puts each at the bottom, and Mixed puts enabled toggleables on top and the rest
    ''' at the bottom. For example, in Mixed mode an enabled IToggleable goes on top, while a
    ''' disabled one or a plain IExportable goes to the bottom.
    ''' </summary>
    Friend Shared Sub FillCollectionListBox(ByVal editor As GridView, ByVal collectionItems As IList, ByVal idCollectionType As Definitions.CheckState2, ByVal idOrigin As Definitions.ItemOrigin)
        Dim ieInsertLocation As AddInSupport.ItemHandle
        If collectionItems IsNot Nothing Then
            For Each collectionItem As IExportable In collectionItems
                ' For a collection type outside these three cases, the location carries over from
                ' the previous item, or is the enum's default for the first item.
                Select Case idCollectionType
                    Case Definitions.CheckState2.ctSorted
                        ieInsertLocation = AddInSupport.ItemHandle.il_OnTop
                    Case Definitions.CheckState2.ctOrderDefined
                        ieInsertLocation = AddInSupport.ItemHandle.il_AtBottom
                    Case Definitions.CheckState2.ctMixed
                        ieInsertLocation = AddInSupport.ItemHandle.il_AtBottom
                        If TypeOf collectionItem Is IToggleable Then
                            If CType(collectionItem, IToggleable).IsEnabled() Then
                                ieInsertLocation = AddInSupport.ItemHandle.il_OnTop
                            Else
                                ieInsertLocation = AddInSupport.ItemHandle.il_AtBottom
                            End If
                        End If
                End Select

                ' Add the item
                editor.AddItem(collectionItem, Nothing, -1, ieInsertLocation, idOrigin, Definitions.ItemSelection.None)
            Next
        End If
        ' Runs even for a Nothing list, so the command states are refreshed after an empty fill.
        editor.SetActiveCommands()
    End Sub

    ''' <summary>
    ''' The editor is cleared and ContentChanged raised before the host's CommandBarsSetting picks
    ''' the fill path. The legacy setting uses AddCollectionItems, which follows the editor style.
    ''' The toolbar setting uses the shared filler in Mixed mode. With any other setting the editor
    ''' is left empty.
    ''' </summary>
    Friend Sub FillCollectionTreeview(ByVal collectionItems As IList)
        Me.ClearTree()

        RaiseEvent ContentChanged()

        Select Case m_Host.CommandBarsSetting
            Case Definitions.CommandDefinition.cbUseLegacyList
                AddCollectionItems(collectionItems)
            Case Definitions.CommandDefinition.cbUseToolbar
                FillCollectionListBox(Me.m_Grid, collectionItems, Definitions.CheckState2.ctMixed, Definitions.ItemOrigin.Loaded)
        End Select
    End Sub

    Friend Sub ClearTree()
        If Me.m_Grid IsNot Nothing Then
            Me.m_Grid.ClearItems()
        End If
    End Sub

    ''' <summary>
    ''' Raises the Add action, resolves the parent, and then resolves to the four-argument overload,
    ''' which shows the dialog. When a model was given, the new item is opened for editing at once.
    ''' If the dialog is cancelled, the result is Nothing and EditedItem ignores it.
    ''' </summary>
    Friend Function AddNewItem(ByVal newItemReference As Object, ByVal insertLocation As AddInSupport.ItemHandle, ByVal modelClone As IExportable) As IListCursor
        Dim argumentToSend As Object = Nothing
        Try
            RaiseEvent ItemAction(newItemReference, Definitions.ItemActionKind.Add, argumentToSend)

            Dim parent As Object = Me.GetParentFromNewItemReference(newItemReference)
            AddNewItem = Me.AddNewItem(parent, argumentToSend, insertLocation, modelClone)

            If modelClone IsNot Nothing Then
                Me.EditItem(AddNewItem)
            End If
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' The edit dialog's mode follows m_IsEditable: Editable when true, ViewOnly otherwise.
    ''' </summary>
    Friend Sub EditItem(ByVal itemReference As IListCursor)
        Dim mode As Definitions.EditMode
        Dim argumentToSend As Object = Nothing
        Try
            RaiseEvent ItemAction(itemReference, Definitions.ItemActionKind.Edit, argumentToSend)

            If Me.m_IsEditable Then
                mode = Definitions.EditMode.Editable
            Else
                mode = Definitions.EditMode.ViewOnly
            End If

            Me.EditedItem(itemReference, argumentToSend, mode)
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Only NodeTree has parents. A CommandTreeNode reference is itself the parent. Any other
    ''' non-Nothing reference must implement IReviewChild, whose Parent is used; otherwise the cast
    ''' throws, and AddNewItem's handler shows the exception.
    ''' </summary>
    Private Function GetParentFromNewItemReference(ByVal newItemReference As Object) As Object
        Select Case Me.m_EditorStyle
            Case Definitions.EditorStyle.List, Definitions.EditorStyle.SortedList, Definitions.EditorStyle.CheckedList
                Return Nothing
            Case Definitions.EditorStyle.FlatTree
                Return Nothing
            Case Definitions.EditorStyle.NodeTree
                If newItemReference IsNot Nothing Then
                    If TypeOf newItemReference Is CommandTreeNode Then
                        Return newItemReference
                    Else
                        Return CType(newItemReference, IReviewChild).Parent
                    End If
                Else
                    Return Nothing
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The caller's list is cleared first, so it comes back empty when there is no grid.
    ''' </summary>
    Friend Sub FilterCollectionItems(ByVal children As IList, ByVal filterMode As Definitions.ItemRemoval)
        children.Clear()
        If Me.m_Grid IsNot Nothing Then
            Me.m_Grid.FilterItems(children, filterMode)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the fill paths, this appends with the grid's simple overload and no parent or origin.
    ''' </summary>
    Friend Sub AddItem(ByVal collectionItem As IExportable)
        Me.m_Grid.AddItem(collectionItem, Definitions.ItemPlacement.Append)
    End Sub

    ''' <summary>
    ''' The flag is stored even without a grid; DisplayCollection applies it later, and the toolbar
    ''' state query reads it.
    ''' </summary>
    Friend Sub SetEditable(ByVal editable As Boolean)
        Me.m_IsEditable = editable
        If Me.m_Grid IsNot Nothing Then
            Me.m_Grid.SetEditable(editable)
        End If
    End Sub

    ''' <summary>
    ''' Legacy fill path: enabled toggleables go on top and all other items go to the bottom. In
    ''' NodeTree style each item must also implement IDataItem.
    ''' </summary>
    Private Sub AddCollectionItems(ByVal collectionItems As IList)
        Dim objectsTree As TreeView
        Dim insertLocation As AddInSupport.ItemHandle
        Dim toggleable As IToggleable
        Dim dataItem As IDataItem
        Dim parent As Object = Nothing
        Dim node As TreeNode

        ' Fill the collection
        If collectionItems IsNot Nothing Then
            For Each item As IExportable In collectionItems
                insertLocation = AddInSupport.ItemHandle.il_AtBottom
                If TypeOf item Is IToggleable Then
                    toggleable = CType(item, IToggleable)
                    If toggleable.IsEnabled() Then
                        insertLocation = AddInSupport.ItemHandle.il_OnTop
                    Else
                        insertLocation = AddInSupport.ItemHandle.il_AtBottom
                    End If
                End If

                Select Case Me.m_EditorStyle
                    Case Definitions.EditorStyle.List, Definitions.EditorStyle.SortedList, Definitions.EditorStyle.CheckedList, Definitions.EditorStyle.FlatTree
                        parent = Nothing
                    Case Definitions.EditorStyle.NodeTree
                        objectsTree = CType(Me.m_Grid.TreeView, TreeView)
                        dataItem = CType(item, IDataItem)
                        ' In NodeTree style each item gets its own new top-level node, which is
                        ' selected and shown and then becomes the item's parent.
                        node = TreeNodeFactory.CreateNode(objectsTree, Nothing, dataItem)
                        TreeViewHelper.SelectNodeAndShow(objectsTree, node, Definitions.InsertScope.None)
                        parent = node
                End Select

                ' Add the current item to the list
                Me.m_Grid.AddItem(item, parent, -1, insertLocation, Definitions.ItemOrigin.Loaded, Definitions.ItemSelection.None)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the dialog returns Nothing or an exception is shown. An accepted item
    ''' is added as Added and selected. The Using block disposes the dialog either way.
    ''' </summary>
    Friend Function AddNewItem(ByVal parent As Object, ByVal argumentToSend As Object, ByVal insertLocation As AddInSupport.ItemHandle, ByVal modelClone As IExportable) As IListCursor
        Dim newCollectionItem As IExportable
        Try
            Using dialog As New ItemDialog()
                ' Add a new item by showing a dialog the user fills in
                newCollectionItem = dialog.ShowItemDialog(m_Host, Me.FindForm(), Me.m_OptionsPage, Me.m_ContextName, Me.m_ItemName, Me.m_ItemsName, Me.m_ConditionTypes, Me.m_ImplementationType, argumentToSend, modelClone)
                If newCollectionItem IsNot Nothing Then
                    AddNewItem = Me.m_Grid.AddItem(newCollectionItem, parent, -1, insertLocation, Definitions.ItemOrigin.Added, Definitions.ItemSelection.Select)
                End If
            End Using
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Export and import buttons are added only when their types are set, and the export button
    ''' starts a new group. The menus are detached after all buttons are added, all inside the
    ''' grid's toolbar-setup bracket.
    ''' </summary>
    Private Sub CreateToolbar()
        Me.ToolStripButtons.ShowItemToolTips = False
        Me.m_Grid.BeginToolbarSetup()
        If Me.m_ExportType IsNot Nothing Then
            Me.m_Toolbar.GetItems().AddItem(CommandTextExport, "TextExport", 4, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.Toolbar)
        End If
        If Me.m_ImportType IsNot Nothing Then
            Me.m_Toolbar.GetItems().AddItem(CommandTextImport, "TextImport", 5, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.Toolbar)
        End If
        Me.m_Toolbar.DetachMenus()
        Me.m_Grid.EndToolbarSetup()
    End Sub

    ''' <summary>
    ''' The runner gets the export type or the import type by source; import passes Nothing for the
    ''' items. Using disposes the runner even when Run throws.
    ''' </summary>
    Private Sub RunExportImport(ByVal source As Definitions.TemplateSource2, ByVal items As List(Of IExportable))
        Dim runner As ImportExportRunner
        Dim exportImportType As Type = Nothing
        Try
            Select Case source
                Case Definitions.TemplateSource2.Export
                    exportImportType = Me.m_ExportType
                Case Definitions.TemplateSource2.Import
                    exportImportType = Me.m_ImportType
            End Select
            runner = New ImportExportRunner()
            Using runner
                runner.Run(m_Host, m_ExecutionFlags, Me, exportImportType, Me.m_EditorType, Me.m_ItemType, Me.m_ImageList, items, Me.m_ExportFileType, Me.m_EditorStyle, Me.m_ItemFactory, source)
            End Using
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The dialog receives the result of FilterHelper.CloneViaXml rather than the current item. If
    ''' the dialog returns Nothing, the collection is left as it was. Otherwise the old entry is
    ''' removed and the returned item is inserted at the same parent and index, keeping the old
    ''' insert location.
    ''' </summary>
    Private Sub EditedItem(ByVal itemReference As IListCursor, ByVal argumentToSend As Object, ByVal mode As Definitions.EditMode)
        Dim insertLocation As AddInSupport.ItemHandle
        Dim index As Integer
        Dim modelClone As IExportable
        Dim currentItem As IExportable
        Dim parent As Object
        Dim collectionItem As IExportable
        Try
            If itemReference IsNot Nothing Then
                currentItem = itemReference.Current
                If currentItem IsNot Nothing Then
                    insertLocation = itemReference.InsertLocation
                    modelClone = FilterHelper.CloneViaXml(m_Host, currentItem, m_ExecutionFlags)
                    Using dialog As New ItemDialog()
                        collectionItem = dialog.ShowItemDialog(m_Host, Me.FindForm(), Me.m_OptionsPage, Me.m_ContextName, Me.m_ItemName, Me.m_ItemsName, Me.m_ConditionTypes, Me.m_ImplementationType, argumentToSend, modelClone, mode)
                        If collectionItem IsNot Nothing Then
                            ' Parent and index are read before Remove so that the replacement goes
                            ' back to the same position.
                            parent = itemReference.ParentNode
                            index = itemReference.Index
                            itemReference.Remove()
                            Me.m_Grid.AddItem(collectionItem, parent, index, insertLocation, Definitions.ItemOrigin.Added, Definitions.ItemSelection.Select)
                        End If
                    End Using
                End If
            End If
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Export and import are enabled only while the control is editable; other command ids leave
    ''' the enabled value untouched.
    ''' </summary>
    Private Sub m_Toolbar_ItemStateQuery(ByVal commandId As String, ByRef enabled As Boolean) Handles m_Toolbar.ItemStateQuery
        Try
            Select Case commandId
                Case CommandTextExport
                    enabled = Me.m_IsEditable
                Case CommandTextImport
                    enabled = Me.m_IsEditable
            End Select
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Export gathers the current items with the Default removal filter; import starts from no
    ''' items.
    ''' </summary>
    Private Sub m_Toolbar_ItemClicked(ByVal commandId As String) Handles m_Toolbar.ItemClicked
        Dim items As List(Of IExportable)
        Try
            Select Case commandId
                Case CommandTextExport
                    items = New List(Of IExportable)
                    Me.m_Grid.FilterItems(items, Definitions.ItemRemoval.Default)
                    Me.RunExportImport(Definitions.TemplateSource2.Export, items)
                Case CommandTextImport
                    Me.RunExportImport(Definitions.TemplateSource2.Import, Nothing)
            End Select
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    Friend Delegate Sub ContentChangedHandler()
    ''' <summary>
    ''' The ByRef argument is how ItemAction handlers pass a value back to AddNewItem and EditItem.
    ''' </summary>
    Friend Delegate Sub ItemActionHandler(ByVal item As Object, ByVal action As Definitions.ItemActionKind, ByRef argument As Object)
    ''' <summary>
    ''' Builds an item from an XML node; it is stored in DisplayCollection and passed on to the
    ''' export/import runner.
    ''' </summary>
    Friend Delegate Function NodeItemFactory(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As System.Xml.XmlNode) As IExportable

End Class
