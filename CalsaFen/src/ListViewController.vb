''' <summary>
''' Wires a WinForms ListView into a single-selection details view and turns its keyboard and mouse
''' input into ItemActivated and ItemDeleted events, or into context menu display through a
''' ToolbarManager. Handlers are bound through the WithEvents field, so they run only while that
''' field holds the list. Every handler passes exceptions to the host's ShowException instead of
''' letting them escape the UI event. A selection change refreshes the menu's item states. A
''' right-button release chooses between the menu for a clicked item and the menu for empty space.
''' </summary>
Friend Class ListViewController

    ''' <summary>Raised when an item should be checked by double-click or enter key</summary>
    Friend Event ItemActivated As ItemActivatedHandler

    ''' <summary>Raised when an item should be deleted (DEL key pressed)</summary>
    Friend Event ItemDeleted As ItemDeletedHandler

    Private p_ElementHost As AddInHost
    Private WithEvents ListView As ListView
    Private p_MemberContextMenu As ToolbarManager
    Private p_IsDisposed As Boolean = False

    ' Constructor
    Friend Sub New(ByVal host As AddInHost, ByVal list As ListView, ByVal contextMenu As ToolbarManager)
        p_ElementHost = host
        ListView = list
        p_MemberContextMenu = contextMenu
        ' With single selection, the first selected item fetched by the key handler is the whole
        ' selection.
        ListView.MultiSelect = False
        ListView.View = View.Details
        ListView.FullRowSelect = True
        ListView.HideSelection = False
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents field removes the Handles subscriptions, so no further list events
    ''' reach this controller; the flag is set alongside it.
    ''' </summary>
    Friend Sub Detach()
        p_IsDisposed = True
        ListView = Nothing
    End Sub

    ' Called when a key is pressed
    Private Sub ListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Delete
                    Dim o_Item As ListViewItem = ListViewHelper.GetFirstSelectedItem(ListView)
                    If o_Item IsNot Nothing Then
                        RaiseEvent ItemDeleted(o_Item)
                    End If
                Case Keys.Enter
                    ' Enter raises ItemActivated only when the list is not placed directly on a
                    ' Form; otherwise nothing is raised.
                    If Not TypeOf ListView.Parent Is Form Then
                        Dim o_Item As ListViewItem = ListViewHelper.GetFirstSelectedItem(ListView)
                        If o_Item IsNot Nothing Then
                            RaiseEvent ItemActivated(o_Item)
                        End If
                    End If
            End Select
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when the listview is double-clicked
    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.DoubleClick
        Try
            ' The DoubleClick event carries no coordinates, so the current cursor position is
            ' mapped into list coordinates. A double-click on blank space below the rows finds no
            ' item and raises nothing.
            Dim o_Position As Point = ListView.PointToClient(System.Windows.Forms.Control.MousePosition)
            Dim o_Item As ListViewItem = ListView.GetItemAt(o_Position.X, o_Position.Y)
            If o_Item IsNot Nothing Then
                RaiseEvent ItemActivated(o_Item)
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when the selection changes
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListView.SelectedIndexChanged
        Try
            ListViewHelper.ClearUnselectedFocus(ListView)
            ' Re-queried after each selection change so the menu's item states match the new
            ' selection.
            If p_MemberContextMenu IsNot Nothing Then
                p_MemberContextMenu.QueryItemStates()
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    ' Called when a mouse button is released
    Private Sub ListView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView.MouseUp
        Try
            If p_MemberContextMenu IsNot Nothing AndAlso e.Button = MouseButtons.Right Then
                ' Mouse event coordinates are already client-relative; they are converted to
                ' screen coordinates only to place the menu. For example, a right-button release
                ' over a row opens the with-selection menu, and a release over empty area opens
                ' the without-selection menu; the list's selection is not changed here.
                Dim o_Position As Point = New Point(e.X, e.Y)
                Dim o_Item As ListViewItem = ListView.GetItemAt(o_Position.X, o_Position.Y)
                If o_Item IsNot Nothing Then
                    p_MemberContextMenu.ShowWithSelectionMenu(ListView.PointToScreen(o_Position))
                Else
                    p_MemberContextMenu.ShowWithoutSelectionMenu(ListView.PointToScreen(o_Position))
                End If
            End If
        Catch ex As Exception
            p_ElementHost.ShowException(ex, "")
        End Try
    End Sub

    Friend Delegate Sub ItemDeletedHandler(ByVal item As ListViewItem)
    Friend Delegate Sub ItemActivatedHandler(ByVal item As ListViewItem)

End Class
