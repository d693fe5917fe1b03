''' <summary>
''' A property a rule condition can test: its name, the path its value is read by, its kind and,
''' for enumerations and lists, the values it can take.
''' </summary>
Friend Class PropertyItem

    Private ReadOnly _name As String
    Private ReadOnly _key As String
    Private ReadOnly _description As String
    Private ReadOnly _propertyKind As AddInSupport.PropertyKind
    Private ReadOnly _values As List(Of NameValuePair)
    Private ReadOnly _allowedValueKind As Definitions.ItemAccess
    Private ReadOnly _valuesHeaderKey As String

    ''' <param name="noneText">Resource key of the header of the values' descriptions, or
    ''' "TextNone" when the values have no description.</param>
    Friend Sub New(ByVal name As String, ByVal path As String, ByVal description As String, ByVal kind As AddInSupport.PropertyKind, ByVal values As List(Of NameValuePair), ByVal access As Definitions.ItemAccess, ByVal noneText As String)
        _name = name
        _key = path
        _description = description
        _propertyKind = kind
        _values = values
        _allowedValueKind = access
        _valuesHeaderKey = noneText
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' The path the value is read by.
    ''' </summary>
    Friend ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Friend ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Friend ReadOnly Property PropertyKind() As AddInSupport.PropertyKind
        Get
            Return _propertyKind
        End Get
    End Property

    Friend ReadOnly Property PropertyValueCollection() As List(Of NameValuePair)
        Get
            Return _values
        End Get
    End Property

    Friend ReadOnly Property AllowedValueKind() As Definitions.ItemAccess
        Get
            Return _allowedValueKind
        End Get
    End Property

    Friend ReadOnly Property ValuesHeaderKey() As String
        Get
            Return _valuesHeaderKey
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function

End Class
