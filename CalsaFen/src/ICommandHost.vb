' Describes how a command is presented and how it is wired to an operation, an options page and a
' CodeCommand; because the interface is Partial, other declarations may add members to it.
Imports System.Drawing
Partial Friend Interface ICommandHost
    ReadOnly Property Caption As String
    ReadOnly Property Icon As Image
    ReadOnly Property HelpKeyword As String
    Sub Release()
    Sub Connect(operation As CodeOperationBase, page As OptionsPageBase, result As CodeCommand)
    Sub Disconnect(operation As CodeOperationBase, page As OptionsPageBase, result As CodeCommand)
End Interface
