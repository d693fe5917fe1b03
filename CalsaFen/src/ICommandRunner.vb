Friend Interface ICommandRunner

    Function GetName() As String

    ''' <summary>
    ''' GetName gives the runner's name; Run gets host, flags, context, scope, text and factory.
    ''' </summary>
    Sub Run(host As AddInHost, flags As ExecutionFlags, context As CommandContext, scope As AddInSupport.CommandScope, text As String, factory As CollectionEditorControl.NodeItemFactory)

End Interface
