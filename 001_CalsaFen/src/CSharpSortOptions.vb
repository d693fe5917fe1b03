Friend Class CSharpSortOptions
    Inherits SortOptionsBase

    Private Const Key As String = "CSharpSortCodeElementsAdminOptions"

    Friend Sub New(ByVal Admin As AddInHost, ByVal VsCompletion As Definitions.ResourceProvider)
        ' Option4 gets no Module group; the base adds one only for Option2.
        MyBase.New(Admin, VsCompletion, ExecutionFlags.Option4, Key, 68)
    End Sub

End Class
