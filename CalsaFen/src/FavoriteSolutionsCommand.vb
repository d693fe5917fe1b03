''' <summary>
''' Opens the favorite-solutions tool window. The first Execute creates the FavoriteSolutionsControl
''' and docks it in a new tool window; later calls reuse it. Every call then loads the list and
''' focuses it.
''' </summary>
Friend Class FavoriteSolutionsCommand
    Inherits CommandBase

    ''' <summary>
    ''' Created on the first Execute and kept for the lifetime of the command. It is Nothing until
    ''' then, and Control returns it.
    ''' </summary>
    Private _userControl As FavoriteSolutionsControl

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "FavoriteSolutions", 152, AddInSupport.CommandFlags2.Option2 Or AddInSupport.CommandFlags2.Option8, AddInSupport.CommandFlags2.None, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Dim ret As Boolean = False
        ' Repeat shows refresh with KeepSort; only a newly created window gets a Full refresh.
        Dim windowState As AddInSupport.RefreshMode = AddInSupport.RefreshMode.KeepSort

        Cursor.Current = Cursors.WaitCursor

        ' Create form
        If _userControl Is Nothing Then
            _userControl = New FavoriteSolutionsControl
            Dim caption As String = Host.GetString("TextCommandFavoriteSolutions")
            ' The caption is the same localized string as CommandText, and the window uses the
            ' command's name and image.
            Host.CreateToolWindow(_userControl, Name, caption, ImageId, Definitions.ToolWindowKind.Dockable)
            windowState = AddInSupport.RefreshMode.Full
        End If

        ' Show form
        If Not _userControl Is Nothing Then
            _userControl.LoadItemsAndFocus(windowState)
            ret = True
        End If

        Cursor.Current = Cursors.Default
        Return ret
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandFavoriteSolutions")
        End Get
    End Property

    Friend ReadOnly Property Control() As FavoriteSolutionsControl
        Get
            Return _userControl
        End Get
    End Property

End Class
