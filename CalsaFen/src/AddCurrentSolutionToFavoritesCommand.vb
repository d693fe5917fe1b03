''' <summary>
''' Adds the currently open solution's full path to the favorite-solutions list. Execute calls the
''' shared AddCurrentSolution, which gets the path from the host's solution manager and passes it to
''' AddSolutionToFavorites. That method stores the path in the FavoriteSolutionsAdminOptions page,
''' saves the page and raises the host's FavoriteSolutionAdded event. The favorites tool window
''' calls AddCurrentSolution directly, without a command instance.
''' </summary>
Friend Class AddCurrentSolutionToFavoritesCommand
    Inherits CommandBase

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "AddCurrentSolutionToFavorites", 151, AddInSupport.CommandFlags2.Option2 Or AddInSupport.CommandFlags2.Option8, AddInSupport.CommandFlags2.BeginGroup, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Execute = AddCurrentSolution(Host)
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandAddCurrentSolutionToFavorites")
        End Get
    End Property

    Friend Shared Function AddCurrentSolution(ByVal addIn As AddInHost) As Boolean
        Dim ret As Boolean = False

        Cursor.Current = Cursors.WaitCursor

        Dim solutionFileName As String
        Dim manager As SolutionManager
        manager = addIn.SolutionManager
        If Not manager Is Nothing Then
            solutionFileName = manager.GetSolutionPath(Definitions.NameKind.FullName, Definitions.FileOptions.ShowMessage)
            ' An empty path leaves ret False, so nothing is stored and the command reports
            ' failure.
            If solutionFileName <> "" Then
                ' Add current solution to favorites
                ret = AddSolutionToFavorites(addIn, solutionFileName)
            End If
        End If

        Cursor.Current = Cursors.Default
        Return ret
    End Function

    Friend Shared Function AddSolutionToFavorites(ByVal addIn As AddInHost, _
                                                  ByVal solutionFileName As String) As Boolean
        ' Store solutions
        Dim ret As Boolean = False
        Dim solutionsOptions As FavoriteSolutionsAdminOptions = addIn.OptionsManager.GetPage(Of FavoriteSolutionsAdminOptions)()
        Dim isGlobal As Boolean = solutionsOptions.IsGlobal
        ' The path is both key and value, and the lookup uses the dictionary's default ordinal,
        ' case-sensitive comparison.
        If Not solutionsOptions.Solutions.ContainsKey(solutionFileName) Then
            solutionsOptions.Solutions.Add(solutionFileName, solutionFileName)
            ' The event is raised after Save whatever Save returned; Save's result only becomes
            ' the return value.
            ret = solutionsOptions.Save()
            If isGlobal Then
                addIn.RaiseFavoriteSolutionAdded(solutionFileName, AddInSupport.OptionsScope.AllUsers)
            Else
                addIn.RaiseFavoriteSolutionAdded(solutionFileName, AddInSupport.OptionsScope.CurrentUser)
            End If
        Else
            ' A path already in the list counts as success, with no save and no event.
            ret = True
        End If
        Return ret
    End Function
End Class
