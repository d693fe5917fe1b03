''' <summary>
''' Holds a single text value, set once in the constructor and read back through GetText.
''' </summary>
Friend Class NamedText

    Private _text As String

    Friend Sub New(ByVal text As String)
        _text = text
    End Sub

    Friend ReadOnly Property GetText() As String
        Get
            Return _text
        End Get
    End Property

End Class
