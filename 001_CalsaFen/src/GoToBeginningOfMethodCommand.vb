''' <summary>
''' Method navigation fixed to the Beginning point. All the work is done in MethodNavigationCommand.
''' </summary>
Friend Class GoToBeginningOfMethodCommand
    Inherits MethodNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToBeginningOfMethod", 124, AddInSupport.CommandFlags2.BeginGroup, AddInSupport.NavigationPoint.Beginning)
    End Sub

    Protected Overrides ReadOnly Property CommandTextName() As String
        Get
            Return App.GetCommandText("TextCommandGoToBeginningOfMethod")
        End Get
    End Property

End Class
