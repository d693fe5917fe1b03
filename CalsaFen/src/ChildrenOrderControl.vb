''' <summary>
''' Property page for sort code elements admin - language dependant options.
''' </summary>
Friend Class ChildrenOrderControl
    Implements IOptionsPage
    ''' <summary>
    ''' Host taken from the options form in LoadOptions; it stays Nothing until then, which is why
    ''' SetReadOnly checks it before doing anything.
    ''' </summary>
    Private mApplication As AddInHost
    ''' <summary>
    ''' Language flag of the owning SortOptionsBase, copied in LoadOptions; it is passed to the XML
    ''' clone of every element and exposed through ElementKind.
    ''' </summary>
    Private mCodeElementKind As ExecutionFlags
    ''' <summary>
    ''' Created in LoadOptions and bound to the children list view and the move up/down buttons;
    ''' Translate and SetReadOnly call into it, so it must exist before either runs.
    ''' </summary>
    Private WithEvents mLanguageRelativeEditor As ItemMover

    ''' <summary>
    ''' Data field to store encountered code element
    ''' </summary>
    Private mEncounteredCodeElements As Dictionary(Of AddInSupport.DeclarationKind, List(Of TextChildCodeElement))

    ''' <summary>
    ''' Index of the code combo box item which is currently selected.
    ''' </summary>
    Private mOldSelectedParentCodeElementIndex As Integer

    ''' <summary>
    ''' Translate captions
    ''' </summary>
    Private Sub Translate()
        FormLayout.SetLocalizedCaption(mApplication, ParentKindLabel, "TextParentCodeElementKind")
        ' The combo box is moved to the label's right edge after the localized caption is set, so
        ' it follows the label whatever the caption's length.
        ParentKindComboBox.Left = ParentKindLabel.Right
        ChildrenOrderLabel.Text = mApplication.GetString("TextChildrenCodeElementsOrder")
        ' Refreshes the tooltips of the move buttons, which is why LoadOptions calls Translate
        ' only after creating the ItemMover.
        mLanguageRelativeEditor.UpdateToolTips()
    End Sub

    Friend ReadOnly Property ElementKind() As ExecutionFlags
        Get
            Return mCodeElementKind
        End Get
    End Property

#Region "IOptionsPage interface"

    ''' <summary>
    ''' The Nothing check covers a page that is disposed before LoadOptions ever ran.
    ''' </summary>
    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        ChildrenEditor.ClearCollection()
        If mLanguageRelativeEditor IsNot Nothing Then
            mLanguageRelativeEditor.Detach()
        End If
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: set up the collection editor, attach the item mover to its list,
    ''' translate, clone every group, fill the combo box, then select the first group. Selecting the
    ''' group raises SelectedIndexChanged, which fills the editor.
    ''' </summary>
    Private Sub Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim optionsForm As SortOptionsBase = DirectCast(options, SortOptionsBase)
        mApplication = optionsForm.Host
        mCodeElementKind = optionsForm.Kind

        ' Editors
        ChildrenEditor.DisplayCollection(mApplication, optionsForm.Kind, Me, "FormChildCodeElement" & optionsForm.Kind.ToString, mApplication.GetString("TextChildCodeElement"), mApplication.GetString("TextChildCodeElementExplanation"), _
             GetType(TextChildCodeElement), "ChildrenCodeElements", "ChildrenCodeElementsCommandBar" & optionsForm.Kind.ToString, Definitions.EditorStyle.List, Nothing, _
             Definitions.ConditionTypes.Wrench, mApplication.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList, GetType(CodeElementContextMenu), Nothing, Nothing, New CollectionEditorControl.NodeItemFactory(AddressOf TextChildCodeElement.CreateChild))

        ' DisplayCollection was given EditorStyle.List, and this DirectCast expects the editor's
        ' view to be a ListView; any other control type throws InvalidCastException.
        Dim itemsListView As ListView = DirectCast(ChildrenEditor.CollectionEditor.TreeView, ListView)
        ' Language Relative Editor
        mLanguageRelativeEditor = New ItemMover(mApplication)
        mLanguageRelativeEditor.Initialize(itemsListView, Me.ToolTip, MoveUpButton, MoveDownButton, optionsForm.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.MoveableItemsListView).ImageList, AddInSupport.ItemLevelMode.Standard)

        Translate()

        mEncounteredCodeElements = New Dictionary(Of AddInSupport.DeclarationKind, List(Of TextChildCodeElement))
        For Each parentCodeElementKind As AddInSupport.DeclarationKind In optionsForm.GetElementGroups().Keys
            Dim childrenCodeElements As New List(Of TextChildCodeElement)
            mEncounteredCodeElements.Add(parentCodeElementKind, childrenCodeElements)
            Dim codeElements As List(Of TextChildCodeElement) = optionsForm.GetElementGroups()(parentCodeElementKind)
            ' Duplicate code elements so that user changes are not kept after a cancel
            For Each codeElement As TextChildCodeElement In codeElements
                ' Each copy is made through XML with this page's kind, so edits only touch the
                ' clones; the form's originals are replaced only in SaveOptions.
                Dim childCodeElement As TextChildCodeElement = DirectCast(FilterHelper.CloneViaXml(mApplication, codeElement, mCodeElementKind), TextChildCodeElement)
                childrenCodeElements.Add(childCodeElement)
            Next
        Next

        ParentKindComboBox.Items.Clear()
        For Each parentCodeElementKind As AddInSupport.DeclarationKind In optionsForm.GetElementGroups().Keys
            ' Items are added in dictionary key order, but the handlers read the kind back from
            ' each item's NameValuePair.Value, not from its position.
            CodeModelItem.AddToComboBox(mApplication, ParentKindComboBox, parentCodeElementKind)
        Next

        ' Setting the old index to 0 before selecting 0 makes the handler see no change, so it
        ' fills the editor with the first group without writing anything back. At least one group
        ' is needed: assigning index 0 to an empty combo box throws ArgumentOutOfRangeException.
        mOldSelectedParentCodeElementIndex = 0
        ParentKindComboBox.SelectedIndex = 0
        ' For this UI language every group is selected in turn; each new index stores the previous
        ' group and shows the next one. With 3 groups the selection goes 0, 1, 2 and the page ends
        ' on the last group.
        If mApplication.UILanguage = Definitions.CommandDefinition.French Then
            For i As Integer = 0 To ParentKindComboBox.Items.Count - 1
                ParentKindComboBox.SelectedIndex = i
            Next
        End If
    End Sub

    Private Sub SetReadOnly(ByVal readOnlyValue As Boolean) Implements IOptionsPage.SetReadOnly
        If mApplication Is Nothing Then
            Return
        End If

        ' Everything is switched off or on in bulk first; the lines below then adjust the
        ' exceptions.
        mApplication.ThemeManager.SetControlsEnabled(Me.Controls, Not readOnlyValue)

        ' The label and combo box stay enabled so a read-only user can still switch groups and
        ' view each order.
        mApplication.ThemeManager.SetControlEnabled(ParentKindLabel, True)
        mApplication.ThemeManager.SetControlEnabled(ParentKindComboBox, True)
        If Not readOnlyValue Then
            ' The bulk enabling has just turned both move buttons on, so the mover recomputes them
            ' for the current list.
            mLanguageRelativeEditor.RefreshButtons()
        End If
    End Sub

    Private ReadOnly Property HelpFile() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Code_Elements_Order_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return mApplication.GetString("TextLanguageSortCodeElementsAdminOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property Icon(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Wrench
        End Get
    End Property

    Private Sub SaveOptions(ByVal options As OptionsPageBase, ByRef pCancel As Boolean, ByRef pErrorMessage As String) Implements IOptionsPage.SaveOptions
        ' The shown group is written back here first, because its list is otherwise only updated
        ' when the user switches group.
        SetCurrentCodeElementOrderProperties(ParentKindComboBox.SelectedIndex)
        Dim optionsForm As SortOptionsBase = DirectCast(options, SortOptionsBase)
        ' The form's groups are replaced by the edited clones; if this page is never saved, the
        ' originals stay untouched. pCancel and pErrorMessage are never set.
        optionsForm.GetElementGroups().Clear()
        For Each parentCodeElementKind As AddInSupport.DeclarationKind In mEncounteredCodeElements.Keys
            optionsForm.GetElementGroups().Add(parentCodeElementKind, mEncounteredCodeElements(parentCodeElementKind))
        Next
    End Sub

    Private Sub SetPageHosts(ByVal pages As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate

    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Resolves the group from the combo item at the given index and hands that group's cloned list
    ''' to FilterCollectionItems with no item removal. It runs for the outgoing group before a
    ''' switch and for the shown group before saving.
    ''' </summary>
    Private Sub SetCurrentCodeElementOrderProperties(ByVal index As Integer)
        Dim cib As NameValuePair = CType(ParentKindComboBox.Items(index), NameValuePair)
        Dim parentCodeElementKind As AddInSupport.DeclarationKind
        parentCodeElementKind = CType(cib.Value, AddInSupport.DeclarationKind)
        ChildrenEditor.FilterCollectionItems(mEncounteredCodeElements(parentCodeElementKind), Definitions.ItemRemoval.None)
    End Sub
#End Region

#Region "Events handlers"

#Region "First combo box"

    Private Sub ParentKindComboBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ParentKindComboBox.DrawItem
        Dim codeElementKind As AddInSupport.DeclarationKind
        Dim image As Integer
        Dim cib As NameValuePair
        Dim itemText As String = Nothing
        ' Index -1 means there is no item to draw; text stays Nothing and image stays 0, and
        ' DrawListItem is still called.
        If e.Index <> -1 Then
            cib = DirectCast(ParentKindComboBox.Items(e.Index), NameValuePair)
            itemText = cib.Name
            codeElementKind = CType(cib.Value, AddInSupport.DeclarationKind)
            ' The glyph lookup always passes ExecutionFlags.Option4, public access and the method
            ' role, whatever this page's own kind is.
            image = CInt(LanguageSyntax.GetGlyph(mApplication, ExecutionFlags.Option4, codeElementKind, AddInSupport.AccessLevel.PublicAccess, AddInSupport.MemberRole.Method))
        End If
        mApplication.ThemeManager.DrawListItem(e, itemText, image)
    End Sub

    Private Sub ParentKindComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParentKindComboBox.SelectedIndexChanged
        ' Comparing with the old index skips the write-back when the index has not changed, as in
        ' the first selection from LoadOptions.
        If ParentKindComboBox.SelectedIndex <> mOldSelectedParentCodeElementIndex Then
            ' Save children code elements order for certain code element kind
            SetCurrentCodeElementOrderProperties(mOldSelectedParentCodeElementIndex)
        End If
        Dim cib As NameValuePair = DirectCast(ParentKindComboBox.Items(ParentKindComboBox.SelectedIndex), NameValuePair)
        Dim parentCodeElementKind As AddInSupport.DeclarationKind = CType(cib.Value, AddInSupport.DeclarationKind)
        ' Display ordered children code elements according to certain code element kind
        ChildrenEditor.FillCollectionTreeview(mEncounteredCodeElements(parentCodeElementKind))
        ' Remembers this index so the next change knows which group to write back.
        mOldSelectedParentCodeElementIndex = ParentKindComboBox.SelectedIndex
    End Sub

#End Region

#Region "Collection editor with toolbar for children code elements"

    ''' <summary>
    ''' On every ItemAction, whatever its kind, returns the currently selected parent kind through
    ''' the ByRef obj argument.
    ''' </summary>
    Private Sub ChildrenEditor_BeforeAdd(ByVal sender As System.Object, ByVal e As Definitions.ItemActionKind, ByRef obj As Object) Handles ChildrenEditor.ItemAction
        Dim cib As NameValuePair = DirectCast(ParentKindComboBox.Items(ParentKindComboBox.SelectedIndex), NameValuePair)
        Dim parentCodeElementKind As AddInSupport.DeclarationKind = CType(cib.Value, AddInSupport.DeclarationKind)
        obj = parentCodeElementKind
    End Sub

#End Region

#End Region

End Class
