Imports System.Xml

''' <summary>
''' Base of the text templates kept in the options: code element headers, code templates and
''' exception handlers. A template has a description (its name in lists), a language, a category,
''' the template text and notes.
''' </summary>
Friend MustInherit Class TemplateBase

    Private Const _nodeDescription As String = "Description"
    Private Const _nodeLanguage As String = "Language"
    Private Const _nodeCategory As String = "Category"
    Private Const _nodeText As String = "Text"
    Private Const _nodeNotes As String = "Notes"

    Private _host As AddInHost
    Private _description As String = ""
    Private _language As ExecutionFlags = ExecutionFlags.None
    Private _category As String = ""
    Private _text As String = ""
    Private _notes As String = ""

    Protected Sub New(ByVal host As AddInHost)
        _host = host
    End Sub

    Friend Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' The name a template is known by in lists and messages: its description.
    ''' </summary>
    Friend ReadOnly Property Name() As String
        Get
            Return _description
        End Get
    End Property

    Friend Property Language() As ExecutionFlags
        Get
            Return _language
        End Get
        Set(ByVal value As ExecutionFlags)
            _language = value
        End Set
    End Property

    ''' <summary>
    ''' Display name of the language, for the list columns.
    ''' </summary>
    Friend ReadOnly Property LanguageName() As String
        Get
            Return LanguageNameMap.GetDisplayName(_host, _language, AddInSupport.DisplayScope.Default)
        End Get
    End Property

    Friend Property Category() As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Friend Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Friend Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            _notes = value
        End Set
    End Property

    ''' <summary>
    ''' Read the fields from the child elements of the node; missing elements keep their value.
    ''' </summary>
    Friend Overridable Sub Load(ByVal node As XmlNode)
        _description = ReadString(node, _nodeDescription, _description)
        _language = CType(CInt(ReadString(node, _nodeLanguage, CInt(_language).ToString())), ExecutionFlags)
        _category = ReadString(node, _nodeCategory, _category)
        ' XML reading turns CR LF into LF; the template text keeps CR LF line ends.
        _text = ReadString(node, _nodeText, _text).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        _notes = ReadString(node, _nodeNotes, _notes)
    End Sub

    ''' <summary>
    ''' Write the fields as child elements of the element the caller has opened.
    ''' </summary>
    Friend Overridable Sub Save(ByVal writer As XmlTextWriter)
        writer.WriteElementString(_nodeDescription, _description)
        writer.WriteElementString(_nodeLanguage, CInt(_language).ToString())
        writer.WriteElementString(_nodeCategory, _category)
        writer.WriteElementString(_nodeText, _text)
        writer.WriteElementString(_nodeNotes, _notes)
    End Sub

    Protected Shared Function ReadString(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As String) As String
        Dim result As String = defaultValue
        Dim child As XmlNode = Nothing
        If node IsNot Nothing Then
            child = node.SelectSingleNode(name)
        End If
        If child IsNot Nothing Then
            result = child.InnerText
        End If
        Return result
    End Function

End Class
