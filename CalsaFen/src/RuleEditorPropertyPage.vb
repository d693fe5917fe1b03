' Edits one programming rule on a property page. The rule is either an object-properties condition
' in one panel, or a collection rule that compares the item count or tests each item against a
' list of conditions. Initialize stores the host that most other members use, so it has to run
' before them. SetConditions shows the panel for a picked kind and enables the active collection
' mode, and CreateCondition builds a rule from that kind and the checked radio. BindDataItem
' copies a rule into the controls and ApplyChanges copies them back. _type links the picked kind
' to the property lists the collection editor requests through its ItemAction event.
Partial Friend Class RuleEditorPropertyPage
    Implements IDocumentManager

    ''' <summary>
    ''' Set only in Initialize. SetCollectionCountMode tests it for Nothing, but the other members
    ''' use it directly and so depend on Initialize having run.
    ''' </summary>
    Private _extension As AddInHost
    ''' <summary>
    ''' Holds the kind last passed to SetConditions; the ItemAction handler maps it to its item
    ''' kind.
    ''' </summary>
    Private _type As Definitions.RuleKind

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Interface IDocumentManager"

    Private Function Initialize(ByVal extension As AddInHost) As Boolean Implements IDocumentManager.IsRegistered
        Dim success As Boolean = True

        _extension = extension
        ObjectConditionEditor.LoadProperty(extension, _
            "ConditionUIControlObjectProperties", _
            Definitions.ConditionFlags.PropertyEditor Or Definitions.ConditionFlags.OperatorEditor Or Definitions.ConditionFlags.Value _
            Or Definitions.ConditionFlags.[Not] Or Definitions.ConditionFlags.[And] Or Definitions.ConditionFlags.[Or] _
            Or Definitions.ConditionFlags.Parentheses)
        ' Both operator combos are filled here, ahead of BindDataItem, which looks up the stored
        ' operator in them.
        ComboBoxHelper2.FillConditionsOperatorOptions(_extension, CollectionItemOperator, AddInSupport.CaseMode.Lower)
        ComboBoxHelper2.FillByCategory(_extension, CollectionCountOperator, AddInSupport.PropertyKind.Number)

        Return success
    End Function

    Private Function BindDataItem(ByVal item As RuleNode, ByVal isNew As Boolean) As Boolean Implements IDocumentManager.Register
        Dim success As Boolean = True
        Dim programmingRule As ObjectPropertiesConditionCheck
        Dim condition As CollectionCountRule
        Dim collectionItemCondition As CollectionItemRule

        ' The collection editor is set up for ItemCondition items created through
        ' ItemCondition.Create. This happens on every bind, before any rule's conditions are
        ' loaded into it.
        CollectionEditor.DisplayCollection( _
            _extension, _
            ExecutionFlags.Option1, _
            Nothing, _
            "FormCollectionItemCondition", _
            _extension.GetString("TextCondition"), _
            _extension.GetString("TextConditionExplanation"), _
            GetType(ItemCondition), _
            "CollectionItemConditions", "CollectionItemConditions", Definitions.EditorStyle.List, Nothing, Definitions.ConditionTypes.CollectionItemConditions, _
            _extension.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList, _
            GetType(ItemConditionComparer), Nothing, Nothing, AddressOf ItemCondition.Create)

        ' Both radios start checked. The branch matching the rule type checks its own radio again,
        ' and an object-properties rule keeps these defaults.
        CollectionItemRadio.Checked = True
        CollectionCountRadio.Checked = True

        If TypeOf item Is ObjectPropertiesConditionCheck Then
            ' Object properties

            programmingRule = DirectCast(item, ObjectPropertiesConditionCheck)
            success = ObjectConditionEditor.ApplyCondition(programmingRule.Condition, isNew, Nothing)

        ElseIf TypeOf item Is CollectionCountRule Then
            ' Collection count

            CollectionCountRadio.Checked = True

            condition = DirectCast(item, CollectionCountRule)
            success = ComboBoxHelper2.SelectByObjectValue(_extension, CollectionCountOperator, CollectionCountRadio.Text, _
                condition.Condition.ComparisonOperator, Definitions.CommandBarLookupError.ShowMessage)
            ' The count is stored as the condition's single value. ApplyChanges writes it back as
            ' an Int32 with matching text.
            CollectionCountBox.Value = CInt(condition.Condition.Values.SingleValue.Value)

        ElseIf TypeOf item Is CollectionItemRule Then
            ' Collection item conditions

            CollectionItemRadio.Checked = True

            collectionItemCondition = DirectCast(item, CollectionItemRule)
            CollectionEditor.FillCollectionTreeview(collectionItemCondition.Conditions)

            ' The item rule's operator is read through IsEnabled, which returns the operator that
            ' joins its conditions.
            success = ComboBoxHelper2.SelectByObjectValue(_extension, CollectionItemOperator, _
                CollectionItemRadio.Text, collectionItemCondition.IsEnabled, Definitions.CommandBarLookupError.ShowMessage)
        End If

        ' When isNew is True, the object panel and every collection control are disabled and the
        ' tree is made read-only. Otherwise their enabled state stays as SetConditions or the
        ' radio handlers left it.
        If isNew Then
            _extension.ThemeManager.SetControlEnabled(ObjectPanel, False)
            _extension.ThemeManager.SetControlEnabled(CollectionCountRadio, False)
            _extension.ThemeManager.SetControlEnabled(CollectionCountOperator, False)
            _extension.ThemeManager.SetControlEnabled(CollectionCountBox, False)
            _extension.ThemeManager.SetControlEnabled(CollectionItemRadio, False)
            _extension.ThemeManager.SetControlEnabled(CollectionItemOperator, False)
            _extension.ThemeManager.SetControlEnabled(CollectionItemLabel, False)

            CollectionEditor.SetEditable(False)
        End If

        Return success
    End Function

    Private Sub SetCaptions() Implements IDocumentManager.Reset
        FormLayout.SetLocalizedCaption(_extension, CollectionItemLabel, "TextReviewCollectionItem2")
    End Sub

    ''' <summary>
    ''' message fills the three captions. BindDataItem passes the two radio captions to its combo
    ''' lookups, so those lookups show the text set here.
    ''' </summary>
    Private Sub ReviewMessage(ByVal message As String) Implements IDocumentManager.Activate
        ObjectLabel.Text = _extension.GetString("TextReviewObjectProperties", message)
        CollectionCountRadio.Text = _extension.GetString("TextReviewCollectionCount", message)
        CollectionItemRadio.Text = _extension.GetString("TextReviewCollectionItem", message)
    End Sub

    Private Function GetReviewButtonName() As String Implements IDocumentManager.GetCurrentName
        Return "Programming_Rules_Review_Options"
    End Function

    ''' <summary>
    ''' Releases the object editor's bindings and empties the collection editor, so the next bind
    ''' starts with no conditions.
    ''' </summary>
    Private Sub Terminate() Implements IDocumentManager.Refresh
        ObjectConditionEditor.UnbindValues()
        CollectionEditor.ClearCollection()
    End Sub

    Private Function ApplyChanges(ByVal item As RuleNode) As Boolean Implements IDocumentManager.IsLoaded
        ' success stays False for a rule of any other type, and for Nothing, since TypeOf on
        ' Nothing is False.
        Dim success As Boolean = False

        If TypeOf item Is ObjectPropertiesConditionCheck Then
            ' Object properties

            Dim condition As ObjectPropertiesConditionCheck = DirectCast(item, ObjectPropertiesConditionCheck)
            success = ObjectConditionEditor.CommitCondition(condition.Condition)

        ElseIf TypeOf item Is CollectionCountRule Then
            ' Collection count

            Dim condition As CollectionCountRule = DirectCast(item, CollectionCountRule)
            Dim operatorItem As NameValuePair = CType(CollectionCountOperator.SelectedItem, NameValuePair)
            ' The selected item's Value goes through CInt and is cast to the enum, so it must hold
            ' a number or a numeric string.
            condition.Condition.ComparisonOperator = CType(CInt(operatorItem.Value), AddInSupport.CountOperatorKind)
            condition.Condition.Values.SingleValue.Value = Convert.ToInt32(CollectionCountBox.Value)
            ' Text is kept in step with Value; for example, 5 becomes "5".
            condition.Condition.Values.SingleValue.Text = condition.Condition.Values.SingleValue.Value.ToString()

            success = True

        ElseIf TypeOf item Is CollectionItemRule Then
            ' Collection item conditions

            Dim condition As CollectionItemRule = DirectCast(item, CollectionItemRule)
            Dim operatorItem As NameValuePair = CType(CollectionItemOperator.SelectedItem, NameValuePair)
            condition.ItemsOperator = CType(CInt(operatorItem.Value), AddInSupport.ConditionsOperator)
            ' Conditions returns the rule's own list, so the editor writes its items straight into
            ' it.
            CollectionEditor.FilterCollectionItems(condition.Conditions, Definitions.ItemRemoval.None)

            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Each collection kind is followed by its item kind, matching the pairs in GetItemKind.
    ''' </summary>
    Private Sub FillRuleKinds(ByVal combo As ComboBox) Implements IDocumentManager.FillList
        ' The last argument is 0 for Solution and SolutionFolder, and each collection kind gets
        ' one less than its item kind. For example, Projects is 1 and Project is 2, and
        ' DesignerComponents is 6 and DesignerComponent is 7.
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Solution, 0)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.SolutionFolder, 0)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Projects, 1)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Project, 2)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectConfigurations, 1)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectConfiguration, 2)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectReferences, 1)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectReference, 2)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectImports, 1)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectImport, 2)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectItems, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.ProjectItem, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Files, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.File, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Folders, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Folder, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Resources, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Resource, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Settings, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Setting, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.WebReferences, 3)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.WebReference, 4)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.Designer, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.DesignerComponents, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.DesignerComponent, 7)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.DesignerComponentOfType, 7)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeNamespace, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeImport, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeClass, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeField, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeConstant, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeStructure, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeProperty, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeMethod, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeInterface, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeInterfaceProperty, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeInterfaceMethod, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeEnum, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeEnumMember, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeDelegate, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeModule, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeAttribute, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeEvent, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeVariable, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeParameter, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeLocalVariable, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeStatements, 5)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeStatement, 6)
        RuleNode.AddComboItem(_extension, combo, Definitions.RuleKind.CodeComment, 5)
    End Sub

    Private Function CreateCondition(ByVal kind As Definitions.RuleKind) As RuleNode Implements IDocumentManager.Find
        ' Kinds outside the ObjectProperties and Collection categories return Nothing.
        Dim category As Definitions.RuleCategory = RuleNode.GetRuleKindGroup(kind)
        Dim condition As ProgrammingRuleBase = Nothing

        Select Case category
            Case Definitions.RuleCategory.ObjectProperties
                condition = New ObjectPropertiesConditionCheck(_extension)

            Case Definitions.RuleCategory.Collection
                ' For collection kinds the checked radio picks the rule class. With neither radio
                ' checked, the result is Nothing.
                If CollectionCountRadio.Checked Then
                    condition = New CollectionCountRule(_extension)
                ElseIf CollectionItemRadio.Checked Then
                    condition = New CollectionItemRule(_extension)
                End If
        End Select
        Return condition
    End Function

    Private Sub SetConditions(ByVal kind As Definitions.RuleKind, ByVal preSelectOptions As Boolean) Implements IDocumentManager.[Select]
        _type = kind
        Dim expressions As List(Of PropertyItem) = Nothing

        Select Case RuleNode.GetRuleKindGroup(kind)
            Case Definitions.RuleCategory.ObjectProperties
                ' DesignerComponentOfType gets its properties from SetObjectProperties, which
                ' needs an assembly and a type name, so the editor receives Nothing here.
                If kind <> Definitions.RuleKind.DesignerComponentOfType Then
                    expressions = RuleNode.GetRuleProperties(_extension, kind, "", "")
                End If
                ObjectConditionEditor.ApplyCondition(Nothing, Not preSelectOptions, expressions)
                CollectionPanel.Visible = False
                ObjectPanel.Visible = True

            Case Definitions.RuleCategory.Collection
                ' Brings the operator combos, count box and tree in line with the radios' current
                ' states, because changing the kind fires no CheckedChanged event.
                SetCollectionCountMode(CollectionCountRadio.Checked)
                SetCollectionItemMode(CollectionItemRadio.Checked)

                CollectionEditor.ClearTree()
                ObjectPanel.Visible = False
                CollectionPanel.Visible = True
        End Select
    End Sub

    Private Sub SetObjectProperties(ByVal sourceAssembly As LoadedAssembly, ByVal typeName As String, ByVal preSelectOptions As Boolean) Implements IDocumentManager.AddEntry
        Dim expressions As List(Of PropertyItem) = Nothing

        Try
            ' With no assembly or an empty type name, the editor receives Nothing instead of a
            ' property list.
            If sourceAssembly IsNot Nothing AndAlso typeName <> "" Then
                expressions = RuleNode.GetRuleProperties(_extension, Definitions.RuleKind.DesignerComponentOfType, sourceAssembly.GetFullName(), typeName)
            End If
            ObjectConditionEditor.ApplyCondition(Nothing, Not preSelectOptions, expressions)

        Catch ex As Exception
            ' Any error is shown through the host instead of leaving this method.
            _extension.ShowException(ex, "")
        End Try
    End Sub

    Private Sub CollectionCountRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CollectionCountRadio.CheckedChanged
        ' Checked changes made while the radio is disabled, as after BindDataItem with isNew True,
        ' leave the related controls unchanged.
        If CollectionCountRadio.Enabled Then
            SetCollectionCountMode(CollectionCountRadio.Checked)
        End If
    End Sub

    Private Sub CollectionItemRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CollectionItemRadio.CheckedChanged
        If CollectionItemRadio.Enabled Then
            SetCollectionItemMode(CollectionItemRadio.Checked)
        End If
    End Sub

    Private Sub SetCollectionCountMode(ByVal value As Boolean)
        ' This skips the controls when Initialize has not yet stored the host.
        If _extension IsNot Nothing Then
            _extension.ThemeManager.SetControlEnabled(CollectionCountOperator, value)
            _extension.ThemeManager.SetControlEnabled(CollectionCountBox, value)
        End If
    End Sub

    Private Sub SetCollectionItemMode(ByVal value As Boolean)
        _extension.ThemeManager.SetControlEnabled(CollectionItemOperator, value)

        ' Leaving item mode clears the tree, so conditions that were shown but not yet applied are
        ' dropped.
        If Not value Then
            CollectionEditor.ClearTree()
        End If

        CollectionEditor.SetEditable(value)
    End Sub

    ''' <summary>
    ''' Kinds not listed, such as CodeClass, return the enum's zero value, because nextKind is never
    ''' assigned for them.
    ''' </summary>
    Private Function GetItemKind(ByVal collectionKind As Definitions.RuleKind) As Definitions.RuleKind
        Dim nextKind As Definitions.RuleKind

        Select Case collectionKind
            Case Definitions.RuleKind.Projects : nextKind = Definitions.RuleKind.Project
            Case Definitions.RuleKind.ProjectConfigurations : nextKind = Definitions.RuleKind.ProjectConfiguration
            Case Definitions.RuleKind.ProjectReferences : nextKind = Definitions.RuleKind.ProjectReference
            Case Definitions.RuleKind.ProjectImports : nextKind = Definitions.RuleKind.ProjectImport
            Case Definitions.RuleKind.ProjectItems : nextKind = Definitions.RuleKind.ProjectItem
            Case Definitions.RuleKind.Files : nextKind = Definitions.RuleKind.File
            Case Definitions.RuleKind.Folders : nextKind = Definitions.RuleKind.Folder
            Case Definitions.RuleKind.Resources : nextKind = Definitions.RuleKind.Resource
            Case Definitions.RuleKind.WebReferences : nextKind = Definitions.RuleKind.WebReference
            Case Definitions.RuleKind.Settings : nextKind = Definitions.RuleKind.Setting
            Case Definitions.RuleKind.DesignerComponents : nextKind = Definitions.RuleKind.DesignerComponent
            Case Definitions.RuleKind.CodeStatements : nextKind = Definitions.RuleKind.CodeStatement
        End Select

        Return nextKind
    End Function

    Private Sub CollectionEditor_PropertiesRequired(ByVal sender As Object, ByVal e As Definitions.ItemActionKind, ByRef properties As Object) Handles CollectionEditor.ItemAction
        ' Example: when _type is Files, the editor receives the properties of File, returned
        ' through the ByRef argument.
        Dim propertyType As Definitions.RuleKind = GetItemKind(_type)
        properties = RuleNode.GetRuleProperties(_extension, propertyType, "", "")
    End Sub

#End Region

End Class
