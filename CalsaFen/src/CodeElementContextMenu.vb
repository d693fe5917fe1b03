''' <summary>
''' Editor of one sort rule of the code elements order in ItemDialog: the kind of child element,
''' the access levels and the context it must have, a name pattern, and how matching elements are
''' sorted among themselves.
''' </summary>
Friend Class CodeElementContextMenu
    Inherits UserControl
    Implements IItemEditor

    ''' <summary>
    ''' Stays Nothing until LoadItem runs; the kind change handler and SaveItem both call its
    ''' GetString, so they rely on LoadItem having run first.
    ''' </summary>
    Private _host As AddInHost
    ''' <summary>
    ''' The rule being edited. It is Nothing when the loaded item is not a TextChildCodeElement;
    ''' SaveItem then creates a new one.
    ''' </summary>
    Private _item As TextChildCodeElement
    ''' <summary>
    ''' Used when the dialog's page is not a ChildrenOrderControl. Because Option2 is set,
    ''' CodeElementRules treats this default as Visual Basic.
    ''' </summary>
    Private _language As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    ''' <summary>
    ''' Kept unless LoadItem gets a DeclarationKind argument. It decides which kinds, access levels
    ''' and contexts are offered.
    ''' </summary>
    Private _container As AddInSupport.DeclarationKind = AddInSupport.DeclarationKind.Class
    Private _kindLabel As Label
    Private _kindComboBox As ComboBox
    Private _accessLabel As Label
    Private _accessList As CheckedListBox
    Private _contextLabel As Label
    Private _contextComboBox As ComboBox
    Private _nameLabel As Label
    Private _nameTextBox As TextBox
    Private _sortingLabel As Label
    Private _sortingComboBox As ComboBox

    Public Sub New()
        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 2
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        _kindComboBox = New ComboBox()
        ' Rows are added in call order, so the form reads kind, access, context, name, sorting.
        ' The labels stay blank until LoadItem fills their text.
        _kindLabel = AddRow(layout, _kindComboBox)
        _accessList = New CheckedListBox()
        _accessList.CheckOnClick = True
        _accessList.Height = 110
        _accessLabel = AddRow(layout, _accessList)
        _contextComboBox = New ComboBox()
        _contextLabel = AddRow(layout, _contextComboBox)
        _nameTextBox = New TextBox()
        _nameLabel = AddRow(layout, _nameTextBox)
        _sortingComboBox = New ComboBox()
        _sortingLabel = AddRow(layout, _sortingComboBox)
        _kindComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        _contextComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        _sortingComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' The handler refills the access and context lists whenever a kind is selected, including
        ' when LoadItem selects one.
        AddHandler _kindComboBox.SelectedIndexChanged, AddressOf KindComboBox_SelectedIndexChanged
        Me.Size = New Size(440, 260)
        Me.Controls.Add(layout)
    End Sub

    ''' <summary>
    ''' Each call places the label in column 0 and the editor in column 1 of the next free row, then
    ''' advances RowCount.
    ''' </summary>
    Friend Shared Function AddRow(ByVal layout As TableLayoutPanel, ByVal editor As Control) As Label
        Dim label As New Label()
        label.AutoSize = True
        label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        editor.Dock = DockStyle.Fill
        layout.Controls.Add(label, 0, layout.RowCount)
        layout.Controls.Add(editor, 1, layout.RowCount)
        layout.RowCount += 1
        Return label
    End Function

    ''' <summary>
    ''' argument is the kind of the container the rule is for (from the children order page).
    ''' </summary>
    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        ' Set before any kind is selected: selecting a kind fires the handler, which reads _host
        ' and _item.
        _host = host
        _item = TryCast(item, TextChildCodeElement)
        If TypeOf argument Is AddInSupport.DeclarationKind Then
            _container = DirectCast(argument, AddInSupport.DeclarationKind)
        End If
        ' The language (VB.NET or C#) of the page that opens the dialog.
        Dim page As ChildrenOrderControl = TryCast(DirectCast(Me.FindForm(), ItemDialog).OptionsPage, ChildrenOrderControl)
        If page IsNot Nothing Then
            _language = page.ElementKind
        End If
        _kindLabel.Text = host.GetString("TextChildCodeElementKind")
        _accessLabel.Text = host.GetString("TextChildCodeElementAccess")
        _contextLabel.Text = host.GetString("TextChildCodeElementContext")
        _nameLabel.Text = host.GetString("TextName")
        _sortingLabel.Text = host.GetString("TextChildCodeElementSortingCriteria")

        ' _language and _container must be final before this loop, because they decide which kinds
        ' are listed and how they are named.
        For Each kind As AddInSupport.CodeElementKind In CodeElementRules.GetChildKinds(_language, _container)
            _kindComboBox.Items.Add(New NameValuePair(TextChildCodeElement.GetKindDisplayName(host, kind, _language), kind))
        Next
        _sortingComboBox.Items.Add(New NameValuePair(host.GetString("TextChildCodeElementSortByExistingOrder"), AddInSupport.SortingCriteria.SortByExistingOrder))
        _sortingComboBox.Items.Add(New NameValuePair(host.GetString("TextChildCodeElementSortByName"), AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes))
        _sortingComboBox.Items.Add(New NameValuePair(host.GetString("TextChildCodeElementSortByTypeRef"), AddInSupport.SortingCriteria.SortByTypeRef))

        ' SelectValue fires the kind handler only when the stored Kind is in the list. Otherwise
        ' nothing is selected, the access list stays empty, and SaveItem refuses the rule.
        If _item IsNot Nothing Then
            SelectValue(_kindComboBox, _item.Kind)
            _nameTextBox.Text = _item.Name
            SelectValue(_sortingComboBox, _item.SortingCriteria)
        ElseIf _kindComboBox.Items.Count > 0 Then
            _kindComboBox.SelectedIndex = 0
        End If
        ' For a new rule, or a stored criterion that is not among the three, this falls back to
        ' SortByExistingOrder.
        If _sortingComboBox.SelectedIndex < 0 Then
            _sortingComboBox.SelectedIndex = 0
        End If
        ' Disabling the whole control blocks every edit but still shows the values.
        Me.Enabled = Not isReadOnly
    End Sub

    ''' <summary>
    ''' Matches by Equals on the boxed enum. A value found in no entry leaves the current selection
    ''' unchanged.
    ''' </summary>
    Private Shared Sub SelectValue(ByVal comboBox As ComboBox, ByVal value As Object)
        For Each entry As NameValuePair In comboBox.Items
            If entry.Value.Equals(value) Then
                comboBox.SelectedItem = entry
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the access levels and contexts the chosen kind allows, keeping the rule's own.
    ''' </summary>
    Private Sub KindComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _kindComboBox.SelectedItem Is Nothing Then
            Return
        End If
        Dim kind As AddInSupport.CodeElementKind = CType(DirectCast(_kindComboBox.SelectedItem, NameValuePair).Value, AddInSupport.CodeElementKind)
        ' For a new rule, only the NoModifier entry ("any") starts checked and ccfAny is the
        ' preferred context.
        Dim accesses As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NoModifier
        Dim context As AddInSupport.ChildContextKind = AddInSupport.ChildContextKind.ccfAny
        ' The checks come from the saved rule, not from the list's current state, so changing the
        ' kind discards checks the user made for the previous kind.
        If _item IsNot Nothing Then
            accesses = _item.Accesses
            context = _item.Contexts
        End If

        Dim allowedAccesses As AddInSupport.AccessLevel = CodeElementRules.GetAllowedAccesses(_container, kind)
        _accessList.Items.Clear()
        For Each access As AddInSupport.AccessLevel In [Enum].GetValues(GetType(AddInSupport.AccessLevel))
            ' An access is listed only when all its bits lie in the allowed mask. For a Field in a
            ' Structure, Public, Friend, Private and NoModifier qualify; Protected does not.
            If access <> AddInSupport.AccessLevel.NotSet AndAlso (allowedAccesses And access) = access Then
                Dim text As String = LanguageSyntax.GetAccessModifier(access, _language)
                If access = AddInSupport.AccessLevel.NoModifier Then
                    text = _host.GetString("TextChildCodeElementAccessAny")
                End If
                ' Checked when all of the access's bits are in the rule's Accesses. For a rule of
                ' Public Or Friend, the Friend entry is checked.
                _accessList.Items.Add(New NameValuePair(text, access), (accesses And access) = access)
            End If
        Next

        Dim allowedContexts As AddInSupport.ChildContextKind = CodeElementRules.GetAllowedContexts(_language, _container, kind)
        _contextComboBox.Items.Clear()
        ' Enum.GetValues returns values in ascending order, so contexts appear in that order, not
        ' grouped by meaning.
        For Each flag As AddInSupport.ChildContextKind In [Enum].GetValues(GetType(AddInSupport.ChildContextKind))
            If flag <> AddInSupport.ChildContextKind.ccfNone AndAlso (allowedContexts And flag) = flag Then
                _contextComboBox.Items.Add(New NameValuePair(TextChildCodeElement.GetContextDescription(_host, flag, _language), flag))
            End If
        Next
        ' A stored context the new kind does not allow is not found, so the first listed context
        ' is chosen.
        SelectValue(_contextComboBox, context)
        If _contextComboBox.SelectedIndex < 0 AndAlso _contextComboBox.Items.Count > 0 Then
            _contextComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' A kind and at least one access level are needed.
    ''' </summary>
    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        If _kindComboBox.SelectedItem Is Nothing Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_kindLabel.Text))
            Return Nothing
        End If
        ' The loop starts from NotSet. With no entries checked, the value is still NotSet and the
        ' save is refused.
        Dim accesses As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NotSet
        For Each entry As NameValuePair In _accessList.CheckedItems
            accesses = accesses Or CType(entry.Value, AddInSupport.AccessLevel)
        Next
        If accesses = AddInSupport.AccessLevel.NotSet Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_accessLabel.Text))
            Return Nothing
        End If
        If _item Is Nothing Then
            ' A new rule is created only on a successful save, with the page's language.
            _item = New TextChildCodeElement(_host, _language)
        End If
        _item.Kind = CType(DirectCast(_kindComboBox.SelectedItem, NameValuePair).Value, AddInSupport.CodeElementKind)
        _item.Accesses = accesses
        ' With an empty context list, the rule keeps its previous Contexts.
        If _contextComboBox.SelectedItem IsNot Nothing Then
            _item.Contexts = CType(DirectCast(_contextComboBox.SelectedItem, NameValuePair).Value, AddInSupport.ChildContextKind)
        End If
        ' Surrounding spaces are dropped; an empty name is accepted.
        _item.Name = _nameTextBox.Text.Trim()
        _item.SortingCriteria = CType(DirectCast(_sortingComboBox.SelectedItem, NameValuePair).Value, AddInSupport.SortingCriteria)
        ' The same instance is returned, so an existing rule is changed in place.
        Return _item
    End Function

End Class
