''' <summary>
''' Navigation command that jumps to the start of the enclosing method's body, and starts a new
''' group in its menu.
''' </summary>
Friend Class GoToBeginningOfMethodCommand
    Inherits MethodNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToBeginningOfMethod", 124, AddInSupport.CommandFlags2.BeginGroup, AddInSupport.NavigationPoint.Beginning)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandGoToBeginningOfMethod")
        End Get
    End Property

End Class
