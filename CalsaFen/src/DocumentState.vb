''' <summary>
''' One predefined variable of the template language, written $P[Name] in a template. Its level
''' tells what it needs to be expanded: a type (e), a member (f), a parameter or event (g), or
''' nothing but the IDE, the project item or the names of a review (Ide).
''' </summary>
Friend Class DocumentState

    Private _type As Definitions.ExpressionItemId
    Private _name As String
    Private _description As String
    Private _sample As String
    Private _level As Definitions.DeclarationKind2

    Friend Sub New(ByVal type As Definitions.ExpressionItemId, ByVal name As String, ByVal description As String, ByVal sample As String, ByVal level As Definitions.DeclarationKind2)
        _type = type
        _name = name
        _description = description
        _sample = sample
        _level = level
    End Sub

    Friend ReadOnly Property Type() As Definitions.ExpressionItemId
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' The variable as written in a template, e.g. "$P[ClassName]".
    ''' </summary>
    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    ''' <summary>
    ''' An example of the value, shown beside the variable in the insert dialog.
    ''' </summary>
    Friend ReadOnly Property Sample() As String
        Get
            Return _sample
        End Get
    End Property

    Friend ReadOnly Property Level() As Definitions.DeclarationKind2
        Get
            Return _level
        End Get
    End Property

    ''' <summary>
    ''' The value of a variable that needs no code context (the user's initials); "" for the others.
    ''' </summary>
    Friend Function GetValue() As String
        Dim result As String = ""
        If _type = Definitions.ExpressionItemId.Initials Then
            For Each word As String In Environment.UserName.Split(New Char() {" "c, "."c, "_"c, "-"c}, StringSplitOptions.RemoveEmptyEntries)
                result &= Char.ToUpperInvariant(word(0))
            Next
        End If
        Return result
    End Function

End Class
