''' <summary>
''' Adapts a WinForms TreeView to the same pattern as the list controller: keys, double-clicks and
''' right-clicks become NodeActivated and NodeDeleted events or context menu display. Every handler
''' passes exceptions to the host's ShowException. MouseDown stores the pressed button in a field
''' that MouseUp reads, so menu display depends on that order of events. A right-click also moves
''' the tree's selection to the node under the pointer; when that changes the selection, AfterSelect
''' refreshes the menu item states.
''' </summary>
Friend Class TreeViewController

    ''' <summary>Raised when a node should be expanded or checked by double-click or enter key</summary>
    Friend Event NodeActivated As NodeActivatedHandler

    ''' <summary>Raised when a node should be deleted (DEL key pressed)</summary>
    Friend Event NodeDeleted As NodeDeletedHandler

    Private p_ElementHost As AddInHost
    Private WithEvents TreeView As TreeView
    Private p_MemberContextMenu As ToolbarManager
    ''' <summary>
    ''' Last button pressed over the tree; the MouseUp handler reads this field instead of the
    ''' release event's own button.
    ''' </summary>
    Private p_ButtonDown As MouseButtons
    Private p_IsDisposed As Boolean = False

    ' Constructor
    Friend Sub New(ByVal host As AddInHost, ByVal tree As TreeView, ByVal contextMenu As ToolbarManager)
        p_ElementHost = host
        TreeView = tree
        p_MemberContextMenu = contextMenu
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents field unhooks all Handles subscriptions, so the tree's events no
    ''' longer reach this controller.
    ''' </summary>
    Friend Sub Detach()
        p_IsDisposed = True
        TreeView = Nothing
    End Sub

    ' Called when a key is pressed
    Private Sub TreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Delete
                    Dim o_Node As TreeNode = TreeView.SelectedNode
                    If o_Node IsNot Nothing Then
                        RaiseEvent NodeDeleted(o_Node)
                    End If
                Case Keys.Enter
                    ' As in the list controller, Enter activates only when the tree's parent is
                    ' not a Form.
                    If Not TypeOf TreeView.Parent Is Form Then
                        Dim o_Node As TreeNode = TreeView.SelectedNode
                        If o_Node IsNot Nothing Then
                            RaiseEvent NodeActivated(o_Node)
                        End If
                    End If
            End Select
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when the treeview is double-clicked
    Private Sub TreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.DoubleClick
        Try
            Dim o_Node As TreeNode = TreeView.SelectedNode
            ' Uses the selected node rather than the cursor position, and activates only leaf
            ' nodes. For a node with children the double-click raises nothing, which leaves the
            ' tree's built-in expand and collapse.
            If o_Node IsNot Nothing AndAlso o_Node.Nodes.Count = 0 Then
                RaiseEvent NodeActivated(o_Node)
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when a node is selected
    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeView.AfterSelect
        Try
            If p_MemberContextMenu IsNot Nothing Then
                p_MemberContextMenu.QueryItemStates()
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when a mouse button is pressed
    Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseDown
        p_ButtonDown = e.Button
    End Sub

    ' Called when a mouse button is released
    Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseUp
        Try
            ' For example, a right-button press and release on a node selects that node and opens
            ' the with-selection menu at the converted screen point. A release over blank space
            ' clears the selection and opens the without-selection menu.
            If p_MemberContextMenu IsNot Nothing AndAlso p_ButtonDown = MouseButtons.Right Then
                Dim o_Position As Point = New Point(e.X, e.Y)
                Dim o_Node As TreeNode = TreeViewHelper.GetNodeAtPoint(TreeView, o_Position.X, o_Position.Y)
                If o_Node IsNot Nothing Then
                    TreeView.SelectedNode = o_Node
                    p_MemberContextMenu.ShowWithSelectionMenu(TreeView.PointToScreen(o_Position))
                Else
                    TreeView.SelectedNode = Nothing
                    p_MemberContextMenu.ShowWithoutSelectionMenu(TreeView.PointToScreen(o_Position))
                End If
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    Friend Delegate Sub NodeActivatedHandler(ByVal node As TreeNode)
    Friend Delegate Sub NodeDeletedHandler(ByVal node As TreeNode)

End Class
