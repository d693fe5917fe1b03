Friend Class OptionsTabPage
    Friend Delegate Sub ReadOnlyChangedHandler(ByVal isChecked As Boolean)
    Friend Delegate Sub FeatureSelectedHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

    Friend Event SelectionChanged As FeatureSelectedHandler
    Friend Event ReadOnlyChanged As ReadOnlyChangedHandler

    Private _appObject As AddInHost
    Private _readonlyVisible As Boolean = False           ' True when the CheckReadOnly checkbox is visible
    Private _settingReadOnlyChecked As Boolean = False    ' Used to suppress the events of the CheckReadOnly checkbox

    ' Forward the selection of a node
    Private Sub TreeViewFeatures_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFeatures.AfterSelect
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    ' Initialize this page
    Friend Sub SetContext(ByVal appObject As AddInHost, ByVal mode As Definitions.OptionsMode)
        Me._appObject = appObject

        ' The read-only check box is shown only in Admin mode, and RefreshLayout reads
        ' _readonlyVisible to lay out the bottom panel.
        If mode = Definitions.OptionsMode.Admin Then
            _readonlyVisible = True
        Else
            _readonlyVisible = False
        End If
        Me.CheckBoxReadOnly.Visible = _readonlyVisible
    End Sub

    ' Set the captions and arrange the bottom panel
    Friend Sub RefreshLayout()
        ' Call SetContext first, because this uses _appObject. The text box is moved after the
        ' caption is set, so its Left follows the label's final Right.
        FormLayout.SetCaption(Me.LinkLabelLocation, Me._appObject.GetString("TextLocation"))
        Me.TextBoxLocation.Left = Me.LinkLabelLocation.Right + 4
        If _readonlyVisible Then
            FormLayout.SetCaption(Me.CheckBoxReadOnly, Me._appObject.GetString("TextReadOnly"))
            ' The check box is right-aligned and the text box stops 10 px before it. Example:
            ' width 744 and check box 80 give Left 664; with the text box at Left 69, its width is
            ' 664 - 10 - 69 = 585.
            Me.CheckBoxReadOnly.Left = Me.SplitView.ClientSize.Width - Me.CheckBoxReadOnly.Width
            Me.TextBoxLocation.Width = Me.CheckBoxReadOnly.Left - 10 - Me.TextBoxLocation.Left
        Else
            Me.TextBoxLocation.Width = Me.SplitView.ClientSize.Width - Me.TextBoxLocation.Left
        End If
    End Sub

    ' Open the file with the default editor
    Private Sub LinkLabelLocation_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelLocation.LinkClicked
        Try
            FileHelper.OpenDefaultEditor(Me._appObject, Me.TextBoxLocation.Text, AddInSupport.LinkTarget.File)
        Catch ex As Exception
            ' A failure to open the file is logged and not rethrown out of the click handler.
            Me._appObject.ShowException(ex, "")
        End Try
    End Sub

    ' Raise an event when the Checked status changed
    Private Sub CheckBoxReadOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxReadOnly.CheckedChanged
        Try
            If Not _settingReadOnlyChecked Then
                RaiseEvent ReadOnlyChanged(CheckBoxReadOnly.Checked)
            End If
        Catch ex As Exception
            Me._appObject.ShowException(ex, "")
        End Try
    End Sub

    ' Return the treeview
    Friend ReadOnly Property Tree() As TreeView
        Get
            Return Me.TreeViewFeatures
        End Get
    End Property

    ' Return the right panel
    Friend ReadOnly Property SecondPanel() As SplitterPanel
        Get
            Return Me.SplitView.Panel2
        End Get
    End Property

    ' Display a text in the status bar
    Friend Sub SetLocationText(ByVal value As String)
        Me.TextBoxLocation.Text = value
        ' Refresh repaints at once, so the text appears even if the UI thread stays busy before
        ' returning to the message loop.
        Me.TextBoxLocation.Refresh()
    End Sub

    ' Set the check box without raising ReadOnlyChanged
    Friend Sub SetReadOnlyChecked(ByVal isChecked As Boolean)
        Try
            ' The flag is raised before Checked changes, so CheckedChanged skips ReadOnlyChanged.
            ' Finally clears it even on an exception, otherwise later user clicks would raise
            ' nothing.
            _settingReadOnlyChecked = True
            Me.CheckBoxReadOnly.Checked = isChecked
        Finally
            _settingReadOnlyChecked = False
        End Try
    End Sub

End Class
