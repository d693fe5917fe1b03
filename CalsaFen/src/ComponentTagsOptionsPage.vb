''' <summary>
''' Options page of the control tags (ComponentTagsEditor): the tag of each control type in a
''' collection editor, edited in ItemDialog with ItemTypeTagEditorForm, and whether the tag goes
''' after the name.
''' </summary>
Friend Class ComponentTagsOptionsPage
    Inherits UserControl
    Implements IOptionsPage

    Private _host As AddInHost
    Private _collectionEditor As New CollectionEditorControl()
    Private _afterNameCheckBox As New CheckBox()

    ''' <summary>
    ''' The editor is added before the bottom-docked check box so that its Fill takes only the space
    ''' the check box leaves, since docking lays out the last-added control first.
    ''' </summary>
    Friend Sub New()
        _collectionEditor.Dock = DockStyle.Fill
        _afterNameCheckBox.Dock = DockStyle.Bottom
        Me.Controls.Add(_collectionEditor)
        Me.Controls.Add(_afterNameCheckBox)
    End Sub

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        _collectionEditor.ClearCollection()
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Control_Tags_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            ' This reads _host, so it needs LoadOptions to have run first.
            Return _host.GetString("TextControlTagsExplanation")
        End Get
    End Property

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.NotApplicable
        End Get
    End Property

    Private Sub LoadOptions(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' DirectCast throws InvalidCastException unless the options object is a
        ' ComponentTagsEditor.
        Dim editor As ComponentTagsEditor = DirectCast(options, ComponentTagsEditor)
        _host = editor.Host
        ' The collection editor works on editor.Tags itself, edits items in ItemTypeTagEditorForm
        ' and builds new ones with ItemTypeTag.Create.
        _collectionEditor.DisplayCollection(_host, ExecutionFlags.Option1, Me, "FormControlTag", _host.GetString("TextControlTags"), _
            _host.GetString("TextControlTagExplanation"), GetType(ItemTypeTag), "ComponentTags", "ComponentTags", Definitions.EditorStyle.List, _
            editor.Tags, Definitions.ConditionTypes.NotApplicable, _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList, _
            GetType(ItemTypeTagEditorForm), GetType(FileFilterControl), GetType(FileFilterControl), AddressOf ItemTypeTag.Create)
        FormLayout.SetLocalizedCaption(_host, _afterNameCheckBox, "TextControlTagAfterName")
        ' Reading PrefixAfterName or Tags makes the editor load its stored settings first.
        _afterNameCheckBox.Checked = editor.PrefixAfterName
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' Before LoadOptions there is no host, so the request is ignored.
        If _host Is Nothing Then Return
        _host.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
    End Sub

    Private Sub SaveOptions(ByVal options As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        Dim editor As ComponentTagsEditor = DirectCast(options, ComponentTagsEditor)
        ' Changes reach the editor only here, and cancel and errorMessage are never set, so this
        ' page never blocks a save.
        editor.PrefixAfterName = _afterNameCheckBox.Checked
        _collectionEditor.FilterCollectionItems(editor.Tags, Definitions.ItemRemoval.None)
    End Sub

    ''' <summary>
    ''' This page keeps no reference to other pages and ignores navigation targets.
    ''' </summary>
    Private Sub SetPageHosts(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
    End Sub

End Class
