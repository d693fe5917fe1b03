Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Specialized TreeView to handle checked items
''' </summary>
Friend Class CheckedTreeView
    Inherits TreeView

    ''' <summary>
    ''' Node state is kept as the StateImageIndex; these four values map one-to-one onto
    ''' CheckState2, and any other index reads back as None.
    ''' </summary>
    Private Const StateNone As Integer = 0
    Private Const StateUnchecked As Integer = 1
    Private Const StateChecked As Integer = 2
    Private Const StateIndeterminate As Integer = 3

    ''' <summary>
    ''' Gates toggling by space bar, state-image click and double-click. CheckAll, UncheckAll,
    ''' CheckNode and UncheckNode ignore it.
    ''' </summary>
    Private checkToggleEnabled As Boolean = True
    ''' <summary>
    ''' Double-click toggling also needs checkToggleEnabled and only applies to leaf nodes.
    ''' </summary>
    Private doubleClickEnabled As Boolean = True

    ''' <summary>
    ''' Sorting is not supported
    ''' </summary>
    Friend Shadows Sub Sort()
        ' Always throws, so callers can't reorder nodes through this class.
        Throw New NotImplementedException("Sorting doesn't work well in ChechedTreeView")
    End Sub

    ''' <summary>
    ''' Gets or sets a boolean indicating whether node checking is enabled with double click
    ''' </summary>
    Friend Property IsDoubleClickEnabled() As Boolean
        Get
            Return doubleClickEnabled
        End Get
        Set(ByVal value As Boolean)
            doubleClickEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Sets a boolean indicating whether node checking is enabled with spacebar and mouse
    ''' </summary>
    Friend Sub SetCheckToggleEnabled(ByVal value As Boolean)
        checkToggleEnabled = value
    End Sub

    ''' <summary>
    ''' Check all nodes and subnodes
    ''' </summary>
    Friend Sub CheckAll()
        ' Overwrites every node's state, including nodes in state None, which then become
        ' checkable.
        For Each node As TreeNode In Me.Nodes
            SetCheckStateRecursive(node, Definitions.CheckState2.Checked)
        Next
    End Sub

    ''' <summary>
    ''' Uncheck all nodes and subnodes
    ''' </summary>
    Friend Sub UncheckAll()
        ' Nodes in state None also become Unchecked here.
        For Each node As TreeNode In Me.Nodes
            SetCheckStateRecursive(node, Definitions.CheckState2.Unchecked)
        Next
    End Sub

    ''' <summary>
    ''' Uncheck all nodes and toggle the selected node
    ''' </summary>
    Friend Sub CheckSelectedOnly()
        ' After this the selected node is Unchecked, so the toggle below always checks it and
        ' its subtree.
        UncheckAll()
        Dim node As TreeNode = Me.SelectedNode
        If node IsNot Nothing Then
            ToggleNode(node, Definitions.InsertScope.None)
        End If
    End Sub

    ''' <summary>
    ''' Set the state of a node and its children
    ''' </summary>
    Private Sub SetCheckStateRecursive(ByVal node As TreeNode, ByVal state As Definitions.CheckState2)
        ' A Nothing node is a no-op, so callers may pass node.Parent of a root.
        If node IsNot Nothing Then
            SetCheckState(node, state)
            For Each child As TreeNode In node.Nodes
                SetCheckStateRecursive(child, state)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Update the state of a node and its subnodes based on their children nodes
    ''' </summary>
    Friend Sub UpdateSubtreeStates(ByVal node As TreeNode)
        ' Post-order: children with subnodes are settled first so this node sees their final
        ' states. Leaves are read as they are, not recomputed.
        For Each child As TreeNode In node.Nodes
            If child.Nodes.Count > 0 Then
                Me.UpdateSubtreeStates(child)
            End If
        Next
        ' If node has no children it ends up Checked, because both flags below stay True.
        UpdateStateFromChildren(node)
    End Sub

    ''' <summary>
    ''' Update the state of a parent node based on its children nodes
    ''' </summary>
    Friend Sub UpdateAncestorStates(ByVal node As TreeNode)
        If node IsNot Nothing Then
            ' A node in state None stops the upward walk, so ancestors above it keep their
            ' state.
            If GetCheckState(node) = Definitions.CheckState2.None Then Return
            UpdateStateFromChildren(node)
            If node.Parent IsNot Nothing Then
                UpdateAncestorStates(node.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set state of a parent node from child nodes
    ''' </summary>
    Private Sub UpdateStateFromChildren(ByVal node As TreeNode)
        ' With no children both flags stay True and the node becomes Checked.
        Dim hasOnlyChecked As Boolean = True
        Dim hasOnlyUnchecked As Boolean = True
        For Each child As TreeNode In node.Nodes
            Dim state As Definitions.CheckState2 = GetCheckState(child)
            Select Case state
                Case Definitions.CheckState2.Checked
                    hasOnlyUnchecked = False
                Case Definitions.CheckState2.Indeterminate
                    hasOnlyUnchecked = False
                    hasOnlyChecked = False
                Case Definitions.CheckState2.Unchecked
                    hasOnlyChecked = False
            End Select
            ' Once both a checked and an unchecked child are seen the result is Indeterminate,
            ' so the rest of the children need not be read.
            If hasOnlyChecked = False And hasOnlyUnchecked = False Then Exit For
        Next

        If hasOnlyChecked Then
            SetCheckState(node, Definitions.CheckState2.Checked)
        Else
            If hasOnlyUnchecked Then
                SetCheckState(node, Definitions.CheckState2.Unchecked)
            Else
                SetCheckState(node, Definitions.CheckState2.Indeterminate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get state of nodes based on its image
    ''' </summary>
    Friend Function GetCheckState(ByVal node As TreeNode) As Definitions.CheckState2
        Dim state As Definitions.CheckState2 = Definitions.CheckState2.None
        If node IsNot Nothing Then
            ' Reads the image index only. A node whose index was set outside SetCheckState may
            ' read as None.
            Select Case node.StateImageIndex
                Case StateNone
                    state = Definitions.CheckState2.None
                Case StateUnchecked
                    state = Definitions.CheckState2.Unchecked
                Case StateChecked
                    state = Definitions.CheckState2.Checked
                Case StateIndeterminate
                    state = Definitions.CheckState2.Indeterminate
            End Select
        End If
        Return state
    End Function

    ''' <summary>
    ''' Set image state of nodes
    ''' </summary>
    Friend Sub SetCheckState(ByVal node As TreeNode, ByVal state As Definitions.CheckState2)
        If node Is Nothing Then Return

        ' A state matching no case leaves index at 0, which reads back as None.
        Dim index As Integer
        Select Case state
            Case Definitions.CheckState2.None
                index = StateNone
            Case Definitions.CheckState2.Unchecked
                index = StateUnchecked
            Case Definitions.CheckState2.Checked
                index = StateChecked
            Case Definitions.CheckState2.Indeterminate
                index = StateIndeterminate
        End Select
        node.StateImageIndex = index
    End Sub

    Friend Sub CheckNode(ByVal node As TreeNode, ByVal checking As Definitions.InsertScope)
        ' With LockUpdate the whole subtree change and ancestor update are painted once at
        ' EndUpdate.
        If checking = Definitions.InsertScope.LockUpdate Then BeginUpdate()
        ' The subtree must be set before the ancestors are recomputed, since they read their
        ' children's new states.
        SetCheckStateRecursive(node, Definitions.CheckState2.Checked)
        UpdateAncestorStates(node.Parent)
        If checking = Definitions.InsertScope.LockUpdate Then EndUpdate()
    End Sub

    Friend Sub UncheckNode(ByVal node As TreeNode, ByVal unchecking As Definitions.InsertScope)
        If unchecking = Definitions.InsertScope.LockUpdate Then BeginUpdate()
        SetCheckStateRecursive(node, Definitions.CheckState2.Unchecked)
        UpdateAncestorStates(node.Parent)
        If unchecking = Definitions.InsertScope.LockUpdate Then EndUpdate()
    End Sub

    ''' <summary>
    ''' Check or uncheck the node and its children nodes.
    ''' </summary>
    Private Sub ToggleNode(ByVal node As TreeNode, ByVal scope As Definitions.InsertScope)
        ' A node in state None is left as it is. Indeterminate unchecks, so a mixed subtree
        ' goes to all unchecked first.
        Select Case GetCheckState(node)
            Case Definitions.CheckState2.Unchecked
                CheckNode(node, scope)
            Case Definitions.CheckState2.Checked, Definitions.CheckState2.Indeterminate
                UncheckNode(node, scope)
        End Select
    End Sub

    ''' <summary>
    ''' Get node from its screen coordinates
    ''' </summary>
    Private Function GetNodeAtScreenPoint(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim screenPoint As New Point(x, y)
        ' GetStateImageNodeAt works in client coordinates, so the screen point is converted
        ' first.
        Dim clientPoint As Point = Me.PointToClient(screenPoint)
        Return ColumnSorting.GetStateImageNodeAt(Me, clientPoint.X, clientPoint.Y)
    End Function

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Acts on key-up, after the base TreeView has processed the key.
        If checkToggleEnabled AndAlso e.KeyCode = Keys.Space Then
            ' If space bar is pressed, (un)check node.
            Dim node As TreeNode = Me.SelectedNode
            If node IsNot Nothing Then
                ToggleNode(node, Definitions.InsertScope.LockUpdate)
            End If
        End If
    End Sub

    Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
        ' Prevent node expanding when user clicks on node icon
        Dim node As TreeNode = GetNodeAtScreenPoint(Control.MousePosition.X, Control.MousePosition.Y)
        If node IsNot Nothing AndAlso node Is e.Node Then
            e.Cancel = True
        Else
            MyBase.OnBeforeExpand(e)
        End If
    End Sub

    Protected Overrides Sub OnBeforeCollapse(ByVal e As TreeViewCancelEventArgs)
        ' Prevent node collapsing when user clicks on node icon
        Dim node As TreeNode = GetNodeAtScreenPoint(Control.MousePosition.X, Control.MousePosition.Y)
        If node IsNot Nothing AndAlso node Is e.Node Then
            e.Cancel = True
        Else
            MyBase.OnBeforeCollapse(e)
        End If
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)

        If doubleClickEnabled Then
            If checkToggleEnabled Then
                ' The double-click event carries no position, so the current mouse position is
                ' used.
                Dim point As Point = PointToClient(Control.MousePosition)
                Dim node As TreeNode = TreeViewHelper.GetNodeAtLocation(Me, point)
                ' Only leaves toggle, because a double-click on a parent is left to the base
                ' control's own double-click handling.
                If node IsNot Nothing AndAlso node.Nodes.Count = 0 Then
                    ' Check node when double clicking on an item
                    ToggleNode(node, Definitions.InsertScope.LockUpdate)
                End If
            End If
        End If
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' CreateParams is read when the handle is created, so changing this style later
            ' requires recreating the handle.
            Dim cp As CreateParams = MyBase.CreateParams
            cp.Style = cp.Style Or &H8000
            Return cp
        End Get
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        '&H201 = WM_LBUTTONDOWN
        If m.Msg = &H201 Then
            ' The client x is in the low word of LParam and y in the high word. For example,
            ' 1310770 gives x = 1310770 Mod 65536 = 50 and y = 1310770 \ 65536 = 20.
            Dim x As Integer = m.LParam.ToInt32() Mod 65536
            Dim y As Integer = m.LParam.ToInt32() \ 65536
            Dim node As TreeNode = ColumnSorting.GetStateImageNodeAt(Me, x, y)
            ' A click on a state image never reaches the base control, so selection does not
            ' move. With toggling disabled the click is swallowed with no effect.
            If node IsNot Nothing Then
                If checkToggleEnabled Then
                    ' Check node when clicking on state icon
                    ToggleNode(node, Definitions.InsertScope.LockUpdate)
                End If
            Else
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

End Class
