' Shows the components of the current designer session as a multi-select tree, with a property
' grid and a command toolbar for the selection. PopulateRows rebuilds the tree from the session
' through AddNodes and AddNode. A selection change in the tree is pushed to the designer, then the
' toolbar re-queries its item states through ItemStateQuery, then the grid gets the selected
' components. Toolbar and context-menu clicks arrive in ItemClicked, which dispatches to the
' command methods. LoadOptions creates ControlTree, the grid and CommandToolbar, so it must run
' before the other methods, which use them without checks. The shared UpdatesEnabled flag can
' silence the selection and grid updates.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Friend NotInheritable Class ControlExplorerPanel

    ''' <summary>
    ''' Tree node that carries the wrapper it stands for. AddNode only ever adds this type, so the
    ''' selection code can DirectCast every node back to it and read Component.
    ''' </summary>
    Private Class ComponentTreeNode : Inherits TreeNode
        Private m_component As ControlWrapper

        Friend Sub New(ByVal wrapper As ControlWrapper)
            m_component = wrapper
        End Sub

        Friend ReadOnly Property Component() As ControlWrapper
            Get
                Return m_component
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Property grid whose properties tab filters the root entry's properties to the user's
    ''' favorite properties, plus a few fixed ones.
    ''' </summary>
    Private Class ExplorerPropertyGrid : Inherits PropertyGrid

        Private m_propertiesTab As FilteredPropertiesTab

        Friend Sub New(ByVal host As AddInHost)
            ' Relies on CreatePropertyTab having assigned m_propertiesTab before this line,
            ' because that is the only place the field is set; the tab then gets the host it needs
            ' to read options and report errors.
            m_propertiesTab.SetServices(host)
        End Sub

        ''' <summary>
        ''' Creates a custom property tab. Creating a property tab that
        ''' inherits from PropertiesTab gives us free handling of the property tab button.
        ''' </summary>
        Protected Overrides Function CreatePropertyTab(ByVal tabType As Type) As System.Windows.Forms.Design.PropertyTab
            ' The created tab is kept in the field so that the constructor can hand it the host
            ' afterwards.
            m_propertiesTab = New FilteredPropertiesTab
            Return m_propertiesTab
        End Function

        ''' <summary>
        ''' Properties tab that decides which property descriptors the grid shows. Only the
        ''' top-level entry is filtered, and nested entries get the full set.
        ''' </summary>
        Private Class FilteredPropertiesTab : Inherits System.Windows.Forms.PropertyGridInternal.PropertiesTab

            Private m_host As AddInHost

            Friend Sub SetServices(ByVal host As AddInHost)
                m_host = host
            End Sub

            ''' <summary>
            ''' Gets the bitmap for the tab.
            ''' * Necessary for PropertyTab
            ''' </summary>
            Public Overrides ReadOnly Property Bitmap() As System.Drawing.Bitmap
                Get
                    ' A blank 16 by 16 image is enough because the grid's toolbar is hidden in
                    ' LoadOptions.
                    Return New System.Drawing.Bitmap(16, 16)
                End Get
            End Property

            Public Overloads Overrides Function GetProperties(ByVal objComponent As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
                ' Passing Nothing as the context makes IsRootEntry return False, so calls through
                ' this overload and the single-argument one get the unfiltered collection.
                Return GetProperties(Nothing, objComponent, attributes)
            End Function

            Public Overloads Overrides Function GetProperties(ByVal objComponent As Object) As PropertyDescriptorCollection
                Return GetProperties(objComponent, Nothing)
            End Function

            Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal objComponent As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection

                Dim visibleProperties As New Dictionary(Of String, PropertyDescriptor)

                Try

                    ' The favorites are read from the options page on every call, so edits made
                    ' through the Customize button apply the next time the grid asks for
                    ' properties.
                    Dim selectionPage As SelectionService = m_host.OptionsManager.GetPage(Of SelectionService)()
                    Dim favorites As List(Of FavoriteProperty) = selectionPage.FavoriteProperties

                    Dim allProperties As PropertyDescriptorCollection = MyBase.GetProperties(context, objComponent, attributes)
                    ' Only the grid's single- or multi-select root entry is filtered. Expanded
                    ' sub-properties, such as the members of Font, pass through unchanged so that
                    ' they stay editable.
                    If IsRootEntry(context) Then

                        For Each descriptor As PropertyDescriptor In allProperties
                            ' If a name appears twice, the first descriptor wins and the later one
                            ' is dropped. For example, two "Text" descriptors yield a single
                            ' "Text" row.
                            If visibleProperties.ContainsKey(descriptor.Name) Then
                                ' * For some reason duplicate properties can show up in the PropertyGrid
                            ElseIf IsPropertyVisible(objComponent, descriptor, favorites) Then
                                visibleProperties.Add(descriptor.Name, descriptor)
                            End If
                        Next descriptor

                        ' With no visible properties the bound is 0 - 1 = -1, which gives an empty
                        ' array and an empty grid rather than an error.
                        Dim visibleArray(visibleProperties.Count - 1) As PropertyDescriptor
                        visibleProperties.Values.CopyTo(visibleArray, 0)
                        Return New PropertyDescriptorCollection(visibleArray)
                    Else
                        Return allProperties
                    End If

                Catch ex As Exception
                    ' Any failure, including a missing options page, is reported to the user and
                    ' the method falls through to return Nothing.
                    m_host.ShowException(ex, "")
                End Try

                Return Nothing

            End Function

            ''' <summary>
            ''' Recognizes the root entry by comparing the context's runtime type name with the two
            ''' internal root grid-entry class names. A Nothing context, or any other entry type,
            ''' returns False.
            ''' </summary>
            Private Function IsRootEntry(ByVal context As ITypeDescriptorContext) As Boolean
                Dim isRoot As Boolean = False
                If context IsNot Nothing Then
                    Dim contextTypeName As String = context.GetType.FullName
                    Select Case contextTypeName
                        Case "System.Windows.Forms.PropertyGridInternal.SingleSelectRootGridEntry", "System.Windows.Forms.PropertyGridInternal.MultiSelectRootGridEntry"
                            isRoot = True
                    End Select
                End If
                Return isRoot
            End Function

            ''' <summary>
            ''' A property is visible when it is one of the fixed names below, or when a favorite
            ''' has the same name and matches the component's type. The favorite matches either the
            ''' exact assembly and full type name, or the base Control type for any Control. A
            ''' Nothing component is never visible.
            ''' </summary>
            Private Function IsPropertyVisible(ByVal objComponent As Object, ByVal descriptor As PropertyDescriptor, ByVal favorites As List(Of FavoriteProperty)) As Boolean

                Dim unusedProperties As New Dictionary(Of String, PropertyDescriptor)
                Dim typeMatches As Boolean

                IsPropertyVisible = False
                If objComponent IsNot Nothing Then

                    ' * Some common properties are always shown or hidden
                    Select Case descriptor.Name
                        ' Name and Modifiers are always listed and GenerateMember never is,
                        ' whatever the favorites say.
                        Case "Name"
                            Return True
                        Case "Modifiers"
                            Return True
                        Case "GenerateMember"
                            Return False
                    End Select

                    Dim componentType As Type = objComponent.GetType

                    Dim assemblyName As String = componentType.Assembly.GetName().Name
                    Dim typeFullName As String = componentType.FullName

                    Dim controlAssemblyName As String = GetType(Control).Assembly.GetName().Name
                    Dim controlTypeFullName As String = GetType(Control).FullName

                    ' Example: a favorite "Text" recorded for the Control type in Control's
                    ' assembly matches a Button by the second branch, because Button is a Control.
                    ' A favorite "Text" recorded only for Label matches neither branch for the
                    ' Button.
                    For Each favorite As FavoriteProperty In favorites
                        typeMatches = False
                        If favorite.AssemblyName = assemblyName AndAlso favorite.ComponentTypeFullName = typeFullName Then
                            typeMatches = True
                        ElseIf TypeOf objComponent Is Control AndAlso favorite.AssemblyName = controlAssemblyName AndAlso favorite.ComponentTypeFullName = controlTypeFullName Then
                            typeMatches = True
                        End If
                        If typeMatches Then
                            If descriptor.Name = favorite.Name Then
                                Return True
                            End If
                        End If
                    Next favorite

                End If

            End Function

        End Class
    End Class

#Region " Declarations "

    ' * Toolbar
    Private Const ExpandNodeId As String = "ID_EXPAND_NODE"
    Private Const ExpandAllNodesId As String = "ID_EXPAND_ALL_NODES"
    Private Const CollapseNodeId As String = "ID_COLLAPSE_NODE"
    Private Const ViewCodeId As String = "ID_VIEW_CODE"
    Private Const BringToFrontId As String = "ID_BRING_TO_FRONT"
    Private Const SendToBackId As String = "ID_SEND_TO_BACK"
    Private Const CutId As String = "ID_CUT"
    Private Const CopyId As String = "ID_COPY"
    Private Const CopyWithCodeId As String = "ID_COPY_WITH_CODE"
    Private Const PasteId As String = "ID_PASTE"
    Private Const PasteWithCodeId As String = "ID_PASTE_WITH_CODE"
    Private Const DeleteId As String = "ID_DELETE"
    Private Const ApplyDefaultPropertiesId As String = "ID_APPLY_DEFAULT_PROPERTIES"
    ''' <summary>
    ''' Shared by every instance of the panel. While False, ControlTree_SelectionChanged and
    ''' UpdatePropertyGridSelection return without touching the designer, the toolbar or the grid.
    ''' </summary>
    Friend Shared UpdatesEnabled As Boolean = True
    Private WithEvents CommandToolbar As ToolbarManager
    ''' <summary>
    ''' Receives focus when the tab is selected.
    ''' </summary>
    Private WithEvents ControlTree As MultiSelectTreeView

    ''' <summary>
    ''' Custom property grid
    ''' </summary>
    Private m_propertyGrid As ExplorerPropertyGrid

    Private m_caption As String

    Private Enum CommandSlot
        Value0
        Value1
        Value2
        Value3
        Value4
        Value5
        Value6
        Value7
        Value8
        Value9
    End Enum

#End Region

#Region " New "

    ''' <summary>
    ''' Builds the designer-generated layout first, then registers MainSplitter with the host under
    ''' the "Control_Explorer" key.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.SetAssistantControl(Me.MainSplitter, "Control_Explorer")
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Receives focus when the tab is selected.
    ''' </summary>
    Friend ReadOnly Property PublicTree() As MultiSelectTreeView
        Get
            ' Exposes the tree that LoadOptions creates. It is Nothing until LoadOptions has run.
            Return ControlTree
        End Get
    End Property

    Friend ReadOnly Property PropertyEditor() As PropertyGrid
        Get
            ' Returned as a plain PropertyGrid, so callers cannot reach the filtering tab.
            Return m_propertyGrid
        End Get
    End Property

#End Region

#Region " Private "

    ''' <summary>
    ''' Registers the toolbar commands in display order. Each ID string here must match a constant
    ''' used in ItemStateQuery and ItemClicked, or the button is never enabled or handled.
    ''' </summary>
    Private Sub createToolbarButtons()

        ' * Create theToolbarButtons which show up in the ToolbarButtons control
        Me.CommandToolbar = New ToolbarManager(Me.HostProperty, "ControlExplorer", Me.ButtonStrip, Definitions.ImageKind.ControlExplorer, Definitions.ToolbarMode.a)

        ' The first three node commands are only Visible, so their enabled state comes entirely
        ' from ItemStateQuery.
        Me.CommandToolbar.GetItems().AddItem("ID_EXPAND_NODE", "TextExpandNode", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_EXPAND_ALL_NODES", "TextExpandAllNodes", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COLLAPSE_NODE", "TextCollapseNode", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        ' View Code is registered as Enabled but not Visible, so it is left off the visible button
        ' row.
        Me.CommandToolbar.GetItems().AddItem("ID_VIEW_CODE", "TextViewCode", 0, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.General)

        ' BeginGroup starts a new button group here, before Cut and before Apply Default
        ' Properties.
        Me.CommandToolbar.GetItems().AddItem("ID_BRING_TO_FRONT", "TextBringToFront", 1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_SEND_TO_BACK", "TextSendToBack", 2, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_CUT", "TextCut", 3, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COPY", "TextCopy", 4, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COPY_WITH_CODE", "TextCopyWithCode", 5, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_PASTE", "TextPaste", 6, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_PASTE_WITH_CODE", "TextPasteWithCode", 7, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_DELETE", "TextDelete", 8, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)

        Me.CommandToolbar.GetItems().AddItem("ID_APPLY_DEFAULT_PROPERTIES", "TextCommandApplyDefaultProperties", 9, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)

        ' Runs ItemStateQuery once for every item, so the buttons start with states that match the
        ' current selection.
        Me.CommandToolbar.QueryItemStates()

    End Sub

    ''' <summary>
    ''' Used to recreate the treeview.
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="componentList"></param>
    Private Sub AddNodes(ByVal nodes As TreeNodeCollection, ByVal componentList As NamedItemList)

        Dim node As TreeNode
        If componentList IsNot Nothing Then
            For Each wrapper As ControlWrapper In componentList
                node = Me.AddNode(nodes, wrapper)
                ' When AddNode skips a wrapper with no name, that wrapper's whole subtree is
                ' skipped as well, because its children would have no parent node.
                If node IsNot Nothing Then
                    Me.AddNodes(node.Nodes, wrapper.Children)
                    node.Expand()
                End If
            Next wrapper
        End If

    End Sub

    ''' <summary>
    ''' Returns the new node, or Nothing when the wrapper or the collection is Nothing or the
    ''' wrapper's name is empty.
    ''' </summary>
    Private Function AddNode(ByVal nodes As TreeNodeCollection, ByVal wrapper As ControlWrapper) As TreeNode

        If wrapper IsNot Nothing AndAlso nodes IsNot Nothing Then

            Dim componentName As String = wrapper.Name
            If componentName = "" Then
            Else
                Dim node As New ComponentTreeNode(wrapper)
                node.Text = componentName
                ' The icon comes from the theme's general image list keyed by the wrapper. The
                ' selected icon is set to the same index so the image does not change when the
                ' node is selected.
                node.ImageIndex = Me.HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).GetImageIndex(wrapper)
                node.SelectedImageIndex = node.ImageIndex
                nodes.Add(node)
                Return node
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Collects the wrappers of all selected nodes and hands them to SelectComponents with the tree
    ''' as the source, so the designer selects the same components. Nodes whose wrapper is Nothing
    ''' are left out.
    ''' </summary>
    Private Sub SelectComponentsInDesigner()

        Dim componentList As New NamedItemList()

        Dim selectedNodes As List(Of TreeNode) = Me.ControlTree.SelectionList

        For Each node As TreeNode In selectedNodes
            Dim componentNode As ComponentTreeNode = DirectCast(node, ComponentTreeNode)
            Dim wrapper As ControlWrapper = componentNode.Component
            If wrapper Is Nothing Then
            Else
                componentList.Add(wrapper)
            End If
        Next node

        Me.SelectComponents(componentList, Me.ControlTree)

    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when no node is selected, because the list is only
    ''' created on the first selected node. Callers therefore check for Nothing before Count.
    ''' </summary>
    Private Function GetSelectedComponents() As NamedItemList

        Dim wrapper As ControlWrapper
        For Each node As TreeNode In Me.ControlTree.SelectionList
            Dim componentNode As ComponentTreeNode = DirectCast(node, ComponentTreeNode)
            wrapper = componentNode.Component
            If GetSelectedComponents Is Nothing Then
                GetSelectedComponents = New NamedItemList
            End If
            GetSelectedComponents.Add(wrapper)
        Next node

    End Function

    ''' <summary>
    ''' Returns the first node of the selection list, or Nothing when the list is Nothing or empty.
    ''' The node commands look only at this node.
    ''' </summary>
    Private Function GetFirstSelectedNode() As TreeNode

        Dim selectedNodes As List(Of TreeNode) = Me.ControlTree.SelectionList
        Dim firstNode As TreeNode = Nothing
        If selectedNodes IsNot Nothing AndAlso selectedNodes.Count > 0 Then
            firstNode = selectedNodes(0)
        End If
        Return firstNode

    End Function

    Private Function HasSelection() As Boolean

        Dim result As Boolean = False
        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            result = True
        End If
        Return result

    End Function

    ''' <summary>
    ''' True when at least one selected component is not the designer root. Selecting only the root
    ''' form disables cut, copy and delete.
    ''' </summary>
    Private Function CanEditSelection() As Boolean

        Dim result As Boolean = False
        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            For Each wrapper As ControlWrapper In selected
                If Not wrapper.IsDesignerRoot Then
                    result = True
                    Exit For
                End If
            Next wrapper
        End If
        Return result

    End Function

    ''' <summary>
    ''' True when at least one non-root selected component reports IsWebOrReportControl. The loop
    ''' stops at the first such component, and a root-only selection stays False.
    ''' </summary>
    Private Function CanReorderSelection() As Boolean

        Dim result As Boolean = False
        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            For Each wrapper As ControlWrapper In selected
                If Not wrapper.IsDesignerRoot Then
                    result = wrapper.IsWebOrReportControl
                    If result Then
                        Exit For
                    End If
                End If
            Next wrapper
        End If
        Return result

    End Function

    ''' <summary>
    ''' Opens the window the project item returns for Scope4 and activates it. Missing items or
    ''' windows are silently skipped, and lookup errors follow the ShowMessage policy.
    ''' </summary>
    Private Sub ViewCode()

        Dim item As ProjectItemWrapper = Me.ProjectItem
        If item IsNot Nothing Then
            Dim window As WindowWrapper = item.GetWindow(ScopeFlags.Scope4, Definitions.ErrorPolicy.ShowMessage, Definitions.LookupMode.a)
            If window IsNot Nothing Then
                window.Activate()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies BringToFront to each selected component in selection order. A Nothing selection does
    ''' nothing.
    ''' </summary>
    Private Sub BringSelectionToFront()

        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing Then
            For Each wrapper As ControlWrapper In selected
                wrapper.BringToFront()
            Next wrapper
        End If

    End Sub

    Private Sub SendSelectionToBack()

        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing Then
            For Each wrapper As ControlWrapper In selected
                wrapper.SendToBack()
            Next wrapper
        End If

    End Sub

    ''' <summary>
    ''' The document window is activated before the host's Edit.Cut runs, so the command executes
    ''' with the designer as the active window. ReleaseDocument follows the command.
    ''' </summary>
    Private Sub CutSelection()

        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            Me.DocumentWindowProperty.Activate()
            CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Cut", Definitions.ErrorPolicy.ShowMessage)
            Me.ReleaseDocument()
        End If

    End Sub

    Private Sub CopySelection()

        Dim selected As NamedItemList = Me.GetSelectedComponents()
        ' Copying requires a non-empty selection, the same guard as cut.
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            Me.DocumentWindowProperty.Activate()
            CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Copy", Definitions.ErrorPolicy.ShowMessage)
            Me.ReleaseDocument()
        End If

    End Sub

    Private Sub CopySelectionWithCode()

        Dim selected As NamedItemList = Me.GetSelectedComponents()
        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            Me.DocumentWindowProperty.Activate()
            ' Same activate, run and release sequence as CopySelection, but copying goes through
            ' CodeViewService.CopyWithCode instead of the named Edit.Copy command.
            CodeViewService.CopyWithCode(Me.HostProperty)
            Me.ReleaseDocument()
        End If

    End Sub

    ''' <summary>
    ''' No selection check here: the toolbar enables paste only through HasSelection in
    ''' ItemStateQuery, and the designer decides where the pasted components go.
    ''' </summary>
    Private Sub PasteSelection()

        Me.DocumentWindowProperty.Activate()
        CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Paste", Definitions.ErrorPolicy.ShowMessage)

    End Sub

    Private Sub PasteSelectionWithCode()

        Me.DocumentWindowProperty.Activate()
        PasteService.PasteWithCode(Me.HostProperty)

    End Sub

    ''' <summary>
    ''' Destroys all selected components inside one designer transaction, so they are committed or
    ''' cancelled together.
    ''' </summary>
    Private Sub DeleteSelection()

        Dim succeeded As Boolean = False
        Dim selected As NamedItemList = Me.GetSelectedComponents()
        Dim wrapper As ControlWrapper
        Dim transaction As DesignerTransaction = Nothing
        Dim description As String

        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' Example: three selected components give the localized TextDelete string, " 3 ",
                ' then the localized TextControls string as the transaction description.
                description = Me.HostProperty.GetString("TextDelete") & " " & selected.Count.ToString() & " " & Me.HostProperty.GetString("TextControls")
                transaction = Me.Session.CreateTransaction(description)
                For Each wrapper In selected
                    Me.Session.DestroyComponent(wrapper)
                Next wrapper
                ' Reached only if every DestroyComponent call returned without throwing. Otherwise
                ' succeeded stays False and the Finally block cancels the transaction.
                succeeded = True
            Catch ex As Exception
                ' Non-fatal exceptions are swallowed here, and the only visible effect is the
                ' cancelled transaction. Fatal ones are rethrown after the Finally block runs.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            Finally
                If transaction IsNot Nothing Then
                    If succeeded Then
                        transaction.Commit()
                    Else
                        transaction.Cancel()
                    End If
                End If
                ' The cursor is reset in Finally so the wait cursor never outlives the operation.
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Applies default properties to each selected component inside one transaction. The first
    ''' component that fails stops the loop, and the whole transaction is then cancelled.
    ''' </summary>
    Private Sub ApplyDefaultProperties()

        Dim transaction As DesignerTransaction = Nothing
        ' Starts True, unlike DeleteSelection, so the flag must be cleared explicitly on a failed
        ' component or in the Catch block; otherwise Finally would commit.
        Dim succeeded As Boolean = True
        Dim selected As NamedItemList = Me.GetSelectedComponents()

        If selected IsNot Nothing AndAlso selected.Count > 0 Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim wrapper As ControlWrapper
                Dim description As String = ApplyDefaultPropertiesCommand.BuildTransactionText(Me.HostProperty, selected.Count)
                transaction = Me.Session.CreateTransaction(description)
                For Each wrapper In selected
                    ' Example: with three components, if the second returns False the third is
                    ' never processed and the transaction is cancelled, including the change
                    ' already made to the first.
                    succeeded = ApplyDefaultPropertiesCommand.ApplyToComponent(Me.HostProperty, Me.Session, wrapper, AddInSupport.ApplyTarget.a)
                    If Not succeeded Then
                        Exit For
                    End If
                Next wrapper
            Catch ex As Exception
                succeeded = False
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            Finally
                If transaction IsNot Nothing Then
                    If succeeded Then
                        transaction.Commit()
                    Else
                        transaction.Cancel()
                    End If
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reloads the toolbar images and points the tree at the current theme's general image list,
    ''' the same list AddNode takes its indexes from.
    ''' </summary>
    Protected Overrides Sub RefreshImages()
        Me.CommandToolbar.RefreshImageList()
        Me.ControlTree.ImageList = Me.HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
    End Sub

    Protected Overrides Sub OnDeactivate()
        If Me.CommandToolbar IsNot Nothing Then
            ' Disposes the toolbar's menus when the panel is deactivated. The check covers
            ' deactivation before LoadOptions has created the toolbar.
            Me.CommandToolbar.DisposeMenus()
        End If
    End Sub

    ''' <summary>
    ''' Detaches the toolbar menus, then sets the localized label and button captions.
    ''' </summary>
    Protected Overrides Sub ApplyCaptions()
        If Me.CommandToolbar IsNot Nothing Then
            Me.CommandToolbar.DetachMenus()
        End If
        FormLayout.SetLocalizedCaption(Me.HostProperty, Me.MostUsedLabel, "TextMostUsedProperties")
        ' Set after the label's caption has been set, so the button sits at the label's right edge
        ' as it is after localization.
        Me.CustomizeButton.Left = Me.MostUsedLabel.Right
        FormLayout.SetLocalizedCaption(Me.HostProperty, Me.CustomizeButton, "TextCustomize")
    End Sub

    ''' <summary>
    ''' Builds the panel's runtime controls. The selection options page is loaded first because the
    ''' grid's tab reads FavoriteProperties from it on every properties request.
    ''' </summary>
    Protected Overrides Sub LoadOptions()

        Dim selectionPage As SelectionService = Me.HostProperty.OptionsManager.GetPage(Of SelectionService)()
        If Not selectionPage.IsLoaded Then
            selectionPage.EnsureLoaded()
        End If

        Me.ControlTree = New MultiSelectTreeView()
        Me.ControlTree.SetOwner(Me.HostProperty)
        Me.MainSplitter.Panel1.Controls.Add(Me.ControlTree)
        Me.ControlTree.Dock = DockStyle.Fill
        Me.ControlTree.HideSelection = True
        Me.ControlTree.TabIndex = 0

        ' The grid takes the rest of Panel2 below MostUsedPanel. For example, a client height of
        ' 400 with the panel ending at 30 gives a grid at top 30 and 370 high, anchored on all
        ' sides to follow resizes.
        m_propertyGrid = New ExplorerPropertyGrid(Me.HostProperty)
        Me.MainSplitter.Panel2.Controls.Add(m_propertyGrid)
        m_propertyGrid.Left = 0
        m_propertyGrid.Top = Me.MostUsedPanel.Bottom
        m_propertyGrid.Width = Me.MainSplitter.Panel2.ClientSize.Width
        m_propertyGrid.Height = Me.MainSplitter.Panel2.ClientSize.Height - m_propertyGrid.Top
        m_propertyGrid.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        m_propertyGrid.TabIndex = 1
        ' Alphabetical sort and the hidden toolbar, command and help areas leave only the filtered
        ' property list visible.
        m_propertyGrid.PropertySort = PropertySort.Alphabetical
        m_propertyGrid.CommandsVisibleIfAvailable = False
        m_propertyGrid.ToolbarVisible = False
        m_propertyGrid.HelpVisible = False

        ' Runs last, after ControlTree exists, because QueryItemStates in it leads to
        ' ItemStateQuery, which reads the tree's selection.
        Me.createToolbarButtons()

    End Sub

    Protected Overrides Sub OnSessionStarted()
        ' Refreshes the grid from the current tree selection when a designer session starts.
        Me.UpdatePropertyGridSelection()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch inside BeginUpdate and EndUpdate. EndUpdate sits in Finally
    ''' so that a failure while building cannot leave the tree with its drawing suspended.
    ''' </summary>
    Protected Overrides Sub PopulateRows()
        Try
            Me.ControlTree.BeginUpdate()
            ' * Remove existing objects
            Me.FocusFirstField()
            Dim componentList As NamedItemList
            Dim currentSession As DesignerContext = Me.Session
            ' With no session the tree is left empty, and only the toolbar states are refreshed.
            If currentSession Is Nothing Then
            Else
                ' * Create root nodes
                componentList = currentSession.CollectComponents(Definitions.ChildScope.b, Definitions.SelectionSource.Root Or Definitions.SelectionSource.Selection, Definitions.ArrangeFlags.a, Definitions.SortMode.a)

                ' Each returned wrapper becomes a root node, and AddNodes adds its Children below
                ' it.
                Me.AddNodes(Me.ControlTree.Nodes, componentList)

            End If
            ' The rebuild cleared the selection, so the toolbar states are recomputed against the
            ' new, empty selection.
            Me.CommandToolbar.QueryItemStates()
        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        Finally
            Me.ControlTree.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Collapse TreeView
    ''' </summary>
    Protected Overrides Sub FocusFirstField()
        ' Removes every node and empties the selection list. The check covers calls made before
        ' LoadOptions has created the tree.
        If Me.ControlTree IsNot Nothing Then
            Me.ControlTree.Nodes.Clear()
            Me.ControlTree.SelectionList.Clear()
        End If
    End Sub

    Protected Overrides Sub OnDisplayed()
        If Me.ControlTree IsNot Nothing Then
            Me.ControlTree.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the tree's selection with the nodes whose text matches the given names, searched
    ''' recursively. Names with no matching node are skipped, and a Nothing list selects nothing.
    ''' Without a session the call does nothing.
    ''' </summary>
    Protected Overrides Sub SelectRow(ByVal names As List(Of String))

        Dim foundNodes As New List(Of TreeNode)
        Dim currentSession As DesignerContext
        Dim node As TreeNode
        Dim componentName As String

        currentSession = Me.Session
        If currentSession IsNot Nothing Then
            If names IsNot Nothing Then
                For Each componentName In names
                    node = TreeViewHelper.FindNodeByText(Me.ControlTree.Nodes, componentName, Definitions.RecurseMode.b)
                    If node IsNot Nothing Then
                        foundNodes.Add(node)
                    End If
                Next componentName
            End If
            Me.ControlTree.SelectionList = foundNodes
            Me.CommandToolbar.QueryItemStates()
        End If

    End Sub

    ''' <summary>
    ''' Puts the selected components into the grid. The filtering tab then decides which of their
    ''' properties show.
    ''' </summary>
    Friend Sub UpdatePropertyGridSelection()

        If ControlExplorerPanel.UpdatesEnabled Then
            Dim selected As NamedItemList
            Dim wrapper As ControlWrapper
            Dim componentArray As IComponent()
            Try

                selected = Me.GetSelectedComponents()
                ' An empty selection comes back as Nothing, which counts as 0 and clears the grid.
                Dim count As Integer = If(selected Is Nothing, 0, selected.Count)

                Select Case count

                    Case 0
                        m_propertyGrid.SelectedObject = Nothing

                    Case Else
                        ' The array is sized to the selection: for example, three components give
                        ' indexes 0 to 2.
                        ReDim componentArray(selected.Count - 1)
                        For index As Integer = 0 To selected.Count - 1
                            wrapper = selected.ItemAt(index)
                            componentArray(index) = wrapper.AsComponent
                            ' The grid's Site is overwritten on every pass, so it ends up as the
                            ' site of the last selected component.
                            m_propertyGrid.Site = wrapper.Site
                        Next index

                        m_propertyGrid.SelectedObjects = componentArray

                End Select

            Catch ex As Exception
                ' Only fatal exceptions are reported, through ShowException and without
                ' rethrowing. Others are ignored and the grid keeps its previous objects.
                If FilterHelper.IsFatalException(ex) Then
                    Me.HostProperty.ShowException(ex, "")
                End If
            End Try
        End If

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' The toolbar calls this for each item ID. isEnabled is only assigned on the paths shown, so
    ''' on every other path it keeps the value the toolbar passed in.
    ''' </summary>
    Private Sub CommandToolbar_ItemStateQuery(ByVal id As String, ByRef isEnabled As Boolean) Handles CommandToolbar.ItemStateQuery

        Dim node As TreeNode
        Try

            Select Case id

                Case ExpandNodeId

                    ' Expand is enabled when the first selected node has children and is
                    ' collapsed. Collapse below uses the opposite test, so exactly one of the two
                    ' applies to a node with children.
                    node = Me.GetFirstSelectedNode()
                    If node IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                        isEnabled = Not (node.IsExpanded)
                    End If

                Case ExpandAllNodesId

                    ' Expand All needs only children on the first selected node, whether or not
                    ' that node is already expanded.
                    node = Me.GetFirstSelectedNode()
                    If node IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                        isEnabled = True
                    End If

                Case CollapseNodeId

                    node = Me.GetFirstSelectedNode()
                    If node IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                        isEnabled = node.IsExpanded
                    End If

                Case ViewCodeId
                    ' View Code depends only on an active session, not on the selection.
                    If Me.Session IsNot Nothing Then
                        isEnabled = True
                    End If

                Case BringToFrontId, SendToBackId

                    ' Reorder, edit, paste and default-property commands are evaluated only when
                    ' IsDocumentReadOnly is False. Otherwise the flag keeps the caller's value.
                    If Me.IsDocumentReadOnly = False Then
                        isEnabled = Me.CanReorderSelection()
                    End If

                Case CutId, CopyId, CopyWithCodeId, DeleteId

                    If Me.IsDocumentReadOnly = False Then
                        isEnabled = Me.CanEditSelection()
                    End If

                Case PasteId, PasteWithCodeId

                    If Me.IsDocumentReadOnly = False Then
                        isEnabled = Me.HasSelection()
                    End If

                Case ApplyDefaultPropertiesId

                    If Me.IsDocumentReadOnly = False Then
                        isEnabled = Me.HasSelection()
                    End If

            End Select

        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches a clicked toolbar or context-menu item to its command. The IDs match the ones
    ''' registered in createToolbarButtons, and unknown IDs are ignored.
    ''' </summary>
    Private Sub CommandToolbar_ItemClicked(ByVal id As String) Handles CommandToolbar.ItemClicked
        Try
            Select Case id
                Case ExpandNodeId
                    Me.ControlTree.ExpandSelectedNodes()
                Case ExpandAllNodesId
                    Me.ControlTree.ExpandAllSelectedNodes()
                Case CollapseNodeId
                    Me.ControlTree.CollapseSelectedNodes()
                Case ViewCodeId
                    Me.ViewCode()
                Case BringToFrontId
                    Me.BringSelectionToFront()
                Case SendToBackId
                    Me.SendSelectionToBack()
                Case CutId
                    Me.CutSelection()
                Case CopyId
                    Me.CopySelection()
                Case CopyWithCodeId
                    Me.CopySelectionWithCode()
                Case PasteId
                    Me.PasteSelection()
                Case PasteWithCodeId
                    Me.PasteSelectionWithCode()
                Case DeleteId
                    Me.DeleteSelection()
                Case ApplyDefaultPropertiesId
                    Me.ApplyDefaultProperties()
            End Select

        Catch ex As Exception
            ' Non-fatal command failures are swallowed here, and fatal ones are rethrown.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selection on a bare Delete key.
    ''' </summary>
    Private Sub TreeView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ControlTree.KeyDown

        ' And binds tighter than AndAlso, so this reads as Delete AndAlso (no Alt, no Control and
        ' no Shift). Any modifier key therefore blocks the delete.
        If e.KeyCode = Keys.Delete AndAlso Not e.Alt And Not e.Control And Not e.Shift Then
            DeleteSelection()
        End If

    End Sub

    ''' <summary>
    ''' Show the context menu for the treenode that was clicked with the RMB
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ControlTree.MouseUp

        Try

            Dim clickPoint As New Point(e.X, e.Y)
            ' The node is looked up at the release point. A right release over empty space shows
            ' no menu.
            Dim node As TreeNode = TreeViewHelper.GetNodeAtLocation(Me.ControlTree, clickPoint)

            If e.Button = MouseButtons.Right AndAlso node IsNot Nothing Then
                ' * Show context menu.
                Me.CommandToolbar.ShowWithSelectionMenu(Me.ControlTree.PointToScreen(clickPoint))
            End If
        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Whenever the tree's selection changes, this keeps the designer, the toolbar and the grid in
    ''' step with it, unless UpdatesEnabled is False.
    ''' </summary>
    Private Sub ControlTree_SelectionChanged(ByVal sender As Object, ByVal kind As AddInSupport.SelectionChangeKind) Handles ControlTree.SelectionChanged
        Try
            If Not ControlExplorerPanel.UpdatesEnabled Then
                Exit Sub
            End If

            Select Case kind

                ' Only full, keyboard and mouse changes are pushed to the designer selection.
                ' Other kinds still refresh the toolbar and the grid below.
                Case AddInSupport.SelectionChangeKind.Full, AddInSupport.SelectionChangeKind.Keyboard, AddInSupport.SelectionChangeKind.Mouse
                    Me.SelectComponentsInDesigner()

            End Select

            ' * Enable and disable menuitems in toolbar
            Me.CommandToolbar.QueryItemStates()
            Me.UpdatePropertyGridSelection()
        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the options for the favorites page. With exactly one component selected, the page
    ''' receives that component's assembly and type name. With none or several, it receives Nothing.
    ''' </summary>
    Private Sub CustomizeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CustomizeButton.Click
        Dim selected As NamedItemList
        Dim wrapper As ControlWrapper
        Dim editorArgs As ComponentEditorArgs = Nothing
        Try
            selected = Me.GetSelectedComponents()
            If selected IsNot Nothing AndAlso selected.Count = 1 Then
                wrapper = selected.ItemAt(0)
                editorArgs = New ComponentEditorArgs(wrapper.AssemblyName, wrapper.TypeFullName)
            End If
            Me.HostProperty.ShowOptions(Me.HostProperty, GetType(SelectionService), editorArgs, AddInSupport.ReportMode.a, Nothing, Nothing)
        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        End Try
    End Sub
#End Region

End Class
