''' <summary>
''' Wraps one sortable entry (a code model member, a named line range or a whole project document)
''' with the names and line span that SortItemComparer and FindMatchingRule read. Each constructor
''' derives StartLine and EndLine in its own way. Source keeps the wrapped object so callers can
''' branch on its type, and Children is created on first use.
''' </summary>
Friend Class SortItem

    Private m_Ref As Object
    Private m_Children As List(Of SortItem)
    Private m_Name As String
    Private m_AnchorName As String
    Private m_StartLine As Integer
    Private m_EndLine As Integer
    Private m_BeforeCodeComments As String = ""
    Private m_AfterComment As String = ""

    Friend Sub New(ByVal C As CodeModelItem, ByVal Where As AddInSupport.DocumentationMode)

        Me.m_Ref = C
        Me.m_Name = C.Name(AddInSupport.AttributeNameKind.VarName)
        Me.m_AnchorName = C.GetDeclarationText(AddInSupport.DeclarationKind.FullAnchorName)

        Dim StartWay As Definitions.ElementKind
        If Where = AddInSupport.DocumentationMode.WithoutDocumentation Then
            StartWay = Definitions.ElementKind.WithDocumentation
        Else
            StartWay = Definitions.ElementKind.WithoutAttributes
        End If

        ' Only the line numbers of the declaration start and the body boundary are kept; the edit
        ' points themselves are dropped.
        Dim StartPoint As EnvDTE.EditPoint = C.FindDeclarationStart(StartWay)
        Dim EndPoint As EnvDTE.EditPoint = C.GetEditPoint(Definitions.BoundaryKind.Body, AddInSupport.ElementPart.Body)
        Me.m_StartLine = StartPoint.Line
        Me.m_EndLine = EndPoint.Line
    End Sub

    Friend Sub New(ByVal Imp As CodeElementRange)

        Me.m_Ref = Imp
        Me.m_Name = Imp.Name
        ' A range has no separate anchor name, so SortName returns the same text as Name.
        Me.m_AnchorName = Me.m_Name
        Me.m_StartLine = Imp.StartLine
        Me.m_EndLine = Imp.EndLine
    End Sub

    Friend Sub New(ByVal Item As ProjectItemWrapper)
        Me.m_Ref = Item
        Me.m_Name = ""
        Me.m_AnchorName = ""
        Me.m_StartLine = Item.Document.GetStartEditPoint().Line
        Dim EndPoint As EnvDTE.EditPoint = Item.Document.GetEndEditPoint()

        If EndPoint.AtStartOfLine Then
            Me.m_EndLine = EndPoint.Line - 1
        Else
            Me.m_EndLine = EndPoint.Line
        End If
    End Sub

    '<summary>The name of the variable or '' for a region.</summary>
    Friend ReadOnly Property Name() As String
        Get
            Return Me.m_Name
        End Get
    End Property

    Friend ReadOnly Property SortName() As String
        Get
            Return Me.m_AnchorName
        End Get
    End Property

    '<summary>The reference to the variable or region.</summary>
    Friend ReadOnly Property Source() As Object
        Get
            Return Me.m_Ref
        End Get
    End Property

    Friend ReadOnly Property StartLine() As Integer
        Get
            Return Me.m_StartLine
        End Get
    End Property

    Friend ReadOnly Property EndLine() As Integer
        Get
            Return Me.m_EndLine
        End Get
    End Property

    '<summary>Return the list of its children variables.</summary>
    Friend ReadOnly Property Children() As List(Of SortItem)
        Get
            ' Created on first read, so entries without children allocate no list; callers add to
            ' the returned list directly.
            If Me.m_Children Is Nothing Then
                Me.m_Children = New List(Of SortItem)
            End If
            Return Me.m_Children
        End Get
    End Property

    Friend ReadOnly Property LeadingComment() As String
        Get
            Return Me.m_BeforeCodeComments
        End Get
    End Property
    Friend Sub SetLeadingComment(ByVal value As String)
        Me.m_BeforeCodeComments = Me.CleanComment(value)
    End Sub
    Friend ReadOnly Property TrailingComment() As String
        Get
            Return Me.m_AfterComment
        End Get
    End Property
    Friend Sub SetTrailingComment(ByVal value As String)
        Me.m_AfterComment = Me.CleanComment(value)
    End Sub
    Private Function CleanComment(ByVal Value As String) As String
        ' Trim strips only CR and LF characters from both ends, e.g. CrLf, a space, x, CrLf
        ' becomes a space then x. Spaces and inner line breaks stay, and a Nothing value throws.
        Return Value.Trim(ControlChars.CrLf.ToCharArray)
    End Function
End Class
