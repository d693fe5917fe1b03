''' <summary>
''' Options page that edits nomenclature rules and a comma-separated list of allowed acronyms kept
''' in a PageContext. LoadOptions must run first: it keeps the host, localizes the captions, binds
''' the rules collection editor to the context's Rules list and copies the acronyms into the text
''' box. SaveOptions pushes the editor's items back into that same list and the box text back into
''' the context, and SetReadOnly enables or disables the same controls. The two tag buttons switch
''' the enclosing host form to the type-tag or component-tag editor page.
''' </summary>
Friend Class NomenclatureRulesOptionsPage
    Implements IOptionsPage
    Implements IEntryListProvider

    Private _host As AddInHost
    ''' <summary>
    ''' Starts empty; Entries returns this same list object rather than a copy, so anything a caller
    ''' adds to it stays in the page.
    ''' </summary>
    Private _entries As List(Of LoadedAssembly) = New List(Of LoadedAssembly)

#Region "IOptionsPage members"

    ''' <summary>
    ''' Only the rules editor is cleared here; the acronyms text is written back only in
    ''' SaveOptions.
    ''' </summary>
    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        RulesEditor.ClearCollection()
    End Sub

    Private ReadOnly Property Key() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Nomenclature_Rules_Review_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return _host.GetString("TextNomenclatureRulesReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property IconImage(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.eCustomOptions11
        End Get
    End Property

    Private Sub IOptionsPage_LoadOptions(ByVal Options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim opt As PageContext = CType(Options, PageContext)
        ' The host is set only here, so SetReadOnly does nothing until options have been loaded.
        _host = opt.Host

        ' Strings
        NomenclatureGroup.Text = _host.GetString("TextNomenclature")
        TypeTagsButton.ImageList = _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        TypeTagsButton.ImageIndex = 16
        FormLayout.SetLocalizedCaption(_host, TypeTagsButton, "TextTypeTags")
        ComponentTagsButton.ImageList = _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        ComponentTagsButton.ImageIndex = 17
        FormLayout.SetLocalizedCaption(_host, ComponentTagsButton, "TextControlTags")

        ' Buttons must have same width
        If ComponentTagsButton.Width > TypeTagsButton.Width Then
            TypeTagsButton.Width = ComponentTagsButton.Width
        Else
            ComponentTagsButton.Width = TypeTagsButton.Width
        End If
        ComponentTagsButton.Left = TypeTagsButton.Right + 10

        RulesGroup.Text = _host.GetString("TextNomenclatureRules")
        AllowedAcronymsLabel.Text = _host.GetString("TextAllowedAcronyms")

        ' Binds the editor to opt.Rules as a list of NomenclatureRule items edited with
        ' NomenclatureRuleEditor, with new items built through NomenclatureRule.Create.
        RulesEditor.DisplayCollection(opt.Host, ExecutionFlags.Option1, CType(Me, IOptionsPage), "FormNomenclatureRule", _
            _host.GetString("TextNomenclatureRule"), _host.GetString("TextRuleExplanation"), GetType(NomenclatureRule), _
            "NomenclatureRules", "NomenclatureRules", Definitions.EditorStyle.List, CType(opt.Rules, IList), Definitions.ConditionTypes.eCustomOptions11, _
            _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList, GetType(NomenclatureRuleEditor), GetType(FileFilterControl), _
            GetType(FileFilterControl), New CollectionEditorControl.NodeItemFactory(AddressOf NomenclatureRule.Create))

        FormLayout.SetLocalizedCaption(_host, AllowedAcronymsLabel, "TextAllowedAcronymsCommaSeparatedList")
        ' Copied as raw text; SaveOptions writes it back the same way without parsing it.
        AllowedAcronymsBox.Text = opt.AllowedAcronyms
    End Sub

    Private Sub SetReadOnly(ByVal IsReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If _host Is Nothing Then
            Return
        End If

        ' Each toggle except the rules editor goes through the host's theme manager.
        _host.ThemeManager.SetControlEnabled(NomenclatureGroup, Not IsReadOnly)

        RulesEditor.SetEditable(Not IsReadOnly)

        _host.ThemeManager.SetControlEnabled(AllowedAcronymsLabel, Not IsReadOnly)
        _host.ThemeManager.SetControlEnabled(AllowedAcronymsBox, Not IsReadOnly)
    End Sub

    Private Sub IOptionsPage_SaveOptions(ByVal Options As OptionsPageBase, ByRef Cancel As Boolean, ByRef ErrorMessage As String) _
        Implements IOptionsPage.SaveOptions
        Dim opt As PageContext = CType(Options, PageContext)

        ' Writes the editor's items back into opt.Rules before the acronyms are stored; Cancel and
        ' ErrorMessage are never set, so this page never stops the save.
        RulesEditor.FilterCollectionItems(CType(opt.Rules, IList), Definitions.ItemRemoval.eOK)
        opt.AllowedAcronyms = AllowedAcronymsBox.Text
    End Sub

    ''' <summary>
    ''' Both hooks are empty, so this page ignores other page hosts and navigation targets.
    ''' </summary>
    Private Sub SetPageHosts(ByVal Pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal Target As Object) Implements IOptionsPage.Navigate
    End Sub

#End Region

#Region "IEntryListProvider members"

    Private ReadOnly Property Entries() As List(Of LoadedAssembly) Implements IEntryListProvider.Entries
        Get
            Return _entries
        End Get
    End Property

#End Region

#Region "Event handlers"

    Private Sub TypeTagsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TypeTagsButton.Click
        Try
            ' If the page sits on a form that is not a HostForm the cast throws, and if it has no
            ' form the call on Nothing throws; both are caught below and shown through the host.
            Dim form As HostForm = CType(FindForm(), HostForm)
            form.SelectPage(Of TypeTagsEditor)()
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ComponentTagsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ComponentTagsButton.Click
        Try
            ' Same pattern as the type-tags button, selecting the component-tag editor page
            ' instead.
            Dim form As HostForm = CType(FindForm(), HostForm)
            form.SelectPage(Of ComponentTagsEditor)()
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

#End Region

End Class
