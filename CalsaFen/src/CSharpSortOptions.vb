''' <summary>
''' Sort options page for the Option4 language flag, saved under its own key with order 68.
''' </summary>
Friend Class CSharpSortOptions
    Inherits SortOptionsBase

    Private Const Key As String = "CSharpSortCodeElementsAdminOptions"

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, resources, ExecutionFlags.Option4, Key, 68)
    End Sub

End Class
