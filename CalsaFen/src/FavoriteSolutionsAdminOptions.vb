''' <summary>
''' Options page that holds the favorite-solutions list under the fixed id
''' "FavoriteSolutionsAdminOptions". Its IsEnabled always returns False.
''' </summary>
Friend Class FavoriteSolutionsAdminOptions
    Inherits SolutionListOptions

    Private Const Id As String = "FavoriteSolutionsAdminOptions"

    Friend Sub New(ByVal addIn As AddInHost, ByVal solutionType As Definitions.ResourceProvider)
        MyBase.New(addIn, Id, solutionType)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
