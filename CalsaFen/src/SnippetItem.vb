Imports System.Xml

''' <summary>
''' A code template stored as a snippet file in a snippet folder.
''' </summary>
<CategoryNames(New String() {"TextDescription", "TextLanguage", "TextCodeTemplateCommandName", "TextCodeTemplateExpansionKeyword"})> _
Friend Class SnippetItem
    Inherits ItemBase
    Implements IDataItem, IItemProvider

    ''' <summary>
    ''' Element names shared by WriteTo and ReadNode, so both sides agree on the XML shape.
    ''' </summary>
    Private Const _nodeCodeTemplate As String = "CodeTemplate"
    Private Const _nodeFolder As String = "Folder"

    ''' <summary>
    ''' The folder that holds the snippet file.
    ''' </summary>
    Private _folder As String = ""

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
    End Sub

    Private ReadOnly Property Folder() As Object Implements IDataItem.Value
        Get
            Return _folder
        End Get
    End Property

    Private WriteOnly Property SetFolder() As Object Implements IDataItem.SetValue
        Set(ByVal value As Object)
            ' The Object value is converted with CStr before it is stored as the folder.
            _folder = CStr(value)
        End Set
    End Property

    Private ReadOnly Property Title() As String Implements IDataItem.Title
        Get
            Return Me.Description
        End Get
    End Property

    Private ReadOnly Property Order() As Integer Implements IDataItem.Order
        Get
            Return -1
        End Get
    End Property

    Private ReadOnly Property Key() As String Implements IDataItem.Key
        Get
            ' The key is the folder joined with the description: folder "C#" and description "For"
            ' give "C#\For". An empty folder yields the description alone.
            Return System.IO.Path.Combine(_folder, Me.Description)
        End Get
    End Property

    Private ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return 17
        End Get
    End Property

    Private Sub ReadNode(ByVal node As XmlNode) Implements IExportable.ReadNode
        ' The base fields are read first, then Folder; when Folder is absent, the current _folder
        ' is kept.
        MyBase.Load(node)
        _folder = ReadString(node, _nodeFolder, _folder)
    End Sub

    Private Sub WriteTo(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        writer.WriteStartElement(_nodeCodeTemplate)
        ' Inside the CodeTemplate element, the base fields come before Folder, the same order in
        ' which ReadNode reads them.
        MyBase.Save(writer)
        writer.WriteElementString(_nodeFolder, _folder)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Two snippets match when they have the same name, language and folder.
    ''' </summary>
    Private Function Matches(ByVal item As IExportable) As Boolean Implements IExportable.Matches
        Dim other As SnippetItem = TryCast(item, SnippetItem)
        ' Only the folder comparison ignores case, so folders "C#\Loops" and "c#\loops" match when
        ' name and language are equal.
        Return other IsNot Nothing AndAlso other.Name = Me.Name AndAlso other.Language = Me.Language AndAlso String.Compare(other._folder, Me._folder, StringComparison.OrdinalIgnoreCase) = 0
    End Function

    Private Function GetItems() As Object() Implements IItemProvider.GetColumnValues
        ' The positions follow the four CategoryNames keys. SelectionDialog puts Name in the row
        ' text and the other three in the subitems.
        Return New Object() {Me.Name, Me.LanguageName, Me.CommandName, Me.ExpansionKeyword}
    End Function

End Class
