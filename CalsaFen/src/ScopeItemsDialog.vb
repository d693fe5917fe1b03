Imports System.Windows.Forms

''' <summary>
''' Lets the user check the projects, or the files, an operation runs on. The list holds the
''' projects and files of the solution that the operation can handle; the given selection is
''' checked, and on OK it is replaced by the checked entries.
''' </summary>
Friend Class ScopeItemsDialog
    Inherits Form

    ''' <summary>
    ''' Each row's Tag holds the ProjectItemWrapper or ProjectInfo that the row stands for. On OK,
    ''' each ShowSelection overload casts the tags back to the type it stored, so the two overloads
    ''' must not mix rows.
    ''' </summary>
    Private ReadOnly _list As New ListView()
    Private ReadOnly _okButton As New Button()
    Private ReadOnly _cancelButton As New Button()
    Private ReadOnly _checkAllButton As New Button()
    Private ReadOnly _uncheckAllButton As New Button()

    Public Sub New()
        MyBase.New()
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        ' The size is set before the buttons are placed, because the Cancel and OK positions are
        ' worked out from ClientSize.Width. With the default button width of 75, Cancel lands at
        ' 520-75-8=437 and OK at 437-75-8=354. The Top|Right anchors then keep both buttons at the
        ' right edge when the form is resized.
        Me.ClientSize = New Drawing.Size(520, 380)

        _list.View = View.Details
        _list.CheckBoxes = True
        _list.FullRowSelect = True
        _list.Dock = DockStyle.Fill

        Dim buttons As New Panel()
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 40
        _checkAllButton.Location = New Drawing.Point(8, 8)
        ' Uncheck all is placed 8 pixels right of Check all. With the default width, Check all
        ' spans 8 to 83, so Uncheck all starts at 91.
        _uncheckAllButton.Location = New Drawing.Point(_checkAllButton.Right + 8, 8)
        _cancelButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _cancelButton.Location = New Drawing.Point(Me.ClientSize.Width - _cancelButton.Width - 8, 8)
        _cancelButton.DialogResult = DialogResult.Cancel
        _okButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _okButton.Location = New Drawing.Point(_cancelButton.Left - _okButton.Width - 8, 8)
        _okButton.DialogResult = DialogResult.OK
        buttons.Controls.AddRange(New Control() {_checkAllButton, _uncheckAllButton, _okButton, _cancelButton})
        AddHandler _checkAllButton.Click, AddressOf CheckAllClick
        AddHandler _uncheckAllButton.Click, AddressOf UncheckAllClick

        ' The panel is added last, so it is docked first at the bottom. The filling list then
        ' takes only the space above the panel.
        Me.Controls.Add(_list)
        Me.Controls.Add(buttons)
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
    End Sub

    ''' <summary>
    ''' Selection of files.
    ''' </summary>
    Friend Function ShowSelection(ByVal owner As IWin32Window, ByVal host As AddInHost, ByVal operation As CodeOperationBase, ByVal selected As List(Of ProjectItemWrapper)) As DialogResult
        ' Prepare clears any columns and rows left from an earlier call before the file columns
        ' are added.
        Prepare(host, "TextFiles")
        _list.Columns.Add(host.GetString("TextFile"), 220)
        _list.Columns.Add(host.GetString("TextProject"), 200)

        For Each project As ProjectInfo In host.SolutionManager.GetAllProjects(operation.Scope)
            Dim projectPath As String = project.GetPath(Definitions.NameKind.FullPath)
            ' The folder is the project path up to and including its last slash or backslash. For
            ' example, "C:\a\b\P.vbproj" gives "C:\a\b\". With no separator, LastIndexOfAny
            ' returns -1 and folder becomes "", so every file path is shown whole.
            Dim folder As String = projectPath.Substring(0, projectPath.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
            For Each item As ProjectItemWrapper In project.GetProjectItemsFiltered(operation.Scope, operation.ActionFlags, operation.TargetSetting, "", Definitions.FileOptions.Silent)
                ' A file is shown and remembered by its path (in its project's folder), so that files
                ' of one name in two folders are told apart.
                Dim itemPath As String = item.GetPath(Definitions.NameKind.FullPath)
                ' A path that starts with the project folder, ignoring case, is shown relative to
                ' it: "C:\a\b\sub\F.vb" shows as "sub\F.vb". Any other path is shown in full.
                Dim row As New ListViewItem(itemPath.Substring(If(itemPath.StartsWith(folder, StringComparison.OrdinalIgnoreCase), folder.Length, 0)))
                row.SubItems.Add(project.ProjectName)
                row.Tag = item
                ' A row is checked when any entry in selected has the same full path, ignoring
                ' case. Matching is by path, not by object, so entries from an earlier listing
                ' still match.
                For Each selectedItem As ProjectItemWrapper In selected
                    If String.Equals(selectedItem.GetPath(Definitions.NameKind.FullPath), itemPath, StringComparison.OrdinalIgnoreCase) Then
                        row.Checked = True
                        Exit For
                    End If
                Next
                _list.Items.Add(row)
            Next
        Next

        ' When the dialog returns Cancel or any result other than OK, selected is left exactly as
        ' the caller passed it.
        Dim result As DialogResult = Me.ShowDialog(owner)
        If result = DialogResult.OK Then
            ' The caller's list is changed in place. It is refilled in row order with the objects
            ' from this listing, not with the objects it held before.
            selected.Clear()
            For Each row As ListViewItem In _list.CheckedItems
                selected.Add(DirectCast(row.Tag, ProjectItemWrapper))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Selection of projects.
    ''' </summary>
    Friend Function ShowSelection(ByVal owner As IWin32Window, ByVal host As AddInHost, ByVal operation As CodeOperationBase, ByVal selected As List(Of ProjectInfo)) As DialogResult
        Prepare(host, "TextProject")
        _list.Columns.Add(host.GetString("TextProject"), 420)

        For Each project As ProjectInfo In host.SolutionManager.GetAllProjects(operation.Scope)
            Dim row As New ListViewItem(project.ProjectName)
            row.Tag = project
            For Each selectedProject As ProjectInfo In selected
                ' Projects are matched by UniqueName rather than by reference, so project objects
                ' from another call still check their rows.
                If selectedProject.UniqueName = project.UniqueName Then
                    row.Checked = True
                    Exit For
                End If
            Next
            _list.Items.Add(row)
        Next

        Dim result As DialogResult = Me.ShowDialog(owner)
        If result = DialogResult.OK Then
            selected.Clear()
            For Each row As ListViewItem In _list.CheckedItems
                selected.Add(DirectCast(row.Tag, ProjectInfo))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Both ShowSelection overloads call this first. It resets the titles and empties the list, so
    ''' one dialog instance can be shown more than once.
    ''' </summary>
    Private Sub Prepare(ByVal host As AddInHost, ByVal titleKey As String)
        Me.Text = StringHelpers.RemoveAccelerators(host.GetString(titleKey))
        _okButton.Text = host.GetString("TextOK")
        _cancelButton.Text = host.GetString("TextCancel")
        _checkAllButton.Text = host.GetString("TextCheckAll")
        _uncheckAllButton.Text = host.GetString("TextUncheckAll")
        _list.Columns.Clear()
        _list.Items.Clear()
    End Sub

    ''' <summary>
    ''' Every row is checked, including rows that were not in the given selection. Only a later OK
    ''' copies these checks into selected.
    ''' </summary>
    Private Sub CheckAllClick(ByVal sender As Object, ByVal e As EventArgs)
        For Each row As ListViewItem In _list.Items
            row.Checked = True
        Next
    End Sub

    Private Sub UncheckAllClick(ByVal sender As Object, ByVal e As EventArgs)
        For Each row As ListViewItem In _list.Items
            row.Checked = False
        Next
    End Sub

End Class
