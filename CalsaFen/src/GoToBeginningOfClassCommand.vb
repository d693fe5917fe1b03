''' <summary>
''' Navigation command that jumps to the start of the enclosing type's body, and starts a new group
''' in its menu.
''' </summary>
Friend Class GoToBeginningOfClassCommand
    Inherits ClassNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToBeginningOfClass", 126, AddInSupport.CommandFlags2.BeginGroup, AddInSupport.NavigationPoint.Beginning)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandGoToBeginningOfClass")
        End Get
    End Property

End Class
