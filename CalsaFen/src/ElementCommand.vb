''' <summary>
''' The command that runs a code operation.
''' </summary>
Friend Class ElementCommand
    Inherits CommandBase

    Private mOperation As CodeOperationBase

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal placement As AddInSupport.CommandFlags2, ByVal context As AddInSupport.CommandFlags2)
        ' operation must not be Nothing, because its members are read here before mOperation is
        ' set.
        MyBase.New(operation.Host, operation.OperationName, operation.ImageId, placement, context, operation.Settings, AddInSupport.CommandCategory.General)
        mOperation = operation
    End Sub

    Friend Sub New(ByVal operation As CodeOperationBase)
        ' This uses the operation's own placement and context flags.
        Me.New(operation, operation.RequiredFlags, operation.TargetFlags)
    End Sub

    ''' <summary>
    ''' The operation that the command runs.
    ''' </summary>
    Friend ReadOnly Property Source() As CodeOperationBase
        Get
            Return mOperation
        End Get
    End Property

    ''' <summary>
    ''' The default text for the command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return mOperation.GetToolName()
        End Get
    End Property

    ''' <summary>
    ''' Runs the operation.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        If mOperation IsNot Nothing Then
            ' Returns False without running anything when no operation is held.
            success = mOperation.Execute(Definitions.ActivationReason.Command)
        End If

        Return success
    End Function

End Class
