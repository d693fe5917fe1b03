' Tool-window control that lists favorite solutions and acts on them through a toolbar and context
' menu. The base class calls InitializePage and CreateToolbar, then fills the list through
' CreateListItem, once for each path in the dictionary from GetElementDictionary on the page from
' GetOptions. Each path becomes a VersionedSolutionItem after the solution file's header is read
' for its format version; missing files and unknown versions are left out. The toolbar's
' ItemStateQuery and ItemClicked events drive UpdateStatus and ExecuteCommand, and host events
' refresh the list. The reuse-instance toggle keeps the user's choice in
' _reuseSameInstanceChecked, and _doNotSave separates the user's clicks from changes made by code.
Partial Friend NotInheritable Class FavoriteSolutionsControl

    ' Indexes Of Icons
    Private Const IconIndexSolutionVS2005 As Integer = 0
    Private Const IconIndexSolutionVS2008 As Integer = 1
    Private Const IconIndexClosedFolder As Integer = 2
    Private Const IconIndexAddCurrentSolution As Integer = 3
    Private Const IconIndexOpenFolder As Integer = 4
    Private Const IconIndexReuseSameInstance As Integer = 5
    Private Const IconIndexOptions As Integer = 6

    ' Control Constants
    Friend Const LoadSolutionButtonId As String = "ID_BUTTON_LOAD_FAVORITE_SOLUTION"
    ''' <summary>
    ''' These ids name the entries registered in CreateToolbar, and the same values arrive as id in
    ''' UpdateStatus and ExecuteCommand.
    ''' </summary>
    Friend Const LoadAndCloseButtonId As String = "ID_BUTTON_LOAD_FAVORITE_SOLUTION_AND_CLOSE_WINDOW"
    Friend Const RemoveSolutionButtonId As String = "ID_BUTTON_REMOVE_FAVORITE_SOLUTION"
    Friend Const AddToFavoritesButtonId As String = "ID_BUTTON_ADD_CURRENT_SOLUTION_TO_FAVORITES"
    Friend Const OpenFolderButtonId As String = "ID_BUTTON_OPEN_FOLDER_ON_DISK"
    Friend Const ReuseInstanceButtonId As String = "ID_BUTTON_REUSE_CURRENT_VS_INSTANCE"
    Friend Const OptionsButtonId As String = "ID_BUTTON_OPTIONS"

    ' Non Control Fields
    Private WithEvents App As AddInHost
    ''' <summary>
    ''' Declared WithEvents, so assigning it in CreateToolbar attaches UpdateStatus and
    ''' ExecuteCommand, and setting it to Nothing in Detach removes them.
    ''' </summary>
    Private WithEvents MenuManager As ToolbarManager
    Private _reuseSameInstance As ToolbarEntry
    ''' <summary>
    ''' The user's last choice for the reuse toggle. It is restored whenever the toggle becomes
    ''' available again for a matching-version item.
    ''' </summary>
    Private _reuseSameInstanceChecked As Boolean
    ''' <summary>
    ''' True only while UpdateStatus forces the toggle off, so ExecuteCommand does not record that
    ''' change as the user's choice.
    ''' </summary>
    Private _doNotSave As Boolean
    Private _addCurrentSolutionCommand As AddCurrentSolutionToFavoritesCommand

#Region " Initialization "

    Protected Overrides Sub InitializePage(ByRef tableName As String, ByRef imagesBitmapId As Integer, ByRef imagesColor As String)
        ' Initialize non-UI objects
        App = Host
        ' Found by the name the command passes to its base constructor, so the two strings must
        ' match; a command of another type makes DirectCast throw.
        _addCurrentSolutionCommand = DirectCast(App.GetCommand("AddCurrentSolutionToFavorites"), AddCurrentSolutionToFavoritesCommand)

        ' Initialize root sections and icons
        tableName = "Favorite_Solutions"
        imagesBitmapId = 3
        ' imagesColor receives a registry path built from the favorites area and the running IDE's
        ' version string.
        imagesColor = App.GetRegistryPath(Definitions.RegistryArea.FavoriteSolutions, App.Ide.VersionString)
    End Sub

    Protected Overrides Function CreateToolbar() As ToolbarManager

        ' Create Menu Manager
        MenuManager = New ToolbarManager(App, "FavoriteSolutions", MyBase.ButtonToolStrip, Definitions.ImageKind.ExplanationPanel, Definitions.ToolbarMode.ToolWindow)
        ' The third argument is the image index, matching the IconIndex constants (0 load, 1 load
        ' and close, 2 remove, 4 folder, 3 add, 5 reuse, 6 options).
        MenuManager.GetItems().AddItem(LoadSolutionButtonId, "TextLoadSolution", 0, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Primary, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.General)
        MenuManager.GetItems().AddItem(LoadAndCloseButtonId, "TextLoadSolutionAndCloseWindow", 1, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Primary, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.General)
        MenuManager.GetItems().AddItem(RemoveSolutionButtonId, "TextRemoveSolution", 2, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Primary, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.General)
        MenuManager.GetItems().AddItem(OpenFolderButtonId, "TextOpenSolutionFolder", 4, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Secondary, Definitions.CommandFlags.Toolbar Or Definitions.CommandFlags.ContextMenu, AddInSupport.CommandCategory.General)
        ' The add-current-solution, reuse and options entries carry only the Toolbar flag, so they
        ' do not appear in the context menu.
        MenuManager.GetItems().AddItem(AddToFavoritesButtonId, "TextCommandAddCurrentSolutionToFavorites", 3, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Secondary, Definitions.CommandFlags.Toolbar, AddInSupport.CommandCategory.General)
        ' The only checkable entry; its handle is kept so its Checked state can be read and set
        ' later.
        _reuseSameInstance = MenuManager.GetItems().AddItem(ReuseInstanceButtonId, "TextReuseCurrentVSNETInstance", 5, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Secondary, Definitions.CommandFlags.Toolbar, AddInSupport.CommandCategory.General)
        MenuManager.GetItems().AddItem(OptionsButtonId, "TextOptions", 6, Definitions.CheckState3.NotCheckable, Definitions.CommandGroup.Secondary, Definitions.CommandFlags.Toolbar, AddInSupport.CommandCategory.Options)

        ' Initial state of Reuse Same Instance
        If App.SolutionManager.EnsureSolutionOpen(Definitions.ErrorPolicy.Silent) Then
            ' With a solution already open the toggle starts unchecked, so loading launches a
            ' separate process. With none open it starts checked, and the solution loads in this
            ' instance.
            _reuseSameInstance.Checked = False
        Else
            _reuseSameInstance.Checked = True
        End If

        ' Save initial state
        _reuseSameInstanceChecked = _reuseSameInstance.Checked

        Return MenuManager
    End Function

    Protected Overrides Sub UpdateColumnHeaders()

        ' Labels
        MyBase.FavoriteItemsListView.Columns.Item(0).Text = App.GetString("TextFile")
        ' Columns 0 to 2 match what CreateListItem stores: file name as Text, then version and
        ' folder as sub-items.
        MyBase.FavoriteItemsListView.Columns.Item(1).Text = App.GetString("TextVersion")
        MyBase.FavoriteItemsListView.Columns.Item(2).Text = App.GetString("TextFolder")

    End Sub

    Protected Overrides Function IsSelectableItem(ByVal item As SolutionItem) As Boolean
        Dim ret As Boolean = False
        If Not item Is Nothing Then
            ' A non-null item is loaded at once, and the result of LoadSolution is returned as the
            ' answer.
            ret = LoadSolution(item)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns Nothing when the object is not a String, when the file is missing, or when its
    ''' version is not recognized, so such entries never reach the list.
    ''' </summary>
    Protected Overrides Function CreateListItem(ByVal selectedObject As Object) As SolutionItem
        Dim solutionVersion As PageKindRequest
        Dim treeItem As VersionedSolutionItem = Nothing
        Dim ver As String = Nothing

        If TypeOf selectedObject Is String Then
            Dim solutionFileName As String = DirectCast(selectedObject, String)
            If FileHelper.FileExists(App, solutionFileName, Definitions.FileOptions.None) Then
                ' Store solutions
                solutionVersion = GetSolutionVersion(solutionFileName)
                If solutionVersion <> PageKindRequest.None Then
                    treeItem = New VersionedSolutionItem(Host, solutionFileName, solutionVersion)
                    With treeItem
                        ' GetSolutionVersion only returns None or one of these four values, and
                        ' None is filtered out above, so ver is always set here.
                        Select Case solutionVersion
                            Case PageKindRequest.VS2005
                                ver = "Visual Studio 2005"
                            Case PageKindRequest.VS2008
                                ver = "Visual Studio 2008"
                            Case PageKindRequest.VS2010
                                ver = "Visual Studio 2010"
                            Case PageKindRequest.VS2012
                                ver = "Visual Studio 2012"
                        End Select
                        .SubItems.Add(ver)
                        ' The folder of the path goes in the third column; for example, a solution
                        ' in C:\Src\App.sln shows C:\Src.
                        .SubItems.Add(FileHelper.GetFolder(solutionFileName))
                    End With
                End If
            End If
        End If
        Return treeItem
    End Function

    Protected Overrides Function GetOptions() As OptionsPageBase
        Dim options As FavoriteSolutionsAdminOptions = App.OptionsManager.GetPage(Of FavoriteSolutionsAdminOptions)()
        Return options
    End Function

    Protected Overrides Function GetElementDictionary(ByVal options As OptionsPageBase) As IDictionary
        Dim storedSolutions As FavoriteSolutionsAdminOptions = DirectCast(options, FavoriteSolutionsAdminOptions)
        ' The dictionary is keyed and valued by the full solution path.
        Return storedSolutions.Solutions
    End Function

    Protected Overrides Function IsFavorite(ByVal item As Object) As Boolean
        ' Every listed entry counts as a favorite.
        Return True
    End Function

    ''' <summary>
    ''' Disposes the menus first, then clears the WithEvents fields, which detaches their handlers
    ''' so no further host or toolbar events reach this control.
    ''' </summary>
    Protected Overrides Sub Detach()
        ' Unload menu
        MenuManager.DisposeMenus()
        MenuManager = Nothing

        ' Release other objects
        App = Nothing
    End Sub

#End Region

#Region " Solutions "

    ''' <summary>
    ''' Reads the first non-empty line and maps its last space-separated token to a version. For
    ''' example, a header ending in "Format Version 10.00" yields "10.00", which maps to VS2008. A
    ''' line without a space gives LastIndexOf -1, so the whole trimmed line is compared.
    ''' </summary>
    Private Function GetSolutionVersion(ByVal solutionFileName As String) As PageKindRequest
        Dim reader As IO.StreamReader = Nothing
        GetSolutionVersion = PageKindRequest.None
        Try
            If FileHelper.FileExists(App, solutionFileName, Definitions.FileOptions.None) Then
                reader = New IO.StreamReader(solutionFileName)
                Dim line As String
                Do
                    ' Nothing = "" is True in VB, so the AndAlso test is what stops the loop at
                    ' end of file; whitespace-only lines are not skipped.
                    line = reader.ReadLine()
                Loop While line = "" AndAlso Not line Is Nothing
                If Not line Is Nothing Then
                    Dim version As String = line.Substring(line.LastIndexOf(" ") + 1).Trim()
                    ' Any other token, including a later format number, leaves the result None.
                    Select Case version
                        Case "9.00"
                            GetSolutionVersion = PageKindRequest.VS2005
                        Case "10.00"
                            GetSolutionVersion = PageKindRequest.VS2008
                        Case "11.00"
                            GetSolutionVersion = PageKindRequest.VS2010
                        Case "12.00"
                            GetSolutionVersion = PageKindRequest.VS2012
                    End Select
                End If
            End If
        Finally
            ' The reader is closed even when reading throws; the exception still propagates to the
            ' caller.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Function

    Private Function LoadSolution(ByVal item As SolutionItem) As Boolean
        Dim ret As Boolean = False
        If Not item Is Nothing Then
            Dim promptResult As EnvDTE.vsPromptResult
            ' Only VersionedSolutionItem entries are expected, since DirectCast throws for any
            ' other SolutionItem.
            Dim favoriteItem As VersionedSolutionItem = DirectCast(item, VersionedSolutionItem)
            Dim manager As SolutionManager
            Dim solutionFileName As String = favoriteItem.SolutionPath
            If FileHelper.FileExists(App, solutionFileName, Definitions.FileOptions.ShowMessage) Then
                ' The user is offered a chance to save open work first, and Cancel aborts the load
                ' with ret False.
                promptResult = DirectCast(App.Ide.Dte, EnvDTE._DTE).ItemOperations.PromptToSave
                If promptResult <> EnvDTE.vsPromptResult.vsPromptResultCancelled Then
                    If _reuseSameInstance.Checked Then
                        Try
                            manager = App.SolutionManager
                            If Not manager Is Nothing Then
                                ' The opening flag is raised around OpenSolution, and the Finally
                                ' block lowers it again even if the open throws.
                                App.SetOpeningSolution(True)
                                manager.OpenSolution(solutionFileName)
                                ret = True
                            End If
                        Finally
                            App.SetOpeningSolution(False)
                        End Try
                    Else
                        ' Otherwise the quoted path, kept as one argument even with spaces, is
                        ' passed to StartProcess with the "open" verb and a maximized window.
                        ret = FileHelper.StartProcess(App, """" & solutionFileName & """", "open", "", ProcessWindowStyle.Maximized, Definitions.OpenOptions.Normal, Definitions.ErrorPolicy.ShowMessage)
                    End If
                End If
            End If
        End If
        Return ret
    End Function

    Private Sub OpenFolderOnDisk()
        Try
            ' Get item clicked
            If MyBase.FavoriteItemsListView.SelectedItems.Count > 0 Then
                Dim item As VersionedSolutionItem
                Dim selectedItem As ListViewItem = MyBase.FavoriteItemsListView.SelectedItems(0)
                item = DirectCast(selectedItem, VersionedSolutionItem)

                ' Show Folder
                FileHelper.OpenInExplorer(App, item.SolutionPath, AddInSupport.LinkTarget.Folder)
            End If
        Catch ex As Exception
            App.ShowException(ex, "")
        End Try
    End Sub

#End Region

#Region " Public Properties "

    Friend ReadOnly Property GetCommandBar() As ToolbarManager
        Get
            Return MenuManager
        End Get
    End Property

    Friend ReadOnly Property ReuseInstanceButton() As ToolbarEntry
        Get
            Return _reuseSameInstance
        End Get
    End Property

#End Region

#Region " UI Updating "

    Private Sub App_FavoriteSolutionAdded(ByVal solutionFileName As String, ByVal scope As AddInSupport.OptionsScope) Handles App.FavoriteSolutionAdded
        ' For all-users scope the whole list is reloaded, keeping the sort. For the current user
        ' only the new path is added, with ForceDisplay.Force.
        If scope = AddInSupport.OptionsScope.AllUsers Then
            LoadItems(AddInSupport.RefreshMode.KeepSort)
        Else
            MyBase.AddItemToList(solutionFileName, AddInSupport.ForceDisplay.Force)
        End If
    End Sub

    Private Sub App_SolutionClosed() Handles App.SolutionClosed
        ' The toolbar states are queried again because the add-current-solution entry takes its
        ' state from that command's QueryStatus.
        MenuManager.QueryItemStates()
    End Sub

    Private Sub App_SolutionOpened() Handles App.SolutionOpened
        MenuManager.QueryItemStates()
    End Sub

    Private Sub App_WindowShown(ByVal window As WindowWrapper) Handles App.WindowShown
        ' The list reloads only when the window being shown is this control's own.
        If MyBase.CommandState.IsSameWindow(window) Then
            LoadItems(AddInSupport.RefreshMode.KeepSort)
        End If
    End Sub

#End Region

#Region " Menu Updating "

    Private Sub UpdateStatus(ByVal id As String, ByRef status As Boolean) Handles MenuManager.ItemStateQuery
        Dim fileTreeItem As VersionedSolutionItem = Nothing
        ' If with an Integer count treats any non-zero count as True; with no selection
        ' fileTreeItem stays Nothing.
        If MyBase.FavoriteItemsListView.SelectedItems.Count Then fileTreeItem = DirectCast(MyBase.FavoriteItemsListView.SelectedItems(0), VersionedSolutionItem)

        ' Every entry starts disabled, and a case below enables it only when its condition holds.
        status = False
        Select Case id
            Case LoadSolutionButtonId
                If Not fileTreeItem Is Nothing Then status = True
            Case LoadAndCloseButtonId
                If Not fileTreeItem Is Nothing Then status = True
            Case RemoveSolutionButtonId
                If Not fileTreeItem Is Nothing Then status = True
            Case OpenFolderButtonId
                If MyBase.FavoriteItemsListView.SelectedItems.Count Then status = True
            Case AddToFavoritesButtonId
                ' The status must equal exactly Supported Or Enabled; any extra flag bit leaves
                ' the entry disabled.
                If _addCurrentSolutionCommand.QueryStatus() = (AddInSupport.CommandStatusFlags.Supported Or AddInSupport.CommandStatusFlags.Enabled) Then status = True
            Case ReuseInstanceButtonId
                ' For example, running the 2010 IDE with a VS2008 item selected forces the toggle
                ' off and leaves it disabled, so loading starts a new process. A VS2010 item
                ' restores the user's saved choice and enables it. With no selection the toggle is
                ' left as is.
                If Not fileTreeItem Is Nothing Then
                    If fileTreeItem.Version = App.Ide.Version Then
                        _reuseSameInstance.Checked = _reuseSameInstanceChecked
                        status = True
                    Else
                        _doNotSave = True
                        _reuseSameInstance.Checked = False
                        _doNotSave = False
                    End If
                End If
            Case OptionsButtonId
                status = True
        End Select
    End Sub

    Private Sub ExecuteCommand(ByVal id As String) Handles MenuManager.ItemClicked
        Dim treeItem As SolutionItem = Nothing
        ' treeItem is Nothing with no selection; LoadSolution then returns False, and the window
        ' is not hidden.
        If MyBase.FavoriteItemsListView.SelectedItems.Count Then treeItem = DirectCast(MyBase.FavoriteItemsListView.SelectedItems(0), SolutionItem)

        Try
            Select Case id
                Case LoadSolutionButtonId         ' Load solution
                    LoadSolution(treeItem)

                Case LoadAndCloseButtonId     ' Load solution and close window
                    If LoadSolution(treeItem) Then
                        ' The window is hidden only when the load succeeded.
                        MyBase.CommandState.CloseWindow(AddInSupport.CloseMode.Hide)
                    End If

                Case RemoveSolutionButtonId         ' Remove solution from list
                    RemoveItem(treeItem)

                Case OpenFolderButtonId  ' Open Folder on Disk
                    OpenFolderOnDisk()

                ' The toggle's new Checked state is saved as the user's choice unless UpdateStatus
                ' is forcing it at that moment.
                Case ReuseInstanceButtonId   ' ReuseSameInstance
                    ' This code is executed in reponse to the click event And also by code below
                    ' to change the state of the button programatically, so ignore it in the latter case
                    If Not _doNotSave Then _reuseSameInstanceChecked = _reuseSameInstance.Checked

                Case AddToFavoritesButtonId  ' AddCurrentSolutionToFavorites
                    ' The result of adding is not used here; a successful add raises
                    ' FavoriteSolutionAdded, which updates the list.
                    AddCurrentSolutionToFavoritesCommand.AddCurrentSolution(App)

                Case OptionsButtonId    ' Options
                    OpenItemProperties()
            End Select

        Catch ex As Exception
            ' Any exception from a command is shown through the host and not rethrown.
            App.ShowException(ex, "")
        End Try
    End Sub

#End Region

#Region " Control Types "

    ''' <summary>
    ''' List entry that keeps the full solution path and the detected version. Its visible text is
    ''' only the file name.
    ''' </summary>
    Friend Class VersionedSolutionItem
        Inherits SolutionItem

        Private _fileName As String
        Private _solutionVersion As PageKindRequest

        Friend Sub New(ByVal addIn As AddInHost, ByVal fileName As String, ByVal solutionVersion As PageKindRequest)
            MyBase.New(fileName)
            _fileName = fileName
            _solutionVersion = solutionVersion
            Me.Text = IO.Path.GetFileName(fileName)
            Select Case _solutionVersion
                Case PageKindRequest.VS2005
                    Me.ImageIndex = 61
                Case PageKindRequest.VS2008
                    Me.ImageIndex = 62
                Case PageKindRequest.VS2010
                    Me.ImageIndex = 63
                Case Else
                    ' VS2012 and any other value share image 64.
                    Me.ImageIndex = 64
            End Select
        End Sub

        Friend ReadOnly Property SolutionPath() As String
            Get
                Return _fileName
            End Get
        End Property

        Friend ReadOnly Property Version() As PageKindRequest
            Get
                Return _solutionVersion
            End Get
        End Property
    End Class

#End Region

End Class
