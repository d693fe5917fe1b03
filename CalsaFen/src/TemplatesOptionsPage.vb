''' <summary>
''' Options page of a list of templates in a collection editor: the code element headers
''' (ConfigReader) or the code templates (CodeTemplatesOptions). A template is added and edited in
''' ItemDialog with its TemplateEditor; code templates are imported through CodeTemplateKindControl,
''' from an exported file or from the IDE's snippets.
''' </summary>
Friend Class TemplatesOptionsPage
    Inherits UserControl
    Implements IOptionsPage

    ''' <summary>
    ''' Only LoadOptions assigns the host, and Description reads it, so LoadOptions has to run
    ''' before Description is asked for.
    ''' </summary>
    Private _host As AddInHost
    Private _isHeader As Boolean
    ''' <summary>
    ''' SaveOptions passes this same list reference back to the collection editor, so LoadOptions
    ''' must set it before any save.
    ''' </summary>
    Private _items As IList
    Private _collectionEditor As New CollectionEditorControl()

    ''' <summary>
    ''' The flag is fixed for the life of the page and picks every kind-dependent value: help
    ''' keyword, description, icon and which options list is edited.
    ''' </summary>
    Friend Sub New(ByVal isHeader As Boolean)
        _isHeader = isHeader
        _collectionEditor.Dock = DockStyle.Fill
        Me.Controls.Add(_collectionEditor)
    End Sub

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        _collectionEditor.ClearCollection()
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return If(_isHeader, HelpService.CodeElementHeadersOptions, HelpService.TeamCodeLibraryOptions)
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return _host.GetString(If(_isHeader, "TextCodeElementHeadersExplanation", "TextCodeTemplateExplanation"))
        End Get
    End Property

    ''' <summary>
    ''' The request argument is not used; the icon depends only on the page kind.
    ''' </summary>
    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return If(_isHeader, Definitions.ConditionTypes.CodeElementHeaders, Definitions.ConditionTypes.NotApplicable)
        End Get
    End Property

    Private Sub LoadOptions(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        _host = options.Host
        Dim images As ImageList = _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        If _isHeader Then
            ' When isHeader is True the options must be a ConfigReader, otherwise DirectCast
            ' throws InvalidCastException; the template branch likewise needs
            ' CodeTemplatesOptions.
            _items = DirectCast(options, ConfigReader).Templates
            _collectionEditor.DisplayCollection(_host, ExecutionFlags.Option1, Me, "FormCodeElementHeader", _host.GetString("TextCodeElementHeader"), _
                _host.GetString("TextCodeElementHeaderExplanation"), GetType(TemplateInfo), "CodeElementHeaders", "CodeElementHeaders", Definitions.EditorStyle.List, _
                _items, Definitions.ConditionTypes.CodeElementHeaders, images, GetType(CodeElementHeaderEditor), GetType(FileFilterControl), _
                GetType(FileFilterControl), AddressOf TemplateInfo.CreateFromXml)
        Else
            _items = DirectCast(options, CodeTemplatesOptions).Templates
            ' Compared with the header call, this one changes the resource keys, the item type,
            ' the two collection names, the condition type, the editor type, the last control type
            ' and the item factory.
            _collectionEditor.DisplayCollection(_host, ExecutionFlags.Option1, Me, "FormCodeTemplate", _host.GetString("TextCodeTemplate"), _
                _host.GetString("TextCodeTemplateExplanation"), GetType(SnippetItem), "CodeTemplates", "CodeTemplates", Definitions.EditorStyle.List, _
                _items, Definitions.ConditionTypes.NotApplicable, images, GetType(CodeTemplateEditor), GetType(FileFilterControl), _
                GetType(CodeTemplateKindControl), AddressOf CodeTemplatesOptions.CreateTemplate)
        End If
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        _collectionEditor.SetEditable(Not isReadOnly)
    End Sub

    Private Sub SaveOptions(ByVal options As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        ' The editor's items go back into _items; cancel and errorMessage are left as the caller
        ' passed them.
        _collectionEditor.FilterCollectionItems(_items, Definitions.ItemRemoval.None)
    End Sub

    Private Sub SetPageHosts(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
    End Sub

End Class
