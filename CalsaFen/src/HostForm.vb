''' <summary>
''' The options dialog: a tree of the settings pages on the left, the selected page on the right.
''' Pages load when first shown; OK writes every loaded page back and saves the options file.
''' </summary>
Friend Class HostForm
    Inherits Form

    Private _host As AddInHost
    Private _tabPage As OptionsTabPage
    Private _headerLabel As Label
    Private _okButton As Button
    Private _cancelButton As Button
    Private _icons As ImageList
    ''' <summary>
    ''' Every page with a control, and the subset loaded so far, keyed by XML key.
    ''' </summary>
    Private _pageHosts As New Dictionary(Of String, PageHost)
    Private _loadedHosts As New Dictionary(Of String, PageHost)
    Private _nodes As New Dictionary(Of PageHost, TreeNode)
    Private _currentHost As PageHost
    Private _isReadOnly As Boolean

    Friend Sub New(ByVal host As AddInHost)
        _host = host

        Me.Text = host.GetString("TextOptions")
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.HelpButton = True
        Me.ClientSize = New Size(760, 480)
        Me.MinimumSize = New Size(560, 360)

        _tabPage = New OptionsTabPage()
        _tabPage.Dock = DockStyle.Fill

        _headerLabel = New Label()
        _headerLabel.Dock = DockStyle.Top
        _headerLabel.Height = 40
        _headerLabel.Padding = New Padding(4)
        _tabPage.SecondPanel.Controls.Add(_headerLabel)

        _okButton = New Button()
        _okButton.Text = host.GetString("TextOK")
        _cancelButton = New Button()
        _cancelButton.Text = host.GetString("TextCancel")
        _cancelButton.DialogResult = DialogResult.Cancel

        Dim buttons As New FlowLayoutPanel()
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 36
        buttons.Controls.Add(_cancelButton)
        buttons.Controls.Add(_okButton)

        Me.Controls.Add(_tabPage)
        Me.Controls.Add(buttons)
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton

        _icons = New ImageList()
        _icons.ColorDepth = ColorDepth.Depth32Bit
        _tabPage.Tree.ImageList = _icons

        _tabPage.SetContext(host, Definitions.OptionsMode.Admin)
        _tabPage.SetLocationText(host.OptionsManager.FilePath)
        _isReadOnly = host.OptionsManager.IsReadOnly
        _tabPage.SetReadOnlyChecked(_isReadOnly)

        AddHandler _tabPage.SelectionChanged, AddressOf TabPage_SelectionChanged
        AddHandler _tabPage.ReadOnlyChanged, AddressOf TabPage_ReadOnlyChanged
        AddHandler _okButton.Click, AddressOf OkButton_Click
    End Sub

    ''' <summary>
    ''' Shows the dialog on the first page of settingsType, or on the first page when there is none.
    ''' </summary>
    Friend Function ShowOptions(ByVal owner As IWin32Window, ByVal settingsType As Type, ByVal args As Object) As DialogResult
        Dim pages As New List(Of OptionsPageBase)(_host.OptionsManager.Pages)
        pages.Sort(AddressOf CompareOrder)
        For Each page As OptionsPageBase In pages
            AddPageNode(_tabPage.Tree.Nodes, page)
        Next
        _tabPage.Tree.ExpandAll()

        Dim target As PageHost = Nothing
        If settingsType IsNot Nothing Then
            target = FindHost(settingsType)
        End If
        If target Is Nothing AndAlso _tabPage.Tree.Nodes.Count > 0 Then
            target = CType(_tabPage.Tree.Nodes(0).Tag, PageHost)
        End If
        If target IsNot Nothing Then
            SelectHost(target)
            If _loadedHosts.ContainsValue(target) Then
                CType(target.PageControl, IOptionsPage).Navigate(args)
            End If
        End If
        Return Me.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Moves to the page of settings type T; does nothing when the dialog has no such page.
    ''' </summary>
    Friend Sub SelectPage(Of T As OptionsPageBase)()
        Dim target As PageHost = FindHost(GetType(T))
        If target IsNot Nothing Then
            SelectHost(target)
        End If
    End Sub

    Private Shared Function CompareOrder(ByVal x As OptionsPageBase, ByVal y As OptionsPageBase) As Integer
        Return x.Order.CompareTo(y.Order)
    End Function

    ''' <summary>
    ''' Adds a node for page, and its children under it. A page without a control gets no node; its
    ''' children are added at its level.
    ''' </summary>
    Private Sub AddPageNode(ByVal nodes As TreeNodeCollection, ByVal page As OptionsPageBase)
        If Not page.ShowsHeader Then
            Return
        End If
        Dim childNodes As TreeNodeCollection = nodes
        Dim pageHost As PageHost = Nothing
        Try
            pageHost = New PageHost(_host, page, page.XmlKey)
        Catch ex As Exception
            _host.ShowException(ex, page.GetType())
        End Try
        If pageHost IsNot Nothing AndAlso pageHost.PageControl IsNot Nothing AndAlso Not _pageHosts.ContainsKey(page.XmlKey) Then
            Dim node As New TreeNode(page.Title)
            node.Tag = pageHost
            If pageHost.Icon IsNot Nothing Then
                _icons.Images.Add(page.XmlKey, pageHost.Icon)
                node.ImageKey = page.XmlKey
                node.SelectedImageKey = page.XmlKey
            End If
            nodes.Add(node)
            _pageHosts.Add(page.XmlKey, pageHost)
            _nodes.Add(pageHost, node)
            childNodes = node.Nodes
        End If
        For Each child As OptionsPageBase In page.ChildPages
            AddPageNode(childNodes, child)
        Next
    End Sub

    Private Function FindHost(ByVal settingsType As Type) As PageHost
        For Each pageHost As PageHost In _pageHosts.Values
            If settingsType.IsInstanceOfType(pageHost.OptionsPage) Then
                Return pageHost
            End If
        Next
        Return Nothing
    End Function

    Private Sub SelectHost(ByVal pageHost As PageHost)
        ShowHost(pageHost)
        _tabPage.Tree.SelectedNode = _nodes(pageHost)
    End Sub

    Private Sub TabPage_SelectionChanged(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        If e.Node IsNot Nothing Then
            ShowHost(CType(e.Node.Tag, PageHost))
        End If
    End Sub

    ''' <summary>
    ''' Loads the page on its first showing and puts its control in the right panel.
    ''' </summary>
    Private Sub ShowHost(ByVal pageHost As PageHost)
        If pageHost Is _currentHost Then
            Return
        End If
        If Not _loadedHosts.ContainsKey(pageHost.OptionName) Then
            pageHost.OptionsPage.EnsureLoaded()
            If Not pageHost.TryLoad() Then
                Return
            End If
            _loadedHosts.Add(pageHost.OptionName, pageHost)
            pageHost.SetReadOnly(_isReadOnly)
            CType(pageHost.PageControl, IOptionsPage).SetPageHosts(_loadedHosts)
            pageHost.PageControl.Dock = DockStyle.Fill
            _tabPage.SecondPanel.Controls.Add(pageHost.PageControl)
        End If
        If _currentHost IsNot Nothing Then
            _currentHost.PageControl.Visible = False
        End If
        _currentHost = pageHost
        _headerLabel.Text = pageHost.Title
        pageHost.PageControl.Visible = True
        pageHost.PageControl.BringToFront()
    End Sub

    ''' <summary>
    ''' The check box marks the options file read-only; the pages follow the state the file really
    ''' has afterwards.
    ''' </summary>
    Private Sub TabPage_ReadOnlyChanged(ByVal isChecked As Boolean)
        Try
            _host.OptionsManager.IsReadOnly = isChecked
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
        _isReadOnly = _host.OptionsManager.IsReadOnly
        _tabPage.SetReadOnlyChecked(_isReadOnly)
        For Each pageHost As PageHost In _loadedHosts.Values
            pageHost.SetReadOnly(_isReadOnly)
        Next
    End Sub

    ''' <summary>
    ''' Writes each loaded page back. A page that refuses its values is shown with its message and
    ''' the dialog stays open. A read-only options file is not written.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        For Each pageHost As PageHost In _loadedHosts.Values
            Dim cancel As Boolean = False
            Dim errorMessage As String = ""
            CType(pageHost.PageControl, IOptionsPage).SaveOptions(pageHost.OptionsPage, cancel, errorMessage)
            If cancel Then
                SelectHost(pageHost)
                If errorMessage <> "" Then
                    _host.ShowMessage(errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return
            End If
        Next
        If _loadedHosts.Count > 0 AndAlso Not _isReadOnly Then
            _host.OptionsManager.Save()
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        _tabPage.RefreshLayout()
    End Sub

    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        Dim helpKeyword As String = ""
        If _currentHost IsNot Nothing Then
            helpKeyword = _currentHost.HelpKeyword
        End If
        HelpService.HandleHelpRequested(_host, helpKeyword, hevent)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Without OK, what a refused OK wrote into the pages is read again from the options file.
        If Me.DialogResult <> DialogResult.OK Then
            For Each pageHost As PageHost In _loadedHosts.Values
                pageHost.OptionsPage.MarkLoaded(-1)
            Next
        End If
        For Each pageHost As PageHost In _pageHosts.Values
            pageHost.Close()
        Next
        MyBase.OnFormClosed(e)
    End Sub

End Class
