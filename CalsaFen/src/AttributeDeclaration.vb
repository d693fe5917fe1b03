''' <summary>
''' An Imports / using declaration of a file or namespace: the imported namespace or type, and
''' the alias it is given ("" without one).
''' </summary>
Friend Class AttributeDeclaration

    Private _target As String
    Private _alias As String

    Friend Sub New(ByVal target As String, ByVal aliasName As String)
        _target = If(target, "")
        _alias = If(aliasName, "")
    End Sub

    Friend ReadOnly Property Target() As String
        Get
            Return _target
        End Get
    End Property

    Friend ReadOnly Property [Alias]() As String
        Get
            Return _alias
        End Get
    End Property

End Class
