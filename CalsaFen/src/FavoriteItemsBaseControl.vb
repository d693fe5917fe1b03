' Base for tool-window lists of favorite items. Subclasses supply the columns, toolbar, options
' page, stored dictionary, filtering and list-item creation. Initialize must run first: it stores
' the host and window, asks the subclass for the column layout, adds the columns, restores their
' saved order and creates the toolbar and the ListViewController. The controller's ItemDeleted and
' ItemActivated events drive removal and activation. LoadItems rebuilds the list from the options
' dictionary, RemoveItem deletes from both the list and the dictionary and saves, and UnInitialize
' saves the column order and detaches everything it created.
Imports System.Windows.Forms

Friend MustInherit Class FavoriteItemsBaseControl
    Implements IAssistantHost

#Region "Private Member Variables"

    Private _host As AddInHost
    Private _window As WindowWrapper
    ''' <summary>
    ''' Filled by InitializePage and passed to KeyRouter when routing command keys.
    ''' </summary>
    Private _ResourceBaseName As String
    ''' <summary>
    ''' Filled by InitializePage and used as the key to restore and save the column order.
    ''' </summary>
    Private _ColumnName As String
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its events. It is created in
    ''' Initialize and cleared in UnInitialize.
    ''' </summary>
    Private WithEvents _listController As ListViewController
    Private _toolbar As ToolbarManager

#End Region ' Private Member Variables

#Region "Abstract members"

    ''' <summary>
    ''' When implemented retrieves column information for this favorite item type
    ''' </summary>
    Protected MustOverride Sub InitializePage(ByRef resourceBaseName As String, ByRef columnsCount As Integer, ByRef columnName As String)

    ''' <summary>
    ''' Called when captions are refreshed, after the toolbar menus are detached and before the
    ''' columns are auto-sized, so headers get their text here.
    ''' </summary>
    Protected MustOverride Sub UpdateColumnHeaders()

    Protected MustOverride Function CreateToolbar() As ToolbarManager

    Protected MustOverride Function IsSelectableItem(ByVal item As SolutionItem) As Boolean

    Protected MustOverride Function CreateListItem(ByVal fav As Object) As SolutionItem

    Protected MustOverride Function GetOptions() As OptionsPageBase

    ''' <summary>
    ''' RemoveItem removes entries by SolutionItem.FilePath, so the keys of the returned dictionary
    ''' must match that value.
    ''' </summary>
    Protected MustOverride Function GetElementDictionary(ByVal options As OptionsPageBase) As IDictionary

    ''' <summary>
    ''' LoadItems applies this filter to each dictionary value and skips values for which it returns
    ''' False.
    ''' </summary>
    Protected MustOverride Function IsFavorite(ByVal fav As Object) As Boolean

    Protected MustOverride Sub Detach()

#End Region ' Abstract members

#Region "Protected members"

    ''' <summary>
    ''' Occurs before favorite items are loaded.
    ''' </summary>
    Protected Overridable Sub OnBeforeLoadItems()

    End Sub

    ''' <summary>
    ''' Occurs just after the favorite items are loaded
    ''' </summary>
    Protected Overridable Sub OnAfterLoadItems()

    End Sub

    ''' <summary>
    ''' Gets the add-in host object.
    ''' </summary>
    Protected ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property ' Host

    ''' <summary>
    ''' Add a favorite item to the list.
    ''' </summary>
    ''' <param name="fav">The favorite item to add.</param>
    ''' <param name="forceDisplay">If Force, the item is selected and made visible.</param>
    Protected Sub AddItemToList(ByVal fav As Object, ByVal forceDisplay As AddInSupport.ForceDisplay)
        ' Nothing from the caller or from CreateListItem is skipped silently. With Force, the new
        ' item is selected and the list is re-sorted only while the window is visible. Exceptions
        ' are shown through the host and not rethrown.
        Try
            If fav IsNot Nothing Then
                Dim item As SolutionItem = CreateListItem(fav)
                If item IsNot Nothing Then
                    Me.FavoriteItemsListView.Items.Add(item)

                    If forceDisplay = AddInSupport.ForceDisplay.Force Then
                        ListViewHelper.SelectAndFocus(item)
                        If _window.Visible Then
                            ListViewHelper.SortAndRefresh(_host, Me.FavoriteItemsListView)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the specified item from the list.
    ''' </summary>
    ''' <param name="favoriteItem">the item to remove</param>
    Protected Sub RemoveItem(ByVal favoriteItem As SolutionItem)
        ' The dictionary is changed only when the helper reports that the item was removed from
        ' the list.
        If ListViewHelper.RemoveItemAndSelectNext(Me.FavoriteItemsListView, favoriteItem) Then
            Dim reloaded As Boolean
            Dim propertyCollection As IDictionary

            Dim options As OptionsPageBase = GetOptions()
            If options IsNot Nothing Then
                ' EnsureLoaded returns True when it had to load the page. In that case the list is
                ' rebuilt from the loaded dictionary after the removal is saved.
                reloaded = options.EnsureLoaded()
                propertyCollection = GetElementDictionary(options)
                If propertyCollection IsNot Nothing Then
                    propertyCollection.Remove(favoriteItem.FilePath)
                    options.Save()

                    If reloaded Then
                        LoadItems(AddInSupport.RefreshMode.Default)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Open the options window.
    ''' </summary>
    Protected Sub OpenItemProperties()
        Try
            ' Opens the options dialog on the FavoriteItemsSettings page, which
            ' FavoriteItemsAdminOptionsPage edits.
            _host.ShowOptions(_host, GetType(FavoriteItemsSettings), Nothing, AddInSupport.ReportMode.Default, Nothing, Nothing)
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Process the specified command key.
    ''' </summary>
    ''' <param name="msg">The window message to process.</param>
    ''' <param name="keyData">One of the Keys values that represents the key to process.</param>
    ''' <returns>true if the character was processed; otherwise, false.</returns>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim bRes As Boolean = False

        ' KeyRouter gets the first chance at the key, and the base class handles the key only when
        ' KeyRouter returns False.
        bRes = KeyRouter.ProcessCommandKey(_host, Me, msg, keyData, _window, AddInSupport.CommandIDObsolete.ShowPrivateFavorites, _ResourceBaseName)
        If Not bRes Then
            bRes = MyBase.ProcessCmdKey(msg, keyData)
        End If

        Return bRes
    End Function

#End Region

#Region "Internal members"

    ''' <summary>
    ''' Shows the window, reloads the items and focuses the list.
    ''' </summary>
    Friend Sub LoadItemsAndFocus(ByVal mode As AddInSupport.RefreshMode)
        Try
            ' The window is made visible before loading because LoadItems sorts only when the
            ' window is visible.
            _window.Visible = True
            LoadItems(mode)
            If Me.FavoriteItemsListView.CanFocus Then
                Me.FavoriteItemsListView.Focus()
            End If
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the list view. Remove all items and load them again.
    ''' </summary>
    Friend Sub LoadItems(ByVal mode As AddInSupport.RefreshMode)
        Dim col As IDictionary
        Dim options As OptionsPageBase
        Dim fav As Object
        Try
            'remove all items
            Me.FavoriteItemsListView.Items.Clear()

            If _host IsNot Nothing Then
                options = GetOptions()
                If options IsNot Nothing Then
                    options.EnsureLoaded()
                    col = GetElementDictionary(options)

                    If col IsNot Nothing Then
                        Me.OnBeforeLoadItems()
                        For Each fav In col.Values
                            If IsFavorite(fav) Then
                                ' DontForce skips per-item sorting and selection, so sorting
                                ' happens once after the loop.
                                AddItemToList(fav, AddInSupport.ForceDisplay.DontForce)
                            End If
                        Next
                        Me.OnAfterLoadItems()

                        If _window.Visible Then
                            ' KeepSort reapplies the stored sort state, and any other mode sorts
                            ' and refreshes from scratch.
                            If mode = AddInSupport.RefreshMode.KeepSort Then
                                ListViewHelper.ApplySortState(_host, Me.FavoriteItemsListView, Definitions.ItemSelectMode.Default)
                            Else
                                ListViewHelper.SortAndRefresh(_host, Me.FavoriteItemsListView)
                            End If
                        End If

                        If Me.FavoriteItemsListView.Items.Count > 0 Then
                            ListViewHelper.SelectFirstItem(Me.FavoriteItemsListView)
                        End If
                    End If
                End If
            End If

            ' This runs even when nothing was loaded, and it needs the toolbar created in
            ' Initialize.
            Me._toolbar.QueryItemStates()

        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the window wrapper given to Initialize.
    ''' </summary>
    Friend ReadOnly Property CommandState() As WindowWrapper
        Get
            Return _window
        End Get
    End Property

#End Region ' Internal members

#Region "IAssistantHost Members"

    Private Sub Initialize(ByVal host As AddInHost, ByVal window As WindowWrapper) Implements IAssistantHost.Initialize
        _host = host
        _window = window

        ' columns names
        Dim colCount As Integer
        ' All three values are returned ByRef by the subclass, and colCount decides how many
        ' columns are created.
        InitializePage(_ResourceBaseName, colCount, _ColumnName)

        ' columns for listview
        Dim i As Integer = 0
        ' For example, colCount 3 adds columns 0, 1 and 2 with empty text, which
        ' UpdateColumnHeaders fills later. colCount 0 adds none.
        Do While i <= colCount - 1
            Me.FavoriteItemsListView.Columns.Add("")
            i = i + 1
        Loop

        Me.FavoriteItemsListView.AllowColumnReorder = True

        ' column order for listview
        Try
            ' A failure to restore the saved order is ignored so initialization continues with the
            ' default order.
            ListViewHelper.RestoreColumnOrder(_host, Me.FavoriteItemsListView, _ColumnName)
        Catch ex As Exception
        End Try

        ' The toolbar is created before the controller because the controller receives it.
        Me._toolbar = Me.CreateToolbar()
        _listController = New ListViewController(_host, Me.FavoriteItemsListView, Me._toolbar)
    End Sub

    Private Sub Activate() Implements IAssistantHost.Activate
        _host.ThemeManager.ThemeUserControl(Me)

        Me._toolbar.RefreshImageList()
        ' The image list is fetched again on each activation so the current theme's images are
        ' used.
        Me.FavoriteItemsListView.SmallImageList = _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        Me.Refresh()
    End Sub

    Private Sub Deactivate() Implements IAssistantHost.RefreshCaptions
        Me._toolbar.DetachMenus()
        Me.UpdateColumnHeaders()
        ListViewHelper.AutoSizeColumns(Me.FavoriteItemsListView)
    End Sub

    Private Sub UnInitialize() Implements IAssistantHost.UnInitialize
        ' The list view is released from theming before its column order is saved.
        _host.ThemeManager.ReleaseListView(Me.FavoriteItemsListView)

        Try
            ListViewHelper.SaveColumnOrder(_host, Me.FavoriteItemsListView, _ColumnName)
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try

        ' The subclass detaches first, then the toolbar menus are disposed. Last, the controller
        ' is detached and cleared so no more events reach the handlers.
        Me.Detach()
        Me._toolbar.DisposeMenus()
        _listController.Detach()
        _listController = Nothing
    End Sub

#End Region 'IAssistantHost Members

#Region "Private Methods"

    Private Sub FavoriteItemsListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles FavoriteItemsListView.ColumnClick
        Try
            ' The clicked column index is passed as both sort arguments.
            ListViewHelper.SortByColumns(_host, Me.FavoriteItemsListView, e.Column, e.Column)
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ListController_ItemDeleted(ByVal item As System.Windows.Forms.ListViewItem) Handles _listController.ItemDeleted
        Try
            If item IsNot Nothing Then
                ' CType throws if the controller passes another ListViewItem type, and the handler
                ' catches and shows that exception.
                Dim fav2 As SolutionItem = CType(item, SolutionItem)
                Me.RemoveItem(fav2)
            End If
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ListController_ItemActivated(ByVal item As System.Windows.Forms.ListViewItem) Handles _listController.ItemActivated
        Try
            If item IsNot Nothing Then
                Dim settings As FavoriteItemsSettings
                Dim fav2 As SolutionItem = CType(item, SolutionItem)
                ' When the subclass accepts the item, the window may be hidden depending on the
                ' setting. Otherwise focus returns to the list.
                If IsSelectableItem(fav2) Then
                    ' The setting is read from the options manager on each activation, so a change
                    ' applies without reloading the list.
                    settings = _host.OptionsManager.GetPage(Of FavoriteItemsSettings)()
                    If settings.CloseWindowWhenSelectingFavoriteItem Then
                        _window.CloseWindow(AddInSupport.CloseMode.Hide)
                    End If
                Else
                    Me.FavoriteItemsListView.Focus()
                End If
            End If
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

#End Region ' Private Methods

End Class
