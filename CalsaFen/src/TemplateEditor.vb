''' <summary>
''' Editor of one template in ItemDialog: its description, language and text (TemplateBase), and
''' for a code element header (TemplateInfo) the kinds it applies to and whether it is active, for
''' a code template (SnippetItem) its expansion keyword. The text is mandatory.
''' </summary>
Friend Class TemplateEditor
    Inherits UserControl
    Implements IItemEditor

    Private _host As AddInHost
    ''' <summary>
    ''' The template being edited, or Nothing for a new entry; SaveItem creates it on the first save
    ''' and reuses it after that.
    ''' </summary>
    Private _item As TemplateBase
    ''' <summary>
    ''' Fixed by the constructor. It chooses between the kinds list with the active box and the
    ''' keyword box. The controls that are not chosen are never added to the layout.
    ''' </summary>
    Private _isHeader As Boolean
    Private _layout As New TableLayoutPanel()
    Private _descriptionTextBox As New TextBox()
    Private _languageComboBox As New ComboBox()
    Private _keywordTextBox As New TextBox()
    Private _kindsListView As New ListView()
    Private _activeCheckBox As New CheckBox()
    Private _textTextBox As New TextBox()
    Private _insertButton As New Button()
    ''' <summary>
    ''' Declared WithEvents so that Binder_Populating handles its Populating event; the binder is
    ''' created in LoadItem.
    ''' </summary>
    Private WithEvents _binder As DocumentationBinder
    ''' <summary>
    ''' Captions are set in LoadItem, once a host is available. A header editor leaves _keywordLabel
    ''' Nothing and a code template editor leaves _kindsLabel Nothing, so any use must test
    ''' _isHeader.
    ''' </summary>
    Private _descriptionLabel, _languageLabel, _keywordLabel, _kindsLabel, _textLabel As Label

    Protected Sub New(ByVal isHeader As Boolean)
        _isHeader = isHeader
        _layout.Dock = DockStyle.Fill
        _layout.ColumnCount = 2
        ' Labels go in the auto-sized first column, and the fields fill the rest of the width.
        _layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        _layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        _languageComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        _descriptionLabel = CodeElementContextMenu.AddRow(_layout, _descriptionTextBox)
        _languageLabel = CodeElementContextMenu.AddRow(_layout, _languageComboBox)
        If isHeader Then
            _kindsListView.CheckBoxes = True
            _kindsListView.View = View.List
            _kindsListView.Height = 110
            _kindsLabel = CodeElementContextMenu.AddRow(_layout, _kindsListView)
            ' The active box takes column 1 of a row of its own, with no label. RowCount is raised
            ' by hand, so later rows start below it.
            _layout.Controls.Add(_activeCheckBox, 1, _layout.RowCount)
            _layout.RowCount += 1
        Else
            _keywordLabel = CodeElementContextMenu.AddRow(_layout, _keywordTextBox)
        End If
        _textTextBox.Multiline = True
        _textTextBox.AcceptsReturn = True
        _textTextBox.ScrollBars = ScrollBars.Both
        _textTextBox.WordWrap = False
        _textTextBox.Height = 120
        _textLabel = CodeElementContextMenu.AddRow(_layout, _textTextBox)
        _insertButton.Name = "ButtonInsert"
        _insertButton.AutoSize = True
        ' The insert button sits under the text box in the field column, on its own row.
        _layout.Controls.Add(_insertButton, 1, _layout.RowCount)
        _layout.RowCount += 1
        Me.Size = New Size(460, 330)
        Me.Controls.Add(_layout)
    End Sub

    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        _host = host
        ' An item that is not a TemplateBase, or Nothing, leaves _item Nothing, so the editor
        ' opens empty and SaveItem creates a new template.
        _item = TryCast(item, TemplateBase)
        _descriptionLabel.Text = host.GetString("TextDescription")
        _languageLabel.Text = host.GetString("TextLanguage")
        _textLabel.Text = host.GetString("TextText")
        ' The binder links the text box and the insert button; its Populating event fills the
        ' insert list through Binder_Populating.
        _binder = New DocumentationBinder(Me, host, "TemplateEditor", _textTextBox, _insertButton)
        ComboBoxHelper2.FillFlagOptions(host, _languageComboBox, ExecutionFlags.Option2 Or ExecutionFlags.Option4)
        If _isHeader Then
            _kindsLabel.Text = host.GetString("TextAppliesTo")
            FormLayout.SetCaption(_activeCheckBox, host.GetString("TextActive"))
            ListViewHelper.AddHeaderKinds(host, _kindsListView)
            ' New headers default to active; the loaded item's state replaces this below.
            _activeCheckBox.Checked = True
        Else
            _keywordLabel.Text = host.GetString("TextCodeTemplateExpansionKeyword")
        End If
        If _item IsNot Nothing Then
            _descriptionTextBox.Text = _item.Description
            _textTextBox.Text = _item.Text
            For Each language As LanguageNameMap In _languageComboBox.Items
                If language.Language = _item.Language Then _languageComboBox.SelectedItem = language
            Next
            ' A language the list lacks (the XML of an imported snippet) is added, so it is kept.
            If CType(_languageComboBox.SelectedItem, LanguageNameMap).Language <> _item.Language Then
                _languageComboBox.SelectedIndex = _languageComboBox.Items.Add(New LanguageNameMap(host, _item.Language))
            End If
            If _isHeader Then
                For Each row As ListViewHelper.ElementListItem In _kindsListView.Items
                    ' A row is checked when the item's AppliesTo flags share a bit with the row's
                    ' flag; a header whose AppliesTo is 0 has no rows checked.
                    row.Checked = (DirectCast(_item, TemplateInfo).AppliesTo() And row.LanguageElement) <> 0
                Next
                _activeCheckBox.Checked = DirectCast(_item, TemplateInfo).IsActive()
            Else
                _keywordTextBox.Text = DirectCast(_item, ItemBase).ExpansionKeyword
            End If
        End If
        ' Disabling the whole layout makes every field and the insert button read-only in one
        ' step.
        _layout.Enabled = Not isReadOnly
    End Sub

    ''' <summary>
    ''' The insert button offers the variables a template's expansion fills, and user-defined
    ''' variables in a code template.
    ''' </summary>
    Private Sub Binder_Populating(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles _binder.Populating
        ' These groups offer the variables a template's expansion fills.
        builder.Add(Definitions.ConditionFlags.ModuleVariable Or Definitions.ConditionFlags.ProjectItemVariable Or Definitions.ConditionFlags.ClassVariable Or Definitions.ConditionFlags.InterfaceVariable Or _
                    Definitions.ConditionFlags.FunctionParamter Or Definitions.ConditionFlags.ProcedureVariable Or Definitions.ConditionFlags.PropertyVariable Or Definitions.ConditionFlags.Member Or Definitions.ConditionFlags.Control)
        ' Variables of those groups whose meaning no expansion knows.
        builder.Skip(Definitions.ExpressionItemId.GuidName, Definitions.ExpressionItemId.TypeName, Definitions.ExpressionItemId.FunctionParameterDataTypeValue, Definitions.ExpressionItemId.FunctionParameterDataTypeArgument, _
                     Definitions.ExpressionItemId.PropertyDataTypeValue, Definitions.ExpressionItemId.MemberDataTypeValue, Definitions.ExpressionItemId.MemberDataTypeArgument)
        ' Only code templates offer the EditFlags.Text entries, the user-defined variables.
        If Not _isHeader Then builder.Add(Definitions.EditFlags.Text)
    End Sub

    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        ' The text is the only mandatory field, and text of nothing but whitespace counts as
        ' empty. The message names the field by its label with the accelerator marks removed, and
        ' Nothing is returned.
        If _textTextBox.Text.Trim() = "" Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_textLabel.Text))
            Return Nothing
        End If
        ' A new entry becomes a TemplateInfo in a header editor and a SnippetItem otherwise.
        If _item Is Nothing AndAlso _isHeader Then
            _item = New TemplateInfo(_host)
        ElseIf _item Is Nothing Then
            _item = New SnippetItem(_host)
        End If
        _item.Description = _descriptionTextBox.Text.Trim()
        _item.Language = CType(_languageComboBox.SelectedItem, LanguageNameMap).Language
        ' Template texts keep CR LF line ends, as they are read from the options.
        _item.Text = _textTextBox.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        If _isHeader Then
            ' The kinds are rebuilt from scratch by OR-ing the flags of the checked rows; with no
            ' row checked they are None.
            Dim kinds As AddInSupport.HeaderKinds = AddInSupport.HeaderKinds.None
            For Each row As ListViewHelper.ElementListItem In _kindsListView.Items
                If row.Checked Then kinds = kinds Or row.LanguageElement
            Next
            DirectCast(_item, TemplateInfo).SetAppliesTo(kinds)
            DirectCast(_item, TemplateInfo).SetActive(_activeCheckBox.Checked)
        Else
            ' The keyword is stored trimmed, like the description.
            DirectCast(_item, ItemBase).ExpansionKeyword = _keywordTextBox.Text.Trim()
        End If
        Return _item
    End Function

End Class

''' <summary>
''' The editor of a code element header (TemplateInfo), on the code element headers page.
''' </summary>
Friend Class CodeElementHeaderEditor
    Inherits TemplateEditor

    Public Sub New()
        ' True gives the header layout, with the kinds list and the active box.
        MyBase.New(True)
    End Sub

End Class

''' <summary>
''' The editor of a code template (SnippetItem), on the code library page.
''' </summary>
Friend Class CodeTemplateEditor
    Inherits TemplateEditor

    Public Sub New()
        ' False gives the code template layout, with the expansion keyword box.
        MyBase.New(False)
    End Sub

End Class
