Imports System.Xml

''' <summary>
''' A template that is inserted by a command of its own or by typing its expansion keyword (code
''' templates and exception handlers).
''' </summary>
Friend MustInherit Class ItemBase
    Inherits TemplateBase

    Private Const _nodeCommandName As String = "CommandName"
    Private Const _nodeExpansionKeyword As String = "ExpansionKeyword"

    ''' <summary>
    ''' Both fields start empty. Load passes the current value as ReadString's fallback, so an
    ''' element missing from the node leaves these values unchanged.
    ''' </summary>
    Private _commandName As String = ""
    Private _expansionKeyword As String = ""

    Protected Sub New(ByVal host As AddInHost)
        MyBase.New(host)
    End Sub

    Friend Property CommandName() As String
        Get
            Return _commandName
        End Get
        Set(ByVal value As String)
            _commandName = value
        End Set
    End Property

    Friend Property ExpansionKeyword() As String
        Get
            Return _expansionKeyword
        End Get
        Set(ByVal value As String)
            _expansionKeyword = value
        End Set
    End Property

    Friend Overrides Sub Load(ByVal node As XmlNode)
        ' The base class reads its own fields first. Only then are this class's two elements read
        ' from the same node.
        MyBase.Load(node)
        _commandName = ReadString(node, _nodeCommandName, _commandName)
        _expansionKeyword = ReadString(node, _nodeExpansionKeyword, _expansionKeyword)
    End Sub

    Friend Overrides Sub Save(ByVal writer As XmlTextWriter)
        ' The base elements are written first, then CommandName and ExpansionKeyword. Both are
        ' always written as child elements, even when their values are empty.
        MyBase.Save(writer)
        writer.WriteElementString(_nodeCommandName, _commandName)
        writer.WriteElementString(_nodeExpansionKeyword, _expansionKeyword)
    End Sub

End Class
