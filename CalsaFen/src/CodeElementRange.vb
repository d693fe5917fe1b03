''' <summary>
''' Holds a named span of source lines together with its text. The name is fixed by the constructor,
''' while the start line, end line and text are set afterwards through the setter methods. SortItem
''' wraps it as a sortable entry, and FindMatchingRule never gives it a rule.
''' </summary>
Friend Class CodeElementRange
    Private m_Text As String
    Private m_StartColumn As Integer
    Private m_EndLine As Integer
    Private m_StartLine As Integer
    Private m_Name As String = ""

    Friend ReadOnly Property Name() As String
        Get
            Return Me.m_Name
        End Get
    End Property
    Friend ReadOnly Property StartLine() As Integer
        Get
            Return Me.m_StartLine
        End Get
    End Property
    Friend Sub SetStartLine(ByVal Value As Integer)
        Me.m_StartLine = Value
    End Sub
    Friend ReadOnly Property EndLine() As Integer
        Get
            Return Me.m_EndLine
        End Get
    End Property
    Friend Sub SetEndLine(ByVal Value As Integer)
        Me.m_EndLine = Value
    End Sub

    Friend ReadOnly Property Text() As String
        Get
            Return Me.m_Text
        End Get
    End Property
    Friend Sub SetText(ByVal Value As String)
        Me.m_Text = Value
    End Sub

    Friend Sub New(ByVal rangeName As String)
        Me.m_Name = rangeName
    End Sub
End Class
