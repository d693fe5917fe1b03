''' <summary>
''' Command that opens the options dialog on its first page.
''' </summary>
Friend Class OptionsCommand
    Inherits CommandBase

    Friend Sub New(ByVal addIn As AddInHost)
        ' Unlike the folder commands, this one is registered in the General command category.
        MyBase.New(addIn, AppConstants.OptionsCommand, 30, AddInSupport.CommandFlags2.Option1 Or AddInSupport.CommandFlags2.Option4, AddInSupport.CommandFlags2.BeginGroup, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Function Execute() As Boolean
        ' Only the host and the Default report mode are passed to ShowOptions; every other
        ' argument is Nothing.
        Host.ShowOptions(Host, Nothing, Nothing, AddInSupport.ReportMode.Default, Nothing, Nothing)
        ' Assigning to the function name sets the return value, so the command reports success
        ' whatever happens in the dialog.
        Execute = True
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextOptions")
        End Get
    End Property

End Class
