''' <summary>
''' Adds a read-write insert mode to CommandBase2; both constructors only forward their arguments,
''' including the activation state, to CommandBase2.
''' </summary>
Friend MustInherit Class ConfigurableCommandBase
    Inherits CommandBase2

    ''' <summary>
    ''' Stays Standard until a caller assigns InsertMode; nothing in this class reads it.
    ''' </summary>
    Private _insertMode As AddInSupport.InsertMode = AddInSupport.InsertMode.Standard

    Friend Sub New(ByVal operation As CommandBase3, ByVal state As AddInSupport.ActivationState, ByVal result As ResultCode, ByVal flags As OptionFlags)
        MyBase.New(operation, state, result, flags)
    End Sub

    Friend Sub New(ByVal operation As CommandBase3, ByVal state As AddInSupport.ActivationState, ByVal kind As Definitions.CommandKind, ByVal text As String, ByVal projects As List(Of ProjectInfo), ByVal items As List(Of ProjectItemWrapper), ByVal element As CodeModelItem)
        MyBase.New(operation, state, kind, text, projects, items, element)
    End Sub

    Friend Property InsertMode() As AddInSupport.InsertMode
        Get
            Return _insertMode
        End Get
        Set(ByVal value As AddInSupport.InsertMode)
            _insertMode = value
        End Set
    End Property
End Class
