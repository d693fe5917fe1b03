''' <summary>
''' Binds a solution-list options page to its own settings key and reports it as disabled, because
''' IsEnabled always returns False.
''' </summary>
Friend Class DoNothingSolutionsOptions
    Inherits SolutionListOptions

    Private Const OptionsKey As String = "DoNothingSolutionsAdminOptions"

    Friend Sub New(ByVal addin As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(addin, OptionsKey, resources)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
