''' <summary>
''' Pairs a CodeCommand with the AddInSupport.ActivationState given at construction, which each
''' constructor stores and DocumentInfo returns unchanged; DisplayName routes through the
''' overridable BuildDisplayName, so subclasses supply the text.
''' </summary>
Friend Class CommandBase2
    Inherits CodeCommand

    Private _documentInfo As AddInSupport.ActivationState

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal state As AddInSupport.ActivationState, ByVal kind As Definitions.CommandKind)
        ' Only the kind reaches the base; the text is empty and the project, item and element
        ' arguments are Nothing.
        MyBase.New(operation, kind, "", Nothing, Nothing, Nothing)
        _documentInfo = state
    End Sub

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal state As AddInSupport.ActivationState, ByVal result As ResultCode, ByVal flags As OptionFlags)
        MyBase.New(operation, result, flags, DisplayMode.Full)
        _documentInfo = state
    End Sub

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal state As AddInSupport.ActivationState, ByVal kind As Definitions.CommandKind, ByVal text As String, ByVal projects As List(Of ProjectInfo), ByVal items As List(Of ProjectItemWrapper), ByVal element As CodeModelItem)
        MyBase.New(operation, kind, text, projects, items, element)
        _documentInfo = state
    End Sub

    Friend ReadOnly Property DocumentInfo() As AddInSupport.ActivationState
        Get
            Return _documentInfo
        End Get
    End Property

    Friend ReadOnly Property DisplayName() As String
        Get
            Return Me.BuildDisplayName()
        End Get
    End Property

    Protected Overridable Function BuildDisplayName() As String
        ' Yields an empty display name unless a subclass overrides it.
        Return ""
    End Function
End Class
