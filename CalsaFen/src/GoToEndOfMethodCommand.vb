''' <summary>
''' Navigation command that jumps to the end of the enclosing method's body, with no group
''' separator.
''' </summary>
Friend Class GoToEndOfMethodCommand
    Inherits MethodNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToEndOfMethod", 125, AddInSupport.CommandFlags2.None, AddInSupport.NavigationPoint.Ending)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandGoToEndOfMethod")
        End Get
    End Property

End Class
