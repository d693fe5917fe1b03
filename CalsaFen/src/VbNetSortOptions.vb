''' <summary>
''' Sort options page for the Option2 language flag, the only flag that also gets a Module rule
''' group; order 67.
''' </summary>
Friend Class VbNetSortOptions
    Inherits SortOptionsBase

    Private Const Key As String = "VBNETSortCodeElementsAdminOptions"

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, resources, ExecutionFlags.Option2, Key, 67)
    End Sub

End Class
