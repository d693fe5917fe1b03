''' <summary>
''' The action behind a node of a results tree or a row of a results list. Activating the node
''' runs it: it goes to what the node stands for and hands the run's context to the command.
''' </summary>
Friend MustInherit Class INodeBuilder

    Private ReadOnly _host As AddInHost

    Protected Sub New(ByVal host As AddInHost)
        _host = host
    End Sub

    Friend ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property

    ''' <summary>
    ''' Goes to the node's target. Processor, context and command are Nothing for group nodes.
    ''' Returns False when the target could not be reached.
    ''' </summary>
    Friend Function GoToItem(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Return Execute(processor, context, command, text, arguments)
    End Function

    Protected MustOverride Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean

End Class
