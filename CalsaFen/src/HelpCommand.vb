''' <summary>
''' Command that shows the add-in's help through HelpService and starts a new menu group.
''' </summary>
Friend Class HelpCommand
    Inherits CommandBase

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "Help", 139, AddInSupport.CommandFlags2.Option1 Or AddInSupport.CommandFlags2.Option4, AddInSupport.CommandFlags2.BeginGroup, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Function Execute() As Boolean
        HelpService.ShowHelp(Host)
        ' Success is reported without checking whether the help actually appeared.
        Execute = True
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandHelp")
        End Get
    End Property

End Class
