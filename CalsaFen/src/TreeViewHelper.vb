' Builds and maintains a symbol tree of solution, configuration, platform, project, reference,
' item, control and code-element nodes inside a WinForms TreeView, and runs the tree's expand,
' collapse, selection, search and export helpers. Each public Build... method first makes sure its
' ancestor chain exists by calling a lower-level Build... method, then calls AddNode with one
' INodeBuilder. AddNode maps the builder's type to a node kind and asks a matching Get...NodeInfo
' helper for the key, text and image indexes. A direct child that already carries the key is
' reused, so calling the Build methods again extends the existing tree instead of duplicating
' nodes. BeginUpdate and EndUpdate are paired under the updateUI flag so batched changes repaint
' once, and CheckedTreeView trees get extra check-state upkeep on insert and removal.
Option Strict On
Option Explicit On

Imports System.IO
Imports EnvDTE

''' <summary>
''' Holds only Shared members, and the private constructor below keeps it from being instantiated,
''' so every call goes through the class name.
''' </summary>
Friend Class TreeViewHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Dispatches a command name to the matching expand or collapse routine. Names not listed in
    ''' the Select are ignored, so the enabled state has to come from CanExecuteTreeCommand.
    ''' ID_EXPAND_WITH_SUBNODES expands the selected node and all of its descendants with no depth
    ''' limit (-1) and batches its own repaint. The two all-nodes commands work from the roots and
    ''' do not depend on the selection.
    ''' </summary>
    Friend Shared Sub ExecuteTreeCommand(ByVal host As AddInHost, _
                                         ByVal commandName As String, _
                                         ByVal tree As TreeView)
        Select Case commandName
            Case "ID_EXPAND"
                ExpandSelectedNode(host, tree)
            Case "ID_EXPAND_WITH_SUBNODES"
                ' ExpandNodeRecursive also does nothing for a Nothing node, so with no selection
                ' this command is a no-op.
                If tree.SelectedNode IsNot Nothing Then
                    ExpandNodeRecursive(host, tree.SelectedNode, Definitions.InsertScope.TrueValue, -1)
                End If
            Case "ID_COLLAPSE"
                CollapseSelectedNode(host, tree)
            Case "ID_EXPAND_ALL_NODES"
                ExpandAllNodes(host, tree, Definitions.InsertScope.TrueValue)
            Case "ID_COLLAPSE_ALL_NODES"
                CollapseAllNodes(host, tree, Definitions.InsertScope.TrueValue)
        End Select
    End Sub

    ''' <summary>
    ''' Reports whether a command is enabled for the current selection. The function's return
    ''' variable starts as False, so each case only has to set True. ID_EXPAND is enabled only for a
    ''' selected node that has at least one child and is collapsed, and ID_COLLAPSE only for one
    ''' that is expanded. Unlisted commands fall back to baseQueryStatus, so the caller's own status
    ''' decides for them.
    ''' </summary>
    Friend Shared Function CanExecuteTreeCommand(ByVal commandName As String, _
                                                 ByVal tree As TreeView, _
                                                 ByVal baseQueryStatus As Boolean) As Boolean
        ' Read once up front and may be Nothing, which each node-dependent case tests before using
        ' it; tree itself must not be Nothing, or this read throws.
        Dim node As TreeNode = tree.SelectedNode

        Select Case commandName
            Case "ID_EXPAND"
                If node IsNot Nothing Then
                    If node.Nodes.Count > 0 AndAlso _
                       Not node.IsExpanded Then
                        CanExecuteTreeCommand = True
                    End If
                End If
            ' Enabled for any selected node with children, expanded or not, because the recursive
            ' expand also opens descendants that are still collapsed under an open node.
            Case "ID_EXPAND_WITH_SUBNODES"
                If node IsNot Nothing Then
                    If node.Nodes.Count > 0 Then
                        CanExecuteTreeCommand = True
                    End If
                End If
            Case "ID_COLLAPSE"
                If node IsNot Nothing Then
                    If node.Nodes.Count > 0 AndAlso _
                       node.IsExpanded Then
                        CanExecuteTreeCommand = True
                    End If
                End If
            ' The whole-tree commands stay enabled even on an empty tree; their loops then run
            ' zero times and SelectFirstNodeWithUpdate skips the selection.
            Case "ID_EXPAND_ALL_NODES"
                CanExecuteTreeCommand = True
            Case "ID_COLLAPSE_ALL_NODES"
                CanExecuteTreeCommand = True
            Case Else
                CanExecuteTreeCommand = baseQueryStatus
        End Select
    End Function

    ' Gets the node for the item whose coordinates are x, y.
    ' Returns Nothing if mouse pointer is not on a node.
    Friend Shared Function GetNodeAtPoint(ByVal tree As TreeView, _
                                          ByVal x As Integer, _
                                          ByVal y As Integer) As TreeNode

        Dim hitTestInfo As TreeViewHitTestInfo = tree.HitTest(x, y)
        ' Only the plus/minus glyph, the empty area and the space right of the label count as a
        ' miss. A hit on the label, the icon or any other part of a row returns that row's node.
        Select Case hitTestInfo.Location
            Case TreeViewHitTestLocations.None, _
                 TreeViewHitTestLocations.RightOfLabel, _
                 TreeViewHitTestLocations.PlusMinus
                GetNodeAtPoint = Nothing
            Case Else
                GetNodeAtPoint = hitTestInfo.Node
        End Select
    End Function

    ' Gets the node for the item whose coordinates are in the point param.
    ' Returns Nothing if mouse pointer is not on a node.
    Friend Shared Function GetNodeAtLocation(ByVal tree As TreeView, _
                                             ByVal pt As Point) As TreeNode
        ' Overload for callers that hold a Point, so they need not split it into coordinates
        ' themselves.
        GetNodeAtLocation = GetNodeAtPoint(tree, pt.X, pt.Y)
    End Function

    ''' <summary>
    ''' Removes node and then prunes each ancestor that is left without children, walking upward
    ''' until it reaches a parent that still has children or the root level. Example: with root A
    ''' &gt; B &gt; C where each has one child, removing C empties B, so B is removed. That empties
    ''' A, so A is removed, and the loop exits because A has no parent. When the walk stops at a
    ''' parent that still has children, the sibling recorded before the last removal is selected.
    ''' </summary>
    Friend Shared Sub RemoveNodeAndSelectNeighbor(ByVal tree As TreeView, _
                                                  ByVal node As TreeNode)

        Try
            ' All removals and the selection change happen inside one BeginUpdate so the tree
            ' repaints once.
            tree.BeginUpdate()

            Dim parent As TreeNode
            ' Each pass removes one node, and the loop goes round again only when that removal
            ' left its parent empty, so it runs at most once per ancestor level.
            Do
                ' Keep a reference to the parent node
                parent = node.Parent

                ' Keep a reference to the node that will be next selected
                Dim nextNode As TreeNode = node.NextNode
                ' The following sibling is preferred, else the preceding one. Both must be read
                ' before Remove, because once the node is detached it has no siblings. Both are
                ' Nothing for an only child, which is exactly the case that continues the walk
                ' upward.
                If nextNode Is Nothing Then nextNode = node.PrevNode

                ' Remove the node
                node.Remove()

                ' Let the tree do some specific work
                If TypeOf tree Is CheckedTreeView Then
                    ' Passes the old parent so the checked view can update the ancestor state
                    ' after the child is gone; for a root-level node this argument is Nothing.
                    DirectCast(tree, CheckedTreeView).UpdateAncestorStates(parent)
                End If

                ' A root-level node was just removed, so there is nothing above it to prune, and
                ' no neighbour is selected in this case.
                If parent Is Nothing Then Exit Do

                ' The parent still has children, so pruning stops here; nextNode was captured as a
                ' sibling under this same parent.
                If parent.Nodes.Count > 0 Then
                    ' Select the next node if it exists
                    If nextNode IsNot Nothing Then
                        tree.SelectedNode = nextNode
                    End If
                    Exit Do
                Else
                    ' No more children, look at the parent node
                    node = parent
                End If
            Loop
        Finally
            ' In the Finally so the update is ended even if a removal or the checked-tree upkeep
            ' throws.
            tree.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Adds or finds the solution node directly in the tree's root collection and returns it; it
    ''' sits at the top of every chain the other Build methods create. Only the builder is
    ''' significant here: AddNode takes the Solution kind from SolutionNodeBuilder and reads key,
    ''' name and image from host.SolutionManager(). Returns Nothing when tree is Nothing or when no
    ''' solution node can be produced.
    ''' </summary>
    Friend Shared Function BuildSolutionTree(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal selectNode As Definitions.OnOffSetting, _
                                             ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        If tree IsNot Nothing Then
            ' Add the solution node
            Dim builder As New SolutionNodeBuilder(host)
            ' The three leading empty strings fill the prefix, solution configuration and solution
            ' platform slots. The empty text argument keeps AddNode from forcing the kind to Text.
            BuildSolutionTree = AddNode(host, tree, tree.Nodes, "", "", "", _
                                        Nothing, "", "", Nothing, Nothing, Nothing, Nothing, selectNode, updateUI, _
                                        "", Definitions.CommandVisibility.Default, builder, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Builds the solution &gt; project &gt; references chain for proj, then adds the node for one
    ''' reference beneath it and returns that node. The references parent comes from
    ''' BuildProjectConfigTree. If that chain cannot be built, or tree or reference is Nothing, the
    ''' result is Nothing. The reference node is keyed by the project key followed by the assembly
    ''' name, so the same reference is found again rather than added twice.
    ''' </summary>
    Friend Shared Function BuildProjectConfigurationTree(ByVal host As AddInHost, _
                                                         ByVal tree As TreeView, _
                                                         ByVal proj As ProjectInfo, _
                                                         ByVal reference As ReferenceInfo, _
                                                         ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim referencesNode As SymbolTreeNode
        Dim builder As ReferenceLookupOperation

        If tree IsNot Nothing AndAlso reference IsNot Nothing Then
            ' Add the references node
            referencesNode = BuildProjectConfigTree(host, tree, proj, updateUI)
            If referencesNode IsNot Nothing Then
                ' Add the reference node
                builder = New ReferenceLookupOperation(host, proj, reference)
                ' selectNode is always on for the reference node, so its parent references node is
                ' expanded to show it.
                BuildProjectConfigurationTree = AddNode(host, tree, referencesNode.Nodes, "", "", "", _
                                                        proj, "", "", reference, Nothing, Nothing, Nothing, _
                                                        Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                        Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the parent chain for a project item through BuildItemNodeTree, without a cached
    ''' parent. When ctrl is given, it then adds the chain of designer controls beneath the item and
    ''' returns the innermost control node. With ctrl Nothing the item node is still added, but the
    ''' function returns Nothing, because only the control branch assigns the return value.
    ''' </summary>
    Friend Shared Function BuildItemTree(ByVal host As AddInHost, _
                                         ByVal tree As TreeView, _
                                         ByVal proj As ProjectInfo, _
                                         ByVal item As ProjectItemWrapper, _
                                         ByVal ctrl As ControlWrapper, _
                                         ByVal scope As ScopeFlags, _
                                         ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim itemNode As SymbolTreeNode

        If tree IsNot Nothing AndAlso item IsNot Nothing Then
            ' Receive the ByRef parent outputs of BuildItemNodeTree; this caller does not use the
            ' parent it reports.
            Dim parentObject As Object = Nothing
            Dim parentNode As SymbolTreeNode = Nothing

            ' Add the item node
            itemNode = BuildItemNodeTree(host, tree, item, Definitions.OnOffSetting.TrueValue, updateUI, scope, _
                                         Nothing, Nothing, parentObject, parentNode)
            If itemNode IsNot Nothing AndAlso ctrl IsNot Nothing Then
                ' Add the control node
                BuildItemTree = BuildControlNode(host, tree, itemNode, proj, item, ctrl, updateUI)
            End If
        End If
    End Function

    ''' <summary>
    ''' Recursively adds a control after all of its container controls, outermost first, so each
    ''' control ends up beneath its own parent control's node. Example: for control X whose Parent()
    ''' gives P, and P's Parent() gives Nothing, the call for X first recurses for P. That adds P
    ''' under the item node and returns it, and X is then added under P. If any level returns
    ''' Nothing, the levels below it are not added and the result is Nothing.
    ''' </summary>
    Private Shared Function BuildControlNode(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal parentNode As SymbolTreeNode, _
                                             ByVal proj As ProjectInfo, _
                                             ByVal item As ProjectItemWrapper, _
                                             ByVal ctrl As ControlWrapper, _
                                             ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim builder As FindItemOperation
        Dim parentControl As ControlWrapper

        If tree IsNot Nothing AndAlso ctrl IsNot Nothing Then
            ' Add the parent controls first
            parentControl = ctrl.Parent()
            If parentControl IsNot Nothing Then
                ' parentNode is reassigned so the current control is attached to its parent
                ' control's node instead of directly to the item node.
                parentNode = BuildControlNode(host, tree, parentNode, proj, item, parentControl, updateUI)
            End If

            If parentNode IsNot Nothing Then
                ' FindItemOperation is what GetNodeKind maps to the Control kind. The key is the
                ' item key followed by the control name, looked up among parentNode's direct
                ' children only.
                builder = New FindItemOperation(host, proj, item, ctrl)
                BuildControlNode = AddNode(host, tree, parentNode.Nodes, "", "", "", _
                                           proj, "", "", Nothing, item, Nothing, ctrl, _
                                           Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                           Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same shape as BuildItemTree, but below the item node it adds a chain of code-model elements
    ''' instead of controls and returns the deepest element node. As there, the item node is still
    ''' added when element is Nothing, yet the return value stays Nothing.
    ''' </summary>
    Friend Shared Function BuildConfigurationItemTree(ByVal host As AddInHost, _
                                                      ByVal tree As TreeView, _
                                                      ByVal proj As ProjectInfo, _
                                                      ByVal item As ProjectItemWrapper, _
                                                      ByVal element As CodeModelItem, _
                                                      ByVal scope As ScopeFlags, _
                                                      ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim itemNode As SymbolTreeNode

        If tree IsNot Nothing AndAlso item IsNot Nothing Then
            Dim parentObject As Object = Nothing
            Dim parentNode As SymbolTreeNode = Nothing

            ' Add the item node
            itemNode = BuildItemNodeTree(host, tree, item, Definitions.OnOffSetting.TrueValue, updateUI, scope, _
                                         Nothing, Nothing, parentObject, parentNode)
            If itemNode IsNot Nothing AndAlso element IsNot Nothing Then
                ' Add the code element node
                BuildConfigurationItemTree = BuildCodeElementNode(host, tree, itemNode, proj, item, element, updateUI)
            End If
        End If
    End Function

    ''' <summary>
    ''' Recursively adds a code element after its enclosing elements, following GetParent until it
    ''' returns Nothing. Example: for element E whose GetParent gives C, and C's GetParent gives
    ''' Nothing, C is added under the item node and E under C. A Nothing parentNode at any level
    ''' stops the rest of the chain, and the function returns Nothing.
    ''' </summary>
    Private Shared Function BuildCodeElementNode(ByVal host As AddInHost, _
                                                 ByVal tree As TreeView, _
                                                 ByVal parentNode As SymbolTreeNode, _
                                                 ByVal proj As ProjectInfo, _
                                                 ByVal item As ProjectItemWrapper, _
                                                 ByVal element As CodeModelItem, _
                                                 ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim builder As GoToCodeElementOperation
        Dim parentElement As CodeModelItem

        If tree IsNot Nothing AndAlso element IsNot Nothing Then
            ' Add the parent code elements first
            parentElement = element.GetParent()
            If parentElement IsNot Nothing Then
                parentNode = BuildCodeElementNode(host, tree, parentNode, proj, item, parentElement, updateUI)
            End If

            If parentNode IsNot Nothing Then
                ' GoToCodeElementOperation maps to the CodeElement kind, whose key and text
                ' GetCodeElementNodeInfo derives from the element itself.
                builder = New GoToCodeElementOperation(host, proj, item, element)
                BuildCodeElementNode = AddNode(host, tree, parentNode.Nodes, "", "", "", _
                                               proj, "", "", Nothing, item, element, Nothing, _
                                               Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                               Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Ensures the solution node exists and adds the child built with ReferencesNodeBuilder, which
    ''' GetNodeKind maps to the BuildConfigurations kind. That child is keyed by the fixed string
    ''' Build_Configurations, so a solution node has at most one. BuildSearchTree hangs
    ''' configuration nodes beneath it.
    ''' </summary>
    Friend Shared Function BuildSolutionRoot(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim solutionNode As SymbolTreeNode

        If tree IsNot Nothing Then
            ' Start with adding the solution node
            solutionNode = BuildSolutionTree(host, tree, Definitions.OnOffSetting.TrueValue, updateUI)
            If solutionNode IsNot Nothing Then
                Dim builder As New ReferencesNodeBuilder(host)
                BuildSolutionRoot = AddNode(host, tree, solutionNode.Nodes, "", "", "", _
                                            Nothing, "", "", Nothing, Nothing, Nothing, Nothing, _
                                            Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                            Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one solution-configuration node under the node from BuildSolutionRoot and returns it.
    ''' configurationName goes into AddNode's solutionConfiguration slot, where
    ''' GetBuildConfigurationNodeInfo uses it both as the text and in the key; for example, Debug
    ''' gives key Build_Configuration_Debug. An empty name returns Nothing before anything is built,
    ''' not even the solution node.
    ''' </summary>
    Friend Shared Function BuildSearchTree(ByVal host As AddInHost, _
                                           ByVal tree As TreeView, _
                                           ByVal configurationName As String, _
                                           ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim rootNode As SymbolTreeNode

        If tree IsNot Nothing AndAlso configurationName <> "" Then
            rootNode = BuildSolutionRoot(host, tree, updateUI)
            If rootNode IsNot Nothing Then
                Dim builder As New SearchNodeBuilder(host, configurationName)
                BuildSearchTree = AddNode(host, tree, rootNode.Nodes, "", configurationName, "", _
                                          Nothing, "", "", Nothing, Nothing, Nothing, Nothing, _
                                          Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                          Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Platform counterpart of BuildSolutionRoot: the ProjectsNodeBuilder child is mapped to the
    ''' BuildPlatforms kind and keyed Build_Platforms, so a solution node has at most one.
    ''' </summary>
    Friend Shared Function BuildProjectsTree(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim solutionNode As SymbolTreeNode

        If tree IsNot Nothing Then
            ' Start with adding the solution node
            solutionNode = BuildSolutionTree(host, tree, Definitions.OnOffSetting.TrueValue, updateUI)
            If solutionNode IsNot Nothing Then
                Dim builder As New ProjectsNodeBuilder(host)
                BuildProjectsTree = AddNode(host, tree, solutionNode.Nodes, "", "", "", _
                                            Nothing, "", "", Nothing, Nothing, Nothing, Nothing, _
                                            Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                            Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one solution-platform node under the BuildPlatforms node and returns it. platformName
    ''' travels in AddNode's solutionPlatform slot, giving the text platformName and the key
    ''' Build_Platform_ followed by the name, such as Build_Platform_x86. An empty name builds
    ''' nothing.
    ''' </summary>
    Friend Shared Function BuildFilteredTree(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal platformName As String, _
                                             ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim rootNode As SymbolTreeNode

        If tree IsNot Nothing AndAlso platformName <> "" Then
            rootNode = BuildProjectsTree(host, tree, updateUI)
            If rootNode IsNot Nothing Then
                Dim builder As New FilteredNodeBuilder(host, platformName)
                BuildFilteredTree = AddNode(host, tree, rootNode.Nodes, "", "", platformName, _
                                            Nothing, "", "", Nothing, Nothing, Nothing, Nothing, _
                                            Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                            Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Ensures the project node, with its parent projects and the solution node, and adds a
    ''' ProjectFolderBuilder child. That child is mapped to ProjectConfigurationNames and keyed with
    ''' the project key plus _Build_Configuration_Names. BuildNamedProjectTree places the individual
    ''' configuration names below it.
    ''' </summary>
    Friend Shared Function BuildProjectFolderTree(ByVal host As AddInHost, _
                                                  ByVal tree As TreeView, _
                                                  ByVal proj As ProjectInfo, _
                                                  ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim projectNode As SymbolTreeNode
        Dim builder As ProjectFolderBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            ' Start with adding the project node
            projectNode = BuildNodeTree(host, tree, proj, Definitions.OnOffSetting.TrueValue, updateUI)
            If projectNode IsNot Nothing Then
                builder = New ProjectFolderBuilder(host, proj)
                BuildProjectFolderTree = AddNode(host, tree, projectNode.Nodes, "", "", "", _
                                                 proj, "", "", Nothing, Nothing, Nothing, Nothing, _
                                                 Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                 Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one project configuration-name node below the node from BuildProjectFolderTree. Unlike
    ''' BuildSearchTree, the empty-name test comes after the parent chain is built, so the project
    ''' and folder nodes are still created and only this last node is skipped. Example: project key
    ''' P and name Release give key P_Build_Configuration_Name_Release and text Release.
    ''' </summary>
    Friend Shared Function BuildNamedProjectTree(ByVal host As AddInHost, _
                                                 ByVal tree As TreeView, _
                                                 ByVal proj As ProjectInfo, _
                                                 ByVal configurationName As String, _
                                                 ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim folderNode As SymbolTreeNode
        Dim builder As NamedProjectBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            folderNode = BuildProjectFolderTree(host, tree, proj, updateUI)
            If folderNode IsNot Nothing AndAlso configurationName <> "" Then
                builder = New NamedProjectBuilder(host, proj, configurationName)
                BuildNamedProjectTree = AddNode(host, tree, folderNode.Nodes, "", "", "", _
                                                proj, configurationName, "", Nothing, Nothing, Nothing, Nothing, _
                                                Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Platform counterpart of BuildProjectFolderTree: the ProjectFilesBuilder child becomes a
    ''' ProjectPlatformNames node keyed with the project key plus _Build_Platform_Names.
    ''' </summary>
    Friend Shared Function BuildProjectFilesTree(ByVal host As AddInHost, _
                                                 ByVal tree As TreeView, _
                                                 ByVal proj As ProjectInfo, _
                                                 ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim projectNode As SymbolTreeNode
        Dim builder As ProjectFilesBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            ' Start with adding the project node
            projectNode = BuildNodeTree(host, tree, proj, Definitions.OnOffSetting.TrueValue, updateUI)
            If projectNode IsNot Nothing Then
                builder = New ProjectFilesBuilder(host, proj)
                BuildProjectFilesTree = AddNode(host, tree, projectNode.Nodes, "", "", "", _
                                                proj, "", "", Nothing, Nothing, Nothing, Nothing, _
                                                Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one project platform-name node below the node from BuildProjectFilesTree. As in
    ''' BuildNamedProjectTree, the parents are built first and an empty platformName skips only this
    ''' node. The name goes into AddNode's projectPlatform slot; for project key P it gives key
    ''' P_Build_Platform_Name_ followed by the name.
    ''' </summary>
    Friend Shared Function BuildProjectNamedTree(ByVal host As AddInHost, _
                                                 ByVal tree As TreeView, _
                                                 ByVal proj As ProjectInfo, _
                                                 ByVal platformName As String, _
                                                 ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim filesNode As SymbolTreeNode
        Dim builder As ProjectNamedBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            filesNode = BuildProjectFilesTree(host, tree, proj, updateUI)
            If filesNode IsNot Nothing AndAlso platformName <> "" Then
                builder = New ProjectNamedBuilder(host, proj, platformName)
                BuildProjectNamedTree = AddNode(host, tree, filesNode.Nodes, "", "", "", _
                                                proj, "", platformName, Nothing, Nothing, Nothing, Nothing, _
                                                Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds the ProjectRootBuilder child of the project node, mapped to ProjectConfigurations and
    ''' keyed with the project key plus _Build_Configurations; BuildProjectPairTree places
    ''' configuration/platform pairs under it.
    ''' </summary>
    Friend Shared Function BuildProjectRootTree(ByVal host As AddInHost, _
                                                ByVal tree As TreeView, _
                                                ByVal proj As ProjectInfo, _
                                                ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim projectNode As SymbolTreeNode
        Dim builder As ProjectRootBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            ' Start with adding the project node
            projectNode = BuildNodeTree(host, tree, proj, Definitions.OnOffSetting.TrueValue, updateUI)
            If projectNode IsNot Nothing Then
                builder = New ProjectRootBuilder(host, proj)
                BuildProjectRootTree = AddNode(host, tree, projectNode.Nodes, "", "", "", _
                                               proj, "", "", Nothing, Nothing, Nothing, Nothing, _
                                               Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                               Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one node for a configuration/platform pair below the node from BuildProjectRootTree.
    ''' Both names must be non-empty for this node; if either is empty, the parent chain is still
    ''' built. Example: project key P with Debug and x64 gives key P_Build_Configuration_Debug_x64
    ''' and text Debug / x64.
    ''' </summary>
    Friend Shared Function BuildProjectPairTree(ByVal host As AddInHost, _
                                                ByVal tree As TreeView, _
                                                ByVal proj As ProjectInfo, _
                                                ByVal configurationName As String, _
                                                ByVal platformName As String, _
                                                ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim rootNode As SymbolTreeNode
        Dim builder As ProjectPairBuilder

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            rootNode = BuildProjectRootTree(host, tree, proj, updateUI)
            ' And rather than AndAlso evaluates both comparisons, which has no side effect here
            ' because both are plain string tests.
            If rootNode IsNot Nothing AndAlso (Not (configurationName = "") And Not (platformName = "")) Then
                builder = New ProjectPairBuilder(host, proj, configurationName, platformName)
                BuildProjectPairTree = AddNode(host, tree, rootNode.Nodes, "", "", "", _
                                               proj, configurationName, platformName, Nothing, Nothing, Nothing, Nothing, _
                                               Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                               Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Ensures the project node and adds its references child through FindReferencesOperation,
    ''' which GetNodeKind maps to the References kind. The child is keyed with the project key plus
    ''' _References and has the fixed text References. BuildProjectConfigurationTree uses the
    ''' returned node as the parent of individual references.
    ''' </summary>
    Friend Shared Function BuildProjectConfigTree(ByVal host As AddInHost, _
                                                  ByVal tree As TreeView, _
                                                  ByVal proj As ProjectInfo, _
                                                  ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        Dim projectNode As SymbolTreeNode
        Dim builder As FindReferencesOperation

        If tree IsNot Nothing AndAlso proj IsNot Nothing Then
            ' Start with adding the project node
            projectNode = BuildNodeTree(host, tree, proj, Definitions.OnOffSetting.TrueValue, updateUI)
            If projectNode IsNot Nothing Then
                ' Add the references node
                builder = New FindReferencesOperation(host, proj)
                BuildProjectConfigTree = AddNode(host, tree, projectNode.Nodes, "", "", "", _
                                                 proj, "", "", Nothing, Nothing, Nothing, Nothing, _
                                                 Definitions.OnOffSetting.TrueValue, updateUI, "", _
                                                 Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the node for proj under the node of its parent project, recursing until it reaches a
    ''' project with no parent, whose node goes under the solution node. Example: for project C
    ''' nested in B nested in A, the recursion adds the solution, then A, then B under A, and
    ''' finally C under B. If no solution node can be made, the top project goes straight into the
    ''' tree's root collection. If a parent project's node cannot be built, nodes stays Nothing and
    ''' the function returns Nothing.
    ''' </summary>
    Friend Shared Function BuildNodeTree(ByVal host As AddInHost, _
                                         ByVal tree As TreeView, _
                                         ByVal proj As ProjectInfo, _
                                         ByVal selectNode As Definitions.OnOffSetting, _
                                         ByVal updateUI As Definitions.InsertScope) As SymbolTreeNode
        ' Stays Nothing when proj is Nothing, which skips the add below and makes the function
        ' return Nothing.
        Dim nodes As TreeNodeCollection = Nothing
        Dim parentProject As ProjectInfo
        Dim builder As ProjectNodeBuilder
        Dim result As SymbolTreeNode = Nothing

        If tree IsNot Nothing Then
            If proj IsNot Nothing Then
                ' The same selectNode and updateUI flags are passed up the whole chain, so with
                ' selectNode on, every ancestor added on the way is expanded to show its new
                ' child.
                parentProject = proj.GetParentProject()
                If parentProject IsNot Nothing Then
                    ' Add the parent project node
                    result = BuildNodeTree(host, tree, parentProject, selectNode, updateUI)
                    If result IsNot Nothing Then
                        nodes = result.Nodes
                    End If
                Else
                    ' Add the solution node
                    result = BuildSolutionTree(host, tree, selectNode, updateUI)
                    ' The root collection is used only when no solution node could be produced,
                    ' such as when the host has no solution manager.
                    If result Is Nothing Then
                        nodes = tree.Nodes
                    Else
                        nodes = result.Nodes
                    End If
                End If
            End If

            If nodes IsNot Nothing Then
                ' Add the project node
                builder = New ProjectNodeBuilder(host, proj)
                ' result is overwritten here; the parent or solution node found above is needed
                ' only for its Nodes collection.
                result = AddNode(host, tree, nodes, "", "", "", _
                                 proj, "", "", Nothing, Nothing, Nothing, Nothing, selectNode, updateUI, "", _
                                 Definitions.CommandVisibility.Default, builder, Nothing)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the node of a project item beneath the node of its parent object. That parent is
    ''' either a project, built with BuildNodeTree, or another item, built by recursion, so nested
    ''' items appear in their containment order. cachedParent and cachedParentNode let a caller skip
    ''' the rebuild when it already holds the node for this item's parent. The ByRef parentObject
    ''' and parentNode report the parent used here, so the caller can pass them back as the cache
    ''' for a sibling item. Returns Nothing when the item has no project or parent, or when the
    ''' parent node cannot be built.
    ''' </summary>
    Friend Shared Function BuildItemNodeTree(ByVal host As AddInHost, _
                                             ByVal tree As TreeView, _
                                             ByVal item As ProjectItemWrapper, _
                                             ByVal selectNode As Definitions.OnOffSetting, _
                                             ByVal updateUI As Definitions.InsertScope, _
                                             ByVal scope As ScopeFlags, _
                                             ByVal cachedParent As Object, _
                                             ByVal cachedParentNode As SymbolTreeNode, _
                                             ByRef parentObject As Object, _
                                             ByRef parentNode As SymbolTreeNode) As SymbolTreeNode
        Dim found As Boolean
        Dim itemProject As ProjectInfo
        ' Receive the nested call's parent outputs. Only the immediate parent is reported to this
        ' method's caller, so these values are not passed on.
        Dim innerParentObject As Object = Nothing
        Dim innerParentNode As SymbolTreeNode = Nothing
        Dim parent As Object
        Dim parentProject As ProjectInfo
        Dim parentItem As ProjectItemWrapper
        Dim parentTreeNode As SymbolTreeNode = Nothing
        Dim builder As SelectOperation
        Dim result As SymbolTreeNode = Nothing

        If tree IsNot Nothing AndAlso item IsNot Nothing Then
            itemProject = item.Project()
            If itemProject IsNot Nothing Then
                parent = item.ParentObject()
                If parent IsNot Nothing Then
                    found = False
                    ' Matched by reference identity, so the cache hits only when ParentObject
                    ' returns the very same instance; on a hit the whole ancestor rebuild is
                    ' skipped.
                    If cachedParent IsNot Nothing AndAlso parent Is cachedParent Then
                        parentTreeNode = cachedParentNode
                        found = True
                    End If

                    If Not found Then
                        ' A parent that is neither a Project nor a ProjectItem matches no branch
                        ' and leaves parentTreeNode Nothing, so no node is added for the item.
                        If TypeOf parent Is Project Then
                            ' Add the project node
                            parentProject = New ProjectInfo(host, DirectCast(parent, Project), itemProject.ParentProject())
                            ' The parent project is wrapped together with the item's project's
                            ' parent project, and its node is found or built along with every
                            ' ancestor and the solution node.
                            parentTreeNode = BuildNodeTree(host, tree, parentProject, selectNode, updateUI)
                        ElseIf TypeOf parent Is ProjectItem Then
                            ' Add the parent item node
                            parentItem = New ProjectItemWrapper(host, DirectCast(parent, ProjectItem), itemProject, Nothing, Nothing)
                            ' The cache is passed down, so the recursion also stops early when a
                            ' higher ancestor is the cached parent.
                            parentTreeNode = BuildItemNodeTree(host, tree, parentItem, selectNode, updateUI, scope, _
                                                               cachedParent, cachedParentNode, innerParentObject, innerParentNode)
                        End If
                    End If

                    ' Set whenever the item has a parent, whether or not that parent's node could
                    ' be built.
                    parentObject = parent
                    parentNode = parentTreeNode

                    If parentTreeNode IsNot Nothing Then
                        ' Add the item node
                        builder = New SelectOperation(host, itemProject, item, scope)
                        result = AddNode(host, tree, parentTreeNode.Nodes, "", "", "", _
                                         itemProject, "", "", Nothing, item, Nothing, Nothing, selectNode, updateUI, "", _
                                         Definitions.CommandVisibility.Default, builder, Nothing)
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Maps the concrete builder type to the node kind that decides, in AddNode, which
    ''' Get...NodeInfo helper supplies key, text and images. Two builders need extra data:
    ''' ProjectNodeBuilder needs proj and SelectOperation needs item. Both of them yield
    ''' WebProjectOrItem instead of their usual kind for solution-items or miscellaneous-files
    ''' entries. An unmatched builder, or a missing proj or item in those two cases, leaves None,
    ''' and AddNode then adds nothing.
    ''' </summary>
    Private Shared Function GetNodeKind(ByVal builder As INodeBuilder, _
                                        ByVal proj As ProjectInfo, _
                                        ByVal item As ProjectItemWrapper) As Definitions.NodeKind
        Dim kind As Definitions.NodeKind = Definitions.NodeKind.None

        If builder IsNot Nothing Then
            If TypeOf builder Is SolutionNodeBuilder Then
                kind = Definitions.NodeKind.Solution
            ElseIf TypeOf builder Is ReferencesNodeBuilder Then
                kind = Definitions.NodeKind.BuildConfigurations
            ElseIf TypeOf builder Is SearchNodeBuilder Then
                kind = Definitions.NodeKind.BuildConfiguration
            ElseIf TypeOf builder Is ProjectsNodeBuilder Then
                kind = Definitions.NodeKind.BuildPlatforms
            ElseIf TypeOf builder Is FilteredNodeBuilder Then
                kind = Definitions.NodeKind.BuildPlatform
            ElseIf TypeOf builder Is ProjectNodeBuilder Then
                If proj IsNot Nothing Then
                    If proj.IsSolutionItemsOrMiscFiles() Then
                        kind = Definitions.NodeKind.WebProjectOrItem
                    Else
                        kind = Definitions.NodeKind.Project
                    End If
                End If
            ElseIf TypeOf builder Is ProjectFolderBuilder Then
                kind = Definitions.NodeKind.ProjectConfigurationNames
            ElseIf TypeOf builder Is NamedProjectBuilder Then
                kind = Definitions.NodeKind.ProjectConfigurationName
            ElseIf TypeOf builder Is ProjectFilesBuilder Then
                kind = Definitions.NodeKind.ProjectPlatformNames
            ElseIf TypeOf builder Is ProjectNamedBuilder Then
                kind = Definitions.NodeKind.ProjectPlatformName
            ElseIf TypeOf builder Is ProjectRootBuilder Then
                kind = Definitions.NodeKind.ProjectConfigurations
            ElseIf TypeOf builder Is ProjectPairBuilder Then
                kind = Definitions.NodeKind.ProjectConfiguration
            ElseIf TypeOf builder Is FindReferencesOperation Then
                kind = Definitions.NodeKind.References
            ElseIf TypeOf builder Is ReferenceLookupOperation Then
                kind = Definitions.NodeKind.Reference
            ElseIf TypeOf builder Is SelectOperation Then
                If item IsNot Nothing Then
                    If item.IsSolutionItemsOrMiscFiles() Then
                        kind = Definitions.NodeKind.WebProjectOrItem
                    Else
                        kind = Definitions.NodeKind.ProjectItem
                    End If
                End If
            ElseIf TypeOf builder Is FindItemOperation Then
                kind = Definitions.NodeKind.Control
            ElseIf TypeOf builder Is GoToCodeElementOperation Then
                kind = Definitions.NodeKind.CodeElement
            End If
        End If

        Return kind
    End Function

    ''' <summary>
    ''' Central insert routine used by every Build method. It chooses a node kind and lets the
    ''' matching helper compute the key, text and image indexes and look for an existing direct
    ''' child with that key. It then either returns the existing node or creates and appends a new
    ''' SymbolTreeNode. Most parameters carry data for just one kind, such as solutionConfiguration
    ''' for BuildConfiguration or ctrl for Control, and the Build methods pass empty strings or
    ''' Nothing for the rest. Returns Nothing when tree or builder is Nothing, or when nothing was
    ''' found and the helper produced no text.
    ''' </summary>
    Friend Shared Function AddNode(ByVal host As AddInHost, _
                                   ByVal tree As TreeView, _
                                   ByVal nodes As TreeNodeCollection, _
                                   ByVal prefix As String, _
                                   ByVal solutionConfiguration As String, _
                                   ByVal solutionPlatform As String, _
                                   ByVal proj As ProjectInfo, _
                                   ByVal projectConfiguration As String, _
                                   ByVal projectPlatform As String, _
                                   ByVal reference As ReferenceInfo, _
                                   ByVal item As ProjectItemWrapper, _
                                   ByVal element As CodeModelItem, _
                                   ByVal ctrl As ControlWrapper, _
                                   ByVal selectNode As Definitions.OnOffSetting, _
                                   ByVal updateUI As Definitions.InsertScope, _
                                   ByVal text As String, _
                                   ByVal visibility As Definitions.CommandVisibility, _
                                   ByVal builder As INodeBuilder, _
                                   ByVal data As Object) As SymbolTreeNode
        Dim checkedTree As CheckedTreeView
        Dim nodeKind As Definitions.NodeKind
        Dim imageIndex As Integer
        Dim selectedImageIndex As Integer
        Dim existingNode As SymbolTreeNode = Nothing
        Dim newNode As SymbolTreeNode = Nothing
        Dim parentNode As TreeNode
        Dim key As String = Nothing
        Dim nodeText As String = Nothing

        If tree IsNot Nothing AndAlso builder IsNot Nothing Then
            ' Non-empty text forces a plain text node whatever the builder is. Such nodes get no
            ' key and skip the existing-child lookup, so each call appends a new one.
            If text <> "" Then
                nodeKind = Definitions.NodeKind.Text
            Else
                nodeKind = GetNodeKind(builder, proj, item)
            End If

            ' Each helper writes key, nodeText, imageIndex, selectedImageIndex and existingNode
            ' through ByRef. A kind with no case here, None included, leaves nodeText Nothing, so
            ' nothing is created.
            Select Case nodeKind
                Case Definitions.NodeKind.Solution
                    ' The solution helper receives only the solution manager, not the host, and
                    ' does nothing if the host returns no manager.
                    GetSolutionNodeInfo(host.SolutionManager(), nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.BuildConfigurations
                    GetBuildConfigurationsNodeInfo(host, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.BuildConfiguration
                    GetBuildConfigurationNodeInfo(solutionConfiguration, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.BuildPlatforms
                    GetBuildPlatformsNodeInfo(host, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.BuildPlatform
                    GetBuildPlatformNodeInfo(solutionPlatform, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.Project
                    GetProjectNodeInfo(proj, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectConfigurationNames
                    GetProjectConfigurationNamesNodeInfo(host, proj, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectConfigurationName
                    GetProjectConfigurationNameNodeInfo(proj, projectConfiguration, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectPlatformNames
                    GetProjectPlatformNamesNodeInfo(host, proj, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectPlatformName
                    GetProjectPlatformNameNodeInfo(proj, projectPlatform, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectConfigurations
                    GetProjectConfigurationsNodeInfo(host, proj, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectConfiguration
                    GetProjectConfigurationPairNodeInfo(proj, projectConfiguration, projectPlatform, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.References
                    GetReferencesNodeInfo(proj, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.Reference
                    GetReferenceNodeInfo(proj, reference, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.WebProjectOrItem
                    GetProjectOrItemNodeInfo(proj, item, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.ProjectItem
                    GetItemNodeInfo(item, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.CodeElement
                    GetCodeElementNodeInfo(element, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.Control
                    GetControlNodeInfo(host, item, ctrl, nodes, key, nodeText, imageIndex, selectedImageIndex, existingNode)
                Case Definitions.NodeKind.Text
                    GetTextNodeInfo(text, visibility, nodeText, imageIndex, selectedImageIndex)
            End Select

            ' An existing node is returned as it is: no expansion, scrolling or check-state change
            ' is applied to it, even with selectNode on.
            If existingNode IsNot Nothing Then
                newNode = existingNode
            ElseIf nodeText <> "" Then
                ' VB treats Nothing as equal to an empty string, so the test above also rejects a
                ' helper that set no text. prefix and data are handed to the node as given, and
                ' key stays Nothing for text nodes.
                newNode = New SymbolTreeNode(nodeText, prefix, imageIndex, selectedImageIndex, nodeKind, key, builder, data)

                ' BeginUpdate needs both flags, and the matching EndUpdate sits inside the
                ' selectNode branch and repeats the updateUI test, so the two calls line up.
                If updateUI = Definitions.InsertScope.TrueValue AndAlso selectNode = Definitions.OnOffSetting.TrueValue Then
                    tree.BeginUpdate()
                End If

                ' The node is appended at the end of the collection; no sorting or positioning is
                ' done here.
                nodes.Add(newNode)

                ' Let the tree do some specific work
                If TypeOf tree Is CheckedTreeView Then
                    checkedTree = DirectCast(tree, CheckedTreeView)
                    ' In a CheckedTreeView each newly inserted node is unchecked straight after it
                    ' is added.
                    checkedTree.UncheckNode(newNode, Definitions.InsertScope.FalseValue)
                End If

                ' With selectNode on, the new node's parent is expanded so the node becomes
                ' reachable, and the tree's first root node is scrolled into view. SelectedNode
                ' itself is not changed here. When GetParentItem returns Nothing, both of these
                ' steps are skipped.
                If selectNode = Definitions.OnOffSetting.TrueValue Then
                    parentNode = newNode.GetParentItem()
                    If parentNode IsNot Nothing Then
                        If Not parentNode.IsExpanded Then
                            parentNode.Expand()
                        End If
                        EnsureNodeVisible(tree, tree.Nodes(0))
                    End If

                    If updateUI = Definitions.InsertScope.TrueValue Then
                        tree.EndUpdate()
                    End If
                End If
            End If
        End If

        Return newNode
    End Function

    ''' <summary>
    ''' Solution node: key, name and image index all come from the solution manager, and the normal
    ''' and selected images are the same. With no solution manager, every output stays unset and
    ''' AddNode adds nothing.
    ''' </summary>
    Private Shared Sub GetSolutionNodeInfo(ByVal solutionMgr As SolutionManager, _
                                           ByVal nodes As TreeNodeCollection, _
                                           ByRef key As String, _
                                           ByRef nodeText As String, _
                                           ByRef imageIndex As Integer, _
                                           ByRef selectedImageIndex As Integer, _
                                           ByRef existingNode As SymbolTreeNode)
        If solutionMgr IsNot Nothing Then
            key = solutionMgr.GetSolutionKey()
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = solutionMgr.GetSolutionName()
                imageIndex = solutionMgr.SolutionKindValue()
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Solution-level node keyed by a fixed string, so at most one is found among a given parent's
    ''' children. Its text is the resource string fetched through host.GetString, and its image
    ''' index is the fixed value 52 for both states.
    ''' </summary>
    Private Shared Sub GetBuildConfigurationsNodeInfo(ByVal host As AddInHost, _
                                                      ByVal nodes As TreeNodeCollection, _
                                                      ByRef key As String, _
                                                      ByRef nodeText As String, _
                                                      ByRef imageIndex As Integer, _
                                                      ByRef selectedImageIndex As Integer, _
                                                      ByRef existingNode As SymbolTreeNode)
        key = "Build_Configurations"
        existingNode = FindChildByKey(nodes, key)
        If existingNode Is Nothing Then
            nodeText = host.GetString("TextBuildConfigurationNames")
            imageIndex = 52
            selectedImageIndex = imageIndex
        End If
    End Sub

    ''' <summary>
    ''' One node per configuration name: the key is Build_Configuration_ followed by the name, so
    ''' Release gives Build_Configuration_Release, and the name itself is the text.
    ''' </summary>
    Private Shared Sub GetBuildConfigurationNodeInfo(ByVal configurationName As String, _
                                                     ByVal nodes As TreeNodeCollection, _
                                                     ByRef key As String, _
                                                     ByRef nodeText As String, _
                                                     ByRef imageIndex As Integer, _
                                                     ByRef selectedImageIndex As Integer, _
                                                     ByRef existingNode As SymbolTreeNode)
        key = "Build_Configuration_" & configurationName
        existingNode = FindChildByKey(nodes, key)
        If existingNode Is Nothing Then
            nodeText = configurationName
            imageIndex = 53
            selectedImageIndex = imageIndex
        End If
    End Sub

    ''' <summary>
    ''' Platform counterpart of GetBuildConfigurationsNodeInfo, with its own fixed key, resource
    ''' string and image index.
    ''' </summary>
    Private Shared Sub GetBuildPlatformsNodeInfo(ByVal host As AddInHost, _
                                                 ByVal nodes As TreeNodeCollection, _
                                                 ByRef key As String, _
                                                 ByRef nodeText As String, _
                                                 ByRef imageIndex As Integer, _
                                                 ByRef selectedImageIndex As Integer, _
                                                 ByRef existingNode As SymbolTreeNode)
        key = "Build_Platforms"
        existingNode = FindChildByKey(nodes, key)
        If existingNode Is Nothing Then
            nodeText = host.GetString("TextBuildPlatformNames")
            imageIndex = 54
            selectedImageIndex = imageIndex
        End If
    End Sub

    ''' <summary>
    ''' One node per platform name, keyed Build_Platform_ followed by the name and showing the name
    ''' as its text.
    ''' </summary>
    Private Shared Sub GetBuildPlatformNodeInfo(ByVal platformName As String, _
                                                ByVal nodes As TreeNodeCollection, _
                                                ByRef key As String, _
                                                ByRef nodeText As String, _
                                                ByRef imageIndex As Integer, _
                                                ByRef selectedImageIndex As Integer, _
                                                ByRef existingNode As SymbolTreeNode)
        key = "Build_Platform_" & platformName
        existingNode = FindChildByKey(nodes, key)
        If existingNode Is Nothing Then
            nodeText = platformName
            imageIndex = 55
            selectedImageIndex = imageIndex
        End If
    End Sub

    ''' <summary>
    ''' Project node: the key comes from ProjectKeyName, the text from ProjectName, and the image
    ''' index from GetFrameworkCode, which is used for both states.
    ''' </summary>
    Private Shared Sub GetProjectNodeInfo(ByVal proj As ProjectInfo, _
                                          ByVal nodes As TreeNodeCollection, _
                                          ByRef key As String, _
                                          ByRef nodeText As String, _
                                          ByRef imageIndex As Integer, _
                                          ByRef selectedImageIndex As Integer, _
                                          ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName()
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = proj.ProjectName()
                imageIndex = proj.GetFrameworkCode()
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The project key prefix keeps each project's configuration-names node apart from the
    ''' solution-level one and from other projects'. Text and image are the same as for the
    ''' solution-level configuration-names node.
    ''' </summary>
    Private Shared Sub GetProjectConfigurationNamesNodeInfo(ByVal host As AddInHost, _
                                                            ByVal proj As ProjectInfo, _
                                                            ByVal nodes As TreeNodeCollection, _
                                                            ByRef key As String, _
                                                            ByRef nodeText As String, _
                                                            ByRef imageIndex As Integer, _
                                                            ByRef selectedImageIndex As Integer, _
                                                            ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Configuration_Names"
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = host.GetString("TextBuildConfigurationNames")
                imageIndex = 52
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key joins the project key, _Build_Configuration_Name_ and the name, so the same
    ''' configuration name under two projects gives two distinct keys.
    ''' </summary>
    Private Shared Sub GetProjectConfigurationNameNodeInfo(ByVal proj As ProjectInfo, _
                                                           ByVal configurationName As String, _
                                                           ByVal nodes As TreeNodeCollection, _
                                                           ByRef key As String, _
                                                           ByRef nodeText As String, _
                                                           ByRef imageIndex As Integer, _
                                                           ByRef selectedImageIndex As Integer, _
                                                           ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Configuration_Name_" & configurationName
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = configurationName
                imageIndex = 53
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Project-scoped twin of GetBuildPlatformsNodeInfo; the key is the project key plus
    ''' _Build_Platform_Names, with the same resource text and image.
    ''' </summary>
    Private Shared Sub GetProjectPlatformNamesNodeInfo(ByVal host As AddInHost, _
                                                       ByVal proj As ProjectInfo, _
                                                       ByVal nodes As TreeNodeCollection, _
                                                       ByRef key As String, _
                                                       ByRef nodeText As String, _
                                                       ByRef imageIndex As Integer, _
                                                       ByRef selectedImageIndex As Integer, _
                                                       ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Platform_Names"
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = host.GetString("TextBuildPlatformNames")
                imageIndex = 54
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key joins the project key, _Build_Platform_Name_ and the platform name, and the text is
    ''' the bare name.
    ''' </summary>
    Private Shared Sub GetProjectPlatformNameNodeInfo(ByVal proj As ProjectInfo, _
                                                      ByVal platformName As String, _
                                                      ByVal nodes As TreeNodeCollection, _
                                                      ByRef key As String, _
                                                      ByRef nodeText As String, _
                                                      ByRef imageIndex As Integer, _
                                                      ByRef selectedImageIndex As Integer, _
                                                      ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Platform_Name_" & platformName
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = platformName
                imageIndex = 55
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Project-level configurations node with its own resource text and image, keyed with the
    ''' project key plus _Build_Configurations.
    ''' </summary>
    Private Shared Sub GetProjectConfigurationsNodeInfo(ByVal host As AddInHost, _
                                                        ByVal proj As ProjectInfo, _
                                                        ByVal nodes As TreeNodeCollection, _
                                                        ByRef key As String, _
                                                        ByRef nodeText As String, _
                                                        ByRef imageIndex As Integer, _
                                                        ByRef selectedImageIndex As Integer, _
                                                        ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Configurations"
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = host.GetString("TextBuildConfigurations")
                imageIndex = 56
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key carries the project key, the configuration and the platform, so each pair is unique
    ''' per project. The displayed text separates the two names with a slash surrounded by spaces.
    ''' </summary>
    Private Shared Sub GetProjectConfigurationPairNodeInfo(ByVal proj As ProjectInfo, _
                                                           ByVal configurationName As String, _
                                                           ByVal platformName As String, _
                                                           ByVal nodes As TreeNodeCollection, _
                                                           ByRef key As String, _
                                                           ByRef nodeText As String, _
                                                           ByRef imageIndex As Integer, _
                                                           ByRef selectedImageIndex As Integer, _
                                                           ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_Build_Configuration_" & configurationName & "_" & platformName
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = configurationName & " / " & platformName
                imageIndex = 57
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text is fixed rather than taken from resources. The normal and selected image indexes
    ''' differ (123 and 122), so the icon changes when the node is selected.
    ''' </summary>
    Private Shared Sub GetReferencesNodeInfo(ByVal proj As ProjectInfo, _
                                             ByVal nodes As TreeNodeCollection, _
                                             ByRef key As String, _
                                             ByRef nodeText As String, _
                                             ByRef imageIndex As Integer, _
                                             ByRef selectedImageIndex As Integer, _
                                             ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            key = proj.ProjectKeyName() & "_References"
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = "References"
                imageIndex = 123
                selectedImageIndex = 122
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used for solution-items and miscellaneous-files entries. An item, when given, takes
    ''' precedence over proj. In either case the normal and selected images come from two separate
    ''' GetTargetCode calls, so the icon can change on selection.
    ''' </summary>
    Private Shared Sub GetProjectOrItemNodeInfo(ByVal proj As ProjectInfo, _
                                                ByVal item As ProjectItemWrapper, _
                                                ByVal nodes As TreeNodeCollection, _
                                                ByRef key As String, _
                                                ByRef nodeText As String, _
                                                ByRef imageIndex As Integer, _
                                                ByRef selectedImageIndex As Integer, _
                                                ByRef existingNode As SymbolTreeNode)
        If item IsNot Nothing Then
            key = item.ItemKeyName()
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = item.Name()
                selectedImageIndex = item.GetTargetCode(Definitions.TargetCodeKind.Selected)
                imageIndex = item.GetTargetCode(Definitions.TargetCodeKind.Normal)
            End If
        ElseIf proj IsNot Nothing Then
            key = proj.ProjectKeyName()
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = proj.ProjectName()
                selectedImageIndex = proj.GetTargetCode(Definitions.TargetCodeKind.Selected)
                imageIndex = proj.GetTargetCode(Definitions.TargetCodeKind.Normal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ordinary project item: the key comes from ItemKeyName, and one image index from the item
    ''' serves both states.
    ''' </summary>
    Private Shared Sub GetItemNodeInfo(ByVal item As ProjectItemWrapper, _
                                       ByVal nodes As TreeNodeCollection, _
                                       ByRef key As String, _
                                       ByRef nodeText As String, _
                                       ByRef imageIndex As Integer, _
                                       ByRef selectedImageIndex As Integer, _
                                       ByRef existingNode As SymbolTreeNode)
        If item IsNot Nothing Then
            key = item.ItemKeyName()
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                nodeText = item.Name()
                imageIndex = item.GetImageIndex()
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    Private Shared Sub GetCodeElementNodeInfo(ByVal element As CodeModelItem, _
                                              ByVal nodes As TreeNodeCollection, _
                                              ByRef key As String, _
                                              ByRef nodeText As String, _
                                              ByRef imageIndex As Integer, _
                                              ByRef selectedImageIndex As Integer, _
                                              ByRef existingNode As SymbolTreeNode)
        If element IsNot Nothing Then
            Select Case element.GetKind()
                ' Callable members are shown by their signature text, which also keeps overloads
                ' that share a full name apart in the key. Other elements use their name and fall
                ' back to the full name when that name is empty.
                Case AddInSupport.DeclarationKind.Method, _
                     AddInSupport.DeclarationKind.Constructor, _
                     AddInSupport.DeclarationKind.Indexer, _
                     AddInSupport.DeclarationKind.Destructor
                    nodeText = element.GetDeclarationText(AddInSupport.DeclarationKind.Signature)
                Case Else
                    nodeText = element.Name(AddInSupport.AttributeNameKind.Default)
                    If nodeText = "" Then
                        nodeText = element.FullName()
                    End If
            End Select

            ' The key joins full name and display text with no separator. Two overloads sharing
            ' the full name N.C.M but with different signature texts therefore get different keys,
            ' while a non-callable element repeats its name after its full name.
            key = element.FullName() & nodeText
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                ' GetGlyph's result is converted with CInt and used directly as the image index
                ' for both states.
                imageIndex = CInt(element.GetGlyph())
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text is set before the lookup and stays set even when a node is found, which has no
    ''' effect because AddNode returns the existing node first. The key is the item key followed by
    ''' the control name. The image comes from the theme manager's general image list for this
    ''' control.
    ''' </summary>
    Private Shared Sub GetControlNodeInfo(ByVal host As AddInHost, _
                                          ByVal item As ProjectItemWrapper, _
                                          ByVal ctrl As ControlWrapper, _
                                          ByVal nodes As TreeNodeCollection, _
                                          ByRef key As String, _
                                          ByRef nodeText As String, _
                                          ByRef imageIndex As Integer, _
                                          ByRef selectedImageIndex As Integer, _
                                          ByRef existingNode As SymbolTreeNode)
        If item IsNot Nothing Then
            nodeText = ctrl.Name()
            key = item.ItemKeyName() & nodeText
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                imageIndex = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).GetImageIndex(ctrl)
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reference node: the text is the assembly name and the key is the project key followed
    ''' directly by it. Both states use the fixed image index 250.
    ''' </summary>
    Private Shared Sub GetReferenceNodeInfo(ByVal proj As ProjectInfo, _
                                            ByVal reference As ReferenceInfo, _
                                            ByVal nodes As TreeNodeCollection, _
                                            ByRef key As String, _
                                            ByRef nodeText As String, _
                                            ByRef imageIndex As Integer, _
                                            ByRef selectedImageIndex As Integer, _
                                            ByRef existingNode As SymbolTreeNode)
        If proj IsNot Nothing Then
            nodeText = reference.AssemblyName()
            key = proj.ProjectKeyName() & nodeText
            existingNode = FindChildByKey(nodes, key)
            If existingNode Is Nothing Then
                imageIndex = 250
                selectedImageIndex = imageIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text node: each tab becomes a single space, so a tab between two words shows as one space.
    ''' Alternate visibility picks image 139, and any other visibility picks 138. Key and
    ''' existingNode are not touched, so AddNode never reuses a text node.
    ''' </summary>
    Private Shared Sub GetTextNodeInfo(ByVal text As String, _
                                       ByVal visibility As Definitions.CommandVisibility, _
                                       ByRef nodeText As String, _
                                       ByRef imageIndex As Integer, _
                                       ByRef selectedImageIndex As Integer)
        nodeText = text.Replace(vbTab, " ")
        If visibility = Definitions.CommandVisibility.Alternate Then
            imageIndex = 139
            selectedImageIndex = imageIndex
        Else
            imageIndex = 138
            selectedImageIndex = imageIndex
        End If
    End Sub

    ''' <summary>
    ''' Collapses only the selected node, under a wait cursor and inside a BeginUpdate/EndUpdate
    ''' pair. Any exception is shown through the host instead of propagating, and the Finally ends
    ''' the update and restores the default cursor either way.
    ''' </summary>
    Friend Shared Sub CollapseSelectedNode(ByVal host As AddInHost, _
                                           ByVal tree As TreeView)
        If tree IsNot Nothing AndAlso tree.SelectedNode IsNot Nothing Then
            Try
                Cursor.Current = Cursors.WaitCursor
                tree.BeginUpdate()
                tree.SelectedNode.Collapse()
            Catch ex As Exception
                host.ShowException(ex, "")
            Finally
                tree.EndUpdate()
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Expand counterpart of CollapseSelectedNode. TreeNode.Expand opens just the selected node,
    ''' whereas ExpandNodeRecursive opens its descendants as well.
    ''' </summary>
    Friend Shared Sub ExpandSelectedNode(ByVal host As AddInHost, _
                                         ByVal tree As TreeView)
        If tree IsNot Nothing AndAlso tree.SelectedNode IsNot Nothing Then
            Try
                Cursor.Current = Cursors.WaitCursor
                tree.BeginUpdate()
                tree.SelectedNode.Expand()
            Catch ex As Exception
                host.ShowException(ex, "")
            Finally
                tree.EndUpdate()
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Expands every root and all of its descendants, then selects the first root and scrolls it
    ''' into view. The inner calls pass FalseValue, so only this outer BeginUpdate is active and the
    ''' whole operation repaints once. There is no Catch here, but ExpandNodeRecursive catches its
    ''' own errors. tree must not be Nothing.
    ''' </summary>
    Friend Shared Sub ExpandAllNodes(ByVal host As AddInHost, _
                                     ByVal tree As TreeView, _
                                     ByVal updateUI As Definitions.InsertScope)
        Dim node As TreeNode

        Try
            Cursor.Current = Cursors.WaitCursor
            If updateUI = Definitions.InsertScope.TrueValue Then
                tree.BeginUpdate()
            End If

            For Each node In tree.Nodes
                ' -1 removes the depth limit, so each root's whole subtree is opened.
                ExpandNodeRecursive(host, node, Definitions.InsertScope.FalseValue, -1)
            Next

            ' FalseValue because drawing is already suspended above when updateUI is on.
            SelectFirstNodeWithUpdate(tree, Definitions.InsertScope.FalseValue)
        Finally
            If updateUI = Definitions.InsertScope.TrueValue Then
                tree.EndUpdate()
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Collapses each root node and then selects the first root, which is at the top level and so
    ''' remains visible after collapsing. Like ExpandAllNodes it batches the repaint under updateUI
    ''' and requires a non-Nothing tree.
    ''' </summary>
    Friend Shared Sub CollapseAllNodes(ByVal host As AddInHost, _
                                       ByVal tree As TreeView, _
                                       ByVal updateUI As Definitions.InsertScope)
        Dim node As TreeNode

        Try
            Cursor.Current = Cursors.WaitCursor
            If updateUI = Definitions.InsertScope.TrueValue Then
                tree.BeginUpdate()
            End If

            For Each node In tree.Nodes
                node.Collapse()
            Next

            SelectFirstNodeWithUpdate(tree, Definitions.InsertScope.FalseValue)
        Finally
            If updateUI = Definitions.InsertScope.TrueValue Then
                tree.EndUpdate()
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Expands node and its descendants down to maxDepth levels through ExpandOrCollapseNode, then
    ''' scrolls node into view. The cursor is saved and restored rather than reset to Default, so
    ''' when this is called from ExpandAllNodes the outer wait cursor stays on between roots. Errors
    ''' are shown through the host and do not propagate.
    ''' </summary>
    Friend Shared Sub ExpandNodeRecursive(ByVal host As AddInHost, _
                                          ByVal node As TreeNode, _
                                          ByVal updateUI As Definitions.InsertScope, _
                                          Optional ByVal maxDepth As Integer = -1)
        Dim tree As TreeView = Nothing
        Dim previousCursor As Cursor = Nothing

        If node IsNot Nothing Then
            Try
                previousCursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor

                tree = node.TreeView
                If updateUI = Definitions.InsertScope.TrueValue Then
                    tree.BeginUpdate()
                End If

                ' depth starts at 0. The default maxDepth of -1 can never equal the incremented
                ' depth, so in that case the whole subtree is expanded.
                ExpandOrCollapseNode(host, node, Definitions.OnOffSetting.TrueValue, maxDepth, 0)
                EnsureNodeVisible(tree, node)
            Catch ex As Exception
                host.ShowException(ex, "")
            Finally
                If updateUI = Definitions.InsertScope.TrueValue Then
                    tree.EndUpdate()
                End If
                Cursor.Current = previousCursor
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recursive walk that collapses on the way down (FalseValue) and expands on the way back up
    ''' (TrueValue), so when expanding, children are opened before their parent. depth is
    ''' incremented before the test, and children are visited only while it differs from maxDepth.
    ''' Example: with maxDepth 2 the start node reaches depth 1 and recurses, each child reaches
    ''' depth 2 and stops, and so the start node and its children are expanded; maxDepth 1 expands
    ''' only the start node. Each call catches its own errors, so one failing node does not stop its
    ''' siblings.
    ''' </summary>
    Private Shared Sub ExpandOrCollapseNode(ByVal host As AddInHost, _
                                            ByVal node As TreeNode, _
                                            ByVal mode As Definitions.OnOffSetting, _
                                            ByVal maxDepth As Integer, _
                                            ByVal depth As Integer)
        Dim child As TreeNode

        Try
            If mode = Definitions.OnOffSetting.FalseValue Then
                node.Collapse()
            End If

            depth += 1
            If depth <> maxDepth Then
                For Each child In node.Nodes
                    ExpandOrCollapseNode(host, child, mode, maxDepth, depth)
                Next
            End If

            If mode = Definitions.OnOffSetting.TrueValue Then
                node.Expand()
            End If
        Catch ex As Exception
            host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Calls TreeNode.EnsureVisible, which expands ancestors and scrolls as needed. The call is
    ''' skipped for a Nothing or disposed tree and for a Nothing node.
    ''' </summary>
    Friend Shared Sub EnsureNodeVisible(ByVal tree As TreeView, _
                                        ByVal node As TreeNode)
        If tree IsNot Nothing Then
            If Not tree.IsDisposed Then
                If node IsNot Nothing Then
                    node.EnsureVisible()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects node, or clears the selection when node is Nothing. For a real node it scrolls the
    ''' node into view and then resets the horizontal scroll to the left edge through
    ''' ColumnSorting.ScrollToStart. Does nothing for a Nothing or disposed tree, and the update
    ''' pair is guarded by updateUI inside a Try/Finally.
    ''' </summary>
    Friend Shared Sub SelectNodeAndShow(ByVal tree As TreeView, _
                                        ByVal node As TreeNode, _
                                        ByVal updateUI As Definitions.InsertScope)
        If tree IsNot Nothing Then
            If Not tree.IsDisposed Then
                Try
                    If updateUI = Definitions.InsertScope.TrueValue Then
                        tree.BeginUpdate()
                    End If

                    tree.SelectedNode = node
                    If node IsNot Nothing Then
                        EnsureNodeVisible(tree, node)
                        ' Runs after EnsureNodeVisible, because bringing a deep node into view can
                        ' also scroll the tree sideways.
                        ColumnSorting.ScrollToStart(tree.Handle, Definitions.ScrollDirection.Horizontal)
                    End If
                Finally
                    If updateUI = Definitions.InsertScope.TrueValue Then
                        tree.EndUpdate()
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Descends from the first root through first children to a leaf and selects it. For example,
    ''' if root R's first child A has a first child A1 with no children, A1 is selected. The
    ''' vertical scroll is reset to the top even when the tree is empty, and tree must not be
    ''' Nothing.
    ''' </summary>
    Friend Shared Sub SelectFirstNode(ByVal tree As TreeView)
        If tree.Nodes.Count > 0 Then
            SelectFirstLeafNode(tree, tree.Nodes(0))
        End If
        ColumnSorting.ScrollToStart(tree.Handle, Definitions.ScrollDirection.Vertical)
    End Sub

    Private Shared Sub SelectFirstLeafNode(ByVal tree As TreeView, _
                                           ByVal node As TreeNode)
        If node.Nodes.Count > 0 Then
            SelectFirstLeafNode(tree, node.Nodes(0))
        Else
            tree.SelectedNode = node
        End If
    End Sub

    ''' <summary>
    ''' Unlike SelectFirstNode, this selects the first root node itself rather than a leaf, through
    ''' SelectNodeAndShow; an empty tree is left unchanged.
    ''' </summary>
    Friend Shared Sub SelectFirstNodeWithUpdate(ByVal tree As TreeView, _
                                                ByVal updateUI As Definitions.InsertScope)
        If tree.Nodes.Count > 0 Then
            SelectNodeAndShow(tree, tree.Nodes(0), updateUI)
        End If
    End Sub

    ''' <summary>
    ''' Walks a backslash-separated path of node texts from the roots down. Each segment is matched
    ''' against the children of the previous match, and the first sibling with equal text is taken.
    ''' Example: Sol\Proj\File finds root Sol, its child Proj, then Proj's child File, and returns
    ''' File. If any segment has no match the result is Nothing, not the partial match, and an empty
    ''' path also returns Nothing.
    ''' </summary>
    Friend Shared Function FindNodeByPath(ByVal tree As TreeView, _
                                          ByVal nodePath As String) As TreeNode
        Dim result As TreeNode = Nothing

        If nodePath <> "" Then
            Dim found As Boolean
            Dim nodes As TreeNodeCollection = tree.Nodes
            Dim node As TreeNode
            Dim part As String
            Dim parts As String()

            parts = nodePath.Split(New Char() {"\"c})
            For Each part In parts
                found = False
                For Each node In nodes
                    If node.Text = part Then
                        result = node
                        nodes = node.Nodes
                        found = True
                        Exit For
                    End If
                Next

                ' The partial match is discarded, so a missing segment never returns one of its
                ' ancestors.
                If Not found Then
                    result = Nothing
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search of the whole subtree for a node whose Key matches; the
    ''' first match wins. Every node visited must be a TaggedTreeNode, otherwise the loop's cast
    ''' throws. This matches on TaggedTreeNode.Key, while AddNode's lookup matches SymbolTreeNode.GetKey.
    ''' </summary>
    Friend Shared Function FindNodeByKey(ByVal nodes As TreeNodeCollection, _
                                         ByVal key As String) As TreeNode
        Dim result As TreeNode = Nothing

        If nodes IsNot Nothing Then
            For Each node As TaggedTreeNode In nodes
                If node.Key = key Then
                    result = node
                Else
                    ' A miss in the subtree leaves result Nothing, and the loop moves on to the
                    ' next sibling.
                    result = FindNodeByKey(node.Nodes, key)
                End If

                If result IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the first node whose Text equals text. With RecurseMode.Recursive the search is
    ''' depth-first pre-order: a node is checked before its children, and its whole subtree before
    ''' its next sibling. Any other mode checks only the direct children of nodes. Unlike
    ''' FindNodeByKey, plain TreeNode items are accepted.
    ''' </summary>
    Friend Shared Function FindNodeByText(ByVal nodes As TreeNodeCollection, _
                                          ByVal text As String, _
                                          ByVal mode As Definitions.RecurseMode) As TreeNode
        Dim result As TreeNode = Nothing

        If nodes IsNot Nothing Then
            For Each node As TreeNode In nodes
                If node.Text = text Then
                    result = node
                ElseIf mode = Definitions.RecurseMode.Recursive Then
                    result = FindNodeByText(node.Nodes, text, Definitions.RecurseMode.Recursive)
                End If

                If result IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Looks only at the direct children of nodes and returns the first whose GetKey equals
    ''' key. Every child must be a SymbolTreeNode, otherwise the loop's cast throws
    ''' InvalidCastException. This lookup is what lets the Build... methods be called again without
    ''' duplicating nodes.
    ''' </summary>
    Private Shared Function FindChildByKey(ByVal nodes As TreeNodeCollection, _
                                           ByVal key As String) As SymbolTreeNode
        Dim result As SymbolTreeNode = Nothing

        If nodes IsNot Nothing Then
            For Each node As SymbolTreeNode In nodes
                If node.GetKey() = key Then
                    result = node
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Writes each node's text on its own line in depth-first pre-order, indented by three spaces
    ''' per level beyond 1: level 1 has no indent, level 2 has three spaces, level 3 has six.
    ''' Callers must pass level 1 or more, since level 0 gives New String a negative count and it
    ''' throws. The first failed write stops the whole walk, including the remaining siblings of
    ''' every ancestor, and makes the result False. An empty or Nothing collection returns True.
    ''' </summary>
    Friend Shared Function WriteNodesToStream(ByVal host As AddInHost, _
                                              ByVal nodes As TreeNodeCollection, _
                                              ByVal writer As StreamWriter, _
                                              ByVal level As Integer) As Boolean
        Dim success As Boolean = True

        If nodes IsNot Nothing Then
            For Each node As TreeNode In nodes
                Dim line As String = New String(" "c, (level - 1) * 3) & node.Text

                success = FileHelper.WriteLine(host, writer, line, True)
                If success Then
                    ' Children are written only after their parent's line succeeded, and their
                    ' result becomes this loop's result, so a failure deep down propagates up to
                    ' every caller level.
                    success = WriteNodesToStream(host, node.Nodes, writer, level + 1)
                End If

                If Not success Then
                    Exit For
                End If
            Next
        End If

        Return success
    End Function

    ''' <summary>
    ''' Builds the same indented outline as WriteNodesToStream, but into a string, ending each line
    ''' with vbCrLf. For example, root Sol with child Proj at level 1 appends Sol, a line break,
    ''' three spaces and Proj. text is ByRef and only appended to, so any text the caller put there
    ''' first stays at the front. As in WriteNodesToStream, level must be at least 1.
    ''' </summary>
    Friend Shared Sub AppendNodeTextTree(ByVal nodes As TreeNodeCollection, _
                                         ByVal level As Integer, _
                                         ByRef text As String)
        Dim node As TreeNode

        If nodes IsNot Nothing Then
            For Each node In nodes
                text = text & New String(" "c, (level - 1) * 3) & node.Text & vbCrLf
                AppendNodeTextTree(node.Nodes, level + 1, text)
            Next
        End If
    End Sub

End Class
