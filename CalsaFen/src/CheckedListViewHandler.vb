' Adds check-all, uncheck-all and check-only-this-item actions to a checked ListView. These
' actions can be run from two external buttons or from a context menu that opens on right-click.
' The menu is built through the host's CommandBarManager on the first right-click, and its command
' IDs go to the same check methods the buttons call. A read-only flag hides the menu and turns
' back any check change inside the ItemChecked handler. Release deletes the menu when the list is
' no longer used.
Imports System.Drawing
Imports System.Windows.Forms

Friend Class CheckedListViewHandler
    Dim _host As AddInHost
    Dim _isReadOnly As Boolean = False
    Dim _updatingCheck As Boolean = False
    Dim _menuName As String
    WithEvents _listView As ListView
    WithEvents _commandBar As CommandBarManager
    WithEvents _checkAllButton As Button
    WithEvents _uncheckAllButton As Button
    Dim _released As Boolean = False

    Friend Sub New(ByVal host As AddInHost, ByVal listView As ListView, ByVal name As String, ByVal checkAllButton As Button, ByVal uncheckAllButton As Button)
        _host = host
        _listView = listView
        ' Prefixing the caller's name builds the menu name from it; for example, name "Files"
        ' gives "CheckedListViewFiles".
        _menuName = "CheckedListView" & name
        _checkAllButton = checkAllButton
        _uncheckAllButton = uncheckAllButton
    End Sub

    Private Sub CreateContextMenu()
        _commandBar = New CommandBarManager(_host, _menuName, Nothing)
        ' These IDs must match the cases in CommandBar_ButtonClick. The first two entries begin
        ' groups, and uncheck-all joins check-all's group.
        _commandBar.Buttons.CreateEntry(_host.GetString("TextCheckOnlyThisItem"), "ID_CHECK_ONLY_THIS_ITEM", Definitions.CommandGroup.BeginGroup, -1)
        _commandBar.Buttons.CreateEntry(_host.GetString("TextCheckAll"), "ID_CHECK_ALL", Definitions.CommandGroup.BeginGroup, -1)
        _commandBar.Buttons.CreateEntry(_host.GetString("TextUncheckAll"), "ID_UNCHECK_ALL", Definitions.CommandGroup.None, -1)
    End Sub

    Private Sub ReleaseContextMenu()
        If _commandBar IsNot Nothing Then
            ' The menu exists only if a right-click has created it, so this check lets Release run
            ' safely before any right-click.
            _commandBar.Delete()
        End If
    End Sub

    Friend Sub Release()
        _released = True
        ReleaseContextMenu()
    End Sub

    Private Sub CommandBar_ButtonClick(ByVal commandId As String) Handles _commandBar.ButtonInvoked
        Select Case commandId
            Case "ID_CHECK_ALL"
                CheckAll()
            Case "ID_UNCHECK_ALL"
                UncheckAll()
            Case "ID_CHECK_ONLY_THIS_ITEM"
                CheckOnlyThisItem()
        End Select
    End Sub

    Private Sub CheckAllButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _checkAllButton.Click
        CheckAll()
    End Sub

    Private Sub UncheckAllButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _uncheckAllButton.Click
        UncheckAll()
    End Sub

    Friend Function IsReadOnly() As Boolean
        Return _isReadOnly
    End Function

    Friend Sub SetReadOnly(ByVal value As Boolean)
        _isReadOnly = value
    End Sub

    Friend Sub CheckAll()
        ListViewHelper.SetAllChecked(_listView, True)
    End Sub

    Friend Sub UncheckAll()
        ListViewHelper.SetAllChecked(_listView, False)
    End Sub

    Friend Sub CheckOnlyThisItem()
        ' Unchecking runs first, so when nothing is selected this method ends after the uncheck
        ' alone.
        UncheckAll()
        ' ListView should have only one checked item
        Dim item As ListViewItem = ListViewHelper.GetFirstSelectedItem(_listView)
        If item IsNot Nothing Then
            item.Checked = True
        End If
    End Sub

    Private Sub ListView_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles _listView.ItemChecked
        If Not _updatingCheck Then
            ' The flag is set before the revert because assigning Checked raises ItemChecked
            ' again. Without it, the handler would flip the item back recursively.
            _updatingCheck = True
            If _isReadOnly Then
                ' toggle item.checked
                e.Item.Checked = Not e.Item.Checked
            End If
            _updatingCheck = False
        End If
    End Sub

    Private Sub ListView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _listView.MouseUp
        Try
            ' No context menu is shown while read-only.
            If _isReadOnly Then Exit Sub

            If e.Button = MouseButtons.Right Then
                ' The mouse coordinates are relative to the list. PointToScreen converts them
                ' before ShowPopup uses them.
                Dim point As New Point(e.X, e.Y)
                _listView.Focus()

                ' The menu is created on the first right-click rather than in the constructor.
                If _commandBar Is Nothing Then CreateContextMenu()

                If _commandBar IsNot Nothing Then
                    ' Check-only-this-item needs a selected item, so the entry is disabled when
                    ' none is selected.
                    If ListViewHelper.GetFirstSelectedItem(_listView) Is Nothing Then
                        _commandBar.Buttons("ID_CHECK_ONLY_THIS_ITEM").Enabled = False
                    Else
                        _commandBar.Buttons("ID_CHECK_ONLY_THIS_ITEM").Enabled = True
                    End If

                    _commandBar.ShowPopup(_listView.PointToScreen(point))
                End If
            End If
        Catch ex As Exception
            ' Any failure while building or showing the menu is reported through the host instead
            ' of leaving the event handler.
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _listView.SelectedIndexChanged
        ListViewHelper.ClearUnselectedFocus(_listView)
    End Sub

End Class
