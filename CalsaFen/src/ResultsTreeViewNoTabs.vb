' Implements a results window that shows its results in one tree and hands the choice of concrete
' trees to subclasses through GetTreeView and GetMainTree. The Friend adding methods each build
' the operation or node builder that will later navigate to the item, then pass into AddResult.
' AddResult asks FindAddParentNode for the parent node, lets TreeViewHelper insert the node, and
' keeps the tree's ResultCount and the message bar in step; RemoveResult counts back down.
' Commands are registered, enabled and run by the same string ids. Keyboard, mouse and menu paths
' all end in LocateResult to navigate, or in RemoveSelectedResult to delete.
Imports System.Drawing
Imports System.Windows.Forms
Imports EnvDTE

Partial Friend MustInherit Class ResultsTreeViewNoTabs

#Region "Constants"

    ''' <summary>
    ''' These ids are the keys shared by RegisterCommands, QueryCommandState and ExecuteCommand, so
    ''' a changed id must change in all three; an id the last two don't recognise is passed on to
    ''' the base class.
    ''' </summary>
    Friend Const ExpandNodeId As String = "ID_EXPAND_NODE"
    Friend Const ExpandAllNodesId As String = "ID_EXPAND_ALL_NODES"
    Friend Const CollapseNodeId As String = "ID_COLLAPSE_NODE"

    ''' <summary>
    ''' Locate and Remove act on the selected node and, unlike the three node ids above, are also
    ''' put on the toolbar by RegisterCommands.
    ''' </summary>
    Friend Const LocateResultId As String = "ID_LOCATE_RESULT"
    Friend Const RemoveResultId As String = "ID_REMOVE_RESULT"

#End Region

    ''' <summary>
    ''' Chooses what LocateResult does after a successful navigation: Select leaves the results
    ''' window active, Activate deactivates it. A failed navigation deactivates the window in both
    ''' cases.
    ''' </summary>
    Private Enum NodeAction As Integer
        [Select] = 0
        Activate = 1
    End Enum

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Methods"

#Region "Overriden methods"

    ''' <summary>
    ''' Must be overriden by children classes
    ''' </summary>
    Protected MustOverride Function GetTreeView() As ResultTreeView

    ''' <summary>
    ''' The main tree is the one AddResult, FindNodeForObject, GetNodeCount and SelectFirstNode work
    ''' on, while command handling, status text and navigation go through GetTreeView; an override
    ''' may return the same instance from both.
    ''' </summary>
    Protected MustOverride Function GetMainTree() As ResultTreeView

    Protected Overrides Sub OnActivated()

    End Sub

    ''' <summary>
    ''' Resets the results
    ''' </summary>
    Protected Overrides Sub ClearResults()

        ' Besides emptying the tree, the stored context and command are set to Nothing, and they
        ' stay that way until LoadTreeData stores new ones.
        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            treeView.ClearResults()
            treeView.SetContext(Nothing)
            treeView.SetCommand(Nothing)
        End If

    End Sub

    Protected Overrides Sub LoadTreeData(ByVal context As ContextualOperation, _
                                         ByVal command As CommandBase2, _
                                         ByVal reason As Definitions.ActivationReason)

        ' The command stored here is what ShowSelectedItem runs, and the context and command read
        ' back through Context() and Command() are what LocateResult hands to a result's builder.
        Dim treeView As ResultTreeView = GetTreeView()
        treeView.ClearResults()
        treeView.SetContext(context)
        treeView.SetCommand(command)

    End Sub

    Protected Overrides Sub RegisterCommands()

        ' The three node commands go to the context menu only and are added before the base class
        ' registers its own commands; Locate and Remove are added after it, appear on both toolbar
        ' and context menu, and Locate is the one placed in the Primary group.
        Me.ResultsWindow().Commands.AddCommand(ExpandNodeId, "TextExpandNode", -1, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Normal, Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.Results)
        Me.ResultsWindow().Commands.AddCommand(ExpandAllNodesId, "TextExpandAllNodes", -1, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Normal, Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.Results)
        Me.ResultsWindow().Commands.AddCommand(CollapseNodeId, "TextCollapseNode", -1, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Normal, Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.Results)

        MyBase.RegisterCommands()

        Me.ResultsWindow().Commands.AddCommand(LocateResultId, "TextLocateResultItemInSourceCode", 3, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Primary, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.Results)
        Me.ResultsWindow().Commands.AddCommand(RemoveResultId, "TextRemoveResultItemFromTheList", 4, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Normal, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.Results)

    End Sub

    Protected Overrides Sub RefreshSelection()

        ' Status text is taken from the current selection first; SelectFirstNode then moves the
        ' selection to the main tree's first top-level node, so any earlier selection is replaced.
        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            ShowSelectedNodeInfo(treeView)
        End If

        SelectFirstNode()

    End Sub

    Protected Overrides Sub UpdateStatus()

        ' Unlike RefreshSelection, only the message text is refreshed here and the selection stays
        ' where it is.
        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            ShowSelectedNodeInfo(treeView)
        End If

    End Sub

    Protected Overrides Sub ShowSelectedItem()

        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            ' Runs the command stored by LoadTreeData on the current operation; the selected node
            ' plays no part.
            Me.CurrentOperation().RunCommandOnCurrent(treeView.Command())
        End If

    End Sub

    ''' <summary>
    ''' Updates commands
    ''' </summary>
    Protected Overrides Sub QueryCommandState(ByVal commandName As String, ByRef enabled As Boolean)

        Dim treeView As ResultTreeView = GetTreeView()
        ' Without a tree the caller's value of enabled comes back untouched, and the base class is
        ' not asked either.
        If treeView Is Nothing Then Return

        Dim selectedTreeNode As TreeNode = treeView.SelectedNode

        Select Case commandName

            Case ExpandNodeId
                ' Expand and collapse apply only to nodes with children. Expand is offered
                ' when the node is collapsed and collapse when it is expanded. Without a
                ' qualifying node, enabled keeps its incoming value.
                If Not selectedTreeNode Is Nothing AndAlso selectedTreeNode.Nodes.Count > 0 Then
                    enabled = Not selectedTreeNode.IsExpanded
                End If

            Case ExpandAllNodesId
                ' Unlike plain expand, expand-all stays enabled whether or not the selected node
                ' is itself already expanded.
                If Not selectedTreeNode Is Nothing AndAlso selectedTreeNode.Nodes.Count > 0 Then
                    enabled = True
                End If

            Case CollapseNodeId
                If Not selectedTreeNode Is Nothing AndAlso selectedTreeNode.Nodes.Count > 0 Then
                    enabled = selectedTreeNode.IsExpanded
                End If

            ' Both commands only need some node to be selected; its kind is not checked here,
            ' although LocateResult treats Result nodes and other nodes differently.
            Case LocateResultId, RemoveResultId
                If Not selectedTreeNode Is Nothing Then
                    enabled = True
                End If

            Case Else
                ' Ids not handled above are answered by the base class.
                MyBase.QueryCommandState(commandName, enabled)

        End Select

    End Sub

    ''' <summary>
    ''' Performs a command
    ''' </summary>
    Protected Overrides Sub ExecuteCommand(ByVal commandName As String)

        Dim treeView As ResultTreeView = GetTreeView()
        If treeView Is Nothing Then Return

        Select Case commandName
            Case ExpandNodeId
                TreeViewHelper.ExpandSelectedNode(Me.Host(), treeView)
            Case ExpandAllNodesId
                ' Expand-all works from the selected node downward, not from the tree's root.
                TreeViewHelper.ExpandNodeRecursive(Me.Host(), treeView.SelectedNode, Definitions.InsertScope.Refresh, -1)
            Case CollapseNodeId
                TreeViewHelper.CollapseSelectedNode(Me.Host(), treeView)
            Case LocateResultId
                ' Locating through the command uses Select, so a successful navigation leaves the
                ' results window active, the same as plain Enter in HandleKeyDown.
                If Not treeView.SelectedNode Is Nothing Then LocateResult(treeView.SelectedNode, NodeAction.Select)
            Case RemoveResultId
                RemoveSelectedResult(treeView)
            Case Else
                MyBase.ExecuteCommand(commandName)

        End Select

    End Sub

    ''' <summary>
    ''' The tree itself is the hosted control, so this is Nothing whenever GetTreeView returns
    ''' Nothing.
    ''' </summary>
    Protected Overrides Function GetHostControl() As Control
        Return GetTreeView()
    End Function

    ''' <summary>
    ''' NotOverridable, so every subclass shows the result count once its tree is ready.
    ''' </summary>
    Protected NotOverridable Overrides Sub OnTreeReady()

        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            UpdateResultsMessage(treeView)
        End If

    End Sub

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' Selects the first node in the tree and sets the focus
    ''' </summary>
    Protected Overridable Sub SelectFirstNode()

        ' Works on the main tree and does nothing when it is missing or empty; focus moves only
        ' after a node has been selected.
        Dim treeView As ResultTreeView = GetMainTree()

        If Not treeView Is Nothing AndAlso treeView.Nodes.Count > 0 Then

            ' select the node
            SelectAndShowNode(treeView.Nodes(0))

            ' puts focus on node
            treeView.Focus()

        End If

    End Sub

    ''' <summary>
    ''' The Results message is the host string keyed MsgResults, then ": ", then the tree's
    ''' ResultCount run through FormatThousands. AddResult calls this after every single add and
    ''' RemoveResult after every Result node it removes.
    ''' </summary>
    Protected Overridable Sub UpdateResultsMessage(ByVal treeView As ResultTreeView)

        If Not treeView Is Nothing Then
            SetMessageText(Definitions.FlagGroup.Results, Me.Host().GetString("MsgResults") & ": " & StringHelpers.FormatThousands(treeView.ResultCount()))
        End If

    End Sub

    Protected Sub UpdateCommandStates()

        ' Called on each selection change through HandleAfterSelect, so toolbar and menu states
        ' follow the selected node.
        Me.ResultsWindow().UpdateCommandStates()

    End Sub

    Protected Sub ShowSelectedNodeInfo(ByVal treeView As ResultTreeView)

        ' The three captions start as Nothing and are handed to GetCaptions; whatever they hold
        ' afterwards, Nothing included, goes to the Scope, Operation and Details groups, and the
        ' result count is refreshed as well.
        Dim scopeText As String = Nothing
        Dim detailsText As String = Nothing
        Dim operationText As String = Nothing

        If Not treeView Is Nothing Then

            treeView.GetCaptions(Definitions.ErrorPolicy.Log, operationText, scopeText, detailsText)

            ' set message in msg window
            SetMessageText(Definitions.FlagGroup.Scope, scopeText)
            SetMessageText(Definitions.FlagGroup.Operation, operationText)
            SetMessageText(Definitions.FlagGroup.Details, detailsText)

            UpdateResultsMessage(treeView)

        End If

    End Sub

    Protected Sub SubscribeTreeEvents(ByVal treeView As ResultTreeView)

        ' These handlers must mirror UnsubscribeTreeEvents one for one. AddHandler adds again on
        ' each call, so subscribing a tree twice makes each event run twice; that includes a tree
        ' from CreateTreeView, which already subscribes.
        If Not treeView Is Nothing Then
            AddHandler treeView.AfterSelect, AddressOf HandleAfterSelect
            AddHandler treeView.BeforeExpand, AddressOf HandleBeforeExpand
            AddHandler treeView.AfterExpand, AddressOf HandleAfterExpand
            AddHandler treeView.MouseUp, AddressOf HandleMouseUp
            AddHandler treeView.KeyDown, AddressOf HandleKeyDown
            AddHandler treeView.KeyPress, AddressOf HandleKeyPress
            AddHandler treeView.DoubleClick, AddressOf HandleDoubleClick
            AddHandler treeView.BeforeCollapse, AddressOf HandleBeforeCollapse
            AddHandler treeView.AfterCollapse, AddressOf HandleAfterCollapse
        End If
    End Sub

    Protected Sub UnsubscribeTreeEvents(ByVal treeView As ResultTreeView)

        ' RemoveHandler matches handlers by method and instance, so fresh AddressOf delegates
        ' remove the ones added earlier, and the tree stops holding delegates that point to this
        ' window.
        If Not treeView Is Nothing Then
            RemoveHandler treeView.AfterSelect, AddressOf HandleAfterSelect
            RemoveHandler treeView.BeforeExpand, AddressOf HandleBeforeExpand
            RemoveHandler treeView.AfterExpand, AddressOf HandleAfterExpand
            RemoveHandler treeView.MouseUp, AddressOf HandleMouseUp
            RemoveHandler treeView.KeyDown, AddressOf HandleKeyDown
            RemoveHandler treeView.KeyPress, AddressOf HandleKeyPress
            RemoveHandler treeView.DoubleClick, AddressOf HandleDoubleClick
            RemoveHandler treeView.BeforeCollapse, AddressOf HandleBeforeCollapse
            RemoveHandler treeView.AfterCollapse, AddressOf HandleAfterCollapse
        End If
    End Sub

    ''' <summary>
    ''' Removes a result and selects the next result of the same kind
    ''' </summary>
    Protected Sub NavigateToNextNode(ByVal treeView As ResultTreeView, ByVal treeNode As SymbolTreeNode)

        Try

            Dim found As Boolean
            Dim nextNode As SymbolTreeNode

            ' Get the topmost parent that only holds this node
            Dim rootNode As SymbolTreeNode = treeNode
            found = False

            Do
                found = True
                If Not rootNode.GetParentItem() Is Nothing AndAlso rootNode.GetParentItem().Nodes.Count = 1 Then
                    rootNode = rootNode.GetParentItem()
                    found = False
                End If
            Loop While Not found

            ' Get the next node
            nextNode = rootNode.GetNextItem()

            If Not nextNode Is Nothing Then
                ' FindNodeOfKind descends to the first leaf under the next item and climbs to the
                ' nearest node of the removed node's kind; if nothing on that path matches, the
                ' leaf itself becomes the new selection. The backward search below works the same
                ' way from the last leaf.
                nextNode = FindNodeOfKind(nextNode, Definitions.NodeDirection.Forward, treeNode.GetKind())
            Else
                ' Get the previous node
                nextNode = rootNode.GetPreviousItem()
                If Not nextNode Is Nothing Then
                    nextNode = FindNodeOfKind(nextNode, Definitions.NodeDirection.Backward, treeNode.GetKind())
                End If
            End If

            ' The neighbour is computed first, while rootNode is still linked into the tree, and
            ' the removal follows.
            RemoveResult(treeView, rootNode)

            ' If no neighbour was found, nothing is selected; command states are refreshed in both
            ' cases.
            If Not nextNode Is Nothing Then
                SelectAndShowNode(nextNode)
            End If

            Me.ResultsWindow().UpdateCommandStates()

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Protected Sub SelectAndShowNode(ByVal treeNode As TreeNode)

        ' Takes the tree from the node itself, so callers need not pass one and nodes of either
        ' tree can be shown.
        TreeViewHelper.SelectNodeAndShow(treeNode.TreeView, treeNode, Definitions.InsertScope.Refresh)

    End Sub

    Protected Function CreateTreeView() As ResultTreeView

        ' The new tree is anchored on all four sides so it resizes with the window, keeps its
        ' selection highlighted when focus leaves (HideSelection False), gets the host's image
        ' list and is already subscribed to this window's events.
        Dim treeView As New ResultTreeView(Me.Host())

        If Not treeView Is Nothing Then
            With treeView
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .Visible = True
                .HideSelection = False
            End With

            ApplyImageList(treeView)

            ' set the treeview events
            SubscribeTreeEvents(treeView)

        End If

        Return treeView

    End Function

    Protected Sub ApplyImageList(ByVal treeView As ResultTreeView)
        ' Called from CreateTreeView; it is Protected so a subclass can assign the list to a tree
        ' again.
        treeView.ImageList = Me.Host().ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
    End Sub

#End Region

#Region "Friend methods"

    ''' <summary>
    ''' Searches the whole main tree depth first for the first node whose tag equals value. Nothing
    ''' comes back when results can't be added, when there is no main tree, when nothing matches, or
    ''' when the search threw; in that last case the exception is shown through the host.
    ''' </summary>
    Friend Function FindNodeForObject(ByVal value As Object) As SymbolTreeNode

        Dim treeView As ResultTreeView
        Dim node As SymbolTreeNode = Nothing

        If Me.CanAddResults() Then

            Try

                treeView = GetMainTree()

                If Not treeView Is Nothing Then
                    node = FindNodeInCollection(treeView.Nodes, value)
                End If

            Catch ex As Exception
                Me.Host().ShowException(ex, "")
            End Try

        End If

        Return node

    End Function

    ''' <summary>
    ''' Every adding method follows one pattern: build the object that will later navigate to the
    ''' item, then pass AddResult only the arguments that mark where the node belongs.
    ''' FindAddParentNode picks its branch from which of those are set and, in the last branches,
    ''' from the builder's type.
    ''' </summary>
    Friend Function AddSolutionNode(ByVal solutionName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        Dim builder As New SolutionNodeBuilder(Me.Host())
        result = AddResult(solutionName, "", "", Nothing, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)

        Return result
    End Function

    ''' <summary>
    ''' Only the solution name is set, so the parent is chosen by the ReferencesNodeBuilder type
    ''' check and comes from BuildSolutionRoot.
    ''' </summary>
    Friend Function AddSolutionConfigurationsNode(ByVal solutionName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        Dim builder As New ReferencesNodeBuilder(Me.Host())
        result = AddResult(solutionName, "", "", Nothing, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)

        Return result
    End Function

    ''' <summary>
    ''' A non-empty configurationName is the first thing FindAddParentNode tests, so the node goes
    ''' under BuildSearchTree's node for that configuration; an empty one drops through to the
    ''' solution-level type checks.
    ''' </summary>
    Friend Function AddSolutionConfigurationNode(ByVal solutionName As String, ByVal configurationName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        Dim builder As New SearchNodeBuilder(Me.Host(), configurationName)
        result = AddResult(solutionName, configurationName, "", Nothing, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)

        Return result
    End Function

    ''' <summary>
    ''' With nothing but the solution name set, the ProjectsNodeBuilder type sends the node under
    ''' BuildProjectsTree.
    ''' </summary>
    Friend Function AddSolutionPlatformsNode(ByVal solutionName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        Dim builder As New ProjectsNodeBuilder(Me.Host())
        result = AddResult(solutionName, "", "", Nothing, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)

        Return result
    End Function

    ''' <summary>
    ''' platformName goes in the solution-platform slot, so a non-empty value puts the node under
    ''' BuildFilteredTree's node.
    ''' </summary>
    Friend Function AddSolutionPlatformNode(ByVal solutionName As String, ByVal platformName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        Dim builder As New FilteredNodeBuilder(Me.Host(), platformName)
        result = AddResult(solutionName, "", platformName, Nothing, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)

        Return result
    End Function

    ''' <summary>
    ''' A Nothing project adds nothing and returns False. Inside the project branch, the
    ''' ProjectFolderBuilder type chooses BuildProjectFolderTree.
    ''' </summary>
    Friend Function AddProjectConfigurationsNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectFolderBuilder(Me.Host(), project)
            result = AddResult(solutionName, "", "", project, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only the project configuration name is set, so a non-empty name reaches the
    ''' configuration-only branch and BuildNamedProjectTree.
    ''' </summary>
    Friend Function AddProjectConfigurationNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal configurationName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New NamedProjectBuilder(Me.Host(), project, configurationName)
            result = AddResult(solutionName, "", "", project, configurationName, "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The ProjectFilesBuilder type selects BuildProjectFilesTree inside the project branch.
    ''' </summary>
    Friend Function AddProjectPlatformsNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectFilesBuilder(Me.Host(), project)
            result = AddResult(solutionName, "", "", project, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only the project platform name is set, so a non-empty name reaches the platform-only branch
    ''' and BuildProjectNamedTree.
    ''' </summary>
    Friend Function AddProjectPlatformNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal platformName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectNamedBuilder(Me.Host(), project, platformName)
            result = AddResult(solutionName, "", "", project, "", platformName, Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The ProjectRootBuilder type selects BuildProjectRootTree inside the project branch.
    ''' </summary>
    Friend Function AddConfigurationRowsNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectRootBuilder(Me.Host(), project)
            result = AddResult(solutionName, "", "", project, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' With both names set, the combined check comes first and the parent comes from
    ''' BuildProjectPairTree; with only one of them set, the node would land under the
    ''' configuration-only or platform-only branch instead.
    ''' </summary>
    Friend Function AddConfigurationRowNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal configurationName As String, ByVal platformName As String, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectPairBuilder(Me.Host(), project, configurationName, platformName)
            result = AddResult(solutionName, "", "", project, configurationName, platformName, Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The FindReferencesOperation serves as the node builder, and its type sends the node under
    ''' BuildProjectConfigTree.
    ''' </summary>
    Friend Function AddReferencesNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New FindReferencesOperation(Me.Host(), project)
            result = AddResult(solutionName, "", "", project, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' A project with a builder that matches none of the project-branch type checks gets its parent
    ''' from BuildNodeTree.
    ''' </summary>
    Friend Function AddProjectNode(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing Then
            Dim builder As New ProjectNodeBuilder(Me.Host(), project)
            result = AddResult(solutionName, "", "", project, "", "", Nothing, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, builder, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The project is taken from the item, and nothing is added when the item has none. With only
    ''' projectItem set, the parent comes from BuildItemNodeTree, and scope reaches only the
    ''' SelectOperation.
    ''' </summary>
    Friend Function AddProjectItemResult(ByVal solutionName As String, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not projectItem Is Nothing Then
            Dim project As ProjectInfo = projectItem.Project()
            If Not project Is Nothing Then
                Dim operation As New SelectOperation(Me.Host(), project, projectItem, scope)
                result = AddResult(solutionName, "", "", project, "", "", Nothing, projectItem, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, operation, tag)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Both the code element and the item are required; the code element branch puts the node under
    ''' BuildConfigurationItemTree.
    ''' </summary>
    Friend Function AddCodeElementResult(ByVal solutionName As String, ByVal projectItem As ProjectItemWrapper, ByVal codeElement As CodeModelItem, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not codeElement Is Nothing AndAlso Not projectItem Is Nothing Then
            Dim operation As GoToCodeElementOperation
            Dim project As ProjectInfo = projectItem.Project()
            If Not project Is Nothing Then
                operation = New GoToCodeElementOperation(Me.Host(), project, projectItem, codeElement)
                result = AddResult(solutionName, "", "", project, "", "", Nothing, projectItem, codeElement, Nothing, text, Definitions.CommandVisibility.Visible, operation, tag)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Both project and reference are required; the reference branch is tested before item, code
    ''' element and component, and places the node under BuildProjectConfigurationTree.
    ''' </summary>
    Friend Function AddReferenceResult(ByVal solutionName As String, ByVal project As ProjectInfo, ByVal reference As ReferenceInfo, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not project Is Nothing AndAlso Not reference Is Nothing Then
            Dim operation As New ReferenceLookupOperation(Me.Host(), project, reference)
            result = AddResult(solutionName, "", "", project, "", "", reference, Nothing, Nothing, Nothing, text, Definitions.CommandVisibility.Visible, operation, tag)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The component is tested before the code element and the project item, so the parent comes
    ''' from BuildItemTree; a Nothing component adds nothing and returns False.
    ''' </summary>
    Friend Function AddControlResult(ByVal solutionName As String, ByVal projectItem As ProjectItemWrapper, ByVal component As ControlWrapper, ByVal text As String, ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not projectItem Is Nothing Then
            Dim operation As FindItemOperation
            Dim project As ProjectInfo = projectItem.Project()
            If Not project Is Nothing AndAlso Not component Is Nothing Then
                operation = New FindItemOperation(Me.Host(), project, projectItem, component)
                result = AddResult(solutionName, "", "", project, "", "", Nothing, projectItem, Nothing, component, text, Definitions.CommandVisibility.Visible, operation, tag)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' The match text, positions and ranges go only to the TextRangeOperation used for navigation.
    ''' Placement depends on codeElement: with one, the parent comes from
    ''' BuildConfigurationItemTree, and with Nothing, from BuildItemNodeTree. This is the only
    ''' adding method that takes visibility from its caller.
    ''' </summary>
    Friend Function AddTextResult(ByVal solutionName As String, _
                                  ByVal projectItem As ProjectItemWrapper, _
                                  ByVal codeElement As CodeModelItem, _
                                  ByVal text As String, _
                                  ByVal visibility As Definitions.CommandVisibility, _
                                  ByVal matchText As String, _
                                  ByVal startLine As Integer, _
                                  ByVal startColumn As Integer, _
                                  ByVal endLine As Integer, _
                                  ByVal endColumn As Integer, _
                                  ByVal ranges As TextRanges, _
                                  ByVal tag As Object) As Boolean
        Dim result As Boolean = False

        If Not projectItem Is Nothing Then
            Dim operation As TextRangeOperation
            Dim project As ProjectInfo = projectItem.Project()
            If Not project Is Nothing Then
                operation = New TextRangeOperation(Me.Host(), project, projectItem, codeElement, matchText, startLine, startColumn, endLine, endColumn, ranges)
                result = AddResult(solutionName, "", "", project, "", "", Nothing, projectItem, codeElement, Nothing, text, visibility, operation, tag)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reports the main tree's ResultCount as raised by AddResult and lowered by RemoveResult, not
    ''' a walk over the nodes; it is 0 when there is no main tree.
    ''' </summary>
    Friend ReadOnly Property GetNodeCount() As Integer
        Get
            Dim treeView As ResultTreeView
            Dim count As Integer = 0

            treeView = GetMainTree()

            If Not treeView Is Nothing Then
                count = treeView.ResultCount()
            End If

            Return count
        End Get
    End Property

    Friend Function GetSelectedNode(ByVal direction As Definitions.NodeDirection) As SymbolTreeNode

        Dim treeView As ResultTreeView
        Dim node As SymbolTreeNode = Nothing

        ' Returns Nothing while busy. With no selection it first selects the tree's first node, so
        ' calling it can change the selection even when it then returns Nothing.
        If Not Me.IsBusy() Then

            treeView = GetTreeView()

            If Not treeView Is Nothing Then

                If treeView.SelectedNode Is Nothing Then
                    TreeViewHelper.SelectFirstNodeWithUpdate(treeView, Definitions.InsertScope.Refresh)
                End If

                If Not treeView.SelectedNode Is Nothing Then
                    node = FindResultNode(DirectCast(treeView.SelectedNode, SymbolTreeNode), direction)
                End If

            End If

        End If

        Return node

    End Function

    Friend Sub SelectNode(ByVal direction As Definitions.NodeDirection)

        ' Moves to the neighbouring result and navigates to it with Select, so the results window
        ' stays active; nothing happens while busy or when FindResultNode finds no neighbour.
        Dim treeNode As SymbolTreeNode = GetSelectedNode(direction)

        If Not treeNode Is Nothing Then

            SelectAndShowNode(treeNode)

            ' Locate result in the source code
            LocateResult(treeNode, NodeAction.Select)

        End If

    End Sub

    Friend Sub ActivateSelectedNode()

        Dim treeView As ResultTreeView = GetTreeView()

        If Not treeView Is Nothing Then
            ' Activating locates the selected result, as Ctrl+Enter does.
            LocateResult(treeView.SelectedNode, NodeAction.Activate)
        End If

    End Sub

#End Region

#Region "Private methods"

    Private Function AddResult(ByVal solutionName As String, _
                               ByVal solutionConfigurationName As String, _
                               ByVal solutionPlatformName As String, _
                               ByVal project As ProjectInfo, _
                               ByVal projectConfigurationName As String, _
                               ByVal projectPlatformName As String, _
                               ByVal reference As ReferenceInfo, _
                               ByVal projectItem As ProjectItemWrapper, _
                               ByVal codeElement As CodeModelItem, _
                               ByVal component As ControlWrapper, _
                               ByVal text As String, _
                               ByVal visibility As Definitions.CommandVisibility, _
                               ByVal builder As INodeBuilder, _
                               ByVal tag As Object) As Boolean

        Dim bResult As Boolean

        ' Nothing is added while CanAddResults is false, and the method then returns False.
        If Me.CanAddResults() Then

            Try

                ' initialize
                bResult = False

                ' get default treeview
                Dim treeView As ResultTreeView = GetMainTree()

                If Not treeView Is Nothing Then

                    ' get tree view size
                    Dim treeViewHeight As Integer = treeView.ClientSize.Height
                    Dim treeViewWidth As Integer = treeView.ClientSize.Width

                    ' find adding parent node
                    Dim parentNode As SymbolTreeNode = FindAddParentNode(treeView, solutionConfigurationName, solutionPlatformName, _
                           project, projectConfigurationName, projectPlatformName, reference, projectItem, codeElement, component, builder)

                    ' Each FindAddParentNode branch has already shown its own message when its
                    ' helper returned Nothing; a second, generic exception is shown here, no node
                    ' is added and False is returned.
                    If parentNode Is Nothing Then
                        Me.Host().ShowException(New ApplicationException("Could not get target treenode collection."), "")
                    Else

                        ' get target node collection
                        Dim treeNodes As TreeNodeCollection = parentNode.Nodes

                        ' Empty text still builds the parent chain above and counts as success,
                        ' but adds no leaf and leaves ResultCount alone;
                        ' AddSolutionConfigurationNode with empty text, for example, creates just
                        ' the configuration node.
                        If text = "" Then
                            bResult = True

                        Else

                            Dim treeNode As SymbolTreeNode = TreeViewHelper.AddNode(Me.Host(), treeView, treeNodes, solutionName, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, reference, projectItem, codeElement, component, Definitions.OnOffSetting.Default, Definitions.InsertScope.Refresh, text, visibility, builder, tag)

                            If Not treeNode Is Nothing Then

                                Me.Host().ThemeManager.ThemeTreeNode(treeNode)

                                ' update node count
                                treeView.ResultCount = treeView.ResultCount + 1
                                UpdateResultsMessage(treeView)

                                ' Only the first 19 results force an immediate repaint, since
                                ' ResultCount is 1 through 19 after the increment; later adds are
                                ' left to normal painting so a long batch does not repaint once
                                ' per node.
                                If treeView.ResultCount() < 20 Then treeView.Refresh()

                                bResult = True

                            End If

                        End If

                        ' Get tree view size
                        Dim nuTreeViewHeight As Integer = treeView.ClientSize.Height
                        Dim nuTreeViewWidth As Integer = treeView.ClientSize.Width

                        ' A refresh follows when either dimension changed, and this check also
                        ' runs on the empty-text path.
                        If Not (treeViewHeight = nuTreeViewHeight) Or Not (treeViewWidth = nuTreeViewWidth) Then
                            treeView.Refresh()
                        End If

                    End If

                End If

            Catch ex As Exception
                ' The exception is shown through the host, and the method returns whatever bResult
                ' held when it was thrown.
                Me.Host().ShowException(ex, "")
            End Try

        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Runs an ordered chain of tests: solution configuration, solution platform, project
    ''' configuration with platform, configuration alone, platform alone, reference, component, code
    ''' element, project item, then project split by builder type, then two solution-level builder
    ''' types, and finally the plain solution tree. The first test that matches wins, so a caller
    ''' that sets several arguments gets the earliest branch. Each helper returns the node new
    ''' results go under, and a Nothing return is reported with the names involved and passed back.
    ''' </summary>
    Private Function FindAddParentNode(ByVal treeView As ResultTreeView, _
                                       ByVal solutionConfigurationName As String, _
                                       ByVal solutionPlatformName As String, _
                                       ByVal project As ProjectInfo, _
                                       ByVal projectConfigurationName As String, _
                                       ByVal projectPlatformName As String, _
                                       ByVal reference As ReferenceInfo, _
                                       ByVal projectItem As ProjectItemWrapper, _
                                       ByVal codeElement As CodeModelItem, _
                                       ByVal component As ControlWrapper, _
                                       ByVal builder As INodeBuilder) As SymbolTreeNode

        ' result
        Dim parentNode As SymbolTreeNode

        ' is solution configuration node
        If Not solutionConfigurationName = "" Then

            parentNode = TreeViewHelper.BuildSearchTree(Me.Host(), treeView, solutionConfigurationName, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for solution configuration " & solutionConfigurationName), "")
            End If

            ' is solution platform node
        ElseIf Not solutionPlatformName = "" Then

            parentNode = TreeViewHelper.BuildFilteredTree(Me.Host(), treeView, solutionPlatformName, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for solution platform " & solutionPlatformName), "")
            End If

            ' is project configuration node
        ElseIf Not projectConfigurationName = "" And Not projectPlatformName = "" Then

            parentNode = TreeViewHelper.BuildProjectPairTree(Me.Host(), treeView, project, projectConfigurationName, projectPlatformName, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for project configuration " & projectConfigurationName & "/" & projectPlatformName & " of project " & project.ProjectName()), "")
            End If

            ' is project build configuration node
        ElseIf Not projectConfigurationName = "" Then

            parentNode = TreeViewHelper.BuildNamedProjectTree(Me.Host(), treeView, project, projectConfigurationName, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for project build configuration name " & projectConfigurationName & " of project " & project.ProjectName()), "")
            End If

            ' is project build platform node
        ElseIf Not projectPlatformName = "" Then

            parentNode = TreeViewHelper.BuildProjectNamedTree(Me.Host(), treeView, project, projectPlatformName, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for project build platform name " & projectPlatformName & " of project " & project.ProjectName()), "")
            End If

            ' is reference node
        ElseIf Not reference Is Nothing Then

            parentNode = TreeViewHelper.BuildProjectConfigurationTree(Me.Host(), treeView, project, reference, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for reference " & component.Name()), "")
            End If

            ' is component node
        ElseIf Not component Is Nothing Then

            ' The component, code element and project item branches read the current operation's
            ' ActionFlags, so they depend on CurrentOperation() at the moment of the add.
            parentNode = TreeViewHelper.BuildItemTree(Me.Host(), treeView, project, projectItem, component, Me.CurrentOperation().ActionFlags(), Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for component " & component.Name()), "")
            End If

            ' is code element node
        ElseIf Not codeElement Is Nothing Then

            parentNode = TreeViewHelper.BuildConfigurationItemTree(Me.Host(), treeView, project, projectItem, codeElement, Me.CurrentOperation().ActionFlags(), Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for code element " & codeElement.FullName()), "")
            End If

            ' is project item
        ElseIf Not projectItem Is Nothing Then

            parentNode = TreeViewHelper.BuildItemNodeTree(Me.Host(), treeView, projectItem, Definitions.OnOffSetting.Default, Definitions.InsertScope.Refresh, Me.CurrentOperation().ActionFlags(), Nothing, Nothing, Nothing, Nothing)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for project item " & projectItem.Name()), "")
            End If

            ' is project
        ElseIf Not project Is Nothing Then

            ' is project build configuration names node
            If TypeOf builder Is ProjectFolderBuilder Then
                parentNode = TreeViewHelper.BuildProjectFolderTree(Me.Host(), treeView, project, Definitions.InsertScope.Refresh)
                If parentNode Is Nothing Then
                    Me.Host().ShowException(New ApplicationException("Could not add node for build configuration names of project " & project.ProjectName()), "")
                End If
            ElseIf TypeOf builder Is ProjectFilesBuilder Then
                parentNode = TreeViewHelper.BuildProjectFilesTree(Me.Host(), treeView, project, Definitions.InsertScope.Refresh)
                If parentNode Is Nothing Then
                    Me.Host().ShowException(New ApplicationException("Could not add node for build platform names of project " & project.ProjectName()), "")
                End If
            ElseIf TypeOf builder Is ProjectRootBuilder Then
                parentNode = TreeViewHelper.BuildProjectRootTree(Me.Host(), treeView, project, Definitions.InsertScope.Refresh)
                If parentNode Is Nothing Then
                    Me.Host().ShowException(New ApplicationException("Could not add node for build configurations of project " & project.ProjectName()), "")
                End If
            ElseIf TypeOf builder Is FindReferencesOperation Then
                parentNode = TreeViewHelper.BuildProjectConfigTree(Me.Host(), treeView, project, Definitions.InsertScope.Refresh)
                If parentNode Is Nothing Then
                    Me.Host().ShowException(New ApplicationException("Could not add node for references folder for project " & project.ProjectName()), "")
                End If
            Else
                parentNode = TreeViewHelper.BuildNodeTree(Me.Host(), treeView, project, Definitions.OnOffSetting.Default, Definitions.InsertScope.Refresh)
                If parentNode Is Nothing Then
                    Me.Host().ShowException(New ApplicationException("Could not add node for project " & project.ProjectName()), "")
                End If
            End If

            ' is solution
        ElseIf TypeOf builder Is ReferencesNodeBuilder Then
            parentNode = TreeViewHelper.BuildSolutionRoot(Me.Host(), treeView, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for solution build configuration names"), "")
            End If

        ElseIf TypeOf builder Is ProjectsNodeBuilder Then
            parentNode = TreeViewHelper.BuildProjectsTree(Me.Host(), treeView, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for solution build platform names"), "")
            End If

        Else

            parentNode = TreeViewHelper.BuildSolutionTree(Me.Host(), treeView, Definitions.OnOffSetting.Default, Definitions.InsertScope.Refresh)
            If parentNode Is Nothing Then
                Me.Host().ShowException(New ApplicationException("Could not add node for solution"), "")
            End If

        End If

        Return parentNode

    End Function

    ''' <summary>
    ''' Pre-order depth-first search: a node's own tag is checked before its children, and children
    ''' before later siblings, so the first match in display order wins. Nodes that aren't
    ''' SymbolTreeNode are never matched but are still searched beneath.
    ''' </summary>
    Private Function FindNodeInCollection(ByVal treeNodes As TreeNodeCollection, _
                                          ByVal value As Object) As SymbolTreeNode

        Dim node As SymbolTreeNode = Nothing

        If Not treeNodes Is Nothing Then
            For Each treeNodeBase As TreeNode In treeNodes

                Dim treeNode As SymbolTreeNode

                If TypeOf treeNodeBase Is SymbolTreeNode Then
                    treeNode = DirectCast(treeNodeBase, SymbolTreeNode)
                    If Not treeNode.GetTag() Is Nothing AndAlso treeNode.GetTag().Equals(value) Then
                        node = treeNode
                    End If
                End If

                If node Is Nothing Then
                    node = FindNodeInCollection(treeNodeBase.Nodes, value)
                End If

                If Not node Is Nothing Then
                    Exit For
                End If

            Next
        End If

        Return node

    End Function

    ''' <summary>
    ''' Finds the result next to treeNode in display order. Example going Forward from a result that
    ''' has no next sibling: climb to the first ancestor that has a next sibling, descend to that
    ''' sibling's first leaf, and climb back to the nearest Result node. If no ancestor has a
    ''' sibling in that direction, Nothing is returned, so navigation stops at the ends instead of
    ''' wrapping.
    ''' </summary>
    Private Function FindResultNode(ByVal treeNode As SymbolTreeNode, _
                                    ByVal direction As Definitions.NodeDirection) As SymbolTreeNode

        Dim result As SymbolTreeNode = Nothing

        If Not treeNode Is Nothing Then
            Try

                ' For a node with children, only Forward searches its descendants; the method
                ' returns here for either direction without looking at siblings.
                If treeNode.Nodes.Count > 0 Then
                    Select Case direction
                        Case Definitions.NodeDirection.Forward
                            result = FindNodeOfKind(treeNode, direction, Definitions.NodeKind.Result)
                    End Select
                    Return result
                End If

                result = GetSibling(treeNode, direction)

                If result Is Nothing Then

                    Dim parentNode As SymbolTreeNode = treeNode.GetParentItem()

                    Do While Not parentNode Is Nothing
                        If GetSibling(parentNode, direction) Is Nothing Then
                            parentNode = parentNode.GetParentItem()
                        Else
                            result = FindNodeOfKind(GetSibling(parentNode, direction), direction, Definitions.NodeKind.Result)
                            Exit Do
                        End If
                    Loop

                Else
                    ' A direct sibling is searched inside too, because its deepest leaf on that
                    ' edge, or the nearest Result above that leaf, is the node wanted.
                    result = FindNodeOfKind(result, direction, Definitions.NodeKind.Result)
                End If

            Catch ex As Exception
                Me.Host().ShowException(ex, "")
            End Try
        End If

        Return result

    End Function

    ''' <summary>
    ''' Follows first children for Forward, or last children for Backward, down to the deepest node
    ''' on that edge; a node without children is returned as it is.
    ''' </summary>
    Private Function GetEdgeChild(ByVal nodeStart As SymbolTreeNode, _
                                  ByVal direction As Definitions.NodeDirection) As SymbolTreeNode

        Dim nodeTemp As SymbolTreeNode = Nothing

        If Not nodeStart Is Nothing Then

            nodeTemp = nodeStart

            Select Case direction
                Case Definitions.NodeDirection.Forward
                    Do While Not nodeTemp.GetFirstChildItem() Is Nothing
                        nodeTemp = nodeTemp.GetFirstChildItem()
                    Loop
                Case Definitions.NodeDirection.Backward
                    Do While Not nodeTemp.GetLastChildItem() Is Nothing
                        nodeTemp = nodeTemp.GetLastChildItem()
                    Loop
            End Select

        End If

        Return nodeTemp

    End Function

    ''' <summary>
    ''' Starts at the edge leaf below nodeStart and climbs parent by parent, past nodeStart itself
    ''' if needed, to the first node of the wanted kind. When no node on that path matches, the edge
    ''' leaf is returned rather than Nothing, so a non-Nothing start always yields a node.
    ''' </summary>
    Private Function FindNodeOfKind(ByVal nodeStart As SymbolTreeNode, _
                                    ByVal direction As Definitions.NodeDirection, _
                                    ByVal kind As Definitions.NodeKind) As SymbolTreeNode

        Dim node As SymbolTreeNode = GetEdgeChild(nodeStart, direction)

        Dim nodeNext As SymbolTreeNode = node
        Do While Not nodeNext Is Nothing
            If nodeNext.GetKind() = kind Then
                node = nodeNext
                Exit Do
            End If
            nodeNext = nodeNext.GetParentItem()
        Loop

        Return node

    End Function

    ''' <summary>
    ''' Maps the direction to the next or previous item; a Nothing start returns Nothing.
    ''' </summary>
    Private Function GetSibling(ByVal nodeStart As SymbolTreeNode, _
                                ByVal direction As Definitions.NodeDirection) As SymbolTreeNode

        Dim node As SymbolTreeNode = Nothing

        If Not nodeStart Is Nothing Then
            Select Case direction
                Case Definitions.NodeDirection.Forward
                    node = nodeStart.GetNextItem()
                Case Definitions.NodeDirection.Backward
                    node = nodeStart.GetPreviousItem()
            End Select
        End If

        Return node

    End Function

    Private Sub RemoveSelectedResult(ByVal treeView As ResultTreeView)

        Try

            ' Removal is ignored while busy. BeginUpdate suspends painting while many nodes may be
            ' removed, and Finally ends the update and restores the cursor even when
            ' NavigateToNextNode fails.
            If Not Me.IsBusy() AndAlso Not treeView Is Nothing AndAlso Not treeView.SelectedNode Is Nothing Then

                Dim treeNode As SymbolTreeNode = DirectCast(treeView.SelectedNode, SymbolTreeNode)

                Try
                    Cursor.Current = Cursors.WaitCursor
                    treeView.BeginUpdate()
                    NavigateToNextNode(treeView, treeNode)
                Finally
                    treeView.EndUpdate()
                    Cursor.Current = Cursors.Default
                End Try

            End If

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub RemoveResult(ByVal treeView As ResultTreeView, ByVal treeNode As TreeNode)

        Try

            ' remove all subnodes (call recursively)
            Dim nodeNextNext As TreeNode
            ' Children are removed first (post-order), so every Result node beneath is counted
            ' down before its parent goes. The next sibling is read before the recursive call,
            ' because a removed node no longer has a NextNode to follow.
            Dim nodeNext As TreeNode = treeNode.FirstNode
            Do While Not nodeNext Is Nothing
                nodeNextNext = nodeNext.NextNode
                RemoveResult(treeView, nodeNext)
                nodeNext = nodeNextNext
            Loop

            ' decrease the result count, if not a subresult
            If DirectCast(treeNode, SymbolTreeNode).GetKind() = Definitions.NodeKind.Result Then
                treeView.ResultCount = treeView.ResultCount - 1
                UpdateResultsMessage(treeView)
            End If

            treeNode.Remove()

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

#End Region

#Region "Events"

    Private Sub HandleBeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)

        Try

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleAfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs)

        Try

            ' Recomputes the node's image after its expanded state changed. The cast expects every
            ' node in these trees to be a SymbolTreeNode, and a failed cast is shown through the
            ' host rather than thrown.
            Dim treeNode As SymbolTreeNode = DirectCast(e.Node, SymbolTreeNode)
            treeNode.ApplyImageIndex()

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleDoubleClick(ByVal sender As Object, ByVal e As EventArgs)

        Try

            ' DoubleClick carries no coordinates, so the current mouse position is turned into
            ' tree client coordinates to find the node under the pointer; a double-click on empty
            ' space does nothing.
            Dim treeView As TreeView = DirectCast(sender, TreeView)
            Dim point As Point = treeView.PointToClient(Control.MousePosition)

            Dim node As TreeNode = TreeViewHelper.GetNodeAtLocation(treeView, point)
            If Not node Is Nothing Then LocateResult(node, NodeAction.Select)

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress

        ' Marks every typed character as handled, so the tree takes no default action on it; keys
        ' are acted on in HandleKeyDown instead. The handler is wired both to this control's
        ' KeyPress through Handles and to each tree's KeyPress through SubscribeTreeEvents.
        e.Handled = True

    End Sub

    Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        Dim treeView As ResultTreeView

        Try

            treeView = GetTreeView()

            ' Delete removes the selection, Ctrl+C copies the results, Enter locates the selected
            ' result, and Ctrl+Enter locates it and then deactivates the results window; other
            ' keys are left alone.
            Select Case e.KeyCode
                Case Keys.Delete
                    If Not treeView Is Nothing Then
                        RemoveSelectedResult(treeView)
                    End If

                Case Keys.C
                    If e.Control Then
                        Me.CopyResults()
                    End If

                Case Keys.Return
                    If Not treeView Is Nothing AndAlso Not treeView.SelectedNode Is Nothing Then
                        If e.Control Then
                            LocateResult(treeView.SelectedNode, NodeAction.Activate)
                        Else
                            LocateResult(treeView.SelectedNode, NodeAction.Select)
                        End If
                    End If

            End Select

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

        Try

            Dim treeViewResults As TreeView = DirectCast(sender, TreeView)
            Dim point As Point = New Point(e.X, e.Y)

            Dim nodeCurrent As SymbolTreeNode
            Dim treeNode As TreeNode = TreeViewHelper.GetNodeAtLocation(treeViewResults, point)
            nodeCurrent = DirectCast(treeNode, SymbolTreeNode)

            ' Only a right-click while not busy opens a menu: the window's general menu on empty
            ' space, or the item menu on a node after that node is selected, so the item commands
            ' work on the clicked node.
            If e.Button = MouseButtons.Right AndAlso Not Me.IsBusy() Then

                If nodeCurrent Is Nothing Then
                    Me.ResultsWindow().ShowContextMenu(treeViewResults.PointToScreen(point))
                Else
                    treeViewResults.SelectedNode = nodeCurrent
                    Me.ResultsWindow().ShowItemContextMenu(treeViewResults.PointToScreen(point))
                End If

            End If

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

        Try
            ' Each selection change re-queries command states, so the expand, collapse, locate and
            ' remove commands follow the new node.
            UpdateCommandStates()
        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleBeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)

        Try

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    Private Sub HandleAfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs)

        Try

            Dim treeNode As SymbolTreeNode = DirectCast(e.Node, SymbolTreeNode)
            ' Recomputes the node's image after it expanded, in the same way as
            ' HandleAfterCollapse.
            treeNode.ApplyImageIndex()

        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' A result needs to be visited
    ''' </summary>
    Private Sub LocateResult(ByVal treeNode As TreeNode, ByVal action As NodeAction)

        Try

            ' Nothing happens while busy or for a Nothing node. A node without an owner counts as
            ' a failed navigation.
            If Not Me.IsBusy() AndAlso Not treeNode Is Nothing Then

                Dim bValid As Boolean
                Dim treeView As ResultTreeView
                Dim builder As INodeBuilder
                Dim resultNode As SymbolTreeNode = DirectCast(treeNode, SymbolTreeNode)

                bValid = False
                builder = resultNode.GetOwner()

                If Not builder Is Nothing Then
                    ' Only Result nodes pass the current operation, the tree's context and
                    ' command, and the node's prefix and tag to GoToItem; other nodes call it with
                    ' empty arguments. The current operation must be a GuardedTextCommand for the
                    ' cast to succeed.
                    If resultNode.GetKind() = Definitions.NodeKind.Result Then
                        treeView = DirectCast(resultNode.TreeView, ResultTreeView)
                        bValid = builder.GoToItem(DirectCast(Me.CurrentOperation(), GuardedTextCommand), treeView.Context(), treeView.Command(), resultNode.GetPrefix(), resultNode.GetTag())
                    Else
                        bValid = builder.GoToItem(Nothing, Nothing, Nothing, "", Nothing)
                    End If
                End If

                ' A failure always deactivates the results window; a success deactivates it only
                ' for Activate, so with Select the user stays in the list.
                If Not bValid Then
                    Me.ResultsWindow().Deactivate()
                ElseIf action = NodeAction.Activate Then
                    Me.ResultsWindow().Deactivate()
                End If

            End If

        Catch ex As Exception
            ' Exceptions that FilterHelper judges fatal are thrown on; all others are shown
            ' through the host and go no further.
            If FilterHelper.IsFatalException(ex) Then Throw
            Me.Host().ShowException(ex, "")
        End Try

    End Sub

#End Region

#End Region

End Class
