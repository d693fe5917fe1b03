''' <summary>
''' Base of the actions behind result nodes that concern one project: the project is kept by its
''' unique name and found again in the open solution when the action runs.
''' </summary>
Friend MustInherit Class OperationCommand
    Inherits INodeBuilder

    Private ReadOnly _project As ProjectInfo
    Private ReadOnly _projectUniqueName As String = ""

    Protected Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host)
        _project = project
        If project IsNot Nothing Then
            _projectUniqueName = project.UniqueName
        End If
    End Sub

    Friend ReadOnly Property ProjectUniqueName() As String
        Get
            Return _projectUniqueName
        End Get
    End Property

    ''' <summary>
    ''' Original gives the project captured at construction; any other selector looks the project
    ''' up again by its unique name and tells the user when it is no longer in the solution.
    ''' </summary>
    Protected Function GetProject(ByVal selector As AddInSupport.ScopeSelector) As ProjectInfo
        If selector = AddInSupport.ScopeSelector.Original Then
            Return _project
        End If
        If _projectUniqueName = "" OrElse Me.Host.SolutionManager Is Nothing Then
            Return Nothing
        End If
        Return Me.Host.SolutionManager.FindProject(_projectUniqueName, Definitions.ProjectMatchKind.ByUniqueName, Definitions.FileOptions.ShowMessage)
    End Function

End Class
