''' <summary>
''' Navigation command that jumps to the end of the enclosing type's body, with no group separator.
''' </summary>
Friend Class GoToEndOfClassCommand
    Inherits ClassNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToEndOfClass", 127, AddInSupport.CommandFlags2.None, AddInSupport.NavigationPoint.Ending)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandGoToEndOfClass")
        End Get
    End Property

End Class
