''' <summary>
''' Stores one resource under its dotted full name and the text after its last dot, with one string
''' per ExecutionFlags value, keyed by the flags' ToString text.
''' </summary>
Friend Class StringResourceTable

    Private _fullName As String
    Private _shortName As String
    Private _values As Dictionary(Of String, String)

    Friend Sub New(ByVal fullName As String)
        Me._values = New Dictionary(Of String, String)()
        _fullName = fullName
        _shortName = StringHelpers.TextAfterLast(fullName, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
    End Sub

    Friend Sub AddValue(ByVal flags As ExecutionFlags, ByVal value As String)
        ' Dictionary.Add throws ArgumentException if this flags value was already added, so each
        ' flags value holds a single string.
        Me._values.Add(flags.ToString(), value)
    End Sub

    Friend ReadOnly Property GetValue(ByVal flags As ExecutionFlags) As String
        Get
            Dim value As String = Nothing
            ' Flags with no stored value yield Nothing rather than throwing.
            If Me._values.ContainsKey(flags.ToString()) Then
                value = Me._values(flags.ToString())
            End If
            Return value
        End Get
    End Property

    Friend ReadOnly Property FullName() As String
        Get
            Return _fullName
        End Get
    End Property

    Friend ReadOnly Property ShortName() As String
        Get
            Return _shortName
        End Get
    End Property

End Class
