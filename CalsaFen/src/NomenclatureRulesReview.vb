' Checks the names of the solution, its projects, build configurations and platforms, folders,
' files, forms, controls and code elements against the naming rules configured on a PageContext
' page. NomenclatureRule.Create rebuilds a concrete rule from its XML Type attribute:
' AffixCaseRule strips expected prefixes and suffixes and then checks the casing of what remains,
' and NameLengthRule tests an ItemCondition against the name text or its length.
' NomenclatureRulesReview.BeginSession caches the active rules, the solution manager and both tag
' editors, and every Check callback after it reads that cached state. Each callback passes one
' item to each active rule's Validate, which skips rules that do not target the item and builds a
' ParsedRecord for variable expansion only when the rule needs one. A rule reports a bad name
' through AddResultNode, and a False return from Validate sets cancel and ends the loops.
Imports System.Xml

''' <summary>
''' Base of the concrete naming rules. Subclasses supply ContainsVariables, Evaluate and their XML
''' reading and writing, while the review calls only Validate, UsesVariables and Create.
''' </summary>
Friend MustInherit Class NomenclatureRule
    Inherits RuleNode

    ''' <summary>
    ''' Node name passed to the RuleNode base for every nomenclature rule, so both subclasses share
    ''' one element name and differ only in their Type attribute.
    ''' </summary>
    Private Const RuleNodeName As String = "NomenclatureRule"
    ''' <summary>
    ''' Each subclass's WriteTo writes this attribute with its own code and Create reads it back, so
    ''' these codes must stay the same or saved rules no longer load as the right class.
    ''' </summary>
    Protected Const TypeAttribute As String = "Type"
    Protected Const AffixCaseRuleType As String = "1"
    Protected Const NameLengthRuleType As String = "2"

    ''' <summary>
    ''' Reports whether any configured value needs per-item variable expansion. Validate uses it to
    ''' build a ParsedRecord only for rules that will expand something, and UsesVariables exposes it
    ''' to the review.
    ''' </summary>
    Protected MustOverride Function ContainsVariables() As Boolean

    ''' <summary>
    ''' Returns False only to stop the whole review; every caller turns False into cancel.
    ''' record is Nothing unless ContainsVariables returned True.
    ''' </summary>
    Protected MustOverride Function Evaluate(ByVal review As NomenclatureRulesReview, ByVal context As PageContext, ByVal locator As Definitions.RuleKind, ByVal record As ParsedRecord, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean

    ''' <summary>
    ''' Protected, so instances come only from the subclasses, which Create builds from the Type
    ''' attribute.
    ''' </summary>
    Protected Sub New(ByVal host As AddInHost)
        MyBase.New(host, RuleNodeName)
    End Sub

    ''' <summary>
    ''' The same fixed value is returned for both subclasses, since neither overrides it.
    ''' </summary>
    Protected Overrides Function Value() As Integer
        Return 41
    End Function

    ''' <summary>
    ''' The name is looked up by asking GetRuleValue for "Name" on the located item. If that yields
    ''' Nothing, it retries with the expression Properties.Item("Name").Value. A value found by
    ''' either lookup is returned through ToString, and when both yield Nothing the result is "", so
    ''' both Evaluate methods get an empty string rather than Nothing for an item without a name.
    ''' </summary>
    Protected Function GetName(ByVal locator As Definitions.RuleKind, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As String
        Dim value As Object = Me.GetRuleValue(locator, "Name", "", AddInSupport.PropertyKind.Text, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, designer, control, codeItem)
        If value Is Nothing Then
            value = Me.GetRuleValue(locator, "Properties.Item(""Name"").Value", "", AddInSupport.PropertyKind.Text, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, designer, control, codeItem)
        End If
        Dim result As String
        If value Is Nothing Then
            result = ""
        Else
            result = value.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns what ContainsVariables returns, that is, True when the rule's values contain variables.
    ''' UsesExtendedReview stops at the first rule for which this is True.
    ''' </summary>
    Friend Function UsesVariables() As Boolean
        Dim result As Boolean = Me.ContainsVariables()
        Return result
    End Function

    ''' <summary>
    ''' Collects the values that variables in affixes and conditions are expanded from. For a
    ''' control, ControlName is its name and ControlTypeName its type name. For a code element, ClassName is its
    ''' parent's name. For either, Prefix holds the tags, TypeName the symbol's name and BaseTypeName its
    ''' base type name. Names pass through RemoveQualifierBefore with the project language.
    ''' Items that are neither a control nor a code element give an empty record. projectItem
    ''' must not be Nothing whenever control or codeItem is given, because its Language and
    ''' Project are read.
    ''' </summary>
    Private Function CreateRecord(ByVal review As NomenclatureRulesReview, ByVal typeTags As TypeTagsEditor, ByVal componentTags As ComponentTagsEditor, ByVal projectItem As ProjectItemWrapper, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As ParsedRecord
        Dim access As Definitions.AccessKind
        Dim baseType As Type
        Dim parent As CodeModelItem
        Dim record As New ParsedRecord()
        Dim symbol As ResolvedSymbol = Nothing

        ' A control takes priority over a code element when both are given. For a control, whether
        ' it is the designer root decides the access kind passed to both name and type name
        ' formatting.
        If control IsNot Nothing Then
            If control.IsDesignerRoot() Then
                access = Definitions.AccessKind.Root
            Else
                access = Definitions.AccessKind.Member
            End If
            record.ControlName = control.GetNameOrDefault(projectItem.Language, access, componentTags)
            record.ControlTypeName = control.GetTypeName(projectItem.Language, access)
            ' The control's component type is wrapped in a ResolvedSymbol so that the tags, type
            ' name and base type below are computed the same way as for a code element.
            symbol = New ResolvedSymbol(control.ComponentType)
        ElseIf codeItem IsNot Nothing Then
            ' The declared type is resolved through the element cache shared by the running
            ' operation, and symbol stays Nothing when nothing resolves.
            symbol = codeItem.ResolveTypeSymbol(review.Operation.ElementCache, Definitions.DeclarationRole.Declaration)
            ' An element with no parent leaves ClassName unset, so variables that use it expand
            ' without a class name.
            parent = codeItem.GetParent()
            If parent IsNot Nothing Then
                record.ClassName = StringHelpers.RemoveQualifierBefore(parent.FullName, projectItem.Language)
            End If
        End If

        ' When no symbol was found, because the item is neither a control nor a resolvable code
        ' element, Prefix, TypeName and BaseTypeName all stay unset.
        If symbol IsNot Nothing Then
            ' The last argument tells GetTags whether the symbol came from a designer control or
            ' from a code element.
            record.Prefix = typeTags.GetTags(symbol, componentTags, projectItem.Project, review.Operation.ElementCache, control IsNot Nothing)
            record.TypeName = StringHelpers.RemoveQualifierBefore(symbol.FullName, projectItem.Language)
            If symbol.SymbolType IsNot Nothing Then
                baseType = symbol.SymbolType.BaseType
                ' BaseTypeName stays unset when the type has no base type, as for Object.
                If baseType IsNot Nothing Then
                    record.BaseTypeName = StringHelpers.RemoveQualifierBefore(baseType.FullName, projectItem.Language)
                End If
            End If
        End If
        Return record
    End Function

    ''' <summary>
    ''' Returns True when the rule does not target the item or EvaluateAll fails, so a rule that
    ''' does not apply never stops the review. The record is built only when ContainsVariables is True;
    ''' otherwise Evaluate receives Nothing.
    ''' </summary>
    Friend Function Validate(ByVal review As NomenclatureRulesReview, ByVal context As PageContext, ByVal typeTags As TypeTagsEditor, ByVal componentTags As ComponentTagsEditor, ByVal locator As Definitions.RuleKind, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        ' Starts True, so a rule that does not target the item, or whose conditions fail, lets the
        ' review go on.
        Dim result As Boolean = True
        Dim record As ParsedRecord = Nothing

        ' AndAlso keeps this order: the rule's conditions are evaluated by EvaluateAll only for
        ' items whose kind the rule targets.
        If Me.MatchesTarget(locator, control, codeItem) AndAlso Me.EvaluateAll(locator, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, designer, control, codeItem) Then
            If Me.ContainsVariables() Then
                record = Me.CreateRecord(review, typeTags, componentTags, projectItem, control, codeItem)
            End If
            result = Me.Evaluate(review, context, locator, record, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, scope, designer, control, codeItem)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only "1" gives an AffixCaseRule and only "2" a NameLengthRule. Any other Type value,
    ''' including a missing attribute read as "", returns Nothing, so callers must expect Nothing.
    ''' </summary>
    Friend Shared Function Create(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal node As XmlNode) As IExportable
        Dim rule As NomenclatureRule = Nothing
        Dim ruleType As String = OptionsPageBase.ReadValue(node, TypeAttribute, "")

        Select Case ruleType
            Case AffixCaseRuleType
                rule = New AffixCaseRule(host)
            Case NameLengthRuleType
                rule = New NameLengthRule(host)
        End Select
        Return rule
    End Function

End Class

''' <summary>
''' Tests one ItemCondition against either the item's name or its character count. The condition's
''' PropertyName decides which of the two is compared.
''' </summary>
Friend Class NameLengthRule
    Inherits NomenclatureRule

    ''' <summary>
    ''' These two values of the condition's PropertyName select the comparison in Evaluate: Name
    ''' compares the text, and NameLength compares the length as a number.
    ''' </summary>
    Friend Const NameValue As String = "Name"
    Friend Const NameLengthValue As String = "NameLength"
    ''' <summary>
    ''' Child element holding the condition. ReadNode selects it by this name and WriteTo writes it
    ''' under the same name.
    ''' </summary>
    Private Const ConditionNodeName As String = "NameCondition"

    Private _condition As ItemCondition

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
        ' The condition is created here, so Condition is never Nothing, even for a rule whose XML
        ' has not been read.
        _condition = New ItemCondition(host)
    End Sub

    Friend ReadOnly Property Condition() As ItemCondition
        Get
            Return _condition
        End Get
    End Property

    ''' <summary>
    ''' SelectSingleNode returns Nothing when the NameCondition child is absent, and that Nothing is
    ''' what LoadFromXml then receives.
    ''' </summary>
    Protected Overrides Sub ReadNode(ByVal node As XmlNode)
        Dim conditionNode As XmlNode = node.SelectSingleNode(ConditionNodeName)
        Me.Condition.LoadFromXml(conditionNode)
    End Sub

    ''' <summary>
    ''' Writes the Type code as this rule's identity before the condition element, so Create can
    ''' pick NameLengthRule when the node is read back.
    ''' </summary>
    Protected Overrides Sub WriteTo(ByVal writer As XmlTextWriter)
        OptionsPageBase.WriteValue(writer, TypeAttribute, NameLengthRuleType)
        Me.Condition.SaveToXml(writer, ConditionNodeName)
    End Sub

    ''' <summary>
    ''' For PropertyName NameLength, a name such as "CustomerOrderForm" is passed as its length 17
    ''' to FilterHelper.EvaluateCondition. For Name, the text is compared after expanding any
    ''' variables. A failing result adds one result node whose description is the display title
    ''' alone, with no detail message, and the return value of AddResultNode becomes the signal to
    ''' continue or stop.
    ''' </summary>
    Protected Overrides Function Evaluate(ByVal review As NomenclatureRulesReview, ByVal context As PageContext, ByVal locator As Definitions.RuleKind, ByVal record As ParsedRecord, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Dim result As Boolean = True
        Dim actualName As String = GetName(locator, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, designer, control, codeItem)
        Dim description As String
        Dim conditionResult As ParseResult = Nothing

        ' GetName gives "" for an unnamed item, so empty names still reach the condition, as
        ' length 0 or as empty text.
        If actualName IsNot Nothing Then
            Select Case _condition.PropertyName
                Case NameValue
                    conditionResult = EvaluateNameCondition(actualName, record)
                Case NameLengthValue
                    conditionResult = FilterHelper.EvaluateCondition(actualName.Length, _condition)
            End Select
            If Not conditionResult.IsValid Then
                description = Me.GetDisplayTitle()
                ' No reference is passed, and the result node gets an empty text and 0 for the two
                ' trailing detail arguments.
                result = Me.AddResultNode(CType(review, ReviewItem), locator, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, Nothing, projectItem, scope, designer, control, codeItem, "", 0, description)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds a separate PropertyValueSet with variables expanded against record and leaves the
    ''' stored condition unchanged, so each item is expanded afresh. ContainsVariables tests the
    ''' same values with the same branch order. Record is therefore built by Validate whenever a
    ''' value here contains variables.
    ''' </summary>
    Private Function EvaluateNameCondition(ByVal actualName As String, ByVal record As ParsedRecord) As ParseResult
        Dim values As PropertyValueSet = Me.Condition.Values
        Dim expanded As PropertyValueSet
        Dim newValue As PropertyValue
        Dim text As String
        Dim result As ParseResult

        ' A non-empty MultipleValues list takes precedence and SingleValue is then ignored, the
        ' same order ContainsVariables follows.
        If values.MultipleValues.Count > 0 Then
            expanded = New PropertyValueSet(Me.GetHost())
            For Each value As PropertyValue In values.MultipleValues
                If PropertyValue.ContainsVariables(value) Then
                    text = Me.GetHost().ExpandVariables(value.Value.ToString(), record, AddInSupport.EscapeMode.None)
                    newValue = New PropertyValue(Me.GetHost())
                    newValue.Value = text
                Else
                    ' A value without variables goes into the new set as the same object rather
                    ' than as a copy.
                    newValue = value
                End If
                expanded.MultipleValues.Add(newValue)
            Next
        ElseIf PropertyValue.ContainsVariables(values.SingleValue) Then
            text = Me.GetHost().ExpandVariables(values.SingleValue.Value.ToString(), record, AddInSupport.EscapeMode.None)
            expanded = New PropertyValueSet(Me.GetHost())
            expanded.SingleValue.Value = text
        Else
            ' With nothing to expand, the stored set itself goes to the filter.
            expanded = values
        End If
        ' The condition's operator is applied to the name text against either the expanded set or
        ' the original set.
        result = FilterHelper.EvaluateFilter(actualName, _condition.ComparisonOperator, expanded)
        Return result
    End Function

    ''' <summary>
    ''' Stops at the first value in MultipleValues that contains variables. An empty list falls back
    ''' to testing SingleValue. The test runs whatever PropertyName is, even though only the Name
    ''' comparison expands values.
    ''' </summary>
    Protected Overrides Function ContainsVariables() As Boolean
        Dim result As Boolean = False
        Dim values As PropertyValueSet = Me.Condition.Values

        If values.MultipleValues.Count > 0 Then
            For Each value As PropertyValue In values.MultipleValues
                result = PropertyValue.ContainsVariables(value)
                If result Then
                    Exit For
                End If
            Next
        Else
            result = PropertyValue.ContainsVariables(values.SingleValue)
        End If
        Return result
    End Function

End Class

''' <summary>
''' Checks a name shaped as outer prefix, inner prefix, a stem in a required case, inner suffix and
''' outer suffix. Each affix is expanded per item through host variables, and an affix that is empty
''' after expansion is not required.
''' </summary>
Friend Class AffixCaseRule
    Inherits NomenclatureRule

    ''' <summary>
    ''' XML attribute names for the five settings. ReadNode and WriteTo must use the same keys.
    ''' </summary>
    Private Const Prefix1Key As String = "Prefix1"
    Private Const Prefix2Key As String = "Prefix2"
    Private Const CaseKey As String = "Case"
    Private Const Suffix1Key As String = "Suffix1"
    Private Const Suffix2Key As String = "Suffix2"

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
    End Sub

#Region "Prefix1, Prefix2, CaseStyle, Suffix1, Suffix2 implementation"

    Dim _prefix1 As String
    Friend Property Prefix1() As String
        Get
            Return _prefix1
        End Get
        Set(ByVal Value As String)
            _prefix1 = Value
        End Set
    End Property

    Dim _prefix2 As String
    Friend Property Prefix2() As String
        Get
            Return _prefix2
        End Get
        Set(ByVal Value As String)
            _prefix2 = Value
        End Set
    End Property

    Dim _case As AddInSupport.CaseStyle
    Friend Property CaseStyle() As AddInSupport.CaseStyle
        Get
            Return _case
        End Get
        Set(ByVal value As AddInSupport.CaseStyle)
            _case = value
        End Set
    End Property

    Dim _suffix1 As String
    Friend Property Suffix1() As String
        Get
            Return _suffix1
        End Get
        Set(ByVal Value As String)
            _suffix1 = Value
        End Set
    End Property

    Dim _suffix2 As String
    Friend Property Suffix2() As String
        Get
            Return _suffix2
        End Get
        Set(ByVal Value As String)
            _suffix2 = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Maps the four case styles to their localized display text and returns Nothing for any other
    ''' style value. These resource keys are the same ones CheckName reports as the failing style.
    ''' </summary>
    Friend Shared Function GetCaseText(ByVal host As AddInHost, ByVal style As AddInSupport.CaseStyle) As String
        Dim result As String = Nothing
        Select Case style
            Case AddInSupport.CaseStyle.CamelCase
                result = host.GetString("TextCamelCase")
            Case AddInSupport.CaseStyle.PascalCase
                result = host.GetString("TextPascalCase")
            Case AddInSupport.CaseStyle.UpperCase
                result = host.GetString("TextUpperCase")
            Case AddInSupport.CaseStyle.LowerCase
                result = host.GetString("TextLowerCase")
        End Select
        Return result
    End Function

    Protected Overrides Sub ReadNode(ByVal node As XmlNode)
        ' Missing values default to "". ContainsVariables and InternalCheck call string methods on the
        ' affixes and rely on this.
        Me.Prefix1 = OptionsPageBase.ReadValue(node, Prefix1Key, "")
        Me.Prefix2 = OptionsPageBase.ReadValue(node, Prefix2Key, "")
        ' The stored text is turned into a style by FilterHelper.ParseCaseStyle, and WriteTo
        ' stores it back through FilterHelper.CaseStyleToString.
        Me.CaseStyle = FilterHelper.ParseCaseStyle(OptionsPageBase.ReadValue(node, CaseKey, ""))
        Me.Suffix1 = OptionsPageBase.ReadValue(node, Suffix1Key, "")
        Me.Suffix2 = OptionsPageBase.ReadValue(node, Suffix2Key, "")
    End Sub

    Protected Overrides Sub WriteTo(ByVal writer As XmlTextWriter)
        ' The Type code is written first, followed by the four affixes and the case style, each
        ' under its own key.
        OptionsPageBase.WriteValue(writer, TypeAttribute, AffixCaseRuleType)
        OptionsPageBase.WriteValue(writer, Prefix1Key, Me.Prefix1)
        OptionsPageBase.WriteValue(writer, Prefix2Key, Me.Prefix2)
        OptionsPageBase.WriteValue(writer, CaseKey, FilterHelper.CaseStyleToString(Me.CaseStyle))
        OptionsPageBase.WriteValue(writer, Suffix1Key, Me.Suffix1)
        OptionsPageBase.WriteValue(writer, Suffix2Key, Me.Suffix2)
    End Sub

    ''' <summary>
    ''' InternalCheck returns Nothing when the name passes or is empty. The comparison with ""
    ''' treats Nothing as equal to "", so only a real message adds a result node. The message is put
    ''' in parentheses after the rule's display title.
    ''' </summary>
    Protected Overrides Function Evaluate(ByVal review As NomenclatureRulesReview, ByVal context As PageContext, ByVal locator As Definitions.RuleKind, ByVal record As ParsedRecord, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Dim result As Boolean = True
        Dim message As String
        Dim actualName As String = Me.GetName(locator, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, projectItem, designer, control, codeItem)

        message = Me.InternalCheck(review, context, actualName, record)
        If message <> "" Then
            Dim description As String = Me.GetDisplayTitle() & " (" & message & ")"
            result = Me.AddResultNode(CType(review, ReviewItem), locator, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, Nothing, projectItem, scope, designer, control, codeItem, "", 0, description)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only the literal text "$P[" in an affix counts. Any one affix containing it gives True, so
    ''' the order of the tests does not change the result.
    ''' </summary>
    Protected Overrides Function ContainsVariables() As Boolean
        Dim result As Boolean

        ' Check if one item of the name is going to be checked
        If Me.Prefix1.IndexOf("$P[") <> -1 Then
            result = True
        ElseIf Me.Prefix2.IndexOf("$P[") <> -1 Then
            result = True
        ElseIf Me.Suffix2.IndexOf("$P[") <> -1 Then
            result = True
        ElseIf Me.Suffix1.IndexOf("$P[") <> -1 Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' tempName keeps the full name for messages while actualName is trimmed. For example, with
    ''' Prefix1 "frm", Suffix2 "Ex" and Suffix1 "Form", "frmMainFormEx" becomes "MainFormEx", then
    ''' "MainForm", then "Main", and only "Main" is checked for case. Prefixes are taken outermost
    ''' first, Prefix1 then Prefix2. Suffixes are also taken outermost first, Suffix2 then Suffix1.
    ''' </summary>
    Private Function InternalCheck(ByVal review As NomenclatureRulesReview, ByVal context As PageContext, ByVal actualName As String, ByVal record As ParsedRecord) As String
        Dim host As AddInHost
        ' Starts as Nothing, and VB's comparison with "" treats Nothing as empty, so each later
        ' step runs until a message is set. The first failure wins, and the remaining affixes and
        ' the case are then not checked.
        Dim result As String = Nothing
        Dim tempName As String = actualName

        ' Prefix1.Prefix2[case]name.Suffix1.Suffix2
        If actualName <> "" Then

            host = review.Host

            ' Prefix1
            Dim affix As String = host.ExpandVariables(Me.Prefix1, record, AddInSupport.EscapeMode.None)
            If affix <> "" Then
                If actualName.StartsWith(affix) = False Then
                    ' The message gets the full original name and the expanded affix that was
                    ' expected.
                    result = Me.GetHost().GetString("MsgNameWithWrongPrefix", New String() {tempName, affix})
                Else
                    ' The matched prefix is removed, so Prefix2 is tested against what follows
                    ' Prefix1 rather than against the start of the full name.
                    actualName = actualName.Substring(affix.Length)
                End If
            End If

            ' Prefix2
            If result = "" Then
                affix = host.ExpandVariables(Me.Prefix2, record, AddInSupport.EscapeMode.None)
                If affix <> "" Then
                    If actualName.StartsWith(affix) = False Then
                        result = Me.GetHost().GetString("MsgNameWithWrongPrefix", New String() {tempName, affix})
                    Else
                        actualName = actualName.Substring(affix.Length)
                    End If
                End If
            End If

            ' Suffix2
            If result = "" Then
                affix = host.ExpandVariables(Me.Suffix2, record, AddInSupport.EscapeMode.None)
                If affix <> "" Then
                    If actualName.EndsWith(affix) = False Then
                        result = Me.GetHost().GetString("MsgNameWithWrongSuffix", New String() {tempName, affix})
                    Else
                        ' The matched suffix is cut off the end, so Suffix1 is tested just before
                        ' Suffix2, not at the very end of the name.
                        actualName = actualName.Substring(0, actualName.Length - affix.Length)
                    End If
                End If
            End If

            ' Suffix1
            If result = "" Then
                affix = host.ExpandVariables(Me.Suffix1, record, AddInSupport.EscapeMode.None)
                If affix <> "" Then
                    If actualName.EndsWith(affix) = False Then
                        result = Me.GetHost().GetString("MsgNameWithWrongSuffix", New String() {tempName, affix})
                    Else
                        actualName = actualName.Substring(0, actualName.Length - affix.Length)
                    End If
                End If

            End If

            ' case
            If result = "" Then
                ' The stem left after all affixes is checked, and the identifiers in scope from
                ' the page context let PascalCase ignore their inner capitals.
                result = CheckName(actualName, tempName, Me.CaseStyle, context.IdentifiersInScope)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' moreDetails starts as the "TextNone" marker, and a failing style replaces it with its own
    ''' resource key. Any style outside the four cases, and an empty stem such as a name made only
    ''' of affixes, pass with Nothing. The message names friendlyName, the full name, rather than
    ''' the stripped stem.
    ''' </summary>
    Private Function CheckName(ByVal name As String, ByVal friendlyName As String, ByVal style As AddInSupport.CaseStyle, ByVal variables As List(Of String)) As String

        Dim result As String = Nothing
        Dim s As String = name
        Dim c1 As Char
        Dim c2 As Char
        Dim cPrev As Char
        Dim i As Integer
        Dim moreDetails As String

        If name <> "" Then
            moreDetails = "TextNone"
            Select Case style
                Case AddInSupport.CaseStyle.CamelCase
                    ' Check first letter is a lowercase letter
                    ' and the second letter, if any, is a lowercase letter
                    c1 = s(0)
                    If Char.IsLower(c1) = False Then
                        moreDetails = "TextCamelCase"
                    Else
                        If s.Length > 1 Then
                            c2 = s(1)
                            If Char.IsLower(c2) = False Then
                                moreDetails = "TextCamelCase"
                            End If
                        End If
                    End If

                Case AddInSupport.CaseStyle.PascalCase
                    ' Check first letter is not a lowercase letter and there are not two
                    ' consecutive uppercase letters
                    For Each variable As String In variables
                        ' Replace the variable name in order to avoid considering some words starting 
                        ' with an uppercase as two words
                        If s.IndexOf(variable) <> -1 Then
                            s = s.Replace(variable, "Aa")
                        End If
                    Next

                    ' The marker starts as a non-letter, and the first character is tested on its
                    ' own, so the pair test only ever compares two real characters.
                    cPrev = "."c
                    ' For example, "MainForm" passes, "mainForm" fails on its lowercase first
                    ' letter, and "MAinForm" fails at 'A' after 'M'. Digits and underscores are
                    ' neither upper nor lower and never fail, so "Form1" passes.
                    For i = 0 To s.Length - 1
                        c1 = s(i)
                        If i = 0 Then
                            If Char.IsLower(c1) Then
                                moreDetails = "TextPascalCase"
                                Exit For
                            End If

                        Else
                            If Char.IsUpper(c1) AndAlso Char.IsUpper(cPrev) Then
                                moreDetails = "TextPascalCase"
                                Exit For
                            End If
                        End If

                        cPrev = c1
                    Next

                Case AddInSupport.CaseStyle.UpperCase
                    ' Check all letters are uppercase
                    If s <> s.ToUpper Then
                        moreDetails = "TextUpperCase"
                    End If

                Case AddInSupport.CaseStyle.LowerCase
                    ' Check all letters are lowercase
                    If s <> s.ToLower Then
                        moreDetails = "TextLowerCase"
                    End If

            End Select

            If moreDetails <> "TextNone" Then
                result = Me.GetHost().GetString("MsgNameWithWrongCase", New String() {friendlyName, Me.GetHost().GetString(moreDetails)})
            End If
        End If

        Return result
    End Function

End Class

''' <summary>
''' Runs the nomenclature rules during a review. Each Check callback chooses a locator, fills the
''' matching name or object arguments of Validate and stops when a rule asks to cancel.
''' </summary>
Friend Class NomenclatureRulesReview
    Inherits ViolationHandler

    Private Const CommandName As String = "NomenclatureRulesReview"

    ''' <summary>
    ''' These fields are filled by BeginSession and read by every Check method, so BeginSession must
    ''' run first. _activeRules is created with the instance and only cleared and refilled, so it
    ''' holds the active rules from the latest session.
    ''' </summary>
    Private _host As AddInHost
    Private _solution As SolutionManager
    Private _activeRules As New List(Of NomenclatureRule)
    Private _typeTagsEditor As TypeTagsEditor
    Private _componentTagsEditor As ComponentTagsEditor

    Protected Overrides Sub ConfigureRule(ByVal definition As RuleBuilder)
        definition.SetName(CommandName)
        definition.SetTitleKey("TextNomenclatureRulesReview")
        ' The two flags combined here are the same scopes passed below for designer items and for
        ' code elements.
        definition.SetScope(ScopeFlags.Scope2 Or ScopeFlags.Scope4)
        definition.SetImageIndex(41)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        ' Every Check method casts its page back to PageContext. Going through CObj avoids a
        ' compile-time conversion check, and the cast throws at run time if the page is some other
        ' type.
        Return New PageContext(Me)
    End Function

    Protected Overrides Function ControlType() As Type
        ' Return the type of the editor used by this review
        Return GetType(NomenclatureRuleEditor)
    End Function

    Protected Overrides Function ReviewCategory() As Definitions.ConditionTypes
        Return Definitions.ConditionTypes.Nomenclature
    End Function

    ''' <summary>
    ''' Goes through context.Rules, inactive rules included, and an empty list gives False.
    ''' </summary>
    Friend Overrides Function UsesExtendedReview(ByVal page As OptionsPageBase) As Boolean
        Dim result As Boolean = False
        Dim rule As NomenclatureRule
        Dim context As PageContext = CType(CObj(page), PageContext)

        For Each rule In context.Rules
            result = rule.UsesVariables()
            If result Then
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Only rules whose GetActive is True are kept, in their list order, which is the order every
    ''' Check method runs them in. Nothing here sets cancel.
    ''' </summary>
    Protected Overrides Sub BeginSession(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
        Dim rule As NomenclatureRule
        Dim context As PageContext = CType(CObj(page), PageContext)

        _host = Me.Host
        _solution = _host.SolutionManager

        ' Build the list of active rules
        _activeRules.Clear()
        For Each rule In context.Rules
            If rule.GetActive() Then
                _activeRules.Add(rule)
            End If
        Next

        ' Both tag editors are fetched once per session and handed to each Validate call, where
        ' CreateRecord reads tags from them.
        _typeTagsEditor = Me.Host.OptionsManager.GetPage(Of TypeTagsEditor)()
        _componentTagsEditor = Me.Host.OptionsManager.GetPage(Of ComponentTagsEditor)()
    End Sub

    ''' <summary>
    ''' The solution is validated first, and the projects are validated only when no rule stopped at
    ''' the solution. cancel is only ever set to True here, never cleared.
    ''' </summary>
    Protected Overrides Sub CheckProjectNames(ByVal page As OptionsPageBase, ByVal projects As List(Of ProjectInfo), ByRef cancel As Boolean)
        Dim result As Boolean = True
        Dim context As PageContext = CType(CObj(page), PageContext)

        If result Then
            result = ValidateSolution(context)
        End If
        If result Then
            result = ValidateProjects(context)
        End If
        If Not result Then
            cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Every active rule is run against each solution configuration name. cancel is overwritten by
    ''' each rule's result, so it ends False when all rules pass, even if it came in True, and it is
    ''' left unchanged when there are no active rules.
    ''' </summary>
    Protected Overrides Sub CheckNames(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
        If names IsNot Nothing Then
            For Each name As String In names
                If _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        ' Each locator fills its own name slot: solutionConfigurationName for
                        ' SolutionConfiguration, solutionPlatformName for SolutionPlatform, projectConfigurationName for
                        ' ProjectConfiguration and projectPlatformName for ProjectPlatform.
                        cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.SolutionBuildConfigurationName, _solution, name, "", Nothing, "", "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                        If cancel Then
                            Exit For
                        End If
                    Next
                End If
                If cancel Then
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same loop as CheckNames, with the SolutionBuildPlatformName locator for solution platform
    ''' names.
    ''' </summary>
    Protected Overrides Sub CheckParentNames(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
        If names IsNot Nothing Then
            For Each name As String In names
                If _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        ' Solution platform names go in the solutionPlatformName slot.
                        cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.SolutionBuildPlatformName, _solution, "", name, Nothing, "", "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                        If cancel Then
                            Exit For
                        End If
                    Next
                End If
                If cancel Then
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The rules run once for the project with the ProjectReferences locator, not once for each
    ''' entry in references.
    ''' </summary>
    Protected Overrides Sub CheckSubjectItems(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
        If project IsNot Nothing AndAlso _activeRules IsNot Nothing Then
            For Each rule As NomenclatureRule In _activeRules
                cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.ProjectReferences, _solution, "", "", project, "", "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                If cancel Then
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same per-name loop, with the ProjectConfiguration locator and the owning project passed
    ''' alongside each name.
    ''' </summary>
    Protected Overrides Sub CheckSubjectNames(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
        If names IsNot Nothing Then
            For Each name As String In names
                If _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        ' Project configuration names go in the projectConfigurationName slot, together with
                        ' their project.
                        cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.ProjectConfiguration, _solution, "", "", project, name, "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                        If cancel Then
                            Exit For
                        End If
                    Next
                End If
                If cancel Then
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' This overload takes a list of names and differs from the reference overload only by the list
    ''' type. Each name runs through every active rule with the ProjectBuildPlatformName locator.
    ''' </summary>
    Protected Overrides Sub CheckSubjectItems(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
        For Each name As String In names
            If _activeRules IsNot Nothing Then
                For Each rule As NomenclatureRule In _activeRules
                    ' Project platform names go in the projectPlatformName slot, together with their
                    ' project.
                    cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.ProjectBuildPlatformName, _solution, "", "", project, "", name, Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                    If cancel Then
                        Exit For
                    End If
                Next
            End If
            If cancel Then
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Folder check: items with no project are skipped, and the item itself is passed so the rule
    ''' can read its name.
    ''' </summary>
    Protected Overrides Sub CheckProjectItems(ByVal page As OptionsPageBase, ByVal projectItem As ProjectItemWrapper, ByRef cancel As Boolean)
        Dim project As ProjectInfo

        If projectItem IsNot Nothing Then
            project = projectItem.Project
            If project IsNot Nothing AndAlso _activeRules IsNot Nothing Then
                For Each rule As NomenclatureRule In _activeRules
                    cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.Folder, _solution, "", "", project, "", "", Nothing, Nothing, projectItem, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                    If cancel Then
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' File check: the same flow as the folder check, with the File locator.
    ''' </summary>
    Protected Overrides Sub CheckItemPath(ByVal page As OptionsPageBase, ByVal projectItem As ProjectItemWrapper, ByRef cancel As Boolean)
        Dim project As ProjectInfo

        If projectItem IsNot Nothing Then
            project = projectItem.Project
            If project IsNot Nothing AndAlso _activeRules IsNot Nothing Then
                For Each rule As NomenclatureRule In _activeRules
                    cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.File, _solution, "", "", project, "", "", Nothing, Nothing, projectItem, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                    If cancel Then
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the designer's root component is a form. The root is passed as the control,
    ''' so CreateRecord sees a designer root and uses the Root access kind for its name and type
    ''' name.
    ''' </summary>
    Protected Overrides Sub CheckElementFilter(ByVal page As OptionsPageBase, ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal components As NamedItemList, ByRef cancel As Boolean)
        Dim project As ProjectInfo
        Dim root As ControlWrapper

        If projectItem IsNot Nothing Then
            project = projectItem.Project
            If project IsNot Nothing AndAlso designer IsNot Nothing Then
                root = designer.RootComponent
                If root IsNot Nothing AndAlso root.IsForm() AndAlso _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.Form, _solution, "", "", project, "", "", Nothing, Nothing, projectItem, ScopeFlags.Scope2, designer, root, Nothing)
                        If cancel Then
                            Return
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each designer control is checked with its own designer and project, and CreateRecord treats
    ''' a control that is not the root as a Member.
    ''' </summary>
    Protected Overrides Sub CheckControl(ByVal page As OptionsPageBase, ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByRef cancel As Boolean)
        Dim project As ProjectInfo

        If control IsNot Nothing AndAlso projectItem IsNot Nothing Then
            project = projectItem.Project
            If project IsNot Nothing AndAlso _activeRules IsNot Nothing Then
                For Each rule As NomenclatureRule In _activeRules
                    cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.Control, _solution, "", "", project, "", "", Nothing, Nothing, projectItem, ScopeFlags.Scope2, designer, control, Nothing)
                    If cancel Then
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The locator is derived from the element's kind through RuleNode.FromCodeElementKind.
    ''' Property accessors, constructors, destructors and event handlers are filtered out first by
    ''' IsCheckableMember.
    ''' </summary>
    Protected Overrides Sub CheckElement(ByVal page As OptionsPageBase, ByVal projectItem As ProjectItemWrapper, ByVal member As CodeModelItem, ByVal other As CodeModelItem, ByRef cancel As Boolean)
        Dim kind As AddInSupport.DeclarationKind
        Dim locator As Definitions.RuleKind
        Dim project As ProjectInfo

        If member IsNot Nothing AndAlso IsCheckableMember(member, other) AndAlso projectItem IsNot Nothing Then
            project = projectItem.Project
            If project IsNot Nothing Then
                kind = member.GetKind()
                locator = RuleNode.FromCodeElementKind(kind)
                If _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        cancel = Not rule.Validate(Me, CType(CObj(page), PageContext), _typeTagsEditor, _componentTagsEditor, locator, _solution, "", "", project, "", "", Nothing, Nothing, projectItem, ScopeFlags.Scope4, Nothing, Nothing, member)
                        If cancel Then
                            Return
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs every active rule against the solution and returns False as soon as one rule asks to
    ''' stop, leaving the rest unrun.
    ''' </summary>
    Private Function ValidateSolution(ByVal context As PageContext) As Boolean
        Dim result As Boolean = True

        If _activeRules IsNot Nothing AndAlso _activeRules IsNot Nothing Then
            For Each rule As NomenclatureRule In _activeRules
                result = rule.Validate(Me, context, _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.Solution, _solution, "", "", Nothing, "", "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                If Not result Then
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only the projects returned by GetLoadedProjects are checked. A stop inside the rule loop
    ''' also leaves the project loop, so False comes back at once.
    ''' </summary>
    Private Function ValidateProjects(ByVal context As PageContext) As Boolean
        Dim result As Boolean = True
        Dim projects As List(Of ProjectInfo) = _solution.GetLoadedProjects()

        If projects IsNot Nothing Then
            For Each project As ProjectInfo In projects
                If _activeRules IsNot Nothing Then
                    For Each rule As NomenclatureRule In _activeRules
                        result = rule.Validate(Me, context, _typeTagsEditor, _componentTagsEditor, Definitions.RuleKind.Project, _solution, "", "", project, "", "", Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
                        If Not result Then
                            Exit For
                        End If
                    Next
                End If
                If Not result Then
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only elements of Method kind can be excluded: property Get, Set and Let accessors,
    ''' constructors, shared constructors, destructors and event handlers give False. Every other
    ''' kind of element is checked.
    ''' </summary>
    Private Function IsCheckableMember(ByVal member As CodeModelItem, ByVal other As CodeModelItem) As Boolean
        Dim result As Boolean = True

        Select Case member.GetKind()
            Case AddInSupport.DeclarationKind.Method
                Select Case member.GetMemberKind()
                    Case AddInSupport.MemberRole.PropertyGet, AddInSupport.MemberRole.PropertySet, AddInSupport.MemberRole.PropertyLet
                        result = False
                    Case AddInSupport.MemberRole.Constructor, AddInSupport.MemberRole.SharedConstructor, AddInSupport.MemberRole.Destructor
                        result = False
                    Case Else
                        If member.IsEventHandler() Then
                            result = False
                        End If
                End Select
        End Select
        Return result
    End Function

End Class
