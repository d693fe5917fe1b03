''' <summary>
''' Walks the items and projects selected in Solution Explorer.
''' </summary>
Friend NotInheritable Class FolderBrowser

    ''' <summary>
    ''' Called once per selected item: the item (Nothing for a project or the solution), all
    ''' the selected items, and the path of the item on disk.
    ''' </summary>
    Friend Delegate Function SelectedItemCallback(ByVal item As ProjectItemWrapper, ByVal items As List(Of ProjectItemWrapper), ByVal path As String) As Boolean

    Private Sub New()
    End Sub

    Private Shared Function GetSelection(ByVal host As AddInHost) As List(Of EnvDTE.SelectedItem)
        Dim result As New List(Of EnvDTE.SelectedItem)
        Try
            Dim selection As EnvDTE.SelectedItems = host.Ide.SelectedItems
            If selection IsNot Nothing Then
                For Each selected As EnvDTE.SelectedItem In selection
                    result.Add(selected)
                Next
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Calls callback for each selected item with its path: the file or folder of a project
    ''' item, the project file of a project, the solution file for the solution. True when
    ''' something was selected and every call returned True.
    ''' </summary>
    Friend Shared Function ForEachSelectedItem(ByVal host As AddInHost, ByVal callback As SelectedItemCallback) As Boolean
        Dim result As Boolean = False
        Dim selection As List(Of EnvDTE.SelectedItem) = GetSelection(host)
        Dim items As New List(Of ProjectItemWrapper)
        For Each selected As EnvDTE.SelectedItem In selection
            If selected.ProjectItem IsNot Nothing Then
                items.Add(New ProjectItemWrapper(host, selected.ProjectItem, Nothing, Nothing, Nothing))
            End If
        Next
        For Each selected As EnvDTE.SelectedItem In selection
            Dim item As ProjectItemWrapper = Nothing
            Dim path As String
            If selected.ProjectItem IsNot Nothing Then
                item = New ProjectItemWrapper(host, selected.ProjectItem, Nothing, Nothing, Nothing)
                path = item.GetPath(Definitions.NameKind.FullPath)
            ElseIf selected.Project IsNot Nothing Then
                path = New ProjectInfo(host, selected.Project, Nothing).GetPath(Definitions.NameKind.FullPath)
            Else
                path = host.SolutionManager().GetSolutionPath(Definitions.NameKind.FullPath, Definitions.FileOptions.Silent)
            End If
            result = callback(item, items, path)
            If Not result Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' The selected projects (a project item hosting a project counts as that project); with
    ''' the solution selected, every project of the solution.
    ''' </summary>
    Friend Shared Function GetSelectedProjects(ByVal host As AddInHost) As List(Of ProjectInfo)
        Dim result As New List(Of ProjectInfo)
        For Each selected As EnvDTE.SelectedItem In GetSelection(host)
            Dim project As EnvDTE.Project = selected.Project
            If project Is Nothing AndAlso selected.ProjectItem IsNot Nothing Then
                project = ProjectItemWrapper.GetSubProject(selected.ProjectItem)
            End If
            If project IsNot Nothing Then
                result.Add(New ProjectInfo(host, project, Nothing))
            ElseIf selected.ProjectItem Is Nothing Then
                result.AddRange(host.SolutionManager().GetProjects(ExecutionFlags.Option1))
            End If
        Next
        Return result
    End Function

End Class
