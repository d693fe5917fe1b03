Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Friend NotInheritable Class ControlExplorerPanel

    ''' <summary>
    ''' Every node in ControlTree is of this type, because only AddNode adds nodes. Selection code
    ''' casts nodes back to reach their component, and any other node type would make those casts
    ''' throw.
    ''' </summary>
    Private Class ComponentTreeNode : Inherits TreeNode
        Private m_component As ControlWrapper

        Friend Sub New(ByVal A_0 As ControlWrapper)
            m_component = A_0
        End Sub

        Friend ReadOnly Property Component() As ControlWrapper
            Get
                Return m_component
            End Get
        End Property
    End Class

    Private Class ExplorerPropertyGrid : Inherits PropertyGrid

        Private m_propertiesTab As FilteredPropertiesTab

        Friend Sub New(ByVal A_0 As AddInHost)
            ' The base PropertyGrid constructor has already called CreatePropertyTab when this
            ' runs, so m_propertiesTab is set here. GetProperties reads m_host, so this must
            ' happen before any object is selected.
            m_propertiesTab.SetServices(A_0)
        End Sub

        ''' <summary>
        ''' Creates a custom property tab. Creating a property tab that
        ''' inherits from PropertiesTab gives us free handling of the property tab button.
        ''' </summary>
        Protected Overrides Function CreatePropertyTab(ByVal A_0 As Type) As System.Windows.Forms.Design.PropertyTab
            ' The requested tab type is ignored. Every tab the grid creates is a
            ' FilteredPropertiesTab, and the field keeps the last one created.
            m_propertiesTab = New FilteredPropertiesTab
            Return m_propertiesTab
        End Function

        Private Class FilteredPropertiesTab : Inherits System.Windows.Forms.PropertyGridInternal.PropertiesTab

            Private m_host As AddInHost

            Friend Sub SetServices(ByVal A_0 As AddInHost)
                m_host = A_0
            End Sub

            ''' <summary>
            ''' Gets the bitmap for the tab.
            ''' * Necessary for PropertyTab
            ''' </summary>
            Public Overrides ReadOnly Property Bitmap() As System.Drawing.Bitmap
                Get
                    ' A blank 16x16 bitmap, and a new one is allocated on each read.
                    Return New System.Drawing.Bitmap(16, 16)
                End Get
            End Property

            Public Overloads Overrides Function GetProperties(ByVal A_0 As Object, ByVal A_1() As Attribute) As PropertyDescriptorCollection
                ' A call without a context passes Nothing, which IsRootEntry treats as non-root,
                ' so this overload always returns the unfiltered list.
                Return GetProperties(Nothing, A_0, A_1)
            End Function

            Public Overloads Overrides Function GetProperties(ByVal objComponent As Object) As PropertyDescriptorCollection
                ' Forwards through the overload above, so its result is unfiltered too.
                Return GetProperties(objComponent, Nothing)
            End Function

            ''' <summary>
            ''' Filtering applies only at the root entry of a single or multiple selection. Nested
            ''' entries, such as the sub-properties of an expanded property, get the full base list.
            ''' </summary>
            Public Overloads Overrides Function GetProperties(ByVal A_0 As ITypeDescriptorContext, ByVal A_1 As Object, ByVal A_2() As Attribute) As PropertyDescriptorCollection

                Dim v_7 As New Dictionary(Of String, PropertyDescriptor)

                Try

                    ' The entries are read from the selection service on every call, so changes to
                    ' that list take effect at the next refresh without rebuilding the tab.
                    Dim v_0 As SelectionService = m_host.OptionsManager.GetPage(Of SelectionService)()
                    Dim v_6 As List(Of FavoriteProperty) = v_0.FavoriteProperties

                    Dim v_1 As PropertyDescriptorCollection = MyBase.GetProperties(A_0, A_1, A_2)
                    If IsRootEntry(A_0) Then

                        For Each v_2 As PropertyDescriptor In v_1
                            ' When a name repeats, the first descriptor is kept and later ones are
                            ' dropped.
                            If v_7.ContainsKey(v_2.Name) Then
                                ' * For some reason duplicate properties can show up in the PropertyGrid
                            ElseIf IsPropertyVisible(A_1, v_2, v_6) Then
                                v_7.Add(v_2.Name, v_2)
                            End If
                        Next v_2

                        ' With no visible properties Count is 0, so the upper bound is -1 and the
                        ' array is empty. The result is then an empty collection, not Nothing.
                        Dim v_5(v_7.Count - 1) As PropertyDescriptor
                        v_7.Values.CopyTo(v_5, 0)
                        Return New PropertyDescriptorCollection(v_5)
                    Else
                        Return v_1
                    End If

                Catch v_4 As Exception
                    m_host.ShowException(v_4, "")
                End Try

                ' Reached only after an exception has been reported, so the caller gets Nothing
                ' instead of a collection.
                Return Nothing

            End Function

            Private Function IsRootEntry(ByVal A_0 As ITypeDescriptorContext) As Boolean
                Dim v_0 As Boolean = False
                If A_0 IsNot Nothing Then
                    ' The context is recognised only by its type's full name. Any other context
                    ' type, and a Nothing context, count as non-root and stay unfiltered.
                    Dim v_1 As String = A_0.GetType.FullName
                    Select Case v_1
                        Case "System.Windows.Forms.PropertyGridInternal.SingleSelectRootGridEntry", "System.Windows.Forms.PropertyGridInternal.MultiSelectRootGridEntry"
                            v_0 = True
                    End Select
                End If
                Return v_0
            End Function

            ''' <summary>
            ''' A property is shown only when a selection service entry matches the component's
            ''' exact type by assembly name and type full name, or, for any Control, matches Control
            ''' itself, and its property name also matches. Base types between the component's type
            ''' and Control do not count. For a Button, entries for Button and for Control apply,
            ''' but entries for ButtonBase do not.
            ''' </summary>
            Private Function IsPropertyVisible(ByVal A_0 As Object, ByVal A_1 As PropertyDescriptor, ByVal A_2 As List(Of FavoriteProperty)) As Boolean

                Dim v_6 As New Dictionary(Of String, PropertyDescriptor)
                Dim v_8 As Boolean

                ' Hidden by default. A Nothing component, or a property that matches no entry, is
                ' left out of the grid.
                IsPropertyVisible = False
                If A_0 IsNot Nothing Then

                    ' * Some common properties are always shown or hidden
                    Select Case A_1.Name
                        Case "Name"
                            Return True
                        Case "Modifiers"
                            Return True
                        Case "GenerateMember"
                            Return False
                    End Select

                    Dim v_9 As Type = A_0.GetType

                    Dim v_7 As String = v_9.Assembly.GetName().Name
                    Dim v_1 As String = v_9.FullName

                    Dim v_4 As String = GetType(Control).Assembly.GetName().Name
                    Dim v_5 As String = GetType(Control).FullName

                    For Each v_10 As FavoriteProperty In A_2
                        v_8 = False
                        If v_10.AssemblyName = v_7 AndAlso v_10.ComponentTypeFullName = v_1 Then
                            v_8 = True
                        ElseIf TypeOf A_0 Is Control AndAlso v_10.AssemblyName = v_4 AndAlso v_10.ComponentTypeFullName = v_5 Then
                            v_8 = True
                        End If
                        If v_8 Then
                            If A_1.Name = v_10.Name Then
                                Return True
                            End If
                        End If
                    Next v_10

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
    ''' Shared by every instance of this panel. While it is False, tree selection changes neither
    ''' reach the designer nor update the grid.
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
            Return ControlTree
        End Get
    End Property

    Friend ReadOnly Property PropertyEditor() As PropertyGrid
        Get
            Return m_propertyGrid
        End Get
    End Property

#End Region

#Region " Private "

    Private Sub createToolbarButtons()

        ' * Create theToolbarButtons which show up in the ToolbarButtons control
        Me.CommandToolbar = New ToolbarManager(Me.HostProperty, "ControlExplorer", Me.ButtonStrip, Definitions.ImageKind.ControlExplorer, Definitions.ToolbarMode.a)

        ' These literal IDs must stay equal to the constants above. ItemStateQuery and ItemClicked
        ' select on the constants, so a mismatch leaves the button unhandled.
        Me.CommandToolbar.GetItems().AddItem("ID_EXPAND_NODE", "TextExpandNode", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_EXPAND_ALL_NODES", "TextExpandAllNodes", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COLLAPSE_NODE", "TextCollapseNode", -1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_VIEW_CODE", "TextViewCode", 0, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.General)

        Me.CommandToolbar.GetItems().AddItem("ID_BRING_TO_FRONT", "TextBringToFront", 1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_SEND_TO_BACK", "TextSendToBack", 2, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_CUT", "TextCut", 3, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COPY", "TextCopy", 4, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_COPY_WITH_CODE", "TextCopyWithCode", 5, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_PASTE", "TextPaste", 6, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_PASTE_WITH_CODE", "TextPasteWithCode", 7, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)
        Me.CommandToolbar.GetItems().AddItem("ID_DELETE", "TextDelete", 8, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.None, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)

        Me.CommandToolbar.GetItems().AddItem("ID_APPLY_DEFAULT_PROPERTIES", "TextCommandApplyDefaultProperties", 9, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.BeginGroup, Definitions.CommandFlags.Enabled Or Definitions.CommandFlags.Visible, AddInSupport.CommandCategory.General)

        Me.CommandToolbar.QueryItemStates()

    End Sub

    ''' <summary>
    ''' Used to recreate the treeview.
    ''' </summary>
    ''' <param name="A_0"></param>
    ''' <param name="A_1"></param>
    Private Sub AddNodes(ByVal A_0 As TreeNodeCollection, ByVal A_1 As NamedItemList)

        Dim v_0 As TreeNode
        If A_1 IsNot Nothing Then
            For Each v_1 As ControlWrapper In A_1
                ' When a component has no name, AddNode returns Nothing and the component's whole
                ' subtree is left out as well.
                v_0 = Me.AddNode(A_0, v_1)
                If v_0 IsNot Nothing Then
                    Me.AddNodes(v_0.Nodes, v_1.Children)
                    v_0.Expand()
                End If
            Next v_1
        End If

    End Sub

    Private Function AddNode(ByVal A_0 As TreeNodeCollection, ByVal A_1 As ControlWrapper) As TreeNode

        If A_1 IsNot Nothing AndAlso A_0 IsNot Nothing Then

            Dim v_0 As String = A_1.Name
            ' A component with an empty name gets no node.
            If v_0 = "" Then
            Else
                Dim v_1 As New ComponentTreeNode(A_1)
                v_1.Text = v_0
                v_1.ImageIndex = Me.HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).GetImageIndex(A_1)
                v_1.SelectedImageIndex = v_1.ImageIndex
                A_0.Add(v_1)
                Return v_1
            End If

        End If

        Return Nothing

    End Function

    Private Sub SelectComponentsInDesigner()

        Dim v_0 As New NamedItemList()

        Dim v_1 As List(Of TreeNode) = Me.ControlTree.SelectionList

        For Each v_2 As TreeNode In v_1
            Dim v_3 As ComponentTreeNode = DirectCast(v_2, ComponentTreeNode)
            Dim v_4 As ControlWrapper = v_3.Component
            If v_4 Is Nothing Then
            Else
                v_0.Add(v_4)
            End If
        Next v_2

        Me.RunCommandList(v_0, Me.ControlTree)

    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when nothing is selected, so every caller checks for
    ''' Nothing before Count.
    ''' </summary>
    Private Function GetSelectedComponents() As NamedItemList

        Dim v_1 As ControlWrapper
        For Each v_2 As TreeNode In Me.ControlTree.SelectionList
            Dim v_3 As ComponentTreeNode = DirectCast(v_2, ComponentTreeNode)
            v_1 = v_3.Component
            If GetSelectedComponents Is Nothing Then
                GetSelectedComponents = New NamedItemList
            End If
            GetSelectedComponents.Add(v_1)
        Next v_2

    End Function

    Private Function GetFirstSelectedNode() As TreeNode

        Dim v_0 As List(Of TreeNode) = Me.ControlTree.SelectionList
        Dim v_1 As TreeNode = Nothing
        If v_0 IsNot Nothing AndAlso v_0.Count > 0 Then
            v_1 = v_0(0)
        End If
        Return v_1

    End Function

    Private Function HasSelection() As Boolean

        Dim v_0 As Boolean = False
        Dim v_1 As NamedItemList = Me.GetSelectedComponents()
        If v_1 IsNot Nothing AndAlso v_1.Count > 0 Then
            v_0 = True
        End If
        Return v_0

    End Function

    Private Function CanEditSelection() As Boolean

        Dim v_0 As Boolean = False
        Dim v_1 As NamedItemList = Me.GetSelectedComponents()
        If v_1 IsNot Nothing AndAlso v_1.Count > 0 Then
            For Each v_2 As ControlWrapper In v_1
                ' True as soon as one selected item is not the designer root. A selection holding
                ' only the root disables Cut, Copy, Copy with code and Delete.
                If Not v_2.IsDesignerRoot Then
                    v_0 = True
                    Exit For
                End If
            Next v_2
        End If
        Return v_0

    End Function

    Private Function CanReorderSelection() As Boolean

        Dim v_0 As Boolean = False
        Dim v_1 As NamedItemList = Me.GetSelectedComponents()
        If v_1 IsNot Nothing AndAlso v_1.Count > 0 Then
            For Each v_2 As ControlWrapper In v_1
                If Not v_2.IsDesignerRoot Then
                    ' True as soon as one non-root item reports IsWebOrReportControl. Root items
                    ' are skipped.
                    v_0 = v_2.IsWebOrReportControl
                    If v_0 Then
                        Exit For
                    End If
                End If
            Next v_2
        End If
        Return v_0

    End Function

    Private Sub ViewCode()

        Dim v_0 As ProjectItemWrapper = Me.ViewHandler
        If v_0 IsNot Nothing Then
            Dim v_1 As WindowWrapper = v_0.GetWindow(ScopeFlags.Scope4, Definitions.ErrorPolicy.ShowMessage, Definitions.LookupMode.a)
            If v_1 IsNot Nothing Then
                v_1.Activate()
            End If
        End If

    End Sub

    Private Sub BringSelectionToFront()

        Dim v_0 As NamedItemList = Me.GetSelectedComponents()
        If v_0 IsNot Nothing Then
            For Each v_1 As ControlWrapper In v_0
                v_1.BringToFront()
            Next v_1
        End If

    End Sub

    Private Sub SendSelectionToBack()

        Dim v_0 As NamedItemList = Me.GetSelectedComponents()
        If v_0 IsNot Nothing Then
            For Each v_1 As ControlWrapper In v_0
                v_1.SendToBack()
            Next v_1
        End If

    End Sub

    Private Sub CutSelection()

        Dim v_0 As NamedItemList = Me.GetSelectedComponents()
        If v_0 IsNot Nothing AndAlso v_0.Count > 0 Then
            ' Edit.Cut acts on the active window, so the designer document is activated first.
            ' What gets cut is whatever is selected in the designer; the list here only checks
            ' that something is selected.
            Me.DocumentWindowProperty.Activate()
            CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Cut", Definitions.ErrorPolicy.ShowMessage)
            Me.ReleaseDocument()
        End If

    End Sub

    Private Sub CopySelection()

        Dim v_0 As NamedItemList = Me.GetSelectedComponents()
        If v_0 IsNot Nothing AndAlso v_0.Count > 0 Then
            ' Edit.Copy acts on the active window, so the designer document is activated first.
            Me.DocumentWindowProperty.Activate()
            CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Copy", Definitions.ErrorPolicy.ShowMessage)
            Me.ReleaseDocument()
        End If

    End Sub

    Private Sub CopySelectionWithCode()

        Dim v_0 As NamedItemList = Me.GetSelectedComponents()
        If v_0 IsNot Nothing AndAlso v_0.Count > 0 Then
            Me.DocumentWindowProperty.Activate()
            CodeViewService.CopyWithCode(Me.HostProperty)
            Me.ReleaseDocument()
        End If

    End Sub

    Private Sub PasteSelection()

        ' Activates the designer first so the paste lands in that document.
        Me.DocumentWindowProperty.Activate()
        CommandBarHelper.ExecuteCommandByName(Me.HostProperty, "Edit.Paste", Definitions.ErrorPolicy.ShowMessage)

    End Sub

    Private Sub PasteSelectionWithCode()

        Me.DocumentWindowProperty.Activate()
        PasteService.PasteWithCode(Me.HostProperty)

    End Sub

    Private Sub DeleteSelection()

        Dim v_0 As Boolean = False
        Dim v_1 As NamedItemList = Me.GetSelectedComponents()
        Dim v_2 As ControlWrapper
        Dim v_3 As DesignerTransaction = Nothing
        Dim v_4 As String

        If v_1 IsNot Nothing AndAlso v_1.Count > 0 Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                v_4 = Me.HostProperty.GetString("TextDelete") & " " & v_1.Count.ToString() & " " & Me.HostProperty.GetString("TextControls")
                ' All deletions share one designer transaction, so they undo as a single step. Its
                ' description includes the number of items.
                v_3 = Me.Session.CreateTransaction(v_4)
                For Each v_2 In v_1
                    Me.Session.DestroyComponent(v_2)
                Next v_2
                ' Set only after every component was destroyed. An exception before this point
                ' leaves it False, so the Finally cancels the transaction and discards deletions
                ' already made, and a non-fatal exception is then swallowed.
                v_0 = True
            Catch v_5 As Exception
                If FilterHelper.IsFatalException(v_5) Then
                    Throw
                End If
            Finally
                If v_3 IsNot Nothing Then
                    If v_0 Then
                        v_3.Commit()
                    Else
                        v_3.Cancel()
                    End If
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If

    End Sub

    Private Sub ApplyDefaultProperties()

        Dim v_0 As DesignerTransaction = Nothing
        ' Starts True so that a run in which every ApplyToComponent succeeds is committed. The
        ' first False stops the loop, and the transaction is then cancelled, discarding changes
        ' already applied to earlier components.
        Dim v_1 As Boolean = True
        Dim v_2 As NamedItemList = Me.GetSelectedComponents()

        If v_2 IsNot Nothing AndAlso v_2.Count > 0 Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim v_3 As ControlWrapper
                Dim v_4 As String = ApplyDefaultPropertiesCommand.BuildConfirmationText(Me.HostProperty, v_2.Count)
                v_0 = Me.Session.CreateTransaction(v_4)
                For Each v_3 In v_2
                    v_1 = ApplyDefaultPropertiesCommand.ApplyToComponent(Me.HostProperty, Me.Session, v_3, AddInSupport.ApplyTarget.a)
                    If Not v_1 Then
                        Exit For
                    End If
                Next v_3
            Catch v_5 As Exception
                v_1 = False
                If FilterHelper.IsFatalException(v_5) Then
                    Throw
                End If
            Finally
                If v_0 IsNot Nothing Then
                    If v_1 Then
                        v_0.Commit()
                    Else
                        v_0.Cancel()
                    End If
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If

    End Sub

    Protected Overrides Sub RefreshImages()
        Me.CommandToolbar.RefreshImageList()
        Me.ControlTree.ImageList = Me.HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
    End Sub

    Protected Overrides Sub OnDeactivate()
        If Me.CommandToolbar IsNot Nothing Then
            Me.CommandToolbar.DisposeMenus()
        End If
    End Sub

    Protected Overrides Sub ApplyCaptions()
        If Me.CommandToolbar IsNot Nothing Then
            Me.CommandToolbar.DetachMenus()
        End If
        FormLayout.SetLocalizedCaption(Me.HostProperty, Me.MostUsedLabel, "TextMostUsedProperties")
        Me.CustomizeButton.Left = Me.MostUsedLabel.Right
        FormLayout.SetLocalizedCaption(Me.HostProperty, Me.CustomizeButton, "TextCustomize")
    End Sub

    Protected Overrides Sub LoadOptions()

        Dim v_0 As SelectionService = Me.HostProperty.OptionsManager.GetPage(Of SelectionService)()
        If Not v_0.IsLoaded Then
            v_0.EnsureLoaded()
        End If

        ' The tree and the grid are created here, not in InitializeComponent, so both are Nothing
        ' until LoadOptions runs. The Nothing checks in FocusFirstField and OnDisplayed rely on
        ' that.
        Me.ControlTree = New MultiSelectTreeView()
        Me.ControlTree.SetOwner(Me.HostProperty)
        Me.MainSplitter.Panel1.Controls.Add(Me.ControlTree)
        Me.ControlTree.Dock = DockStyle.Fill
        Me.ControlTree.HideSelection = True
        Me.ControlTree.TabIndex = 0

        m_propertyGrid = New ExplorerPropertyGrid(Me.HostProperty)
        Me.MainSplitter.Panel2.Controls.Add(m_propertyGrid)
        m_propertyGrid.Left = 0
        ' Placed below MostUsedPanel and sized to the rest of Panel2. The four anchors keep it
        ' filling that area when the splitter moves.
        m_propertyGrid.Top = Me.MostUsedPanel.Bottom
        m_propertyGrid.Width = Me.MainSplitter.Panel2.ClientSize.Width
        m_propertyGrid.Height = Me.MainSplitter.Panel2.ClientSize.Height - m_propertyGrid.Top
        m_propertyGrid.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        m_propertyGrid.TabIndex = 1
        m_propertyGrid.PropertySort = PropertySort.Alphabetical
        m_propertyGrid.CommandsVisibleIfAvailable = False
        m_propertyGrid.ToolbarVisible = False
        m_propertyGrid.HelpVisible = False

        Me.createToolbarButtons()

    End Sub

    Protected Overrides Sub OnSessionStarted()
        Me.UpdatePropertyGridSelection()
    End Sub

    Protected Overrides Sub PopulateRows()
        Try
            ' BeginUpdate is paired with EndUpdate in the Finally, so painting resumes even if
            ' collecting components fails.
            Me.ControlTree.BeginUpdate()
            ' * Remove existing objects
            Me.FocusFirstField()
            Dim v_0 As NamedItemList
            Dim v_1 As DesignerContext = Me.Session
            ' Without a session the tree stays empty.
            If v_1 Is Nothing Then
            Else
                ' * Create root nodes
                v_0 = v_1.CollectComponents(Definitions.ChildScope.b, CType(3, Definitions.SelectionSource), Definitions.ArrangeFlags.a, Definitions.SortMode.a)

                Me.AddNodes(Me.ControlTree.Nodes, v_0)

            End If
            ' Button states are queried again because the rebuild cleared the selection.
            Me.CommandToolbar.QueryItemStates()
        Catch v_2 As Exception
            Me.HostProperty.ShowException(v_2, "")
        Finally
            Me.ControlTree.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Collapse TreeView
    ''' </summary>
    Protected Overrides Sub FocusFirstField()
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

    Protected Overrides Sub SelectRow(ByVal A_0 As List(Of String))

        Dim v_0 As New List(Of TreeNode)
        Dim v_1 As DesignerContext
        Dim v_2 As TreeNode
        Dim v_3 As String

        v_1 = Me.Session
        If v_1 IsNot Nothing Then
            If A_0 IsNot Nothing Then
                For Each v_3 In A_0
                    ' Nodes are found by their text, which is the component name. Names without a
                    ' node are skipped, and an empty or Nothing list clears the tree selection.
                    v_2 = TreeViewHelper.FindNodeByText(Me.ControlTree.Nodes, v_3, Definitions.RecurseMode.b)
                    If v_2 IsNot Nothing Then
                        v_0.Add(v_2)
                    End If
                Next v_3
            End If
            Me.ControlTree.SelectionList = v_0
            Me.CommandToolbar.QueryItemStates()
        End If

    End Sub

    Friend Sub UpdatePropertyGridSelection()

        If ControlExplorerPanel.UpdatesEnabled Then
            Dim v_0 As NamedItemList
            Dim v_1 As ControlWrapper
            Dim v_2 As IComponent()
            Try

                v_0 = Me.GetSelectedComponents()

                If v_0 IsNot Nothing Then

                    Dim v_4 As Integer = v_0.Count

                    Select Case v_4

                        Case 0
                            m_propertyGrid.SelectedObject = Nothing

                        Case Else
                            ReDim v_2(v_0.Count - 1)
                            For v_5 As Integer = 0 To v_0.Count - 1
                                v_1 = v_0.ItemAt(v_5)
                                v_2(v_5) = v_1.AsComponent
                                ' Each pass overwrites the grid's Site, so the site of the last
                                ' selected component is the one kept.
                                m_propertyGrid.Site = v_1.Site
                            Next v_5

                            m_propertyGrid.SelectedObjects = v_2

                    End Select

                End If

            Catch v_3 As Exception
                If FilterHelper.IsFatalException(v_3) Then
                    Me.HostProperty.ShowException(v_3, "")
                End If
            End Try
        End If

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub CommandToolbar_ItemStateQuery(ByVal A_0 As String, ByRef A_1 As Boolean) Handles CommandToolbar.ItemStateQuery

        Dim v_1 As TreeNode
        Try

            Select Case A_0

                Case ExpandNodeId

                    v_1 = Me.GetFirstSelectedNode()
                    ' Enabled only when the first selected node has children and is collapsed.
                    ' With no selection the flag is left as the caller set it.
                    If v_1 IsNot Nothing AndAlso v_1.Nodes.Count > 0 Then
                        A_1 = Not (v_1.IsExpanded)
                    End If

                Case ExpandAllNodesId

                    v_1 = Me.GetFirstSelectedNode()
                    If v_1 IsNot Nothing AndAlso v_1.Nodes.Count > 0 Then
                        A_1 = True
                    End If

                Case CollapseNodeId

                    v_1 = Me.GetFirstSelectedNode()
                    If v_1 IsNot Nothing AndAlso v_1.Nodes.Count > 0 Then
                        A_1 = v_1.IsExpanded
                    End If

                Case ViewCodeId
                    If Me.Session IsNot Nothing Then
                        A_1 = True
                    End If

                Case BringToFrontId, SendToBackId

                    ' Reorder, edit, paste and default-property commands are evaluated only when
                    ' IsWindowActive is False. Otherwise the flag keeps the caller's value.
                    If Me.IsWindowActive = False Then
                        A_1 = Me.CanReorderSelection()
                    End If

                Case CutId, CopyId, CopyWithCodeId, DeleteId

                    If Me.IsWindowActive = False Then
                        A_1 = Me.CanEditSelection()
                    End If

                Case PasteId, PasteWithCodeId

                    If Me.IsWindowActive = False Then
                        A_1 = Me.HasSelection()
                    End If

                Case ApplyDefaultPropertiesId

                    If Me.IsWindowActive = False Then
                        A_1 = Me.HasSelection()
                    End If

            End Select

        Catch v_0 As Exception
            If FilterHelper.IsFatalException(v_0) Then
                Throw
            End If
        End Try

    End Sub

    Private Sub CommandToolbar_ItemClicked(ByVal A_0 As String) Handles CommandToolbar.ItemClicked
        Try
            Select Case A_0
                Case ExpandNodeId
                    Me.ControlTree.ExpandSelectedNodes()
                Case ExpandAllNodesId
                    Me.ControlTree.RefreshNodeStyles()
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

        Catch v_0 As Exception
            If FilterHelper.IsFatalException(v_0) Then
                Throw
            End If
        End Try
    End Sub

    Private Sub TreeView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ControlTree.KeyDown

        ' Only the bare Delete key deletes. With Alt, Ctrl or Shift held, nothing happens.
        If e.KeyCode = Keys.Delete AndAlso Not e.Alt And Not e.Control And Not e.Shift Then
            DeleteSelection()
        End If

    End Sub

    ''' <summary>
    ''' Show the context menu for the treenode that was clicked with the RMB
    ''' </summary>
    ''' <param name="A_0"></param>
    ''' <param name="A_1"></param>
    Private Sub TreeView_MouseUp(ByVal A_0 As Object, ByVal A_1 As MouseEventArgs) Handles ControlTree.MouseUp

        Try

            Dim v_0 As New Point(A_1.X, A_1.Y)
            Dim v_2 As TreeNode = TreeViewHelper.GetNodeAtLocation(Me.ControlTree, v_0)

            ' The menu opens only for a right click on a node, and clicks on empty space are
            ' ignored. The point is in tree client coordinates, so it is converted to screen
            ' coordinates for the menu.
            If A_1.Button = MouseButtons.Right AndAlso v_2 IsNot Nothing Then
                ' * Show context menu.
                Me.CommandToolbar.ShowWithSelectionMenu(Me.ControlTree.PointToScreen(v_0))
            End If
        Catch v_1 As Exception
            Me.HostProperty.ShowException(v_1, "")
        End Try

    End Sub

    Private Sub ControlTree_SelectionChanged(ByVal A_0 As Object, ByVal A_1 As AddInSupport.SelectionChangeKind) Handles ControlTree.SelectionChanged
        Try
            If Not ControlExplorerPanel.UpdatesEnabled Then
                Exit Sub
            End If

            ' Only these change kinds push the tree selection to the designer. Every change still
            ' refreshes toolbar states and the grid.
            Select Case A_1

                Case AddInSupport.SelectionChangeKind.Full, AddInSupport.SelectionChangeKind.Keyboard, AddInSupport.SelectionChangeKind.Mouse
                    Me.SelectComponentsInDesigner()

            End Select

            ' * Enable and disable menuitems in toolbar
            Me.CommandToolbar.QueryItemStates()
            Me.UpdatePropertyGridSelection()
        Catch v_0 As Exception
            Me.HostProperty.ShowException(v_0, "")
        End Try
    End Sub

    Private Sub CustomizeButton_Click(ByVal A_0 As Object, ByVal A_1 As EventArgs) Handles CustomizeButton.Click
        Dim v_0 As NamedItemList
        Dim v_1 As ControlWrapper
        Dim v_3 As ComponentEditorArgs = Nothing
        Try
            v_0 = Me.GetSelectedComponents()
            ' Editor arguments name the component's type only when exactly one item is selected.
            ' Otherwise Nothing is passed.
            If v_0 IsNot Nothing AndAlso v_0.Count = 1 Then
                v_1 = v_0.ItemAt(0)
                v_3 = New ComponentEditorArgs(v_1.AssemblyName, v_1.TypeFullName)
            End If
            Me.HostProperty.ShowOptions(CType(Me.HostProperty, IWin32Window), GetType(SelectionService), v_3, AddInSupport.ReportMode.a, Nothing, Nothing)
        Catch v_2 As Exception
            Me.HostProperty.ShowException(v_2, "")
        End Try
    End Sub
#End Region

End Class
