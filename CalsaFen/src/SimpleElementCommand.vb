''' <summary>
''' Element command that only passes its operation to the ElementCommand base constructor.
''' </summary>
Friend Class SimpleElementCommand
    Inherits ElementCommand

#Region "Constructor"

    Friend Sub New(ByVal operation As CodeOperationBase)
        MyBase.New(operation)
    End Sub

#End Region

End Class
