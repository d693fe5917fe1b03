''' <summary>
''' What a review rule tells about itself when it is created: its name, the key of its title,
''' the scopes it reviews and its image.
''' </summary>
Friend NotInheritable Class RuleBuilder

    Private _name As String = ""
    Private _titleKey As String = ""
    Private _scope As ScopeFlags
    Private _imageIndex As Integer = -1

    Friend Sub SetName(ByVal name As String)
        _name = name
    End Sub

    Friend Sub SetTitleKey(ByVal titleKey As String)
        _titleKey = titleKey
    End Sub

    Friend Sub SetScope(ByVal scope As ScopeFlags)
        _scope = scope
    End Sub

    Friend Sub SetImageIndex(ByVal imageIndex As Integer)
        _imageIndex = imageIndex
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property TitleKey() As String
        Get
            Return _titleKey
        End Get
    End Property

    Friend ReadOnly Property Scope() As ScopeFlags
        Get
            Return _scope
        End Get
    End Property

    Friend ReadOnly Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
    End Property

End Class
