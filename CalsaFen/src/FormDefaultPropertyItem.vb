''' <summary>
''' One property value given to every new form.
''' </summary>
Friend Class FormDefaultPropertyItem

    ''' <summary>
    ''' Both fields start as "", so a new item's Name and Value are never Nothing until a setter
    ''' assigns Nothing.
    ''' </summary>
    Private _name As String = ""
    Private _value As String = ""

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Friend Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

End Class
