''' <summary>
''' Immutable name and value, with ToString giving the name so list controls display it.
''' </summary>
Friend Class NameValuePair

    Private _name As String
    Private _value As Object

    Private Sub New()
    End Sub

    Friend Sub New(ByVal name As String, ByVal value As Object)
        _name = name
        _value = value
    End Sub

    Public Overrides Function ToString() As String
        Return _name
    End Function

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property Value() As Object
        Get
            Return _value
        End Get
    End Property

End Class
