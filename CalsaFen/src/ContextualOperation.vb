''' <summary>
''' Wraps an options page around a code operation. The constructor passes the operation's host and
''' the page details to OptionsPageBase, and Context returns that same operation to callers.
''' </summary>
Friend MustInherit Class ContextualOperation
    Inherits OptionsPageBase

    Private mOperation As CodeOperationBase

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal name As String, ByVal resources As Definitions.ResourceProvider, ByVal caption As String, ByVal description As String, ByVal order As Integer, ByVal category As AddInSupport.OptionsCategory)
        MyBase.New(operation.Host(), name, resources, caption, description, order, category)
        mOperation = operation
    End Sub

    Friend ReadOnly Property Context() As CodeOperationBase
        Get
            Return mOperation
        End Get
    End Property
End Class
