' Edits one naming rule in either of two forms, chosen by two radio buttons: an affix/case rule
' (two prefixes, a case style and two suffixes) or a name-length condition rule held in
' ConditionPanel. LoadRules must run first, because it stores the shared context and builds the
' case combo and the four binders that later calls use. LoadData copies a rule into the controls
' and SaveData writes them back, each branching on the rule's runtime class in the same way. Each
' edit to a text box or to the case combo rebuilds the preview label, once LoadData has set
' isDataLoaded.
Imports System.ComponentModel


Friend Class NomenclatureRuleEditorPage
    Implements IDocumentManager

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' One binder per prefix or suffix text box, each tied to its insert button. They are created
    ''' in LoadRules, so UpdateTexts and Close must not run before it.
    ''' </summary>
    Private WithEvents contextPrefix1 As DocumentationBinder
    Private WithEvents contextPrefix2 As DocumentationBinder
    Private WithEvents contextSuffix1 As DocumentationBinder
    Private WithEvents contextSuffix2 As DocumentationBinder

    Private context As AddInHost
    ''' <summary>
    ''' Stays False until LoadData finishes. UpdateExample checks it, so change events raised while
    ''' controls are being filled do not build an early preview, for example when
    ''' InitComboBoxNameCase sets index 0 or when SetText writes the boxes.
    ''' </summary>
    Private isDataLoaded As Boolean = False
    Private conditionType As Definitions.RuleKind


#Region "IDocumentManager Implementation"
    ''' <summary>
    ''' Order matters here. context is stored first because the case combo's texts and the binders
    ''' read it. The combo is filled before EnablePrefixSuffixCase, so that method can select its first
    ''' item.
    ''' </summary>
    Private Function LoadRules(ByVal aContext As AddInHost) As Boolean Implements IDocumentManager.IsRegistered
        Dim result As Boolean = True

        context = aContext

        InitComboBoxNameCase()

        ConditionPanel.LoadProperty(aContext, "ConditionUIControlNameCondition", Definitions.ConditionFlags.Nomenclature)

        ' These calls are explicit because CheckedChanged only fires when a state changes. If the
        ' affix radio starts unchecked, this also empties the affix boxes and deselects the case
        ' combo. Now that context is set, the enabled state also reaches the theme manager.
        EnablePrefixSuffixCase(PrefixSuffixCaseRadio.Checked)
        EnableNameCondition(NameConditionRadio.Checked)

        ' Each binder gets this page, context, an id key, its text box and its button. The
        ' Populating events of all four are handled by InitContext.
        contextPrefix1 = CreateContext("InsertButtonPrefix1", Prefix1TextBox, InsertPrefix1Button)
        contextPrefix2 = CreateContext("InsertButtonPrefix2", Prefix2TextBox, InsertPrefix2Button)
        contextSuffix1 = CreateContext("InsertButtonSuffix1", Suffix1TextBox, InsertSuffix1Button)
        contextSuffix2 = CreateContext("InsertButtonSuffix2", Suffix2TextBox, InsertSuffix2Button)

        Return result
    End Function

    Private Function LoadData(ByVal rule As RuleNode, ByVal isReadonlyValue As Boolean) As Boolean Implements IDocumentManager.Register
        Dim result As Boolean = True

        ' Init controls
        Dim conditionRuleTypes As New List(Of PropertyItem)
        conditionRuleTypes.Add(New PropertyItem("Name", "", "", AddInSupport.PropertyKind.String, Nothing, Definitions.ItemAccess.Common, "TextNone"))
        conditionRuleTypes.Add(New PropertyItem("NameLength", "", "", AddInSupport.PropertyKind.Int32, Nothing, Definitions.ItemAccess.Common, "TextNone"))
        ' This first call only supplies the two selectable properties, Name as a string and
        ' NameLength as Int32, with no condition. For a NameLengthRule, a second call below loads
        ' its condition without passing the list again.
        ConditionPanel.ApplyCondition(Nothing, isReadonlyValue, conditionRuleTypes)

        If TypeOf rule Is AffixCaseRule Then        ' Prefix/Suffix/Case rule
            ' Setting Checked raises CheckedChanged. While the radio is enabled, that enables the
            ' affix panel and selects case item 0 if nothing is selected, before the stored values
            ' are written.
            PrefixSuffixCaseRadio.Checked = True
            Dim aRule As AffixCaseRule
            aRule = rule
            DocumentationBinder.SetText(context, Prefix1TextBox, aRule.Prefix1, contextPrefix1)
            DocumentationBinder.SetText(context, Prefix2TextBox, aRule.Prefix2, contextPrefix2)
            ' In this branch, result depends only on whether SelectByObjectValue finds a combo
            ' item whose value matches aRule.CaseStyle. The label text and the error flag are
            ' passed through to that helper.
            result = ComboBoxHelper2.SelectByObjectValue(context, CaseComboBox, NameCaseLabel.Text, aRule.CaseStyle, Definitions.CommandBarLookupError.ShowMessage)
            DocumentationBinder.SetText(context, Suffix1TextBox, aRule.Suffix1, contextSuffix1)
            DocumentationBinder.SetText(context, Suffix2TextBox, aRule.Suffix2, contextSuffix2)

        ElseIf TypeOf rule Is NameLengthRule Then        ' Condition rule
            NameConditionRadio.Checked = True
            Dim aRule As NameLengthRule
            aRule = rule
            ' result is still True on this path, so the guard always passes and the outcome is
            ' whatever ApplyCondition returns.
            If result Then result = ConditionPanel.ApplyCondition(aRule.Condition, isReadonlyValue, Nothing)
        End If

        ' The radios and panels are disabled only after the values are loaded. Both CheckedChanged
        ' handlers then ignore later changes, because they check Enabled first.
        If isReadonlyValue Then
            context.ThemeManager.SetControlEnabled(PrefixSuffixCaseRadio, False)
            context.ThemeManager.SetControlsEnabled(PrefixSuffixPanel.Controls, False)
            context.ThemeManager.SetControlEnabled(NameConditionRadio, False)
            context.ThemeManager.SetControlsEnabled(ConditionPanel.Controls, False)
        End If

        ' The flag is set before the single preview build, since every change event raised during
        ' loading was skipped.
        isDataLoaded = True
        UpdateExample()
        Return result
    End Function

    Private Sub LoadLabels() Implements IDocumentManager.Reset
        FormLayout.SetLocalizedCaption(context, PrefixSuffixCaseRadio, "TextPrefixSuffixCaseRule")
        FormLayout.SetLocalizedCaption(context, Prefix1Label, "TextPrefix1")
        FormLayout.SetLocalizedCaption(context, Prefix2Label, "TextPrefix2")
        FormLayout.SetLocalizedCaption(context, NameLabel, "TextName")
        FormLayout.SetLocalizedCaption(context, NameCaseLabel, "TextNameCase")
        ' The combo starts at the right edge of the localized caption, whose width varies by
        ' language. It stretches to 10 pixels short of Plus3Label; for example, a caption ending
        ' at 120 and Plus3Label at 300 give a width of 170.
        CaseComboBox.Left = NameCaseLabel.Right
        CaseComboBox.Width = Plus3Label.Left - 10 - CaseComboBox.Left
        FormLayout.SetLocalizedCaption(context, Suffix1Label, "TextSuffix1")
        FormLayout.SetLocalizedCaption(context, Suffix2Label, "TextSuffix2")

        FormLayout.SetLocalizedCaption(context, NameConditionRadio, "TextNameConditionRule")

        ' Binder texts are refreshed after the captions are set. This relies on the binders made
        ' in LoadRules.
        contextPrefix1.UpdateTexts()
        contextPrefix2.UpdateTexts()
        contextSuffix1.UpdateTexts()
        contextSuffix2.UpdateTexts()
    End Sub

    Private Sub WriteLanguageCode(ByVal languageCode As String) Implements IDocumentManager.Activate
    End Sub

    Private Function GetID() As String Implements IDocumentManager.GetCurrentName
        ' The same fixed identifier is returned whatever the page's state.
        Return "Nomenclature_Rules_Review_Options"
    End Function

    ''' <summary>
    ''' Releases the four binders made in LoadRules. UpdateTexts would use disposed binders after
    ''' this.
    ''' </summary>
    Private Sub Close() Implements IDocumentManager.Refresh
        contextPrefix1.Dispose()
        contextPrefix2.Dispose()
        contextSuffix1.Dispose()
        contextSuffix2.Dispose()

        ' The condition panel's bindings are released along with the binders.
        ConditionPanel.UnbindValues()
    End Sub

    Private Function SaveData(ByVal rule As RuleNode) As Boolean Implements IDocumentManager.IsLoaded
        ' Any rule that is neither AffixCaseRule nor NameLengthRule leaves result False. The affix
        ' branch always returns True, and the condition branch returns CommitCondition's result.
        Dim result As Boolean = False

        If TypeOf rule Is AffixCaseRule Then
            Dim aRule As AffixCaseRule
            aRule = rule
            aRule.Prefix1 = Prefix1TextBox.Text
            aRule.Prefix2 = Prefix2TextBox.Text
            ' The Value of the selected NameValuePair is the CaseStyle stored in
            ' AddItemToComboBoxNameCase.
            aRule.CaseStyle = CType(CaseComboBox.SelectedItem, NameValuePair).Value
            aRule.Suffix1 = Suffix1TextBox.Text
            aRule.Suffix2 = Suffix2TextBox.Text
            result = True

        ElseIf TypeOf rule Is NameLengthRule Then
            Dim aRule As NameLengthRule
            aRule = rule
            result = ConditionPanel.CommitCondition(aRule.Condition)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Kinds are added in exactly this order. The trailing number differs per kind, from 0 for
    ''' Solution and Project up to 5 for kinds such as parameters, and it is used inside
    ''' AddComboItem.
    ''' </summary>
    Private Sub InitComboBox(ByVal control As System.Windows.Forms.ComboBox) Implements IDocumentManager.FillList
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Solution, 0)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Project, 0)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Folder, 1)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.File, 1)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Form, 1)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.UserControl, 1)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Control, 2)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Component, 2)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Resource, 2)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Namespace, 3)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Class, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.TypeParameter, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Structure, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Module, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Interface, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.InterfaceMethod, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.InterfaceProperty, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Enum, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.EnumMember, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.FlagsEnumMember, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Delegate, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.DelegateParameter, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.DelegateTypeParameter, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Event, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.EventParameter, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Constant, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Field, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Property, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Method, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Constructor, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Parameter, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.LocalVariable, 5)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Operator, 4)
        RuleNode.AddComboItem(context, control, Definitions.RuleKind.Declare, 4)
    End Sub

    Private Function CreateRule(ByVal ruleType As Definitions.RuleKind) As RuleNode Implements IDocumentManager.Find
        Dim result As NomenclatureRule
        ' The rule class follows the checked radio. This matches the two TypeOf branches in
        ' LoadData and SaveData, so SaveData can fill the rule created here.
        If PrefixSuffixCaseRadio.Checked Then
            result = New AffixCaseRule(context)
        ElseIf NameConditionRadio.Checked Then
            result = New NameLengthRule(context)
        End If
        Return result
    End Function

    Private Sub SetRuleType(ByVal ruleType As Definitions.RuleKind, ByVal isReadonly As Boolean) Implements IDocumentManager.[Select]
        conditionType = ruleType
    End Sub

    Private Sub SetDefault(ByVal assemblyValue As LoadedAssembly, ByVal language As String, ByVal isReadonly As Boolean) Implements IDocumentManager.AddEntry
    End Sub

#End Region

    ''' <summary>
    ''' Replaces one insert variable with a sample value so the example reads like a real name.
    ''' </summary>
    Private Function replaceInsertVariable(ByVal text As String, ByVal hashtableValue As DocumentState, ByVal typeTags As TypeTagsEditor, ByVal componentTags As ComponentTagsEditor) As String
        Dim result As String = text

        ' Sample values depend on the placeholder type. ControlPrefix uses the first component
        ' tag, or "btn" when there are no tags or the tag is empty. VariablePrefix and TypePrefix
        ' use the class type tag, or "obj". Type and interface names become "Stream", and the
        ' camel-case form becomes "stream". Replace changes every occurrence, so a placeholder
        ' named P in "PP_" with no component tags gives "btnbtn_". Any other type is left as it
        ' is.
        If text <> "" Then
            Select Case hashtableValue.Type
                Case Definitions.ExpressionItemId.ControlPrefix
                    Dim value As String = ""
                    If componentTags.Tags.Count > 0 Then
                        Dim level0 As ItemTypeTag = componentTags.Tags(0)
                        value = level0.Tag
                    End If
                    If value = "" Then value = "btn"
                    result = result.Replace(hashtableValue.Name, value)
                Case Definitions.ExpressionItemId.ControlTypeName
                    result = result.Replace(hashtableValue.Name, "Button")

                Case Definitions.ExpressionItemId.VariablePrefix, Definitions.ExpressionItemId.TypePrefix
                    Dim value As String
                    value = typeTags.ClassTypeTag
                    If value = "" Then value = "obj"
                    result = result.Replace(hashtableValue.Name, value)

                Case Definitions.ExpressionItemId.TypeName, Definitions.ExpressionItemId.BaseTypeName, Definitions.ExpressionItemId.InterfaceName
                    result = result.Replace(hashtableValue.Name, "Stream")

                Case Definitions.ExpressionItemId.TypeNameCamelCase
                    result = result.Replace(hashtableValue.Name, "stream")
            End Select
        End If

        Return result
    End Function

    Private Function replaceInsertVariables(ByVal text As String) As String
        Dim result As String

        ' For empty text, result is never assigned and Nothing is returned. VB string
        ' concatenation in UpdateExample treats that as empty.
        If text <> "" Then
            result = text

            Dim typeTags As TypeTagsEditor
            typeTags = context.OptionsManager.GetPage(Of TypeTagsEditor)()
            Dim componentTags As ComponentTagsEditor
            componentTags = context.OptionsManager.GetPage(Of ComponentTagsEditor)()
            For Each hashtableValue As DocumentState In context.Placeholders.Values
                ' Only placeholders at the Ide level whose Name occurs in the text are replaced.
                ' The check runs against result, so each replacement works on the text left by the
                ' previous one.
                If hashtableValue.Level = Definitions.DeclarationKind2.Ide AndAlso result.IndexOf(hashtableValue.Name) <> -1 Then
                    result = replaceInsertVariable(result, hashtableValue, typeTags, componentTags)
                End If
            Next
        End If

        Return result
    End Function

    Private Function GetCaseExample(ByVal nameCase As AddInSupport.CaseStyle) As String
        Dim result As String = ""

        ' Any style other than these four yields "". The combo only ever holds these four.
        Select Case nameCase
            Case AddInSupport.CaseStyle.CamelCase
                result = context.GetString("TextCamelCaseExample")
            Case AddInSupport.CaseStyle.PascalCase
                result = context.GetString("TextPascalCaseExample")
            Case AddInSupport.CaseStyle.UpperCase
                result = context.GetString("TextUpperCaseExample")
            Case AddInSupport.CaseStyle.LowerCase
                result = context.GetString("TextLowerCaseExample")
        End Select

        Return result
    End Function

    Private Function GetSelectedCaseValue() As String
        Dim result As String = ""

        ' With no selection, for example after EnablePrefixSuffixCase(False), the case adds
        ' nothing to the preview.
        If CaseComboBox.SelectedItem Is Nothing = False Then
            Dim value As NameValuePair
            value = CaseComboBox.SelectedItem

            Dim aNameCase As AddInSupport.CaseStyle
            aNameCase = value.Value
            result = GetCaseExample(aNameCase)
        End If

        Return result
    End Function

    Private Sub UpdateExample()
        ' The preview is prefix1, prefix2, the sample for the selected case, suffix1 and suffix2,
        ' in that order. For example, a prefix "m_" without placeholders, PascalCase selected and
        ' empty suffixes give "m_" followed by the localized PascalCase sample.
        If isDataLoaded Then
            Dim example As String
            example = replaceInsertVariables(Prefix1TextBox.Text)
            example += replaceInsertVariables(Prefix2TextBox.Text)
            example += GetSelectedCaseValue()
            example += replaceInsertVariables(Suffix1TextBox.Text)
            example += replaceInsertVariables(Suffix2TextBox.Text)

            ExampleLabel.Text = context.GetString("TextExample") + " " + example
        End If
    End Sub

    Private Sub PrefixSuffixCaseRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrefixSuffixCaseRadio.CheckedChanged
        ' The Enabled check stops a read-only page, disabled in LoadData, from re-enabling or
        ' clearing its panel.
        If PrefixSuffixCaseRadio.Enabled Then
            EnablePrefixSuffixCase(PrefixSuffixCaseRadio.Checked)
        End If
    End Sub

    Private Sub NameConditionRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameConditionRadio.CheckedChanged
        If NameConditionRadio.Enabled Then
            EnableNameCondition(NameConditionRadio.Checked)
        End If
    End Sub

    Private Sub EnablePrefixSuffixCase(ByVal value As Boolean)
        ' Turning the affix rule off clears all five inputs. Turning it on selects item 0,
        ' PascalCase, only when nothing is selected and the combo is already filled. Before
        ' LoadRules stores context, only the values change and the theme manager is not called.
        If value = False Then
            Prefix1TextBox.Text = ""
            Prefix2TextBox.Text = ""
            CaseComboBox.SelectedIndex = -1
            Suffix1TextBox.Text = ""
            Suffix2TextBox.Text = ""
        ElseIf CaseComboBox.SelectedIndex = -1 AndAlso CaseComboBox.Items.Count > 0 Then
            CaseComboBox.SelectedIndex = 0
        End If

        If context Is Nothing = False Then
            context.ThemeManager.SetControlsEnabled(PrefixSuffixPanel.Controls, value)
        End If
    End Sub

    Private Sub EnableNameCondition(ByVal value As Boolean)
        ' Turning the condition rule off clears its selections. As with the affix panel, enabling
        ' waits until context exists.
        If value = False Then
            ConditionPanel.ClearSelections()
        End If

        If context Is Nothing = False Then
            context.ThemeManager.SetControlsEnabled(ConditionPanel.Controls, value)
        End If
    End Sub

    ''' <summary>
    ''' The add order fixes the combo indexes. Index 0, PascalCase, is the default here and in
    ''' EnablePrefixSuffixCase.
    ''' </summary>
    Private Sub InitComboBoxNameCase()
        CaseComboBox.Items.Clear()

        AddItemToComboBoxNameCase(AddInSupport.CaseStyle.PascalCase)
        AddItemToComboBoxNameCase(AddInSupport.CaseStyle.CamelCase)
        AddItemToComboBoxNameCase(AddInSupport.CaseStyle.UpperCase)
        AddItemToComboBoxNameCase(AddInSupport.CaseStyle.LowerCase)

        CaseComboBox.SelectedIndex = 0
    End Sub

    Private Sub AddItemToComboBoxNameCase(ByVal case_ As AddInSupport.CaseStyle)
        ' Name
        Dim example As String
        ' GetCaseExample and GetCaseText both read context, so this must run after LoadRules has
        ' stored it.
        example = GetCaseExample(case_)
        ' Description
        Dim description As String
        description = AffixCaseRule.GetCaseText(context, case_) + " (" + example + ")"
        ' Value object
        CaseComboBox.Items.Add(New NameValuePair(description, case_))
    End Sub

    Private Function CreateContext(ByVal aID As String, ByVal textbox As System.Windows.Forms.TextBoxBase, ByVal button As System.Windows.Forms.Button) As DocumentationBinder
        ' Each binder is owned by this page and is disposed in Close.
        Dim result As New DocumentationBinder(Me, context, aID, textbox, button)

        Return result
    End Function

    Private Sub Prefix1TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Prefix1TextBox.TextChanged
        UpdateExample()
    End Sub

    Private Sub Prefix2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Prefix2TextBox.TextChanged
        UpdateExample()
    End Sub

    Private Sub Suffix1TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Suffix1TextBox.TextChanged
        UpdateExample()
    End Sub

    Private Sub Suffix2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Suffix2TextBox.TextChanged
        UpdateExample()
    End Sub

    ''' <summary>
    ''' The preview is rebuilt on every text or case change, but UpdateExample only does so after
    ''' LoadData.
    ''' </summary>
    Private Sub CaseComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CaseComboBox.SelectedIndexChanged
        UpdateExample()
    End Sub

    ''' <summary>
    ''' This one handler serves the Populating event of all four binders, so each binder receives
    ''' the same two flags, Nomenclature and Text.
    ''' </summary>
    Private Sub InitContext(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles contextPrefix1.Populating, contextPrefix2.Populating, contextSuffix1.Populating, contextSuffix2.Populating
        builder.Add(Definitions.ConditionFlags.Nomenclature)
        builder.Add(Definitions.EditFlags.Text)
    End Sub

End Class
