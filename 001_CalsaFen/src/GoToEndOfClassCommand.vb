''' <summary>
''' Same as GoToBeginningOfClassCommand but for the Ending point and without BeginGroup.
''' </summary>
Friend Class GoToEndOfClassCommand
    Inherits ClassNavigationCommand

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "GoToEndOfClass", 127, AddInSupport.CommandFlags2.None, AddInSupport.NavigationPoint.Ending)
    End Sub

    Protected Overrides ReadOnly Property CommandTextName() As String
        Get
            Return App.GetCommandText("TextCommandGoToEndOfClass")
        End Get
    End Property

End Class
