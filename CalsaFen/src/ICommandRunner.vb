Friend Interface ICommandRunner

    Function GetFileName() As String

    ''' <summary>
    ''' GetFileName gives the file to export to; Run gets host, flags, context, scope, text and factory.
    ''' </summary>
    Sub Run(host As AddInHost, flags As ExecutionFlags, context As CommandContext, scope As AddInSupport.CommandScope, text As String, factory As CollectionEditorControl.NodeItemFactory)

End Interface
