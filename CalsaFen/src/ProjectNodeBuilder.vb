''' <summary>
''' The node of a project in the results trees. Activating it selects the project in Solution
''' Explorer and hands the project to the command.
''' </summary>
Friend Class ProjectNodeBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host, project)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        processor.InvokePreExecuteWithItem(context, command, text, Me.Project, arguments)
    End Sub
End Class
