Partial Friend Interface ICommandHost
    ''' <summary>
    ''' Writes the page back into the command when the dialog is accepted. A page that sets cancel
    ''' keeps the dialog open and may give the reason in errorMessage.
    ''' </summary>
    Sub Apply(result As CodeCommand, ByRef cancel As Boolean, ByRef errorMessage As String)
End Interface
