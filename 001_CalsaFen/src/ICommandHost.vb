Imports System.Drawing
''' <summary>
''' Connect and Disconnect take the same three arguments, so pass matching objects to both.
''' </summary>
Friend Interface ICommandHost
    ReadOnly Property Caption As String
    ReadOnly Property Icon As Image
    ReadOnly Property Tooltip As String
    Sub Initialize()
    Sub Connect(operation As CodeOperationBase, page As OptionsPageBase, result As CommandResult)
    Sub Disconnect(operation As CodeOperationBase, page As OptionsPageBase, result As CommandResult)
End Interface
