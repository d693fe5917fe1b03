' Holds a review rule's identity, kind, target control type, explanation, fix text and
' when-conditions, saves and loads them as XML, and evaluates the conditions against the current
' solution, project, file, designer control or code element. Evaluation runs from EvaluateAll or
' EvaluateList to EvaluateNode. EvaluateNode asks GetRuleValue for the value at the condition's
' property path, expands variables in the expected values and lets FilterHelper compare the two.
' GetRuleValue picks the source object by rule kind, then reads the path by reflection or through
' the code-element helpers. The shared functions list the properties each kind may check and map
' kinds to resource names, display texts and glyphs.
Imports System.Reflection
Imports System.Xml

Partial Friend MustInherit Class RuleNode
    Implements IDataItem, IToggleable

    ' Properties
    Private Const cIdProperty As String = "(Name)"
    Private Const cConfigNameProperty As String = "(ConfigurationName)"
    Private Const cPlatformNameProperty As String = "(PlatformName)"
    Private Const cNameLengthProperty As String = "NameLength"
    Private Const cFullNameProperty As String = "FullName"
    Private Const cCodeProperty As String = "Code"
    Private Const cCodeLineCountProperty As String = "CodeLineCount"
    Private Const cModifiersProperty As String = "Modifiers"
    Private Const cAccessProperty As String = "Access"
    Private Const cDeclarationProperty As String = "Declaration"
    Private Const cDocCommentProperty As String = "DocComment"
    Private Const cCommentProperty As String = "Comment"
    Private Const cIsGenericProperty As String = "IsGeneric"
    Private Const cIsSharedProperty As String = "IsShared"
    Private Const cKindProperty As String = "Kind"
    Private Const cIsCodeTypeProperty As String = "IsCodeType"
    Private Const cClassKindProperty As String = "ClassKind"
    Private Const cIsAbstractProperty As String = "IsAbstract"
    Private Const cInheritanceKindProperty As String = "InheritanceKind"
    Private Const cCanOverrideProperty As String = "CanOverride"
    Private Const cIsOverloadedProperty As String = "IsOverloaded"
    Private Const cMustImplementProperty As String = "MustImplement"
    Private Const cIsPropertyStyleEventProperty As String = "IsPropertyStyleEvent"
    Private Const cIsDefaultProperty As String = "IsDefault"
    Private Const cOverrideKindProperty As String = "OverrideKind"
    Private Const cReadWriteProperty As String = "ReadWrite"
    Private Const cMethodKindProperty As String = "MethodKind"
    Private Const cDefaultValueProperty As String = "DefaultValue"
    Private Const cParameterKindProperty As String = "ParameterKind"
    Private Const cTargetProperty As String = "Target"
    Private Const cValueProperty As String = "Value"
    Private Const cRuleKindProperty As String = "Kind"
    Private Const cTargetFrameworkProperty As String = "TargetFramework"
    Private Const cProjectTypeGuidsProperty As String = "ProjectTypeGuids"
    ''' <summary>
    ''' Name is the path that GetNameValue, GetCodeElementValue and IsCodeElementProperty treat as
    ''' the name of a configuration, platform or code element. AddProperty also shows a display name
    ''' equal to this text as (Name). Changing the text therefore changes all of these at once.
    ''' </summary>
    Private Const cNameProperty As String = "Name"

    ' Code element properties
    Private Const cElementNameLengthProperty As String = "NameLength"
    ''' <summary>
    ''' Element property names are also the property paths of code-element conditions.
    ''' GetCodeElementValue switches on them and IsCodeElementProperty lists the same thirteen
    ''' names. A name added to one switch must be added to the other, or GetElementValue sends it to
    ''' reflection on the underlying element instead.
    ''' </summary>
    Private Const cElementFullNameProperty As String = "FullName"
    Private Const cElementCodeProperty As String = "Code"
    Private Const cElementCodeLineCountProperty As String = "CodeLineCount"
    Private Const cElementAccessProperty As String = "Access"
    Private Const cElementDeclarationProperty As String = "Declaration"
    Private Const cElementDocCommentProperty As String = "DocComment"
    Private Const cElementCommentProperty As String = "Comment"
    Private Const cElementIsGenericProperty As String = "IsGeneric"
    Private Const cElementIsSharedProperty As String = "IsShared"
    ''' <summary>
    ''' The kind path is CodeElementKind, and its value is the text from
    ''' CodeModelItem.GetElementKindName. AddCodeElementKindProperty offers that same text as its
    ''' choice values, so a kind condition compares strings rather than enum numbers.
    ''' </summary>
    Private Const cElementKindProperty As String = "CodeElementKind"
    Private Const cElementIsCodeTypeProperty As String = "IsCodeType"
    Private Const cElementClassKindProperty As String = "ClassKind"
    Private Const cElementIsAbstractProperty As String = "IsAbstract"
    Private Const cElementInheritanceKindProperty As String = "InheritanceKind"
    Private Const cElementCanOverrideProperty As String = "CanOverride"
    Private Const cElementIsOverloadedProperty As String = "IsOverloaded"
    Private Const cElementMustImplementProperty As String = "MustImplement"
    Private Const cElementIsPropertyStyleEventProperty As String = "IsPropertyStyleEvent"
    Private Const cElementIsDefaultProperty As String = "IsDefault"
    Private Const cElementOverrideKindProperty As String = "OverrideKind"
    Private Const cElementReadWriteProperty As String = "ReadWrite"
    Private Const cElementMethodKindProperty As String = "MethodKind"
    Private Const cElementDefaultValueProperty As String = "DefaultValue"
    Private Const cElementParameterKindProperty As String = "ParameterKind"
    Private Const cElementTargetProperty As String = "Target"
    Private Const cElementValueProperty As String = "Value"
    ''' <summary>
    ''' RuleKind is a pseudo-path. GetRuleValue answers it before choosing a source object,
    ''' returning the resource name of the kind being evaluated. AddRuleKindProperty registers it as
    ''' the path of the AnyItemProperties Kind property.
    ''' </summary>
    Private Const cRuleKindPathProperty As String = "RuleKind"
    ''' <summary>
    ''' This full path is both the path registered by AddTargetFrameworkProperty and the key that
    ''' TryGetProjectValue intercepts, so project rules get GetTargetFramework's hexadecimal text
    ''' instead of the raw reflected value. GetTargetFramework reads the raw value through this same
    ''' path with GetPropertyValue.
    ''' </summary>
    Private Const cTargetFrameworkPathProperty As String = "Properties.Item(""TargetFramework"").Value"
    ''' <summary>
    ''' TypeGuids is not read by reflection: TryGetProjectValue maps it to
    ''' ProjectInfo.GetAggregateProjectTypeGuids, and AddProjectTypeGuidsProperty registers it as
    ''' the path of ProjectTypeGuids.
    ''' </summary>
    Private Const cTypeGuidsProperty As String = "TypeGuids"

    ' Rule properties
    Private Const cActiveProperty As String = "Active"
    ''' <summary>
    ''' The rule property names are the XML element names that WriteProperties writes and
    ''' ReadProperties looks up. Renaming one makes ReadProperties look for an element that files
    ''' written with the old text do not contain.
    ''' </summary>
    Private Const cRuleIdProperty As String = "ID"
    Private Const cDescriptionProperty As String = "Description"
    Private Const cExplanationProperty As String = "Explanation"
    Private Const cHowToFixProperty As String = "HowToFix"
    Private Const cWhenConditionsOperatorProperty As String = "WhenConditionsOperator"
    ''' <summary>
    ''' These three texts are what ConditionsOperatorName writes and ParseConditionsOperator
    ''' accepts. Any other text, including an empty element, parses to ConditionsOperator.Unknown.
    ''' </summary>
    Private Const cWhenConditionsOperatorAll As String = "All"
    Private Const cWhenConditionsOperatorAny As String = "Any"
    Private Const cWhenConditionsOperatorNone As String = "None"
    Private Const cWhenConditionsProperty As String = "WhenConditions"
    ''' <summary>
    ''' The Kind element holds GetRuleKindResource's text for the rule's kind, for example
    ''' ClassProperties, and ParseRuleKind turns it back into the enum on load.
    ''' </summary>
    Private Const cRuleKindCollectionProperty As String = "Kind"
    Private Const cAssemblyNameProperty As String = "AssemblyName"
    Private Const cControlTypeFullNameProperty As String = "ControlTypeFullName"

    ' Collections
    Private Const cAnyItemPropertiesCollection As String = "AnyItemProperties"
    ''' <summary>
    ''' Each collection or properties name is the stable text form of one RuleKind.
    ''' GetRuleKindResource and ParseRuleKind convert between the two, the XML Kind element stores
    ''' it, and the AnyItemProperties Kind condition compares against it. The texts are distinct, so
    ''' the reverse mapping in ParseRuleKind is unambiguous.
    ''' </summary>
    Private Const cVSPropertiesCollection As String = "VisualStudioProperties"
    Private Const cSolutionPropertiesCollection As String = "SolutionProperties"
    Private Const cSolutionBuildConfigurationNameCollection As String = "SolutionBuildConfigurationNameCollection"
    Private Const cSolutionBuildConfigurationNameProperties As String = "SolutionBuildConfigurationName"
    Private Const cSolutionBuildPlatformNameCollection As String = "SolutionBuildPlatformNameCollection"
    Private Const cSolutionBuildPlatformNameProperties As String = "SolutionBuildPlatformName"
    Private Const cSolutionFolderCollection As String = "SolutionFolderCollection"
    Private Const cSolutionFolderProperties As String = "SolutionFolderProperties"
    Private Const cProjectCollection As String = "ProjectCollection"
    Private Const cProjectProperties As String = "ProjectProperties"
    Private Const cProjectBuildConfigurationNameCollection As String = "ProjectBuildConfigurationNameCollection"
    Private Const cProjectBuildConfigurationNameProperties As String = "ProjectBuildConfigurationName"
    Private Const cProjectBuildPlatformNameCollection As String = "ProjectBuildPlatformNameCollection"
    Private Const cProjectBuildPlatformNameProperties As String = "ProjectBuildPlatformName"
    Private Const cProjectBuildConfigurationCollection As String = "ProjectBuildConfigurationCollection"
    Private Const cProjectBuildConfigurationProperties As String = "ProjectBuildConfigurationProperties"
    Private Const cReferenceCollection As String = "ReferenceCollection"
    Private Const cReferenceProperties As String = "ReferenceProperties"
    Private Const cFileCollection As String = "FileCollection"
    Private Const cFileProperties As String = "FileProperties"
    Private Const cProjectFolderCollection As String = "ProjectFolderCollection"
    Private Const cProjectFolderProperties As String = "ProjectFolderProperties"
    Private Const cFormProperties As String = "FormProperties"
    Private Const cControlCollection As String = "ControlCollection"
    Private Const cControlProperties As String = "ControlProperties"
    Private Const cSpecificControlProperties As String = "SpecificControlProperties"
    Private Const cNamespaceProperties As String = "NamespaceProperties"
    Private Const cCodeElementProperties As String = "CodeElementProperties"
    Private Const cClassProperties As String = "ClassProperties"
    Private Const cModuleProperties As String = "ModuleProperties"
    Private Const cStructProperties As String = "StructProperties"
    Private Const cEnumProperties As String = "EnumProperties"
    Private Const cEnumItemProperties As String = "EnumItemProperties"
    Private Const cDelegateProperties As String = "DelegateProperties"
    Private Const cInterfaceProperties As String = "InterfaceProperties"
    Private Const cEventProperties As String = "EventProperties"
    Private Const cPropertyProperties As String = "PropertyProperties"
    Private Const cMethodProperties As String = "MethodProperties"
    Private Const cClassConstantProperties As String = "ClassConstantProperties"
    Private Const cClassFieldProperties As String = "ClassFieldProperties"
    Private Const cModuleConstantProperties As String = "ModuleConstantProperties"
    Private Const cModuleFieldProperties As String = "ModuleFieldProperties"
    Private Const cStructConstantProperties As String = "StructConstantProperties"
    Private Const cStructFieldProperties As String = "StructFieldProperties"
    Private Const cMethodConstantProperties As String = "MethodConstantProperties"
    Private Const cMethodVariableProperties As String = "MethodVariableProperties"
    Private Const cParameterCollection As String = "ParameterCollection"
    Private Const cParameterProperties As String = "ParameterProperties"
    Private Const cAttributeProperties As String = "AttributeProperties"
    Private Const cParentCodeElementProperties As String = "ParentCodeElementProperties"
    Private Const cParameterCollectionParentCodeElementProperties As String = "ParameterCollectionParentCodeElementProperties"
    Private Const cContainerControlProperties As String = "ContainerControlProperties"
    Private Const cParentFormProperties As String = "ParentFormProperties"
    Private Const cParentUserControlProperties As String = "ParentUserControlProperties"

    ''' <summary>
    ''' The host supplies resource strings, IDE access, variable expansion and exception display. It
    ''' is set once in the constructor, and derived classes reach it through GetHost.
    ''' </summary>
    Private m_Host As AddInHost
    ''' <summary>
    ''' This is the name of the element that WriteProperties opens around all of the rule's fields.
    ''' The derived class chooses it through the constructor.
    ''' </summary>
    Private m_XmlName As String
    ''' <summary>
    ''' The list is created with the object and handed out by reference from GetConditions.
    ''' ReadProperties' call to FilterHelper.LoadChildItems and any caller that edits the list
    ''' therefore work on the same list that EvaluateAll reads.
    ''' </summary>
    Private m_Conditions As New List(Of WhenCondition)
    Private m_Active As Boolean
    Private m_Id As String
    Private m_Description As String
    ''' <summary>
    ''' The kind decides what the rule targets. MatchesTarget, AddResultNode, the title, glyph and
    ''' order keys, and the XML Kind element all follow from it.
    ''' </summary>
    Private m_RuleKind As Definitions.RuleKind
    ''' <summary>
    ''' AssemblyName and ControlTypeFullName are only compared in MatchesTarget for
    ''' SpecificControlProperties. There they must equal the control type's assembly simple name and
    ''' its full type name.
    ''' </summary>
    Private m_AssemblyName As String
    Private m_ControlTypeFullName As String
    ''' <summary>
    ''' The operator starts as Unknown in the constructor. With that value, EvaluateAll leaves its
    ''' result False whenever at least one condition exists.
    ''' </summary>
    Private m_ConditionsOperator As AddInSupport.ConditionsOperator
    Private m_Explanation As String
    Private m_HowToFix As String

    ' Methods
    Protected MustOverride Function Value() As Integer
    ''' <summary>
    ''' ReadNode and WriteTo let a derived class read and write its own fields inside the same
    ''' element. ReadProperties calls ReadNode after the shared fields, and WriteProperties calls
    ''' WriteTo after the shared fields and before closing the element.
    ''' </summary>
    Protected MustOverride Sub ReadNode(ByVal node As XmlNode)
    Protected MustOverride Sub WriteTo(ByVal writer As XmlTextWriter)

    ''' <summary>
    ''' The operator is set to Unknown before anything is loaded. A rule whose operator is never set
    ''' or read therefore has an operator that none of EvaluateAll's branches accept.
    ''' </summary>
    Protected Sub New(ByVal host As AddInHost, ByVal xmlName As String)

        Me.SetConditionsOperator(AddInSupport.ConditionsOperator.Unknown)
        m_Host = host
        m_XmlName = xmlName
    End Sub

    Friend Function GetActive() As Boolean
        Return m_Active
    End Function

    Friend Sub SetActive(ByVal value As Boolean)
        m_Active = value
    End Sub

    Friend Function GetId() As String
        Return m_Id
    End Function

    Friend Sub SetId(ByVal value As String)
        m_Id = value
    End Sub

    Friend Function GetDescription() As String
        Return m_Description
    End Function

    Friend Sub SetDescription(ByVal value As String)
        m_Description = value
    End Sub

    Friend Function GetRuleKind() As Definitions.RuleKind
        Return m_RuleKind
    End Function

    Friend Sub SetRuleKind(ByVal value As Definitions.RuleKind)
        m_RuleKind = value
    End Sub

    Friend Function GetAssemblyName() As String
        Return m_AssemblyName
    End Function

    Friend Sub SetAssemblyName(ByVal value As String)
        m_AssemblyName = value
    End Sub

    Friend Function GetControlTypeFullName() As String
        Return m_ControlTypeFullName
    End Function

    Friend Sub SetControlTypeFullName(ByVal value As String)
        m_ControlTypeFullName = value
    End Sub

    Friend Function GetConditionsOperator() As AddInSupport.ConditionsOperator
        Return m_ConditionsOperator
    End Function

    Friend Sub SetConditionsOperator(ByVal value As AddInSupport.ConditionsOperator)
        m_ConditionsOperator = value
    End Sub

    ''' <summary>
    ''' This returns the live list, not a copy, so adding or removing items changes what EvaluateAll
    ''' evaluates and what WriteProperties saves.
    ''' </summary>
    Friend Function GetConditions() As List(Of WhenCondition)
        Return m_Conditions
    End Function

    Friend Function GetExplanation() As String
        Return m_Explanation
    End Function

    Friend Sub SetExplanation(ByVal value As String)
        m_Explanation = value
    End Sub

    Friend Function GetHowToFix() As String
        Return m_HowToFix
    End Function

    Friend Sub SetHowToFix(ByVal value As String)
        m_HowToFix = value
    End Sub

    Protected Function GetHost() As AddInHost
        Return m_Host
    End Function

    ''' <summary>
    ''' Builds a key from the ID and the description. For example, ID R7 with description Short
    ''' names gives R7: Short names. An empty ID leaves the description alone with no separator.
    ''' </summary>
    Private Function KeyText() As String
        Dim result As String
        If Me.GetId() <> "" Then
            result = Me.GetId() & ": " & Me.GetDescription()
        Else
            result = Me.GetDescription()
        End If
        Return result
    End Function

    Friend Function GetCodeValue() As Integer
        Dim result As Integer = Me.Value()
        Return result
    End Function

    ''' <summary>
    ''' ItemTitle, ItemValue, GlyphIndex and ItemOrder all derive from the rule kind: the localized
    ''' kind name, the kind itself, its glyph, and its numeric enum value. Because the order key is
    ''' the kind's number, rules of one kind sort together.
    ''' </summary>
    Private Function ItemTitle() As String
        Dim result As String = GetTextRuleName(m_Host, Me.GetRuleKind())
        Return result
    End Function

    Private Function ItemValue() As Object
        Return Me.GetRuleKind()
    End Function

    Private Sub SetItemValue(ByVal value As Object)
    End Sub

    Private ReadOnly Property GlyphIndex() As Integer
        Get
            Return CInt(GetRuleKindGlyph(m_Host, Me.GetRuleKind()))
        End Get
    End Property

    Private Function ItemOrder() As Integer
        Dim result As Integer = CInt(Me.GetRuleKind())
        Return result
    End Function

    ''' <summary>
    ''' Reads each shared field by element name with a default: Active defaults to True and the text
    ''' fields to empty. The kind and operator texts go through ParseRuleKind and
    ''' ParseConditionsOperator, so unknown text becomes RuleKind.None or
    ''' ConditionsOperator.Unknown. The conditions under the WhenConditions element are loaded into
    ''' the list m_Conditions already holds, each one built through WhenCondition.Create.
    ''' </summary>
    Friend Sub ReadProperties(ByVal node As XmlNode) Implements IExportable.ReadNode

        Me.SetActive(OptionsPageBase.ReadValue(node, cActiveProperty, True))
        Me.SetId(OptionsPageBase.ReadValue(node, cRuleIdProperty, ""))
        Me.SetDescription(OptionsPageBase.ReadValue(node, cDescriptionProperty, ""))

        Dim kind As String = OptionsPageBase.ReadValue(node, cRuleKindCollectionProperty, "")
        Me.SetRuleKind(ParseRuleKind(kind))

        Me.SetAssemblyName(OptionsPageBase.ReadValue(node, cAssemblyNameProperty, ""))
        Me.SetControlTypeFullName(OptionsPageBase.ReadValue(node, cControlTypeFullNameProperty, ""))
        Me.SetExplanation(OptionsPageBase.ReadValue(node, cExplanationProperty, ""))
        Me.SetHowToFix(OptionsPageBase.ReadValue(node, cHowToFixProperty, ""))

        Dim conditionsOperator As String = OptionsPageBase.ReadValue(node, cWhenConditionsOperatorProperty, "")
        Me.SetConditionsOperator(Me.ParseConditionsOperator(conditionsOperator))
        FilterHelper.LoadChildItems(m_Host, ExecutionFlags.Option1, node, Me.GetConditions(), cWhenConditionsProperty, New CollectionEditorControl.NodeItemFactory(AddressOf WhenCondition.Create))

        ' The derived class's ReadNode gets the node last, after the shared fields and conditions
        ' are set.
        Me.ReadNode(node)
    End Sub

    ''' <summary>
    ''' Writes one element named by m_XmlName containing the shared fields in a fixed order, then
    ''' the conditions under WhenConditions, then the explanation and fix text, then the derived
    ''' fields through WriteTo, and closes the element. The kind and operator are written as text.
    ''' An Unknown operator is written as an empty string, which ParseConditionsOperator reads back
    ''' as Unknown. A kind with no resource name is written empty and read back as None.
    ''' </summary>
    Friend Sub WriteProperties(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo

        writer.WriteStartElement(m_XmlName)

        OptionsPageBase.WriteValue(writer, cActiveProperty, Me.GetActive())
        OptionsPageBase.WriteValue(writer, cRuleIdProperty, Me.GetId())
        OptionsPageBase.WriteValue(writer, cDescriptionProperty, Me.GetDescription())
        Dim kind As String = GetRuleKindResource(Me.GetRuleKind())
        OptionsPageBase.WriteValue(writer, cRuleKindCollectionProperty, kind)
        OptionsPageBase.WriteValue(writer, cAssemblyNameProperty, Me.GetAssemblyName())
        OptionsPageBase.WriteValue(writer, cControlTypeFullNameProperty, Me.GetControlTypeFullName())
        Dim conditionsOperator As String = Me.ConditionsOperatorName(Me.GetConditionsOperator())
        OptionsPageBase.WriteValue(writer, cWhenConditionsOperatorProperty, conditionsOperator)

        FilterHelper.WriteItems(writer, Me.GetConditions(), cWhenConditionsProperty)

        OptionsPageBase.WriteValue(writer, cExplanationProperty, Me.GetExplanation())
        OptionsPageBase.WriteValue(writer, cHowToFixProperty, Me.GetHowToFix())

        Me.WriteTo(writer)

        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Two rules count as the same export item when ID, kind and description are all equal; Active,
    ''' the conditions, the explanation and the derived fields are not compared. The argument is
    ''' cast to RuleNode, so any other IExportable type makes the cast throw InvalidCastException.
    ''' </summary>
    Private Function Matches(ByVal other As IExportable) As Boolean Implements IExportable.Matches

        Dim result As Boolean = False
        Dim otherRule As RuleNode = CType(CObj(other), RuleNode)
        If otherRule.GetId() = Me.GetId() AndAlso otherRule.GetRuleKind() = Me.GetRuleKind() AndAlso otherRule.GetDescription() = Me.GetDescription() Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Runs this rule through a RuleRunner, passing the page's host and page type together with the
    ''' rule type and the condition filter. Using disposes the runner even when Run throws. Any
    ''' exception is shown through the host with an empty message and is not passed on to the
    ''' caller.
    ''' </summary>
    Friend Sub ExecuteRules(ByVal page As OptionsPageBase, ByVal ruleType As Type, ByVal conditionTypes As Definitions.ConditionTypes)
        Try
            Using runner As New RuleRunner()
                runner.Run(page.Host, page.GetType(), Me, ruleType, conditionTypes)
            End Using
        Catch ex As Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an item of the given kind is one this rule applies to. AnyItemProperties
    ''' matches everything. CodeElementProperties matches any non-null element, whatever kind is
    ''' passed. ControlProperties matches only controls that are not the designer root, so the root
    ''' is never its target. SpecificControlProperties requires the control type to match the stored
    ''' assembly and type name. Every other kind matches only itself.
    ''' </summary>
    Protected Function MatchesTarget(ByVal kind As Definitions.RuleKind, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = False
        Dim currentKind As Definitions.RuleKind = Me.GetRuleKind()
        Dim controlType As Type

        Select Case currentKind
            Case Definitions.RuleKind.AnyItemProperties
                result = True

            Case Definitions.RuleKind.CodeElementProperties
                If element IsNot Nothing Then
                    result = True
                End If

            Case Definitions.RuleKind.ControlProperties
                If kind = currentKind Then
                    If control IsNot Nothing Then
                        If Not control.IsDesignerRoot() Then
                            result = True
                        End If
                    End If
                End If

            Case Definitions.RuleKind.SpecificControlProperties
                If kind = currentKind Then
                    If control IsNot Nothing Then
                        controlType = control.ComponentType()
                        ' For example, a TextBox type from the assembly with simple name
                        ' System.Windows.Forms matches only a rule storing System.Windows.Forms
                        ' and System.Windows.Forms.TextBox.
                        If controlType.Assembly.GetName().Name = Me.GetAssemblyName() AndAlso controlType.FullName = Me.GetControlTypeFullName() Then
                            result = True
                        End If
                    End If
                End If

            Case Else
                If kind = currentKind Then
                    result = True
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Turns an operator into the text stored in XML. Unknown, and any value outside the three
    ''' handled ones, gives an empty string.
    ''' </summary>
    Protected Function ConditionsOperatorName(ByVal conditionsOperator As AddInSupport.ConditionsOperator) As String
        Dim result As String
        Select Case conditionsOperator
            Case AddInSupport.ConditionsOperator.All
                result = cWhenConditionsOperatorAll
            Case AddInSupport.ConditionsOperator.Any
                result = cWhenConditionsOperatorAny
            Case AddInSupport.ConditionsOperator.None
                result = cWhenConditionsOperatorNone
            Case Else
                result = ""
        End Select
        Return result
    End Function

    ''' <summary>
    ''' This is the inverse of ConditionsOperatorName. Empty or unrecognized text gives Unknown,
    ''' which EvaluateAll treats as never satisfied once the rule has conditions.
    ''' </summary>
    Protected Function ParseConditionsOperator(ByVal text As String) As AddInSupport.ConditionsOperator
        Dim result As AddInSupport.ConditionsOperator
        Select Case text
            Case cWhenConditionsOperatorAll
                result = AddInSupport.ConditionsOperator.All
            Case cWhenConditionsOperatorAny
                result = AddInSupport.ConditionsOperator.Any
            Case cWhenConditionsOperatorNone
                result = AddInSupport.ConditionsOperator.None
            Case Else
                result = AddInSupport.ConditionsOperator.Unknown
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Evaluates one condition against the current item. GetRuleValue reads the value at the
    ''' condition's path for the given kind. ExpandConditionVariables substitutes variables in the
    ''' expected values, using the current file and element. FilterHelper.EvaluateCondition then
    ''' compares the two. Only the IsValid flag of the comparison is returned, and it always
    ''' replaces the initial True.
    ''' </summary>
    Protected Function EvaluateNode(ByVal kind As Definitions.RuleKind, ByVal condition As ItemCondition, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = True
        Dim expandedCondition As ItemCondition
        Dim value As Object = Me.GetRuleValue(kind, condition.PropertyPath, condition.PropertyName, condition.PropertyKind, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element)

        ' Replace any variable in the condition values
        expandedCondition = Me.ExpandConditionVariables(condition, item, element)
        result = FilterHelper.EvaluateCondition(value, expandedCondition).IsValid
        Return result
    End Function

    ''' <summary>
    ''' Combines the rule's own when-conditions using its operator, and a missing or empty list
    ''' passes. All stops at the first failure, Any at the first success, and None at the first
    ''' success, which makes it fail. Any other operator, including Unknown, leaves the result
    ''' False. Example: for two conditions that evaluate True and then False, All stops at the
    ''' second and returns False, Any stops at the first and returns True, and None stops at the
    ''' first and returns False.
    ''' </summary>
    Protected Function EvaluateAll(ByVal kind As Definitions.RuleKind, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = False
        If m_Conditions Is Nothing Then
            result = True
        ElseIf m_Conditions.Count = 0 Then
            result = True
        Else
            Select Case Me.GetConditionsOperator()
                Case AddInSupport.ConditionsOperator.All
                    result = True
                    For Each condition As WhenCondition In m_Conditions
                        If Not Me.EvaluateWhenCondition(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = False
                            Exit For
                        End If
                    Next

                Case AddInSupport.ConditionsOperator.Any
                    result = False
                    For Each condition As WhenCondition In m_Conditions
                        If Me.EvaluateWhenCondition(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = True
                            Exit For
                        End If
                    Next

                Case AddInSupport.ConditionsOperator.None
                    result = True
                    For Each condition As WhenCondition In m_Conditions
                        If Me.EvaluateWhenCondition(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = False
                            Exit For
                        End If
                    Next
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Checks the multiple values when there are any and otherwise only the single value, so a set
    ''' holding both has its single value ignored. The loop stops at the first value that contains a
    ''' variable.
    ''' </summary>
    Private Function HasVariables(ByVal values As PropertyValueSet) As Boolean
        Dim result As Boolean = False

        If values.MultipleValues.Count > 0 Then
            For Each conditionValue As PropertyValue In values.MultipleValues
                If PropertyValue.ContainsVariables(conditionValue) Then
                    result = True
                    Exit For
                End If
            Next
        Else
            result = PropertyValue.ContainsVariables(values.SingleValue)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the condition itself when no value holds a variable, so the common case builds
    ''' nothing new. Otherwise it builds a new ItemCondition with the same name, path, operator and
    ''' property kind and with expanded values. The stored condition keeps its original text, so the
    ''' next item is expanded again from the unexpanded values rather than from an earlier result.
    ''' </summary>
    Private Function ExpandConditionVariables(ByVal condition As ItemCondition, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem) As ItemCondition

        Dim mode As Definitions.ExpansionMode
        Dim result As ItemCondition
        Dim newValue As PropertyValue
        Dim expandedText As String
        Dim originalText As String

        If Not Me.HasVariables(condition.Values) Then
            result = condition
        Else
            result = New ItemCondition(m_Host)
            result.PropertyName = condition.PropertyName
            result.PropertyPath = condition.PropertyPath
            result.ComparisonOperator = condition.ComparisonOperator
            result.PropertyKind = condition.PropertyKind

            ' The two matching operators ask the host for ExpansionMode.Regex; every other
            ' operator asks for ExpansionMode.None.
            Select Case result.ComparisonOperator
                Case AddInSupport.CountOperatorKind.OperatorMatching, AddInSupport.CountOperatorKind.OperatorNotMatching
                    mode = Definitions.ExpansionMode.Regex
                Case Else
                    mode = Definitions.ExpansionMode.None
            End Select

            ' Only the branch in use is filled. When there are multiple values, the copy's single
            ' value is left as New ItemCondition created it.
            If condition.Values.MultipleValues.Count > 0 Then
                For Each conditionValue As PropertyValue In condition.Values.MultipleValues
                    ' Each value is turned into text with ToString before expansion, so the
                    ' expanded copy always holds strings, even where the original held numbers or
                    ' Booleans.
                    originalText = conditionValue.Value.ToString()
                    expandedText = m_Host.ExpandVariables(originalText, item, element, mode)
                    newValue = New PropertyValue(m_Host)
                    newValue.Value = expandedText
                    result.Values.MultipleValues.Add(newValue)
                Next
            Else
                originalText = condition.Values.SingleValue.Value.ToString()
                expandedText = m_Host.ExpandVariables(originalText, item, element, mode)
                result.Values.SingleValue.Value = expandedText
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' A condition of a collection kind is not evaluated here and counts as False: under All this
    ''' fails the rule, and under None it lets the rule pass. A condition of kind AnyItemProperties
    ''' takes the kind of the item being checked, so its path is read as if it had been written for
    ''' that kind. Every other condition keeps its own kind, which is how a class rule can test, for
    ''' example, a ProjectProperties condition against the current project.
    ''' </summary>
    Private Function EvaluateWhenCondition(ByVal kind As Definitions.RuleKind, ByVal condition As WhenCondition, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = False
        Dim conditionKind As Definitions.RuleKind = condition.Kind

        If GetRuleKindGroup(conditionKind) = Definitions.RuleCategory.Collection Then
            result = False
        Else
            If conditionKind = Definitions.RuleKind.AnyItemProperties Then
                conditionKind = kind
            End If
            result = Me.EvaluateNode(conditionKind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element)
        End If
        Return result
    End Function

    Private Function GetVisualStudioValue(ByVal dte As EnvDTE.DTE, ByVal name As String) As Object
        Dim result As Object = Me.GetPropertyValue(dte, name)
        Return result
    End Function

    ''' <summary>
    ''' GetRuleValue calls this with the host's SolutionManager rather than its own solution
    ''' argument, so the value always comes from the host's current solution.
    ''' </summary>
    Private Function GetSolutionValue(ByVal solution As SolutionManager, ByVal name As String) As Object
        Dim result As Object = Me.GetPropertyValue(solution.CurrentSolution(), name)
        Return result
    End Function

    ''' <summary>
    ''' Configuration and platform names are plain strings, so GetNameValue can answer only Name and
    ''' NameLength from them. The solution and project variants differ only in which name
    ''' GetRuleValue passes in.
    ''' </summary>
    Private Function GetSolutionConfigurationValue(ByVal configurationName As String, ByVal name As String) As Object
        Dim result As Object = Me.GetNameValue(configurationName, name)
        Return result
    End Function

    Private Function GetSolutionPlatformValue(ByVal platformName As String, ByVal name As String) As Object
        Dim result As Object = Me.GetNameValue(platformName, name)
        Return result
    End Function

    ''' <summary>
    ''' Solution folders are read the same way as projects. TryGetProjectValue handles the
    ''' TargetFramework path and TypeGuids, and any other path is read by reflection from
    ''' ProjectInfo.Project.
    ''' </summary>
    Private Function GetSolutionFolderValue(ByVal project As ProjectInfo, ByVal name As String) As Object
        Dim result As Object = Nothing
        If Not Me.TryGetProjectValue(project, name, result) Then
            result = Me.GetPropertyValue(project.Project(), name)
        End If
        Return result
    End Function

    Private Function GetProjectValue(ByVal project As ProjectInfo, ByVal name As String) As Object
        Dim result As Object = Nothing
        If Not Me.TryGetProjectValue(project, name, result) Then
            result = Me.GetPropertyValue(project.Project(), name)
        End If
        Return result
    End Function

    Private Function GetProjectConfigurationValue(ByVal configurationName As String, ByVal name As String) As Object
        Dim result As Object = Me.GetNameValue(configurationName, name)
        Return result
    End Function

    Private Function GetProjectPlatformValue(ByVal platformName As String, ByVal name As String) As Object
        Dim result As Object = Me.GetNameValue(platformName, name)
        Return result
    End Function

    Private Function GetConfigurationValue(ByVal configuration As EnvDTE.Configuration, ByVal name As String) As Object
        Dim result As Object = Me.GetPropertyValue(configuration, name)
        Return result
    End Function

    ''' <summary>
    ''' Reads the TargetFramework property as an integer and formats it in hexadecimal, matching the
    ''' texts that AddTargetFrameworkProperty offers. For example, a value of 196613 is 0x30005 and
    ''' gives 30005, which that list labels .NET Framework 3.5. A value of Nothing becomes 0 through
    ''' CInt and gives 0, which matches none of the listed choices.
    ''' </summary>
    Private Function GetTargetFramework(ByVal project As EnvDTE.Project) As String
        Dim frameworkCode As Integer
        Dim value As Object
        Dim result As String
        Dim version As PageKindRequest = m_Host.Ide().Version()

        ' Visual Studio 2005 only targets .NET Framework 2.0
        If version = PageKindRequest.VisualStudio2005 Then
            result = "20000"
        Else
            ' The raw value is read through the same Properties.Item path that TryGetProjectValue
            ' intercepts. This call reaches GetPropertyValue directly, so the interception does
            ' not recurse.
            value = Me.GetPropertyValue(project, cTargetFrameworkPathProperty)
            frameworkCode = CInt(value)
            result = frameworkCode.ToString("X")
        End If
        Return result
    End Function

    Private Function GetReferenceValue(ByVal reference As ReferenceInfo, ByVal name As String) As Object
        Dim result As Object = Me.GetPropertyValue(reference.Reference(), name)
        Return result
    End Function

    Private Function GetFolderValue(ByVal item As ProjectItemWrapper, ByVal name As String) As Object
        Dim result As Object = Nothing
        If Not Me.TryGetItemValue(item, name, result) Then
            result = Me.GetPropertyValue(item.ProjectItem(), name)
        End If
        Return result
    End Function

    ''' <summary>
    ''' For files and folders, Code and CodeLineCount are answered by TryGetItemValue from the
    ''' item's document text. Any other path, such as Name or a Properties.Item form, is read by
    ''' reflection from the ProjectItem.
    ''' </summary>
    Private Function GetFileValue(ByVal item As ProjectItemWrapper, ByVal name As String) As Object
        Dim result As Object = Nothing
        If Not Me.TryGetItemValue(item, name, result) Then
            result = Me.GetPropertyValue(item.ProjectItem(), name)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The Access path comes from the control wrapper's access modifier; AddControlProperties
    ''' points its Modifiers property at this path. Any other path is read by reflection from the
    ''' designer component.
    ''' </summary>
    Private Function GetControlValue(ByVal control As ControlWrapper, ByVal name As String) As Object
        Dim result As Object = Nothing
        If Not Me.TryGetControlValue(control, name, result) Then
            result = Me.GetPropertyValue(control.Component(), name)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Answers the thirteen shared element properties from the CodeModelItem wrapper instead of by
    ''' reflection; a null element or any other name gives Nothing. Name uses the simple name form,
    ''' and NameLength is computed from it, so a method named Load gives 4. Access is returned as an
    ''' integer so that it compares with the numbers AddAccessProperty offers.
    ''' </summary>
    Private Function GetCodeElementValue(ByVal element As CodeModelItem, ByVal name As String) As Object
        Dim endPoint As EnvDTE.EditPoint = Nothing
        Dim result As Object = Nothing
        Dim startPoint As EnvDTE.EditPoint = Nothing

        If element IsNot Nothing Then
            Dim elementValue As Object
            Select Case name
                Case cNameProperty
                    result = element.Name(AddInSupport.AttributeNameKind.Simple)

                Case cElementNameLengthProperty
                    elementValue = Me.GetCodeElementValue(element, cNameProperty)
                    If elementValue IsNot Nothing Then
                        result = elementValue.ToString().Length
                    End If

                Case cElementFullNameProperty
                    result = element.FullName()

                Case cElementCodeProperty
                    ' Local variables and constants have no body of their own
                    Select Case element.GetKind()
                        Case AddInSupport.DeclarationKind.LocalVariable, AddInSupport.DeclarationKind.LocalConstant
                            result = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
                        Case Else
                            ' For members, types and other non-local elements, Code is the text
                            ' from the declaration start for the default element kind to the end
                            ' point of the whole element.
                            Me.GetElementBounds(element, startPoint, endPoint)
                            result = EditHelper.GetTextRange(m_Host, startPoint, endPoint)
                    End Select

                Case cElementCodeLineCountProperty
                    Select Case element.GetKind()
                        Case AddInSupport.DeclarationKind.LocalVariable, AddInSupport.DeclarationKind.LocalConstant
                            ' For a local, the line count is the number of CRLF pairs in its
                            ' declaration text plus one. A one-line Dim gives 1, and a declaration
                            ' continued over three lines gives 3.
                            elementValue = Me.GetCodeElementValue(element, cElementCodeProperty)
                            If elementValue IsNot Nothing Then
                                result = StringHelpers.CountOccurrences(elementValue.ToString(), vbCrLf) + 1
                            End If
                        Case Else
                            Me.GetElementBounds(element, startPoint, endPoint)
                            result = EditHelper.GetLineNumber(endPoint) - EditHelper.GetLineNumber(startPoint) + 1
                    End Select

                Case cElementDeclarationProperty
                    result = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)

                Case cElementAccessProperty
                    result = CInt(element.GetAccessLevel())

                Case cElementDocCommentProperty
                    result = element.GetDocComment()

                Case cElementCommentProperty
                    result = element.GetComment()

                Case cElementIsGenericProperty
                    result = element.IsGenericElement()

                Case cElementIsSharedProperty
                    result = element.IsSharedMember()

                Case cElementKindProperty
                    result = CodeModelItem.GetElementKindName(element.GetKind())

                Case cElementIsCodeTypeProperty
                    result = element.IsCodeTypeElement()
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' The thirteen shared names go to GetCodeElementValue. Any other path goes to reflection on
    ''' the underlying code element, so kind-specific paths such as ClassKind, IsAbstract, Target or
    ''' DefaultValue are read from that element's own properties, and GetPropertyValue turns enum
    ''' values into integers.
    ''' </summary>
    Private Function GetElementValue(ByVal element As CodeModelItem, ByVal name As String) As Object
        Dim result As Object
        If IsCodeElementProperty(name) Then
            result = Me.GetCodeElementValue(element, name)
        Else
            result = Me.GetPropertyValue(element.UnderlyingElement(), name)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Handles three property-specific paths before falling back to GetElementValue. OverrideKind
    ''' tests abstract, shadows, overrides, modifiable and not overridable in that order and returns
    ''' the number of the first test that holds, so a member that is both abstract and shadowing
    ''' reports 1. Only PropertyProperties reaches this method. Event rules read OverrideKind
    ''' through GetElementValue's reflection path instead.
    ''' </summary>
    Private Function GetPropertyElementValue(ByVal element As CodeModelItem, ByVal name As String) As Object
        Dim result As Object = Nothing
        If element IsNot Nothing Then
            Select Case name
                Case cElementIsDefaultProperty
                    result = element.HasDefaultOrVolatileModifier()

                Case cElementOverrideKindProperty
                    If element.IsAbstractMember() Then
                        result = 1
                    ElseIf element.IsShadows() Then
                        result = 8
                    ElseIf element.IsOverrides() Then
                        result = 4
                    ElseIf element.CanBeModified(Definitions.RefactorMode.None) Then
                        result = 2
                    ElseIf element.IsNotOverridable() Then
                        result = 16
                    Else
                        result = 0
                    End If

                Case cElementReadWriteProperty
                    ' A property with no getter counts as write-only even if it also has no
                    ' setter; read-only requires a getter and no setter. The result is the integer
                    ' of the EnvDTE80 enum member, which matches the integer choices
                    ' AddEnumProperty builds for vsCMPropertyKind.
                    If element.GetGetterMember() Is Nothing Then
                        result = CInt(EnvDTE80.vsCMPropertyKind.vsCMPropertyKindWriteOnly)
                    ElseIf element.GetSetterMember() Is Nothing Then
                        result = CInt(EnvDTE80.vsCMPropertyKind.vsCMPropertyKindReadOnly)
                    Else
                        result = CInt(EnvDTE80.vsCMPropertyKind.vsCMPropertyKindReadWrite)
                    End If

                Case Else
                    result = Me.GetElementValue(element, name)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' MethodKind is answered with the text from GetMethodKindName, the same text
    ''' AddMethodKindProperty stores as its choice values, so a Function member compares as
    ''' MethodWithReturnValue. A role that GetMethodKindName does not map gives Nothing.
    ''' </summary>
    Private Function GetMethodElementValue(ByVal element As CodeModelItem, ByVal name As String) As Object
        Dim memberKind As AddInSupport.MemberRole
        Dim result As Object = Nothing
        If element IsNot Nothing Then
            Select Case name
                Case cMethodKindProperty
                    memberKind = element.GetMemberKind()
                    result = GetMethodKindName(memberKind)
                Case Else
                    result = Me.GetElementValue(element, name)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' ParameterKind is returned as an integer, which compares with the vsCMParameterKind choices
    ''' that GetEnumValues builds. Any other path goes to GetElementValue.
    ''' </summary>
    Private Function GetParameterElementValue(ByVal element As CodeModelItem, ByVal name As String) As Object
        Dim result As Object = Nothing
        If element IsNot Nothing Then
            Select Case name
                Case cParameterKindProperty
                    result = CInt(element.GetParameterKind())
                Case Else
                    result = Me.GetElementValue(element, name)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the object the kind refers to and reads the path from it. The object may be the IDE,
    ''' the solution, a configuration or platform name, a project, a build configuration, a
    ''' reference, a project item, the designer root, a control, a code element, or a parent or
    ''' container of these. The RuleKind path is answered first, whatever the kind. Kinds without a
    ''' case, such as the collection kinds and AnyItemProperties, give Nothing. A non-null value
    ''' passes through ConvertValue with the condition's property name and kind.
    ''' </summary>
    Protected Function GetRuleValue(ByVal kind As Definitions.RuleKind, ByVal propertyPath As String, ByVal propertyName As String, ByVal propertyKind As AddInSupport.PropertyKind, ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Object

        Dim result As Object = Nothing
        Dim container As ControlWrapper
        Dim parentElement As CodeModelItem
        Dim rootControl As ControlWrapper

        ' For example, while a ClassProperties item is evaluated, the path RuleKind yields
        ' ClassProperties whatever object is current.
        If propertyPath = cRuleKindPathProperty Then
            result = GetRuleKindResource(kind)
        Else
            Select Case kind
                Case Definitions.RuleKind.VisualStudioProperties
                    result = Me.GetVisualStudioValue(m_Host.Ide().Dte(), propertyPath)

                Case Definitions.RuleKind.SolutionProperties
                    result = Me.GetSolutionValue(m_Host.SolutionManager(), propertyPath)

                Case Definitions.RuleKind.SolutionBuildConfigurationName
                    result = Me.GetSolutionConfigurationValue(solutionConfigurationName, propertyPath)

                Case Definitions.RuleKind.SolutionBuildPlatformName
                    result = Me.GetSolutionPlatformValue(solutionPlatformName, propertyPath)

                Case Definitions.RuleKind.SolutionFolderProperties
                    result = Me.GetSolutionFolderValue(project, propertyPath)

                Case Definitions.RuleKind.ProjectProperties
                    result = Me.GetProjectValue(project, propertyPath)

                Case Definitions.RuleKind.ProjectBuildConfigurationName
                    result = Me.GetProjectConfigurationValue(projectConfigurationName, propertyPath)

                Case Definitions.RuleKind.ProjectBuildPlatformName
                    result = Me.GetProjectPlatformValue(projectPlatformName, propertyPath)

                Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                    result = Me.GetConfigurationValue(configuration, propertyPath)

                Case Definitions.RuleKind.ReferenceProperties
                    result = Me.GetReferenceValue(reference, propertyPath)

                Case Definitions.RuleKind.ProjectFolderProperties
                    result = Me.GetFolderValue(item, propertyPath)

                Case Definitions.RuleKind.FileProperties
                    result = Me.GetFileValue(item, propertyPath)

                ' Form properties come from the designer's root component, not from the control
                ' argument. Having no designer, or a designer with no root, gives Nothing.
                Case Definitions.RuleKind.FormProperties
                    If designer IsNot Nothing Then
                        rootControl = designer.RootComponent()
                        If rootControl IsNot Nothing Then
                            result = Me.GetControlValue(rootControl, propertyPath)
                        End If
                    End If

                Case Definitions.RuleKind.ControlProperties, Definitions.RuleKind.SpecificControlProperties
                    result = Me.GetControlValue(control, propertyPath)

                Case Definitions.RuleKind.CodeElementProperties
                    result = Me.GetCodeElementValue(element, propertyPath)

                Case Definitions.RuleKind.NamespaceProperties, Definitions.RuleKind.ClassProperties, Definitions.RuleKind.ClassConstantProperties,
                     Definitions.RuleKind.ClassFieldProperties, Definitions.RuleKind.ModuleProperties, Definitions.RuleKind.ModuleConstantProperties,
                     Definitions.RuleKind.ModuleFieldProperties, Definitions.RuleKind.StructProperties, Definitions.RuleKind.StructConstantProperties,
                     Definitions.RuleKind.StructFieldProperties, Definitions.RuleKind.EnumProperties, Definitions.RuleKind.EnumItemProperties,
                     Definitions.RuleKind.DelegateProperties, Definitions.RuleKind.InterfaceProperties, Definitions.RuleKind.EventProperties
                    result = Me.GetElementValue(element, propertyPath)

                Case Definitions.RuleKind.PropertyProperties
                    result = Me.GetPropertyElementValue(element, propertyPath)

                Case Definitions.RuleKind.MethodProperties
                    result = Me.GetMethodElementValue(element, propertyPath)

                Case Definitions.RuleKind.MethodConstantProperties, Definitions.RuleKind.MethodVariableProperties
                    result = Me.GetCodeElementValue(element, propertyPath)

                Case Definitions.RuleKind.ParameterProperties
                    result = Me.GetParameterElementValue(element, propertyPath)

                Case Definitions.RuleKind.AttributeProperties
                    result = Me.GetElementValue(element, propertyPath)

                ' Parent rules read the parent through GetCodeElementValue, so only the thirteen
                ' shared names give values. An element without a parent, or no element at all,
                ' gives Nothing.
                Case Definitions.RuleKind.ParentCodeElementProperties
                    If element IsNot Nothing Then
                        parentElement = element.GetParent()
                        If parentElement IsNot Nothing Then
                            result = Me.GetCodeElementValue(parentElement, propertyPath)
                        End If
                    End If

                ' A parameter is replaced by its parent, while any other element is used as it is.
                ' The same condition therefore works whether the current item is a parameter or
                ' the member that owns the parameter collection.
                Case Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
                    If element IsNot Nothing Then
                        If element.GetKind() = AddInSupport.DeclarationKind.Parameter Then
                            parentElement = element.GetParent()
                        Else
                            parentElement = element
                        End If
                        If parentElement IsNot Nothing Then
                            result = Me.GetCodeElementValue(parentElement, propertyPath)
                        End If
                    End If

                ' The container comes from ControlWrapper.GetContainer on the current control. A
                ' control whose GetContainer returns Nothing, or having no control at all, gives
                ' Nothing.
                Case Definitions.RuleKind.ContainerControlProperties
                    If control IsNot Nothing Then
                        container = control.GetContainer()
                        If container IsNot Nothing Then
                            result = Me.GetControlValue(container, propertyPath)
                        End If
                    End If

                ' ParentFormProperties reads the root only when it is a form, and
                ' ParentUserControlProperties only when it is not. For any designer, at most one
                ' of the two yields a value.
                Case Definitions.RuleKind.ParentFormProperties
                    If designer IsNot Nothing Then
                        rootControl = designer.RootComponent()
                        If rootControl IsNot Nothing AndAlso rootControl.IsForm() Then
                            result = Me.GetControlValue(rootControl, propertyPath)
                        End If
                    End If

                Case Definitions.RuleKind.ParentUserControlProperties
                    If designer IsNot Nothing Then
                        rootControl = designer.RootComponent()
                        If rootControl IsNot Nothing AndAlso Not rootControl.IsForm() Then
                            result = Me.GetControlValue(rootControl, propertyPath)
                        End If
                    End If
            End Select
        End If

        If result IsNot Nothing Then
            result = Me.ConvertValue(result, propertyKind, propertyName)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Adjusts a raw value first by display name and then by property kind. File Name and Folder
    ''' are registered with the same full-path source and are split here: the path \work\App.sln
    ''' gives App.sln for File Name and \work for Folder. For Boolean and enum kinds, a UInteger
    ''' becomes an Integer so it compares with the integer choice values. A UInteger above
    ''' Integer.MaxValue makes CInt throw OverflowException.
    ''' </summary>
    Private Function ConvertValue(ByVal value As Object, ByVal propertyKind As AddInSupport.PropertyKind, ByVal propertyName As String) As Object
        Dim result As Object = value
        If value IsNot Nothing Then
            Dim text As String
            Select Case propertyName
                Case "File Name"
                    text = value.ToString()
                    result = System.IO.Path.GetFileName(text)

                Case "Folder"
                    text = value.ToString()
                    result = System.IO.Path.GetDirectoryName(text)

                Case Else
                    Select Case propertyKind
                        Case AddInSupport.PropertyKind.Boolean, AddInSupport.PropertyKind.Enum, AddInSupport.PropertyKind.FlagsEnum
                            ' Enumerations are compared as integers
                            If TypeOf value Is UInteger Then
                                result = CInt(value)
                            End If
                    End Select
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets the value of a property path (separated by ".") of an object
    ''' </summary>
    ''' <param name="target">Object to get the property from</param>
    ''' <param name="name">Property path</param>
    ''' <returns>Property value</returns>
    Protected Function GetPropertyValue(ByVal target As Object, ByVal name As String) As Object

        ' Resolves one path segment at a time. The text before the first dot is the member, an
        ' optional quoted argument is split off, a TypeDescriptor property of that name is read if
        ' one exists, and otherwise the member is invoked by reflection with the argument. The
        ' rest of the path is then resolved recursively on the result. Example:
        ' Properties.Item("Path").Value reads Properties, then invokes Item with the argument Path
        ' when no descriptor named Item exists, then reads Value.
        Dim found As Boolean = False
        Dim targetType As Type
        Dim descriptor As System.ComponentModel.PropertyDescriptor
        Dim value As Object = Nothing
        Dim argument As String = Nothing

        If target IsNot Nothing Then
            Dim memberName As String
            ' Without a dot, remainingPath is empty and memberName is the whole name, which ends
            ' the recursion after this segment.
            Dim remainingPath As String = StringHelpers.TextAfterFirst(name, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
            memberName = StringHelpers.TextBeforeFirst(name, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)

            ' Get optional method argument
            Me.SplitMethodArgument(memberName, memberName, argument)

            Try
                targetType = target.GetType()
                descriptor = System.ComponentModel.TypeDescriptor.GetProperties(target)(memberName)
                If descriptor IsNot Nothing Then
                    value = descriptor.GetValue(target)
                    found = True
                Else
                    ' Methods are only invoked with an argument
                    If argument <> "" Then
                        ' InvokeMember may call public or non-public instance methods, or get
                        ' properties, with the single string argument, so Item("Path") works for
                        ' either a method or an indexed property. A segment with neither a
                        ' descriptor nor an argument is still marked found with value Nothing, and
                        ' the walk ends there with Nothing.
                        value = targetType.InvokeMember(memberName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.InvokeMethod Or BindingFlags.GetProperty, Nothing, target, New Object() {argument})
                    End If
                    found = True
                End If

                ' Convert enums to integers to allow for correct comparison
                If found AndAlso value IsNot Nothing AndAlso value.GetType().IsEnum Then
                    value = CInt(value)
                End If
            Catch ex As Exception
            End Try

            ' An exception thrown before found is set leaves value as Nothing and skips the
            ' recursion, so an unreadable path yields Nothing rather than an error.
            If found AndAlso value IsNot Nothing AndAlso remainingPath <> "" Then
                value = Me.GetPropertyValue(value, remainingPath)
            End If
        End If
        Return value

    End Function

    ''' <summary>
    ''' Gets an optional method argument from a method name
    ''' </summary>
    ''' <param name="text">Original name string</param>
    ''' <param name="name">Name after stripping the argument</param>
    ''' <param name="argument">Method argument</param>
    Private Sub SplitMethodArgument(ByVal text As String, ByRef name As String, ByRef argument As String)
        ' Starts with no argument and the whole text as the name, and parses only when the segment
        ' ends in a closing parenthesis. A plain segment such as Properties therefore stays
        ' Properties with an empty argument.
        name = text
        argument = ""
        If text.EndsWith(")") Then
            Me.SplitMethodArgument(text, "(", ")", name, argument)
        End If
    End Sub

    ''' <summary>
    ''' Removes the closing delimiter, then takes the name before the first opening delimiter and
    ''' the text after it. That text becomes the argument only when it starts with a double quote,
    ''' and TrimEnclosing is given the double quote for both ends. Item("Name") gives Item and Name,
    ''' while Item(3) gives Item and an empty argument, so GetPropertyValue does not invoke it. An
    ''' exception leaves whatever name and argument were already assigned.
    ''' </summary>
    Private Sub SplitMethodArgument(ByVal text As String, ByVal startDelimiter As String, ByVal endDelimiter As String, ByRef name As String, ByRef argument As String)
        Try
            If text.EndsWith(endDelimiter) Then
                text = text.Substring(0, text.Length - endDelimiter.Length)

                Dim arguments As String = StringHelpers.TextAfterFirst(text, startDelimiter, Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                name = StringHelpers.TextBeforeFirst(text, startDelimiter, Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                If arguments <> "" AndAlso arguments.StartsWith("""") Then
                    ' String argument
                    argument = StringHelpers.TrimEnclosing(arguments, """"c, """"c)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same All, Any and None logic as EvaluateAll, but to a list of item conditions
    ''' and an operator supplied by the caller. Each condition goes straight to EvaluateNode with
    ''' the given kind, with no collection-kind check and no AnyItemProperties substitution. A
    ''' missing or empty list passes, and an unrecognized operator gives False.
    ''' </summary>
    Protected Function EvaluateList(ByVal kind As Definitions.RuleKind, ByVal conditionsOperator As AddInSupport.ConditionsOperator, ByVal conditions As List(Of ItemCondition), ByVal solution As SolutionManager, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal configuration As EnvDTE.Configuration, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = False
        If conditions Is Nothing Then
            result = True
        ElseIf conditions.Count = 0 Then
            result = True
        Else
            Select Case conditionsOperator
                Case AddInSupport.ConditionsOperator.All
                    result = True
                    For Each condition As ItemCondition In conditions
                        If Not Me.EvaluateNode(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = False
                            Exit For
                        End If
                    Next

                Case AddInSupport.ConditionsOperator.Any
                    result = False
                    For Each condition As ItemCondition In conditions
                        If Me.EvaluateNode(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = True
                            Exit For
                        End If
                    Next

                Case AddInSupport.ConditionsOperator.None
                    result = True
                    For Each condition As ItemCondition In conditions
                        If Me.EvaluateNode(kind, condition, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, designer, control, element) Then
                            result = False
                            Exit For
                        End If
                    Next
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Intercepts the two project paths that are handled specially and returns True when it
    ''' answered one. Otherwise value is left untouched and False is returned, so the caller falls
    ''' back to GetPropertyValue on the EnvDTE project.
    ''' </summary>
    Private Function TryGetProjectValue(ByVal project As ProjectInfo, ByVal name As String, ByRef value As Object) As Boolean
        Dim result As Boolean = False
        Select Case name
            Case cTargetFrameworkPathProperty
                value = Me.GetTargetFramework(project.Project())
                result = True
            Case cTypeGuidsProperty
                value = project.GetAggregateProjectTypeGuids()
                result = True
        End Select
        Return result
    End Function

    Private Function TryGetItemValue(ByVal item As ProjectItemWrapper, ByVal name As String, ByRef value As Object) As Boolean
        Dim result As Boolean = False
        Dim endPoint As EnvDTE.EditPoint = Nothing
        Dim startPoint As EnvDTE.EditPoint = Nothing
        Select Case name
            Case cElementCodeProperty
                Me.GetItemBounds(item, startPoint, endPoint)
                value = EditHelper.GetTextRange(m_Host, startPoint, endPoint)
                result = True
            Case cElementCodeLineCountProperty
                Me.GetItemBounds(item, startPoint, endPoint)
                value = EditHelper.GetLineNumber(endPoint) - EditHelper.GetLineNumber(startPoint) + 1
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' When the item has no document, the ByRef points keep whatever the caller passed, which is
    ''' Nothing for both callers in this class.
    ''' </summary>
    Private Sub GetItemBounds(ByVal item As ProjectItemWrapper, ByRef startPoint As EnvDTE.EditPoint, ByRef endPoint As EnvDTE.EditPoint)
        Dim document As DocumentWrapper = item.Document()
        If document IsNot Nothing Then
            startPoint = document.GetStartEditPoint()
            endPoint = document.GetEndEditPoint()
        End If
    End Sub

    ''' <summary>
    ''' The start is the declaration start for the default element kind, and the end is the end
    ''' point of the whole element. GetCodeElementValue uses both for the Code text and for the line
    ''' count, which includes both ends.
    ''' </summary>
    Private Sub GetElementBounds(ByVal element As CodeModelItem, ByRef startPoint As EnvDTE.EditPoint, ByRef endPoint As EnvDTE.EditPoint)
        startPoint = element.FindDeclarationStart(Definitions.ElementKind.Default)
        endPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
    End Sub

    Private Function TryGetControlValue(ByVal control As ControlWrapper, ByVal name As String, ByRef value As Object) As Boolean
        Dim result As Boolean = False
        Dim access As AddInSupport.AccessLevel
        Select Case name
            Case cElementAccessProperty
                access = control.GetAccessModifier()
                value = CInt(access)
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Serves configuration and platform names: Debug gives Debug for Name and 5 for NameLength. A
    ''' Nothing name, or any other path, gives Nothing.
    ''' </summary>
    Private Function GetNameValue(ByVal text As String, ByVal name As String) As Object
        Dim result As Object = Nothing
        If text IsNot Nothing Then
            Select Case name
                Case cNameProperty
                    result = text
                Case cElementNameLengthProperty
                    result = text.Length
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Puts the kind's display name in brackets, then the ID in brackets when one is set, then a
    ''' space and the description. With ID R2 the title reads [kind text][R2] description; without
    ''' an ID the second pair of brackets is left out.
    ''' </summary>
    Protected Function GetDisplayTitle() As String
        Dim result As String
        Dim kindName As String = GetTextRuleName(m_Host, Me.GetRuleKind())
        result = "[" & kindName & "]"
        If Me.GetId() <> "" Then
            result = result & "[" & Me.GetId() & "]"
        End If
        result = result & " " & Me.GetDescription()
        Return result
    End Function

    ''' <summary>
    ''' Adds a node for the item that matched the rule to the results tree
    ''' </summary>
    Protected Function AddResultNode(ByVal review As ReviewItem, ByVal kind As Definitions.RuleKind, ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem, ByVal matchedText As String, ByVal matchOffset As Integer, ByVal message As String) As Boolean

        ' Chooses the results-tree node by kind. Solution-level and collection kinds attach to
        ' solution, configuration, platform, project or reference nodes; file kinds attach to the
        ' item or to a text range; form and control kinds attach to a control; code kinds attach
        ' to the element. A kind not listed, such as AnyItemProperties or one of the parent and
        ' container kinds, throws ApplicationException carrying its numeric value. The tree
        ' method's return value is passed back unchanged.
        Dim result As Boolean = True
        Dim endPoint As EnvDTE.EditPoint = Nothing
        Dim startPoint As EnvDTE.EditPoint = Nothing

        Select Case kind
            Case Definitions.RuleKind.VisualStudioProperties, Definitions.RuleKind.SolutionProperties, Definitions.RuleKind.SolutionFolderCollection, Definitions.RuleKind.ProjectCollection
                result = review.Operation.ResultsTree.AddSolutionNode(review.Name, message, Me)

            Case Definitions.RuleKind.SolutionFolderProperties
                result = review.Operation.ResultsTree.AddProjectNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection
                result = review.Operation.ResultsTree.AddSolutionConfigurationsNode(review.Name, message, Me)

            Case Definitions.RuleKind.SolutionBuildConfigurationName
                result = review.Operation.ResultsTree.AddSolutionConfigurationNode(review.Name, solutionConfigurationName, message, Me)

            Case Definitions.RuleKind.SolutionBuildPlatformNameCollection
                result = review.Operation.ResultsTree.AddSolutionPlatformsNode(review.Name, message, Me)

            Case Definitions.RuleKind.SolutionBuildPlatformName
                result = review.Operation.ResultsTree.AddSolutionPlatformNode(review.Name, solutionPlatformName, message, Me)

            Case Definitions.RuleKind.ProjectProperties, Definitions.RuleKind.ProjectFolderCollection, Definitions.RuleKind.FileCollection
                result = review.Operation.ResultsTree.AddProjectNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.ProjectBuildConfigurationNameCollection
                result = review.Operation.ResultsTree.AddProjectConfigurationsNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.ProjectBuildConfigurationName
                result = review.Operation.ResultsTree.AddProjectConfigurationNode(review.Name, project, projectConfigurationName, message, Me)

            Case Definitions.RuleKind.ProjectBuildPlatformNameCollection
                result = review.Operation.ResultsTree.AddProjectPlatformsNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.ProjectBuildPlatformName
                result = review.Operation.ResultsTree.AddProjectPlatformNode(review.Name, project, projectPlatformName, message, Me)

            Case Definitions.RuleKind.ProjectBuildConfigurationCollection
                result = review.Operation.ResultsTree.AddConfigurationRowsNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                result = review.Operation.ResultsTree.AddConfigurationRowNode(review.Name, project, projectConfigurationName, projectPlatformName, message, Me)

            Case Definitions.RuleKind.ReferenceCollection
                result = review.Operation.ResultsTree.AddReferencesNode(review.Name, project, message, Me)

            Case Definitions.RuleKind.ReferenceProperties
                result = review.Operation.ResultsTree.AddReferenceResult(review.Name, project, reference, message, Me)

            Case Definitions.RuleKind.FileProperties
                ' A non-empty match selects that text in the file. Without a match, the result
                ' points at the file item as a whole.
                If matchedText <> "" Then
                    ' Select the matched text in the file
                    Me.GetItemBounds(item, startPoint, endPoint)
                    If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                        ' Offsets are counted from the document start. With a start offset of 1, a
                        ' matchOffset of 40 and matched text of 3 characters, the selection runs
                        ' from absolute offset 41 to 44, and the line and column of both points go
                        ' to the tree. If either point is Nothing, no node is added and True is
                        ' returned.
                        startPoint.MoveToAbsoluteOffset(startPoint.AbsoluteCharOffset + matchOffset)
                        endPoint.MoveToAbsoluteOffset(startPoint.AbsoluteCharOffset + matchedText.Length)
                        result = review.Operation.ResultsTree.AddTextResult(review.Name, item, element, message, Definitions.CommandVisibility.Default, matchedText, startPoint.Line, startPoint.LineCharOffset, endPoint.Line, endPoint.LineCharOffset, Nothing, Me)
                    End If
                Else
                    result = review.Operation.ResultsTree.AddProjectItemResult(review.Name, item, scope, message, Me)
                End If

            Case Definitions.RuleKind.ProjectFolderProperties
                result = review.Operation.ResultsTree.AddProjectItemResult(review.Name, item, scope, message, Me)

            Case Definitions.RuleKind.FormProperties, Definitions.RuleKind.ControlCollection
                ' FormProperties and ControlCollection results point at the designer root, so
                ' designer must not be Nothing for these kinds.
                result = review.Operation.ResultsTree.AddControlResult(review.Name, item, designer.RootComponent(), message, Me)

            Case Definitions.RuleKind.ControlProperties, Definitions.RuleKind.SpecificControlProperties
                result = review.Operation.ResultsTree.AddControlResult(review.Name, item, control, message, Me)

            Case Definitions.RuleKind.CodeElementProperties, Definitions.RuleKind.NamespaceProperties, Definitions.RuleKind.ClassProperties,
                 Definitions.RuleKind.ClassConstantProperties, Definitions.RuleKind.ClassFieldProperties, Definitions.RuleKind.ModuleProperties,
                 Definitions.RuleKind.ModuleConstantProperties, Definitions.RuleKind.ModuleFieldProperties, Definitions.RuleKind.StructProperties,
                 Definitions.RuleKind.StructConstantProperties, Definitions.RuleKind.StructFieldProperties, Definitions.RuleKind.EnumProperties,
                 Definitions.RuleKind.EnumItemProperties, Definitions.RuleKind.DelegateProperties, Definitions.RuleKind.InterfaceProperties,
                 Definitions.RuleKind.EventProperties, Definitions.RuleKind.PropertyProperties, Definitions.RuleKind.MethodProperties,
                 Definitions.RuleKind.MethodConstantProperties, Definitions.RuleKind.MethodVariableProperties, Definitions.RuleKind.ParameterCollection,
                 Definitions.RuleKind.ParameterProperties, Definitions.RuleKind.AttributeProperties
                result = review.Operation.ResultsTree.AddCodeElementResult(review.Name, item, element, message, Me)

            Case Else
                Throw New ApplicationException("Invalid RuleKind adding node to results tree: " & CStr(CInt(kind)))
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Looks up a kind's localized display name under the resource key TextRule followed by the
    ''' kind's name. Both parent code element kinds share one text. A kind with no case gives an
    ''' empty string, which AddRuleKindProperty uses to skip that kind.
    ''' </summary>
    Friend Shared Function GetTextRuleName(ByVal host As AddInHost, ByVal kind As Definitions.RuleKind) As String
        Dim result As String
        Select Case kind
            Case Definitions.RuleKind.AnyItemProperties
                result = host.GetString("TextRuleAnyItemProperties")
            Case Definitions.RuleKind.VisualStudioProperties
                result = host.GetString("TextRuleVisualStudioProperties")
            Case Definitions.RuleKind.SolutionProperties
                result = host.GetString("TextRuleSolutionProperties")
            Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection
                result = host.GetString("TextRuleSolutionBuildConfigurationNameCollection")
            Case Definitions.RuleKind.SolutionBuildConfigurationName
                result = host.GetString("TextRuleSolutionBuildConfigurationName")
            Case Definitions.RuleKind.SolutionBuildPlatformNameCollection
                result = host.GetString("TextRuleSolutionBuildPlatformNameCollection")
            Case Definitions.RuleKind.SolutionBuildPlatformName
                result = host.GetString("TextRuleSolutionBuildPlatformName")
            Case Definitions.RuleKind.SolutionFolderCollection
                result = host.GetString("TextRuleSolutionFolderCollection")
            Case Definitions.RuleKind.SolutionFolderProperties
                result = host.GetString("TextRuleSolutionFolderProperties")
            Case Definitions.RuleKind.ProjectCollection
                result = host.GetString("TextRuleProjectCollection")
            Case Definitions.RuleKind.ProjectProperties
                result = host.GetString("TextRuleProjectProperties")
            Case Definitions.RuleKind.ProjectBuildConfigurationNameCollection
                result = host.GetString("TextRuleProjectBuildConfigurationNameCollection")
            Case Definitions.RuleKind.ProjectBuildConfigurationName
                result = host.GetString("TextRuleProjectBuildConfigurationName")
            Case Definitions.RuleKind.ProjectBuildPlatformNameCollection
                result = host.GetString("TextRuleProjectBuildPlatformNameCollection")
            Case Definitions.RuleKind.ProjectBuildPlatformName
                result = host.GetString("TextRuleProjectBuildPlatformName")
            Case Definitions.RuleKind.ProjectBuildConfigurationCollection
                result = host.GetString("TextRuleProjectBuildConfigurationCollection")
            Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                result = host.GetString("TextRuleProjectBuildConfigurationProperties")
            Case Definitions.RuleKind.ReferenceCollection
                result = host.GetString("TextRuleReferenceCollection")
            Case Definitions.RuleKind.ReferenceProperties
                result = host.GetString("TextRuleReferenceProperties")
            Case Definitions.RuleKind.FileCollection
                result = host.GetString("TextRuleFileCollection")
            Case Definitions.RuleKind.FileProperties
                result = host.GetString("TextRuleFileProperties")
            Case Definitions.RuleKind.ProjectFolderCollection
                result = host.GetString("TextRuleProjectFolderCollection")
            Case Definitions.RuleKind.ProjectFolderProperties
                result = host.GetString("TextRuleProjectFolderProperties")
            Case Definitions.RuleKind.FormProperties
                result = host.GetString("TextRuleFormProperties")
            Case Definitions.RuleKind.ControlCollection
                result = host.GetString("TextRuleControlCollection")
            Case Definitions.RuleKind.ControlProperties
                result = host.GetString("TextRuleControlProperties")
            Case Definitions.RuleKind.SpecificControlProperties
                result = host.GetString("TextRuleSpecificControlProperties")
            Case Definitions.RuleKind.CodeElementProperties
                result = host.GetString("TextRuleCodeElementProperties")
            Case Definitions.RuleKind.NamespaceProperties
                result = host.GetString("TextRuleNamespaceProperties")
            Case Definitions.RuleKind.ClassProperties
                result = host.GetString("TextRuleClassProperties")
            Case Definitions.RuleKind.ModuleProperties
                result = host.GetString("TextRuleModuleProperties")
            Case Definitions.RuleKind.StructProperties
                result = host.GetString("TextRuleStructProperties")
            Case Definitions.RuleKind.EnumProperties
                result = host.GetString("TextRuleEnumProperties")
            Case Definitions.RuleKind.EnumItemProperties
                result = host.GetString("TextRuleEnumItemProperties")
            Case Definitions.RuleKind.DelegateProperties
                result = host.GetString("TextRuleDelegateProperties")
            Case Definitions.RuleKind.InterfaceProperties
                result = host.GetString("TextRuleInterfaceProperties")
            Case Definitions.RuleKind.EventProperties
                result = host.GetString("TextRuleEventProperties")
            Case Definitions.RuleKind.PropertyProperties
                result = host.GetString("TextRulePropertyProperties")
            Case Definitions.RuleKind.MethodProperties
                result = host.GetString("TextRuleMethodProperties")
            Case Definitions.RuleKind.ClassConstantProperties
                result = host.GetString("TextRuleClassConstantProperties")
            Case Definitions.RuleKind.ClassFieldProperties
                result = host.GetString("TextRuleClassFieldProperties")
            Case Definitions.RuleKind.ModuleConstantProperties
                result = host.GetString("TextRuleModuleConstantProperties")
            Case Definitions.RuleKind.ModuleFieldProperties
                result = host.GetString("TextRuleModuleFieldProperties")
            Case Definitions.RuleKind.StructConstantProperties
                result = host.GetString("TextRuleStructConstantProperties")
            Case Definitions.RuleKind.StructFieldProperties
                result = host.GetString("TextRuleStructFieldProperties")
            Case Definitions.RuleKind.MethodConstantProperties
                result = host.GetString("TextRuleMethodConstantProperties")
            Case Definitions.RuleKind.MethodVariableProperties
                result = host.GetString("TextRuleMethodVariableProperties")
            Case Definitions.RuleKind.ParameterCollection
                result = host.GetString("TextRuleParameterCollection")
            Case Definitions.RuleKind.ParameterProperties
                result = host.GetString("TextRuleParameterProperties")
            Case Definitions.RuleKind.AttributeProperties
                result = host.GetString("TextRuleAttributeProperties")
            Case Definitions.RuleKind.ParentCodeElementProperties, Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
                result = host.GetString("TextRuleParentCodeElementProperties")
            Case Definitions.RuleKind.ContainerControlProperties
                result = host.GetString("TextRuleContainerControlProperties")
            Case Definitions.RuleKind.ParentFormProperties
                result = host.GetString("TextRuleParentFormProperties")
            Case Definitions.RuleKind.ParentUserControlProperties
                result = host.GetString("TextRuleParentUserControlProperties")
            Case Else
                result = ""
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Chooses a glyph for each kind. The VisualStudioProperties glyph follows the running IDE
    ''' version: 2005 and 2008 share one glyph, 2010 has its own, and any other version uses the
    ''' 2012 glyph. The solution glyph comes from SolutionManager.DetermineSolutionKind. Container
    ''' and parent-control kinds reuse the control or form glyph through recursion, and the parent
    ''' code element kinds get none.
    ''' </summary>
    Friend Shared Function GetRuleKindGlyph(ByVal host As AddInHost, ByVal kind As Definitions.RuleKind) As AddInSupport.GlyphKind
        Dim result As AddInSupport.GlyphKind
        Select Case kind
            Case Definitions.RuleKind.AnyItemProperties
                result = AddInSupport.GlyphKind.AnyItem
            Case Definitions.RuleKind.VisualStudioProperties
                Select Case host.Ide().Version()
                    Case PageKindRequest.VisualStudio2005, PageKindRequest.VisualStudio2008
                        result = AddInSupport.GlyphKind.VisualStudio2008
                    Case PageKindRequest.VisualStudio2010
                        result = AddInSupport.GlyphKind.VisualStudio2010
                    Case Else
                        result = AddInSupport.GlyphKind.VisualStudio2012
                End Select
            Case Definitions.RuleKind.SolutionProperties
                result = SolutionManager.DetermineSolutionKind(host)
            Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection
                result = AddInSupport.GlyphKind.ConfigurationNames
            Case Definitions.RuleKind.SolutionBuildConfigurationName
                result = AddInSupport.GlyphKind.ConfigurationName
            Case Definitions.RuleKind.SolutionBuildPlatformNameCollection
                result = AddInSupport.GlyphKind.PlatformNames
            Case Definitions.RuleKind.SolutionBuildPlatformName
                result = AddInSupport.GlyphKind.PlatformName
            Case Definitions.RuleKind.SolutionFolderCollection
                result = AddInSupport.GlyphKind.SolutionFolders
            Case Definitions.RuleKind.SolutionFolderProperties
                result = AddInSupport.GlyphKind.SolutionFolder
            Case Definitions.RuleKind.ProjectCollection
                result = AddInSupport.GlyphKind.Projects
            Case Definitions.RuleKind.ProjectProperties
                result = AddInSupport.GlyphKind.Project
            Case Definitions.RuleKind.ProjectBuildConfigurationNameCollection
                result = AddInSupport.GlyphKind.ConfigurationNames
            Case Definitions.RuleKind.ProjectBuildConfigurationName
                result = AddInSupport.GlyphKind.ConfigurationName
            Case Definitions.RuleKind.ProjectBuildPlatformNameCollection
                result = AddInSupport.GlyphKind.PlatformNames
            Case Definitions.RuleKind.ProjectBuildPlatformName
                result = AddInSupport.GlyphKind.PlatformName
            Case Definitions.RuleKind.ProjectBuildConfigurationCollection
                result = AddInSupport.GlyphKind.ConfigurationRows
            Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                result = AddInSupport.GlyphKind.ConfigurationRow
            Case Definitions.RuleKind.ProjectFolderCollection
                result = AddInSupport.GlyphKind.ProjectFolders
            Case Definitions.RuleKind.ProjectFolderProperties
                result = AddInSupport.GlyphKind.ProjectFolder
            Case Definitions.RuleKind.ReferenceCollection
                result = AddInSupport.GlyphKind.References
            Case Definitions.RuleKind.ReferenceProperties
                result = AddInSupport.GlyphKind.Reference
            Case Definitions.RuleKind.FileCollection
                result = AddInSupport.GlyphKind.Files
            Case Definitions.RuleKind.FileProperties
                result = AddInSupport.GlyphKind.File
            Case Definitions.RuleKind.FormProperties
                result = AddInSupport.GlyphKind.Form
            Case Definitions.RuleKind.ControlCollection
                result = AddInSupport.GlyphKind.Controls
            Case Definitions.RuleKind.ControlProperties
                result = AddInSupport.GlyphKind.Control
            Case Definitions.RuleKind.SpecificControlProperties
                result = AddInSupport.GlyphKind.Control
            Case Definitions.RuleKind.CodeElementProperties
                result = AddInSupport.GlyphKind.CodeElement
            Case Definitions.RuleKind.NamespaceProperties
                result = AddInSupport.GlyphKind.Namespace
            Case Definitions.RuleKind.ClassProperties
                result = AddInSupport.GlyphKind.Class
            Case Definitions.RuleKind.ClassConstantProperties
                result = AddInSupport.GlyphKind.Constant
            Case Definitions.RuleKind.ClassFieldProperties
                result = AddInSupport.GlyphKind.Field
            Case Definitions.RuleKind.StructProperties
                result = AddInSupport.GlyphKind.Structure
            Case Definitions.RuleKind.StructConstantProperties
                result = AddInSupport.GlyphKind.Constant
            Case Definitions.RuleKind.StructFieldProperties
                result = AddInSupport.GlyphKind.Field
            Case Definitions.RuleKind.ModuleProperties
                result = AddInSupport.GlyphKind.Module
            Case Definitions.RuleKind.ModuleConstantProperties
                result = AddInSupport.GlyphKind.Constant
            Case Definitions.RuleKind.ModuleFieldProperties
                result = AddInSupport.GlyphKind.Field
            Case Definitions.RuleKind.InterfaceProperties
                result = AddInSupport.GlyphKind.Interface
            Case Definitions.RuleKind.EnumProperties
                result = AddInSupport.GlyphKind.Enum
            Case Definitions.RuleKind.EnumItemProperties
                result = AddInSupport.GlyphKind.EnumItem
            Case Definitions.RuleKind.DelegateProperties
                result = AddInSupport.GlyphKind.Delegate
            Case Definitions.RuleKind.EventProperties
                result = AddInSupport.GlyphKind.Event
            Case Definitions.RuleKind.PropertyProperties
                result = AddInSupport.GlyphKind.Property
            Case Definitions.RuleKind.MethodProperties
                result = AddInSupport.GlyphKind.Method
            Case Definitions.RuleKind.MethodConstantProperties
                result = AddInSupport.GlyphKind.LocalConstant
            Case Definitions.RuleKind.MethodVariableProperties
                result = AddInSupport.GlyphKind.LocalVariable
            Case Definitions.RuleKind.ParameterCollection
                result = AddInSupport.GlyphKind.Parameters
            Case Definitions.RuleKind.ParameterProperties
                result = AddInSupport.GlyphKind.Parameter
            Case Definitions.RuleKind.AttributeProperties
                result = AddInSupport.GlyphKind.Attribute
            Case Definitions.RuleKind.ParentCodeElementProperties, Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
                result = AddInSupport.GlyphKind.None
            Case Definitions.RuleKind.ContainerControlProperties
                result = GetRuleKindGlyph(host, Definitions.RuleKind.ControlProperties)
            Case Definitions.RuleKind.ParentFormProperties
                result = GetRuleKindGlyph(host, Definitions.RuleKind.FormProperties)
            Case Definitions.RuleKind.ParentUserControlProperties
                result = GetRuleKindGlyph(host, Definitions.RuleKind.ControlProperties)
            Case Else
                result = AddInSupport.GlyphKind.None
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Sorts kinds into collections of items and single items; None and unknown values fall into
    ''' neither group. EvaluateWhenCondition refuses collection conditions, GetChildRuleKinds adds a
    ''' kind as its own child only when it is a single item, and IsRuleKindExcluded keeps only
    ''' single items in the AnyItemProperties list.
    ''' </summary>
    Friend Shared Function GetRuleKindGroup(ByVal kind As Definitions.RuleKind) As Definitions.RuleCategory
        Dim result As Definitions.RuleCategory
        Select Case kind
            Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection, Definitions.RuleKind.SolutionBuildPlatformNameCollection,
                 Definitions.RuleKind.SolutionFolderCollection, Definitions.RuleKind.ProjectCollection,
                 Definitions.RuleKind.ProjectBuildConfigurationNameCollection, Definitions.RuleKind.ProjectBuildPlatformNameCollection,
                 Definitions.RuleKind.ProjectBuildConfigurationCollection, Definitions.RuleKind.ReferenceCollection,
                 Definitions.RuleKind.FileCollection, Definitions.RuleKind.ProjectFolderCollection,
                 Definitions.RuleKind.ControlCollection, Definitions.RuleKind.ParameterCollection
                result = Definitions.RuleCategory.Collection

            Case Definitions.RuleKind.AnyItemProperties, Definitions.RuleKind.VisualStudioProperties, Definitions.RuleKind.SolutionProperties,
                 Definitions.RuleKind.SolutionBuildConfigurationName, Definitions.RuleKind.SolutionBuildPlatformName,
                 Definitions.RuleKind.SolutionFolderProperties, Definitions.RuleKind.ProjectProperties,
                 Definitions.RuleKind.ProjectBuildConfigurationName, Definitions.RuleKind.ProjectBuildPlatformName,
                 Definitions.RuleKind.ProjectBuildConfigurationProperties, Definitions.RuleKind.ReferenceProperties,
                 Definitions.RuleKind.FileProperties, Definitions.RuleKind.ProjectFolderProperties, Definitions.RuleKind.FormProperties,
                 Definitions.RuleKind.ControlProperties, Definitions.RuleKind.SpecificControlProperties, Definitions.RuleKind.CodeElementProperties,
                 Definitions.RuleKind.NamespaceProperties, Definitions.RuleKind.ClassProperties, Definitions.RuleKind.ModuleProperties,
                 Definitions.RuleKind.StructProperties, Definitions.RuleKind.EnumProperties, Definitions.RuleKind.EnumItemProperties,
                 Definitions.RuleKind.DelegateProperties, Definitions.RuleKind.InterfaceProperties, Definitions.RuleKind.EventProperties,
                 Definitions.RuleKind.PropertyProperties, Definitions.RuleKind.MethodProperties, Definitions.RuleKind.ClassConstantProperties,
                 Definitions.RuleKind.ClassFieldProperties, Definitions.RuleKind.ModuleConstantProperties, Definitions.RuleKind.ModuleFieldProperties,
                 Definitions.RuleKind.StructConstantProperties, Definitions.RuleKind.StructFieldProperties, Definitions.RuleKind.MethodConstantProperties,
                 Definitions.RuleKind.MethodVariableProperties, Definitions.RuleKind.ParameterProperties, Definitions.RuleKind.AttributeProperties,
                 Definitions.RuleKind.ParentCodeElementProperties, Definitions.RuleKind.ParameterCollectionParentCodeElementProperties,
                 Definitions.RuleKind.ContainerControlProperties, Definitions.RuleKind.ParentFormProperties, Definitions.RuleKind.ParentUserControlProperties
                result = Definitions.RuleCategory.Item

            Case Else
                result = Definitions.RuleCategory.None
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the stored text for a member role. Several texts differ from the role names:
    ''' MethodWithReturnValue for Function, DeclareMethodWithoutReturnValue for DeclareSub and
    ''' EventRaiseEvent for EventRaise. Unmapped roles, including None, give Nothing. Conditions
    ''' built from AddMethodKindProperty's list compare against these texts.
    ''' </summary>
    Friend Shared Function GetMethodKindName(ByVal memberKind As AddInSupport.MemberRole) As String
        Dim result As String = Nothing
        Select Case memberKind
            Case AddInSupport.MemberRole.Sub
                result = "MethodWithoutReturnValue"
            Case AddInSupport.MemberRole.Function
                result = "MethodWithReturnValue"
            Case AddInSupport.MemberRole.Property
                result = "Property"
            Case AddInSupport.MemberRole.Constructor
                result = "Constructor"
            Case AddInSupport.MemberRole.Destructor
                result = "Destructor"
            Case AddInSupport.MemberRole.PropertyGet
                result = "PropertyGet"
            Case AddInSupport.MemberRole.PropertyLet
                result = "PropertyLet"
            Case AddInSupport.MemberRole.PropertySet
                result = "PropertySet"
            Case AddInSupport.MemberRole.Operator
                result = "Operator"
            Case AddInSupport.MemberRole.Event
                result = "Event"
            Case AddInSupport.MemberRole.EventAdd
                result = "EventAdd"
            Case AddInSupport.MemberRole.EventRemove
                result = "EventRemove"
            Case AddInSupport.MemberRole.DllImportMethodWithoutReturnValue
                result = "DllImportMethodWithoutReturnValue"
            Case AddInSupport.MemberRole.DllImportMethodWithReturnValue
                result = "DllImportMethodWithReturnValue"
            Case AddInSupport.MemberRole.DeclareSub
                result = "DeclareMethodWithoutReturnValue"
            Case AddInSupport.MemberRole.DeclareFunction
                result = "DeclareMethodWithReturnValue"
            Case AddInSupport.MemberRole.EventRaise
                result = "EventRaiseEvent"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Gives each kind its stable text form. ParseRuleKind inverts it exactly, so
    ''' GetRuleKindResource(ParseRuleKind(text)) returns text for every listed name. Unlisted kinds,
    ''' including None, give an empty string, which ParseRuleKind maps back to None.
    ''' </summary>
    Friend Shared Function GetRuleKindResource(ByVal kind As Definitions.RuleKind) As String
        Dim result As String
        Select Case kind
            Case Definitions.RuleKind.AnyItemProperties
                result = cAnyItemPropertiesCollection
            Case Definitions.RuleKind.VisualStudioProperties
                result = cVSPropertiesCollection
            Case Definitions.RuleKind.SolutionProperties
                result = cSolutionPropertiesCollection
            Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection
                result = cSolutionBuildConfigurationNameCollection
            Case Definitions.RuleKind.SolutionBuildConfigurationName
                result = cSolutionBuildConfigurationNameProperties
            Case Definitions.RuleKind.SolutionBuildPlatformNameCollection
                result = cSolutionBuildPlatformNameCollection
            Case Definitions.RuleKind.SolutionBuildPlatformName
                result = cSolutionBuildPlatformNameProperties
            Case Definitions.RuleKind.SolutionFolderCollection
                result = cSolutionFolderCollection
            Case Definitions.RuleKind.SolutionFolderProperties
                result = cSolutionFolderProperties
            Case Definitions.RuleKind.ProjectCollection
                result = cProjectCollection
            Case Definitions.RuleKind.ProjectProperties
                result = cProjectProperties
            Case Definitions.RuleKind.ProjectBuildConfigurationNameCollection
                result = cProjectBuildConfigurationNameCollection
            Case Definitions.RuleKind.ProjectBuildConfigurationName
                result = cProjectBuildConfigurationNameProperties
            Case Definitions.RuleKind.ProjectBuildPlatformNameCollection
                result = cProjectBuildPlatformNameCollection
            Case Definitions.RuleKind.ProjectBuildPlatformName
                result = cProjectBuildPlatformNameProperties
            Case Definitions.RuleKind.ProjectBuildConfigurationCollection
                result = cProjectBuildConfigurationCollection
            Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                result = cProjectBuildConfigurationProperties
            Case Definitions.RuleKind.ReferenceCollection
                result = cReferenceCollection
            Case Definitions.RuleKind.ReferenceProperties
                result = cReferenceProperties
            Case Definitions.RuleKind.FileCollection
                result = cFileCollection
            Case Definitions.RuleKind.FileProperties
                result = cFileProperties
            Case Definitions.RuleKind.ProjectFolderCollection
                result = cProjectFolderCollection
            Case Definitions.RuleKind.ProjectFolderProperties
                result = cProjectFolderProperties
            Case Definitions.RuleKind.FormProperties
                result = cFormProperties
            Case Definitions.RuleKind.ControlCollection
                result = cControlCollection
            Case Definitions.RuleKind.ControlProperties
                result = cControlProperties
            Case Definitions.RuleKind.SpecificControlProperties
                result = cSpecificControlProperties
            Case Definitions.RuleKind.CodeElementProperties
                result = cCodeElementProperties
            Case Definitions.RuleKind.NamespaceProperties
                result = cNamespaceProperties
            Case Definitions.RuleKind.ClassProperties
                result = cClassProperties
            Case Definitions.RuleKind.ModuleProperties
                result = cModuleProperties
            Case Definitions.RuleKind.StructProperties
                result = cStructProperties
            Case Definitions.RuleKind.EnumProperties
                result = cEnumProperties
            Case Definitions.RuleKind.EnumItemProperties
                result = cEnumItemProperties
            Case Definitions.RuleKind.DelegateProperties
                result = cDelegateProperties
            Case Definitions.RuleKind.InterfaceProperties
                result = cInterfaceProperties
            Case Definitions.RuleKind.EventProperties
                result = cEventProperties
            Case Definitions.RuleKind.PropertyProperties
                result = cPropertyProperties
            Case Definitions.RuleKind.MethodProperties
                result = cMethodProperties
            Case Definitions.RuleKind.ClassConstantProperties
                result = cClassConstantProperties
            Case Definitions.RuleKind.ClassFieldProperties
                result = cClassFieldProperties
            Case Definitions.RuleKind.ModuleConstantProperties
                result = cModuleConstantProperties
            Case Definitions.RuleKind.ModuleFieldProperties
                result = cModuleFieldProperties
            Case Definitions.RuleKind.StructConstantProperties
                result = cStructConstantProperties
            Case Definitions.RuleKind.StructFieldProperties
                result = cStructFieldProperties
            Case Definitions.RuleKind.MethodConstantProperties
                result = cMethodConstantProperties
            Case Definitions.RuleKind.MethodVariableProperties
                result = cMethodVariableProperties
            Case Definitions.RuleKind.ParameterCollection
                result = cParameterCollection
            Case Definitions.RuleKind.ParameterProperties
                result = cParameterProperties
            Case Definitions.RuleKind.AttributeProperties
                result = cAttributeProperties
            Case Definitions.RuleKind.ParentCodeElementProperties
                result = cParentCodeElementProperties
            Case Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
                result = cParameterCollectionParentCodeElementProperties
            Case Definitions.RuleKind.ContainerControlProperties
                result = cContainerControlProperties
            Case Definitions.RuleKind.ParentFormProperties
                result = cParentFormProperties
            Case Definitions.RuleKind.ParentUserControlProperties
                result = cParentUserControlProperties
            Case Else
                result = ""
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Unknown or empty text becomes RuleKind.None. A missing Kind element, which ReadProperties
    ''' reads with an empty default, ends up here as well.
    ''' </summary>
    Friend Shared Function ParseRuleKind(ByVal text As String) As Definitions.RuleKind
        Dim result As Definitions.RuleKind
        Select Case text
            Case cAnyItemPropertiesCollection
                result = Definitions.RuleKind.AnyItemProperties
            Case cVSPropertiesCollection
                result = Definitions.RuleKind.VisualStudioProperties
            Case cSolutionPropertiesCollection
                result = Definitions.RuleKind.SolutionProperties
            Case cSolutionBuildConfigurationNameCollection
                result = Definitions.RuleKind.SolutionBuildConfigurationNameCollection
            Case cSolutionBuildConfigurationNameProperties
                result = Definitions.RuleKind.SolutionBuildConfigurationName
            Case cSolutionBuildPlatformNameCollection
                result = Definitions.RuleKind.SolutionBuildPlatformNameCollection
            Case cSolutionBuildPlatformNameProperties
                result = Definitions.RuleKind.SolutionBuildPlatformName
            Case cSolutionFolderCollection
                result = Definitions.RuleKind.SolutionFolderCollection
            Case cSolutionFolderProperties
                result = Definitions.RuleKind.SolutionFolderProperties
            Case cProjectCollection
                result = Definitions.RuleKind.ProjectCollection
            Case cProjectProperties
                result = Definitions.RuleKind.ProjectProperties
            Case cProjectBuildConfigurationNameCollection
                result = Definitions.RuleKind.ProjectBuildConfigurationNameCollection
            Case cProjectBuildConfigurationNameProperties
                result = Definitions.RuleKind.ProjectBuildConfigurationName
            Case cProjectBuildPlatformNameCollection
                result = Definitions.RuleKind.ProjectBuildPlatformNameCollection
            Case cProjectBuildPlatformNameProperties
                result = Definitions.RuleKind.ProjectBuildPlatformName
            Case cProjectBuildConfigurationCollection
                result = Definitions.RuleKind.ProjectBuildConfigurationCollection
            Case cProjectBuildConfigurationProperties
                result = Definitions.RuleKind.ProjectBuildConfigurationProperties
            Case cReferenceCollection
                result = Definitions.RuleKind.ReferenceCollection
            Case cReferenceProperties
                result = Definitions.RuleKind.ReferenceProperties
            Case cFileCollection
                result = Definitions.RuleKind.FileCollection
            Case cFileProperties
                result = Definitions.RuleKind.FileProperties
            Case cProjectFolderCollection
                result = Definitions.RuleKind.ProjectFolderCollection
            Case cProjectFolderProperties
                result = Definitions.RuleKind.ProjectFolderProperties
            Case cFormProperties
                result = Definitions.RuleKind.FormProperties
            Case cControlCollection
                result = Definitions.RuleKind.ControlCollection
            Case cControlProperties
                result = Definitions.RuleKind.ControlProperties
            Case cSpecificControlProperties
                result = Definitions.RuleKind.SpecificControlProperties
            Case cCodeElementProperties
                result = Definitions.RuleKind.CodeElementProperties
            Case cNamespaceProperties
                result = Definitions.RuleKind.NamespaceProperties
            Case cClassProperties
                result = Definitions.RuleKind.ClassProperties
            Case cModuleProperties
                result = Definitions.RuleKind.ModuleProperties
            Case cStructProperties
                result = Definitions.RuleKind.StructProperties
            Case cEnumProperties
                result = Definitions.RuleKind.EnumProperties
            Case cEnumItemProperties
                result = Definitions.RuleKind.EnumItemProperties
            Case cDelegateProperties
                result = Definitions.RuleKind.DelegateProperties
            Case cInterfaceProperties
                result = Definitions.RuleKind.InterfaceProperties
            Case cEventProperties
                result = Definitions.RuleKind.EventProperties
            Case cPropertyProperties
                result = Definitions.RuleKind.PropertyProperties
            Case cMethodProperties
                result = Definitions.RuleKind.MethodProperties
            Case cClassConstantProperties
                result = Definitions.RuleKind.ClassConstantProperties
            Case cClassFieldProperties
                result = Definitions.RuleKind.ClassFieldProperties
            Case cModuleConstantProperties
                result = Definitions.RuleKind.ModuleConstantProperties
            Case cModuleFieldProperties
                result = Definitions.RuleKind.ModuleFieldProperties
            Case cStructConstantProperties
                result = Definitions.RuleKind.StructConstantProperties
            Case cStructFieldProperties
                result = Definitions.RuleKind.StructFieldProperties
            Case cMethodConstantProperties
                result = Definitions.RuleKind.MethodConstantProperties
            Case cMethodVariableProperties
                result = Definitions.RuleKind.MethodVariableProperties
            Case cParameterCollection
                result = Definitions.RuleKind.ParameterCollection
            Case cParameterProperties
                result = Definitions.RuleKind.ParameterProperties
            Case cAttributeProperties
                result = Definitions.RuleKind.AttributeProperties
            Case cParentCodeElementProperties
                result = Definitions.RuleKind.ParentCodeElementProperties
            Case cParameterCollectionParentCodeElementProperties
                result = Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
            Case cContainerControlProperties
                result = Definitions.RuleKind.ContainerControlProperties
            Case cParentFormProperties
                result = Definitions.RuleKind.ParentFormProperties
            Case cParentUserControlProperties
                result = Definitions.RuleKind.ParentUserControlProperties
            Case Else
                result = Definitions.RuleKind.None
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Gets the properties that a rule of the given kind can check
    ''' </summary>
    Friend Shared Function GetRuleProperties(ByVal host As AddInHost, ByVal kind As Definitions.RuleKind, ByVal assemblyName As String, ByVal typeFullName As String) As List(Of PropertyItem)
        ' Builds a new list on every call. Single-item kinds list their own readable properties.
        ' The parent and container kinds return the list of the kind they read from. Every other
        ' kind, which covers the collection kinds and None, offers only an Int32 Count. The paths
        ' chosen here must be ones GetRuleValue and its helpers recognise, since an unrecognised
        ' path reads as Nothing.
        Dim result As New List(Of PropertyItem)
        Select Case kind
            Case Definitions.RuleKind.AnyItemProperties
                AddAnyItemProperties(host, result)
            Case Definitions.RuleKind.VisualStudioProperties
                AddVisualStudioProperties(host, result)
            Case Definitions.RuleKind.SolutionProperties
                AddSolutionProperties(host, result)
            Case Definitions.RuleKind.SolutionBuildConfigurationName
                AddConfigurationNameProperties(host, result)
            Case Definitions.RuleKind.SolutionBuildPlatformName
                AddPlatformNameProperties(host, result)
            Case Definitions.RuleKind.SolutionFolderProperties
                AddSolutionFolderProperties(host, result)
            Case Definitions.RuleKind.ProjectProperties
                AddProjectProperties(host, result)
            Case Definitions.RuleKind.ProjectBuildConfigurationName
                AddConfigurationNameProperties(host, result)
            Case Definitions.RuleKind.ProjectBuildPlatformName
                AddPlatformNameProperties(host, result)
            Case Definitions.RuleKind.ProjectBuildConfigurationProperties
                AddProjectConfigurationProperties(host, result)
            Case Definitions.RuleKind.ReferenceProperties
                AddReferenceProperties(host, result)
            Case Definitions.RuleKind.FileProperties
                AddFileProperties(host, result)
            Case Definitions.RuleKind.ProjectFolderProperties
                AddProjectFolderProperties(host, result)
            Case Definitions.RuleKind.FormProperties
                AddFormProperties(host, result)
            Case Definitions.RuleKind.ControlProperties
                AddControlProperties(host, result)
            Case Definitions.RuleKind.SpecificControlProperties
                ' SpecificControlProperties needs the stored assembly and type name to list the
                ' control's own properties. If either cannot be found, the returned list is empty.
                AddSpecificControlProperties(host, result, assemblyName, typeFullName)

            Case Definitions.RuleKind.CodeElementProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsSharedProperty, cElementIsSharedProperty, "", AddInSupport.PropertyKind.Boolean)
                AddCodeElementKindProperty(host, result)
                AddProperty(host, result, cElementIsCodeTypeProperty, cElementIsCodeTypeProperty, "", AddInSupport.PropertyKind.Boolean)

            Case Definitions.RuleKind.NamespaceProperties
                AddCommonElementProperties(host, result)

            Case Definitions.RuleKind.ClassProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)
                ' ClassKind, IsAbstract and InheritanceKind are not shared element names, so they
                ' are read by reflection on the underlying element. The enum-typed ones get
                ' integer choices from GetEnumValues.
                AddEnumProperty(host, result, cElementClassKindProperty, cElementClassKindProperty, "", GetType(EnvDTE80.vsCMClassKind), Definitions.ItemAccess.AllowNone, "TextNone")
                AddProperty(host, result, cElementIsAbstractProperty, cElementIsAbstractProperty, "", AddInSupport.PropertyKind.Boolean)
                AddEnumProperty(host, result, cElementInheritanceKindProperty, cElementInheritanceKindProperty, "", GetType(EnvDTE80.vsCMInheritanceKind), Definitions.ItemAccess.AllowNone, "TextNone")

            Case Definitions.RuleKind.ModuleProperties, Definitions.RuleKind.StructProperties, Definitions.RuleKind.EnumProperties,
                 Definitions.RuleKind.ClassConstantProperties, Definitions.RuleKind.ModuleConstantProperties, Definitions.RuleKind.StructConstantProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)

            Case Definitions.RuleKind.EnumItemProperties
                AddCommonElementProperties(host, result)

            Case Definitions.RuleKind.DelegateProperties, Definitions.RuleKind.InterfaceProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)

            Case Definitions.RuleKind.EventProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsSharedProperty, cElementIsSharedProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsPropertyStyleEventProperty, cElementIsPropertyStyleEventProperty, "", AddInSupport.PropertyKind.Boolean)
                AddEnumProperty(host, result, cElementOverrideKindProperty, cElementOverrideKindProperty, "", GetType(EnvDTE80.vsCMOverrideKind), Definitions.ItemAccess.AllowNone, "TextNone")

            Case Definitions.RuleKind.PropertyProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsSharedProperty, cElementIsSharedProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsDefaultProperty, cElementIsDefaultProperty, "", AddInSupport.PropertyKind.Boolean)
                AddEnumProperty(host, result, cElementOverrideKindProperty, cElementOverrideKindProperty, "", GetType(EnvDTE80.vsCMOverrideKind), Definitions.ItemAccess.AllowNone, "TextNone")
                AddEnumProperty(host, result, cElementReadWriteProperty, cElementReadWriteProperty, "", GetType(EnvDTE80.vsCMPropertyKind), Definitions.ItemAccess.AllowNone, "TextNone")

            Case Definitions.RuleKind.MethodProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsSharedProperty, cElementIsSharedProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementCanOverrideProperty, cElementCanOverrideProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsOverloadedProperty, cElementIsOverloadedProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementMustImplementProperty, cElementMustImplementProperty, "", AddInSupport.PropertyKind.Boolean)
                AddMethodKindProperty(host, result)
                AddEnumProperty(host, result, cElementOverrideKindProperty, cElementOverrideKindProperty, "", GetType(EnvDTE80.vsCMOverrideKind), Definitions.ItemAccess.AllowNone, "TextNone")

            Case Definitions.RuleKind.ClassFieldProperties, Definitions.RuleKind.ModuleFieldProperties, Definitions.RuleKind.StructFieldProperties
                AddCommonElementProperties(host, result)
                AddAccessProperty(host, cElementAccessProperty, result)
                AddProperty(host, result, cElementDocCommentProperty, cElementDocCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementCommentProperty, cElementCommentProperty, "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, cElementIsGenericProperty, cElementIsGenericProperty, "", AddInSupport.PropertyKind.Boolean)
                AddProperty(host, result, cElementIsSharedProperty, cElementIsSharedProperty, "", AddInSupport.PropertyKind.Boolean)

            Case Definitions.RuleKind.MethodConstantProperties, Definitions.RuleKind.MethodVariableProperties
                AddCommonElementProperties(host, result)

            Case Definitions.RuleKind.ParameterProperties
                AddCommonElementProperties(host, result)
                AddProperty(host, result, "DefaultValue", "DefaultValue", "", AddInSupport.PropertyKind.String)
                AddEnumProperty(host, result, "ParameterKind", "ParameterKind", "", GetType(EnvDTE80.vsCMParameterKind), Definitions.ItemAccess.AllowNone, "TextNone")

            Case Definitions.RuleKind.AttributeProperties
                AddCommonElementProperties(host, result)
                AddProperty(host, result, "Target", "Target", "", AddInSupport.PropertyKind.String)
                AddProperty(host, result, "Value", "Value", "", AddInSupport.PropertyKind.String)

            Case Definitions.RuleKind.ParentCodeElementProperties, Definitions.RuleKind.ParameterCollectionParentCodeElementProperties
                ' These kinds reuse the property list of the kind they read from.
                ' CodeElementProperties offers exactly the thirteen shared names, which are the
                ' only ones the parent code element kinds can answer.
                result = GetRuleProperties(host, Definitions.RuleKind.CodeElementProperties, assemblyName, typeFullName)
            Case Definitions.RuleKind.ContainerControlProperties
                result = GetRuleProperties(host, Definitions.RuleKind.ControlProperties, assemblyName, typeFullName)
            Case Definitions.RuleKind.ParentFormProperties
                result = GetRuleProperties(host, Definitions.RuleKind.FormProperties, assemblyName, typeFullName)
            Case Definitions.RuleKind.ParentUserControlProperties
                result = GetRuleProperties(host, Definitions.RuleKind.ControlProperties, assemblyName, typeFullName)

            Case Else
                ' Collection kinds, and any kind not listed above, can only test how many items
                ' they hold.
                AddProperty(host, result, "Count", "Count", "", AddInSupport.PropertyKind.Int32)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Boolean properties get False and True as their choices. Every property added through this
    ''' overload is Required and uses the TextNone label.
    ''' </summary>
    Private Shared Sub AddProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal name As String, ByVal path As String, ByVal description As String, ByVal kind As AddInSupport.PropertyKind)
        Dim values As List(Of NameValuePair) = Nothing
        If kind = AddInSupport.PropertyKind.Boolean Then
            values = New List(Of NameValuePair)
            AddValue(values, "False", False)
            AddValue(values, "True", True)
        End If
        AddProperty(host, properties, name, path, description, kind, values, Definitions.ItemAccess.Required, "TextNone")
    End Sub

    ''' <summary>
    ''' A display name of Name is shown as (Name), while its path stays Name. For example, when
    ''' AddTypeProperties finds a Control property called Name, it is listed as (Name) with path
    ''' Name.
    ''' </summary>
    Private Shared Sub AddProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal name As String, ByVal path As String, ByVal description As String, ByVal kind As AddInSupport.PropertyKind, ByVal values As List(Of NameValuePair), ByVal access As Definitions.ItemAccess, ByVal noneText As String)
        If name = cNameProperty Then
            name = "(Name)"
        End If
        Dim item As New PropertyItem(name, path, description, kind, values, access, noneText)
        properties.Add(item)
    End Sub

    ''' <summary>
    ''' An enum with exactly two members is offered as a Boolean-kind property that still carries
    ''' the two members' integer values as choices; larger enums stay Enum. For example, an enum
    ''' whose members have values 0 and 1 becomes Boolean with those two entries.
    ''' </summary>
    Private Shared Sub AddEnumProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal name As String, ByVal path As String, ByVal description As String, ByVal enumType As Type, ByVal access As Definitions.ItemAccess, ByVal noneText As String)
        Dim values As List(Of NameValuePair) = GetEnumValues(enumType)
        Dim kind As AddInSupport.PropertyKind
        If values.Count = 2 Then
            kind = AddInSupport.PropertyKind.Boolean
        Else
            kind = AddInSupport.PropertyKind.Enum
        End If
        AddProperty(host, properties, name, path, description, kind, values, access, noneText)
    End Sub

    Private Shared Sub AddFlagsEnumProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal name As String, ByVal path As String, ByVal description As String, ByVal enumType As Type, ByVal access As Definitions.ItemAccess, ByVal noneText As String)
        Dim values As List(Of NameValuePair) = GetEnumValues(enumType)
        AddProperty(host, properties, name, path, description, AddInSupport.PropertyKind.FlagsEnum, values, access, noneText)
    End Sub

    ''' <summary>
    ''' Lists the kinds that an AnyItemProperties rule can test with its Kind condition. It walks
    ''' the RuleKind fields by reflection and skips None, AnyItemProperties, VisualStudioProperties
    ''' and SpecificControlProperties. It then asks the filter whether to exclude each remaining
    ''' kind, and adds the ones kept with their display text as label and their resource name as
    ''' value. The property's path is RuleKind, which GetRuleValue answers with the resource name of
    ''' the kind being evaluated.
    ''' </summary>
    Private Shared Sub AddRuleKindProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal filter As RuleKindFilter)
        Dim excluded As Boolean
        Dim values As New List(Of NameValuePair)
        Dim fields() As FieldInfo
        Dim kind As Definitions.RuleKind
        Dim instance As Object
        Dim enumType As Type = GetType(Definitions.RuleKind)

        ' The instance is only an argument for FieldInfo.GetValue, which ignores it for the static
        ' enum members. The IsSpecialName check skips the value__ instance field that every enum
        ' has.
        instance = Activator.CreateInstance(enumType)
        fields = enumType.GetFields()
        If fields IsNot Nothing Then
            Dim fieldValue As Object
            Dim text As String
            Dim resource As String
            For Each field As FieldInfo In fields
                If field.IsSpecialName Then
                    Continue For
                End If
                fieldValue = field.GetValue(instance)
                kind = CType(CInt(fieldValue), Definitions.RuleKind)
                If kind <> Definitions.RuleKind.None AndAlso kind <> Definitions.RuleKind.AnyItemProperties AndAlso kind <> Definitions.RuleKind.VisualStudioProperties AndAlso kind <> Definitions.RuleKind.SpecificControlProperties Then
                    excluded = filter.Invoke(kind)
                    If Not excluded Then
                        resource = GetRuleKindResource(kind)
                        text = GetTextRuleName(host, kind)
                        ' Kinds without a display name are left out, and a resource name already
                        ' in the list is not added a second time.
                        If text <> "" AndAlso Not values.Exists(Function(pair) resource.Equals(pair.Value)) Then
                            AddValue(values, text, resource)
                        End If
                    End If
                End If
            Next
        End If
        AddProperty(host, properties, "Kind", cRuleKindPathProperty, "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.Required, "TextNone")
    End Sub

    ''' <summary>
    ''' Offers the code element kinds as choices, each valued with GetElementKindName's text so it
    ''' compares with what GetCodeElementValue returns for CodeElementKind. Other is left out, kinds
    ''' with no display text are skipped, and a repeated value is added only once.
    ''' </summary>
    Private Shared Sub AddCodeElementKindProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        Dim fields() As FieldInfo
        Dim kind As AddInSupport.DeclarationKind
        Dim instance As Object
        Dim enumType As Type = GetType(AddInSupport.DeclarationKind)

        instance = Activator.CreateInstance(enumType)
        fields = enumType.GetFields()
        If fields IsNot Nothing Then
            Dim fieldValue As Object
            Dim text As String
            Dim resource As String
            For Each field As FieldInfo In fields
                If field.IsSpecialName Then
                    Continue For
                End If
                fieldValue = field.GetValue(instance)
                kind = CType(CInt(fieldValue), AddInSupport.DeclarationKind)
                If kind <> AddInSupport.DeclarationKind.Other Then
                    resource = CodeModelItem.GetElementKindName(kind)
                    text = CodeModelItem.GetKindText(host, kind, ExecutionFlags.Option1, AddInSupport.MemberRole.None)
                    If text <> "" AndAlso Not values.Exists(Function(pair) resource.Equals(pair.Value)) Then
                        AddValue(values, text, resource)
                    End If
                End If
            Next
        End If
        AddProperty(host, properties, "Kind", cElementKindProperty, "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.Required, "TextNone")
    End Sub

    ''' <summary>
    ''' With the IsRuleKindExcluded filter, the Kind choices are the single-item kinds other than
    ''' the parent and container kinds.
    ''' </summary>
    Private Shared Sub AddAnyItemProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddRuleKindProperty(host, properties, New RuleKindFilter(AddressOf IsRuleKindExcluded))
    End Sub

    ''' <summary>
    ''' The Version choices are version strings compared with the Version property read from the DTE
    ''' object. File Name and Folder both read FullName and are split by ConvertValue.
    ''' </summary>
    Private Shared Sub AddVisualStudioProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        AddValue(values, "Visual Studio 2005", "8.0")
        AddValue(values, "Visual Studio 2008", "9.0")
        AddValue(values, "Visual Studio 2010", "10.0")
        AddValue(values, "Visual Studio 2012", "11.0")
        AddProperty(host, properties, "Version", "Version", "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.Required, "TextNone")
        AddProperty(host, properties, "Edition", "Edition", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "File Name", cElementFullNameProperty, "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "Folder", cElementFullNameProperty, "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "LocaleId", "LocaleID", "", AddInSupport.PropertyKind.Int32)
    End Sub

    Private Shared Sub AddSolutionProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(Name)", "Properties.Item(""Name"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "File Name", "Properties.Item(""Path"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "Folder", "Properties.Item(""Path"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, cDescriptionProperty, "Properties.Item(""Description"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "ActiveConfig", "Properties.Item(""ActiveConfig"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "StartupProject", "Properties.Item(""StartupProject"").Value", "", AddInSupport.PropertyKind.String)
    End Sub

    Private Shared Sub AddConfigurationNameProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(ConfigurationName)", cNameProperty, "", AddInSupport.PropertyKind.String)
    End Sub

    Private Shared Sub AddPlatformNameProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(PlatformName)", cNameProperty, "", AddInSupport.PropertyKind.String)
    End Sub

    Private Shared Sub AddSolutionFolderProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
    End Sub

    ''' <summary>
    ''' Builds the project list: name, target framework, language and project type first, then the
    ''' reflected ProjectProperties3 properties read through Properties.Item, then OptionInfer and
    ''' the key file type. IsExcludedProjectProperty keeps AssemblyOriginatorKeyFileType out of the
    ''' reflected set, because it is added at the end with its own enum type.
    ''' </summary>
    Private Shared Sub AddProjectProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
        AddTargetFrameworkProperty(host, properties)
        AddProjectLanguageProperty(host, properties)
        AddProjectTypeGuidsProperty(host, properties)
        AddTypeProperties(host, properties, GetType(VSLangProj80.ProjectProperties3), ItemAccessMode.Prefixed, New NameFilter(AddressOf IsExcludedProjectProperty), "")
        AddOptionInferProperty(host, properties)
        AddEnumProperty(host, properties, "AssemblyOriginatorKeyFileType", "Properties.Item(""AssemblyOriginatorKeyFileType"").Value", "", GetType(VSLangProj80._prjOriginatorKeyFileType), Definitions.ItemAccess.AllowNone, "TextNone")
    End Sub

    ''' <summary>
    ''' ConfigurationName and PlatformName are read directly from the configuration object, while
    ''' the reflected ProjectConfigurationProperties3 properties are wrapped in Properties.Item.
    ''' </summary>
    Private Shared Sub AddProjectConfigurationProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(ConfigurationName)", "ConfigurationName", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "(PlatformName)", "PlatformName", "", AddInSupport.PropertyKind.String)
        AddTypeProperties(host, properties, GetType(VSLangProj80.ProjectConfigurationProperties3), ItemAccessMode.Prefixed, New NameFilter(AddressOf IsExcludedConfigurationProperty), "")
    End Sub

    ''' <summary>
    ''' Reference properties are read directly from the reference object under their reflected
    ''' names, without the Properties.Item wrapper, and ExtenderCATID and RefType are left out.
    ''' </summary>
    Private Shared Sub AddReferenceProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddTypeProperties(host, properties, GetType(VSLangProj80.Reference3), ItemAccessMode.Direct, New NameFilter(AddressOf IsExcludedReferenceProperty), "")
    End Sub

    ''' <summary>
    ''' File rules get the language of the file's code model, the Properties.Item values, and Code
    ''' and CodeLineCount, which TryGetItemValue answers from the document.
    ''' </summary>
    Private Shared Sub AddFileProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddFileLanguageProperty(host, properties)
        AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "Filesize", "Properties.Item(""Filesize"").Value", "", AddInSupport.PropertyKind.UInt32)
        AddProperty(host, properties, "HTMLTitle", "Properties.Item(""HTMLTitle"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "Author", "Properties.Item(""Author"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "DateCreated", "Properties.Item(""DateCreated"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "DateModified", "Properties.Item(""DateModified"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "ModifiedBy", "Properties.Item(""ModifiedBy"").Value", "", AddInSupport.PropertyKind.String)
        AddEnumProperty(host, properties, "BuildAction", "Properties.Item(""BuildAction"").Value", "", GetType(VSLangProj.prjBuildAction), Definitions.ItemAccess.AllowNone, "TextNone")
        AddProperty(host, properties, "CustomTool", "Properties.Item(""CustomTool"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "CustomToolNamespace", "Properties.Item(""CustomToolNamespace"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "CustomToolOutput", "Properties.Item(""CustomToolOutput"").Value", "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, "IsCustomToolOutput", "Properties.Item(""IsCustomToolOutput"").Value", "", AddInSupport.PropertyKind.Boolean)
        AddProperty(host, properties, "IsDependentFile", "Properties.Item(""IsDependentFile"").Value", "", AddInSupport.PropertyKind.Boolean)
        AddProperty(host, properties, "IsLink", "Properties.Item(""IsLink"").Value", "", AddInSupport.PropertyKind.Boolean)
        AddProperty(host, properties, "IsDesignTimeBuildInput", "Properties.Item(""IsDesignTimeBuildInput"").Value", "", AddInSupport.PropertyKind.Boolean)
        AddEnumProperty(host, properties, "CopyToOutputDirectory", "Properties.Item(""CopyToOutputDirectory"").Value", "", GetType(VSLangProj80.__COPYTOOUTPUTSTATE), Definitions.ItemAccess.AllowNone, "TextNone")
        AddCodeProperties(host, properties)
    End Sub

    Private Shared Sub AddProjectFolderProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
    End Sub

    ''' <summary>
    ''' The form and control lists come from the Windows Forms base types with no filter, so a
    ''' property named Name appears as (Name) through AddProperty. ControlProperties also adds
    ''' Modifiers, whose path Access is answered by TryGetControlValue.
    ''' </summary>
    Private Shared Sub AddFormProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddTypeProperties(host, properties, GetType(System.Windows.Forms.Form), ItemAccessMode.Direct, Nothing, "")
    End Sub

    Private Shared Sub AddControlProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddTypeProperties(host, properties, GetType(System.Windows.Forms.Control), ItemAccessMode.Direct, Nothing, "")
        AddAccessProperty(host, "Modifiers", properties)
    End Sub

    ''' <summary>
    ''' Loads the configured assembly and looks up the type without throwing and ignoring case; if
    ''' either is missing, nothing is added. (Name) is added by hand, and IsNameProperty filters out
    ''' the reflected Name so the property does not appear twice.
    ''' </summary>
    Private Shared Sub AddSpecificControlProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal assemblyName As String, ByVal typeFullName As String)
        Dim controlAssembly As [Assembly] = AssemblyScanner.LoadAssemblyByName(assemblyName)
        If controlAssembly IsNot Nothing Then
            Dim controlType As Type = controlAssembly.GetType(typeFullName, False, True)
            If controlType IsNot Nothing Then
                AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
                AddTypeProperties(host, properties, controlType, ItemAccessMode.Direct, New NameFilter(AddressOf IsNameProperty), "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every code kind starts from these six properties, and all of them are among the thirteen
    ''' shared names that GetCodeElementValue answers.
    ''' </summary>
    Private Shared Sub AddCommonElementProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, "(Name)", cNameProperty, "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, cElementNameLengthProperty, cElementNameLengthProperty, "", AddInSupport.PropertyKind.Int32)
        AddProperty(host, properties, cElementFullNameProperty, cElementFullNameProperty, "", AddInSupport.PropertyKind.String)
        AddCodeProperties(host, properties)
        AddProperty(host, properties, cElementDeclarationProperty, cElementDeclarationProperty, "", AddInSupport.PropertyKind.String)
    End Sub

    ''' <summary>
    ''' Adds the public properties of a type
    ''' </summary>
    Private Shared Sub AddTypeProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal targetType As Type, ByVal accessMode As ItemAccessMode, ByVal filter As NameFilter, Optional ByVal prefix As String = "")
        ' For each descriptor the filter does not exclude, decides name, path and kind. Top-level
        ' properties use their own name as path, wrapped as Properties.Item(...).Value in Prefixed
        ' mode, while sub-properties are named and pathed prefix.name. Types that GetPropertyKind
        ' does not know are expanded one level if IsExpandableType lists them, and dropped
        ' otherwise. Example: Control's Font has kind Unknown but is expandable, so its own
        ' properties are added as Font.Size and so on, and GetPropertyValue walks those paths one
        ' segment at a time.
        Dim descriptors As Dictionary(Of String, PropertyDescriptorItem)
        Dim kind As AddInSupport.PropertyKind
        Dim valueType As Type
        Dim source As ComboSource
        Dim description As String
        Dim name As String
        Dim path As String

        If targetType IsNot Nothing Then
            source = New ComboSource(host, targetType)
            descriptors = source.GetProperties(Definitions.PropertyScope.All, Definitions.PropertyFilter.All, Definitions.NamesMode.Include, Definitions.TabIndexMode.Include, Definitions.ExpansionMode.None)
            If descriptors IsNot Nothing Then
                For Each descriptor As PropertyDescriptorItem In descriptors.Values
                    If filter Is Nothing OrElse Not filter.Invoke(descriptor.Name) Then
                        If prefix <> "" Then
                            path = prefix & "." & descriptor.Name
                            name = path
                        Else
                            path = descriptor.Name
                            name = path
                            If accessMode = ItemAccessMode.Prefixed Then
                                path = "Properties.Item(""" & path & """).Value"
                            End If
                        End If
                        description = descriptor.GetDescription()
                        valueType = descriptor.ValueType()
                        kind = GetPropertyKind(valueType)
                        If kind = AddInSupport.PropertyKind.Unknown Then
                            ' Only one level of sub-properties
                            If prefix = "" Then
                                ' The recursion passes Direct mode and no filter, and its
                                ' non-empty prefix blocks any further level.
                                If IsExpandableType(valueType) Then
                                    AddTypeProperties(host, properties, valueType, ItemAccessMode.Direct, Nothing, name)
                                End If
                            End If
                        ElseIf kind = AddInSupport.PropertyKind.Enum Then
                            AddEnumProperty(host, properties, name, path, description, valueType, Definitions.ItemAccess.AllowNone, "TextNone")
                        ElseIf kind = AddInSupport.PropertyKind.FlagsEnum Then
                            AddFlagsEnumProperty(host, properties, name, path, description, valueType, Definitions.ItemAccess.AllowNone, "TextNone")
                        Else
                            AddProperty(host, properties, name, path, description, kind)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only these five types are expanded into sub-properties. Any other property of unknown kind
    ''' is left out of the list.
    ''' </summary>
    Private Shared Function IsExpandableType(ByVal valueType As Type) As Boolean
        Dim result As Boolean = False
        Select Case valueType.FullName
            Case "System.Windows.Forms.Padding"
                result = True
            Case "System.Drawing.Font"
                result = True
            Case "System.Drawing.Size"
                result = True
            Case "System.Drawing.Point"
                result = True
            Case "System.Windows.Forms.FlatButtonAppearance"
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Maps a type to a property kind by its full name and splits enums into Flags and plain enums.
    ''' Nothing, and any type not listed, gives Unknown.
    ''' </summary>
    Private Shared Function GetPropertyKind(ByVal valueType As Type) As AddInSupport.PropertyKind
        Dim result As AddInSupport.PropertyKind = AddInSupport.PropertyKind.Unknown
        If valueType IsNot Nothing Then
            If valueType.IsEnum Then
                If ReflectionHelper.IsFlagsEnum(valueType) Then
                    result = AddInSupport.PropertyKind.FlagsEnum
                Else
                    result = AddInSupport.PropertyKind.Enum
                End If
            Else
                Dim fullName As String = valueType.FullName
                Select Case fullName
                    Case "System.String"
                        result = AddInSupport.PropertyKind.String
                    Case "System.Byte"
                        result = AddInSupport.PropertyKind.Byte
                    Case "System.SByte"
                        result = AddInSupport.PropertyKind.SByte
                    Case "System.Int16"
                        result = AddInSupport.PropertyKind.Int16
                    Case "System.UInt16"
                        result = AddInSupport.PropertyKind.UInt16
                    Case "System.Int32"
                        result = AddInSupport.PropertyKind.Int32
                    Case "System.UInt32"
                        result = AddInSupport.PropertyKind.UInt32
                    Case "System.Int64"
                        result = AddInSupport.PropertyKind.Int64
                    Case "System.UInt64"
                        result = AddInSupport.PropertyKind.UInt64
                    Case "System.Single"
                        result = AddInSupport.PropertyKind.Single
                    Case "System.Double"
                        result = AddInSupport.PropertyKind.Double
                    Case "System.Decimal"
                        result = AddInSupport.PropertyKind.Decimal
                    Case "System.Boolean"
                        result = AddInSupport.PropertyKind.Boolean
                    Case "System.DateTime"
                        result = AddInSupport.PropertyKind.DateTime
                    Case "System.Drawing.Color"
                        result = AddInSupport.PropertyKind.Color
                End Select
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' The three overloads keep the CLR type of the choice value, Integer, String or Boolean, and
    ''' that typed value is what conditions compare against.
    ''' </summary>
    Private Shared Sub AddValue(ByVal values As List(Of NameValuePair), ByVal name As String, ByVal value As Integer)
        Dim item As New NameValuePair(name, value)
        values.Add(item)
    End Sub

    Private Shared Sub AddValue(ByVal values As List(Of NameValuePair), ByVal name As String, ByVal value As String)
        Dim item As New NameValuePair(name, value)
        values.Add(item)
    End Sub

    Private Shared Sub AddValue(ByVal values As List(Of NameValuePair), ByVal name As String, ByVal value As Boolean)
        Dim item As New NameValuePair(name, value)
        values.Add(item)
    End Sub

    Private Shared Sub AddCodeProperties(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddProperty(host, properties, cElementCodeProperty, cElementCodeProperty, "", AddInSupport.PropertyKind.String)
        AddProperty(host, properties, cElementCodeLineCountProperty, cElementCodeLineCountProperty, "", AddInSupport.PropertyKind.Int32)
    End Sub

    ''' <summary>
    ''' The choice values are the hexadecimal texts that GetTargetFramework produces, not the raw
    ''' numbers from the project.
    ''' </summary>
    Private Shared Sub AddTargetFrameworkProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        AddValue(values, ".NET Framework 2.0", "20000")
        AddValue(values, ".NET Framework 3.0", "30000")
        AddValue(values, ".NET Framework 3.5", "30005")
        AddValue(values, ".NET Framework 4.0", "40000")
        AddProperty(host, properties, cTargetFrameworkProperty, cTargetFrameworkPathProperty, "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.AllowNone, "TextNone")
    End Sub

    ''' <summary>
    ''' OptionInfer is a Boolean-kind property whose choices are the integers 0 and 1, labelled Off
    ''' and On rather than False and True.
    ''' </summary>
    Private Shared Sub AddOptionInferProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        AddValue(values, "Off", 0)
        AddValue(values, "On", 1)
        AddProperty(host, properties, "OptionInfer", "Properties.Item(""OptionInfer"").Value", "", AddInSupport.PropertyKind.Boolean, values, Definitions.ItemAccess.AllowNone, "TextNone")
    End Sub

    Private Shared Sub AddProjectLanguageProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddLanguageProperty(host, properties, "CodeModel.Language")
    End Sub

    Private Shared Sub AddFileLanguageProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        AddLanguageProperty(host, properties, "FileCodeModel.Language")
    End Sub

    ''' <summary>
    ''' Lists the member roles a method rule can test. None, Property, PropertyLet and Event are
    ''' skipped, the values are GetMethodKindName's texts, and roles whose display text is empty are
    ''' left out.
    ''' </summary>
    Private Shared Sub AddMethodKindProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        Dim fields() As FieldInfo
        Dim kind As AddInSupport.MemberRole
        Dim instance As Object
        Dim enumType As Type = GetType(AddInSupport.MemberRole)

        instance = Activator.CreateInstance(enumType)
        fields = enumType.GetFields()
        If fields IsNot Nothing Then
            Dim fieldValue As Object
            Dim text As String
            Dim resource As String
            For Each field As FieldInfo In fields
                If field.IsSpecialName Then
                    Continue For
                End If
                fieldValue = field.GetValue(instance)
                kind = CType(CInt(fieldValue), AddInSupport.MemberRole)
                Select Case kind
                    Case AddInSupport.MemberRole.None, AddInSupport.MemberRole.Property, AddInSupport.MemberRole.PropertyLet, AddInSupport.MemberRole.Event
                        Continue For
                End Select
                resource = GetMethodKindName(kind)
                text = CodeModelItem.GetMemberKindText(host, kind, ExecutionFlags.Option1)
                If text <> "" Then
                    AddValue(values, text, resource)
                End If
            Next
        End If
        AddProperty(host, properties, "MethodKind", "MethodKind", "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.Required, "TextNone")
    End Sub

    ''' <summary>
    ''' Maps the four language flags to display names. Any other flag value, including a combination
    ''' of flags, gives an empty string because each test is an equality.
    ''' </summary>
    Friend Shared Function GetLanguageName(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        If language = ExecutionFlags.Option2 Then
            result = "VB.NET"
        ElseIf language = ExecutionFlags.Option4 Then
            result = "C#"
        ElseIf language = ExecutionFlags.Option16 Then
            result = "Visual C++"
        ElseIf language = ExecutionFlags.Option32 Then
            result = "Managed C++"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gives the GUID string for the same four flags, so AddLanguageProperty can pair each name
    ''' with its GUID. Other values give an empty string.
    ''' </summary>
    Friend Shared Function GetLanguageGuid(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        If language = ExecutionFlags.Option2 Then
            result = "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"
        ElseIf language = ExecutionFlags.Option4 Then
            result = "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"
        ElseIf language = ExecutionFlags.Option16 Then
            result = "{B5E9BD32-6D3E-4B5D-925E-8A43B79820B4}"
        ElseIf language = ExecutionFlags.Option32 Then
            result = "{B5E9BD36-6D3E-4B5D-925E-8A43B79820B4}"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the Language choices for the given code model path, with names as labels and GUID
    ''' strings as values. Conditions therefore compare the Language property's text against these
    ''' GUID strings.
    ''' </summary>
    Private Shared Sub AddLanguageProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem), ByVal path As String)
        Dim values As New List(Of NameValuePair)
        Dim text As String
        Dim languageGuid As String
        Dim languages() As ExecutionFlags = {ExecutionFlags.Option2, ExecutionFlags.Option4, ExecutionFlags.Option16, ExecutionFlags.Option32}

        For Each language As ExecutionFlags In languages
            languageGuid = GetLanguageGuid(language)
            text = GetLanguageName(language)
            AddValue(values, text, languageGuid)
        Next
        AddProperty(host, properties, "Language", path, "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.Required, "TextNone")
    End Sub

    ''' <summary>
    ''' Turns enum members into integer choices with readable names. Underscores are removed from
    ''' both the type name and the member names, and the type name is stripped from the front of
    ''' each member name. For an enum my_Kind with a member my_KindFirst, the label is First. A type
    ''' that is not an enum gives an empty list, and a member value that does not fit in an Integer
    ''' makes CInt throw.
    ''' </summary>
    Private Shared Function GetEnumValues(ByVal enumType As Type) As List(Of NameValuePair)
        Dim result As New List(Of NameValuePair)
        If enumType.IsEnum Then
            Dim fields() As FieldInfo
            Dim value As Integer
            Dim instance As Object
            Dim fieldValue As Object
            Dim fieldName As String
            Dim typeName As String = enumType.Name

            If typeName.IndexOf("_") <> -1 Then
                typeName = typeName.Replace("_", "")
            End If
            instance = Activator.CreateInstance(enumType)
            fields = enumType.GetFields()
            If fields IsNot Nothing Then
                For Each field As FieldInfo In fields
                    If field.IsSpecialName Then
                        Continue For
                    End If
                    fieldName = field.Name
                    If fieldName.IndexOf("_") <> -1 Then
                        fieldName = fieldName.Replace("_", "")
                    End If
                    ' Remove the type name prefix of the member names
                    If fieldName.StartsWith(typeName) Then
                        fieldName = fieldName.Substring(typeName.Length)
                    End If
                    fieldValue = field.GetValue(instance)
                    value = CInt(fieldValue)
                    AddValue(result, fieldName, value)
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Names a project type GUID. A fixed table of upper-case GUIDs is checked first. Any other
    ''' GUID takes the default value of its registry key under keyPath, with a trailing Project or
    ''' ProjectFactory removed, so a registered name of Sample Project becomes Sample. A missing
    ''' value gives the empty default, which the caller skips.
    ''' </summary>
    Private Shared Function GetProjectTypeName(ByVal host As AddInHost, ByVal keyPath As String, ByVal projectTypeGuid As String) As String
        Dim result As String
        ' The GUID is upper-cased first, so a registry key in any letter case matches the
        ' upper-case table.
        Select Case projectTypeGuid.ToUpper()
            Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"
                result = "Windows (C#)"
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
                result = "Windows (VB.NET)"
            Case "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
                result = "Windows (Visual C++)"
            Case "{E6FDF86B-F3D1-11D4-8576-0002A516ECE8}"
                result = "Windows (Visual J#)"
            Case "{F2A71F9B-5D33-465A-A702-920D77279786}"
                result = "Windows (Visual F#)"
            Case "{349C5851-65DF-11DA-9384-00065B846F21}"
                result = "Web Application"
            Case "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"
                result = "Web Site"
            Case "{F85E285D-A4E0-4152-9332-AB1D724D3325}"
                result = "Web MVC2"
            Case "{603C0E0B-DB56-11DC-BE95-000D561079B0}"
                result = "Web MVC2 Upgrade"
            Case "{E53F8FEA-EAE0-44A6-8774-FFD645390401}"
                result = "Web MVC3"
            Case "{E3E379DF-F4C6-4180-9B81-6769533ABE47}"
                result = "Web MVC4"
            Case "{F135691A-BF7E-435D-8960-F99683D2D49C}"
                result = "Distributed System"
            Case "{60DC8134-EBA5-43B8-BCC9-BB4BC16C2548}"
                result = "Windows Presentation Foundation (WPF)"
            Case "{3D9AD99F-2412-4246-B90B-4EAA41C64699}"
                result = "Windows Communication Foundation (WCF)"
            Case "{C252FEB5-A946-4202-B1D4-9916A0590387}"
                result = "SQL Server (C#/VB.NET)"
            Case "{A9ACE9BB-CECE-4E62-9AA4-C7E7C5BD2124}"
                result = "Database (SQL Server 2000/2005 of Visual Studio 2005/2008)"
            Case "{C8D11400-126E-41CD-887F-60BD40844F9E}"
                result = "Database (SQL Server 2005/2008 of Visual Studio 2010)"
            Case "{00D1A9C2-B5F0-4AF3-8072-F6C62B433612}"
                result = "Database (SQL Server 2005/2008/2012 of Visual Studio 2012)"
            Case "{4F174C21-8C12-11D0-8340-0000F80270F8}"
                result = "Database (Other Project Types)"
            Case "{DE64B6B2-0658-11D7-A99C-00B0D0E90F40}"
                result = "Database (IBM DB2)"
            Case "{6D7439A7-AFD5-49F8-BDC8-42CEEC53B260}"
                result = "Database (IBM SQL Debugging Visual Studio 2008)"
            Case "{0D86F5D8-5DB6-40BF-8BBD-844F30599E35}"
                result = "Database (IBM SQL Debugging Visual Studio 2010)"
            Case "{218574D1-FF94-4B95-8577-A6D58C11C315}"
                result = "Database (Oracle)"
            Case "{3AC096D0-A1C2-E12C-1390-A8335801FDAB}"
                result = "Test"
            Case "{20D4826A-C6FA-45DB-90F4-C717570B9F32}"
                result = "Legacy Smart Device (C# 2003)"
            Case "{CB4CE8C6-1BDB-4DC7-A4D3-65A1999772F8}"
                result = "Legacy Smart Device (VB.NET 2003)"
            Case "{4D628B5B-2FBC-4AA6-8C16-197242AEB884}"
                result = "Smart Device (C#)"
            Case "{68B1623D-7FB9-47D8-8664-7ECEA3297D4F}"
                result = "Smart Device (VB.NET)"
            Case "{14822709-B5A1-4724-98CA-57A101D1B079}"
                result = "Workflow (C#)"
            Case "{D59BE175-2ED0-4C54-BE3D-CDAA9F3214C8}"
                result = "Workflow (VB.NET)"
            Case "{06A35CCD-C46D-44D5-987B-CF40FF872267}"
                result = "Deployment Merge Module"
            Case "{3EA9E505-35AC-4774-B492-AD1749C4943A}"
                result = "Deployment Cab"
            Case "{978C614F-708E-4E1A-B201-565925725DBA}"
                result = "Deployment Setup"
            Case "{AB322303-2255-48EF-A496-5904EB18DA55}"
                result = "Deployment Smart Device Cab"
            Case "{A860303F-1F3F-4691-B57E-529FC101A107}"
                result = "Visual Studio Tools for Applications (VSTA)"
            Case "{BAA0C2D2-18E2-41B9-852F-F413020CAA33}"
                result = "Visual Studio Tools for Office (VSTO)"
            Case "{06D95370-B7D2-11D1-87B4-00A0C91E2A46}"
                result = "Application Center Test"
            Case "{F14B399A-7131-4C87-9E4B-1186C45EF12D}"
                result = "Reporting Services"
            Case "{6D335F3A-9D43-41B4-9D22-F6F17C4BE596}"
                result = "XNA Game Studio 3.0 Windows (C#) / XNA Game Studio 4.0"
            Case "{2DF5C3F4-5A5F-47A9-8E94-23B4456F55E2}"
                result = "XNA Game Studio 3.0 XBOX 360 (C#)"
            Case "{D399B71A-8929-442A-A9AC-8BEC78BB2433}"
                result = "XNA Game Studio 3.0 Zune (C#)"
            Case "{A1591282-1198-4647-A2B1-27E5FF5F6F3B}"
                result = "Silverlight"
            Case "{C089C8C0-30E0-4E22-80C0-CE093F111A43}"
                result = "Silverlight for Windows Phone (C#)"
            Case "{DB03555F-0C8B-43BE-9FF9-57896B3C5E56}"
                result = "Silverlight for Windows Phone (VB.NET)"
            Case "{76B279E8-36ED-494E-B145-5344F8DEFCB6}"
                result = "Silverlight for Windows Phone (F#)"
            Case "{593B0543-81F6-4436-BA1E-4747859CAAE2}"
                result = "SharePoint (C#)"
            Case "{EC05E597-79D4-47F3-ADA0-324C4F7C7484}"
                result = "SharePoint (VB.NET)"
            Case "{F8810EC1-6754-47FC-A15F-DFABD2E3FA90}"
                result = "SharePoint 2007 Workflow"
            Case "{BB1F664B-9266-4FD6-B973-E1E44974B511}"
                result = "SharePoint 2010 Visual Studio Tools for Office"
            Case "{F088123C-0E9E-452A-89E6-6BA2F21D5CAC}"
                result = "Modeling"
            Case "{82B43B9B-A64C-4715-B499-D71E9CA2BD60}"
                result = "Extensibility"
            Case "{ECD6D718-D1CF-4119-97F3-97C25A0DFBF9}"
                result = "LightSwitch"
            Case "{786C830F-07A1-408B-BD7F-6EE04809D6DB}"
                result = "Portable Library (C#)"
            Case "{14182A97-F7F0-4C62-8B27-98AA8AE2109A}"
                result = "Portable Library (VB.NET)"
            Case "{13B669BE-BB05-4DDF-9536-439F39A36129}"
                result = "MSBuild"
            Case "{262852C6-CD72-467D-83FE-5EEB1973A190}"
                result = "Javascript"
            Case Else
                ' Use the name registered for the project type
                result = RegistryHelper.ReadStringValue(host, Microsoft.Win32.RegistryHive.LocalMachine, keyPath & "\" & projectTypeGuid, "", "")
                If result.EndsWith("Project") Then
                    result = result.Substring(0, result.Length - "Project".Length).TrimEnd()
                ElseIf result.EndsWith("ProjectFactory") Then
                    result = result.Substring(0, result.Length - "ProjectFactory".Length).TrimEnd()
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' A project type counts only when its registry key has a Package value. Types that pass are
    ''' then checked against a fixed list of rejected GUIDs, and any other GUID is accepted.
    ''' </summary>
    Private Shared Function IsProjectTypeSupported(ByVal host As AddInHost, ByVal keyPath As String, ByVal projectTypeGuid As String) As Boolean
        Dim result As Boolean
        Dim package As String = RegistryHelper.ReadStringValue(host, Microsoft.Win32.RegistryHive.LocalMachine, keyPath & "\" & projectTypeGuid, "Package", "")
        If package = "" Then
            result = False
        Else
            Select Case projectTypeGuid.ToUpper()
                Case "{059D6162-CD51-11D0-AE1F-00A0C90FFFC3}", "{07CD18B1-3BA1-11D2-890A-0060083196C6}", "{2150E333-8FDC-42A3-9474-1A3956D46DE8}",
                     "{23162FF1-3C3F-11D2-890A-0060083196C6}", "{7C3490A3-8632-43C5-8A60-07DC2F450870}", "{8BC9CEB9-8B4A-11D0-8D11-00A0C91BC942}",
                     "{8BC9CEB9-9B4A-11D0-8D11-00A0C91BC942}", "{A2FE74E1-B743-11D0-AE1A-00A0C90FFFC3}", "{D1DCDB85-C5E8-11D2-BFCA-00C04F990235}",
                     "{8BC9CEBA-8B4A-11D0-8D11-00A0C91BC942}", "{66355F20-A65B-11D0-BFB5-00A0C91EBFA0}", "{1D6D3185-E7BA-44A5-8DBE-00485EF28094}",
                     "{58839851-977A-4C1B-A0D3-79157D5F2BBF}", "{1BD78563-6D94-4D25-89DE-AEA0C941ED74}", "{1BD78563-6D94-4D25-89DE-AEA0C941ED75}",
                     "{32F31D43-81CC-4C15-9DE6-3FC5453562B6}", "{3B0D21B2-944D-4169-B2D5-F85948276507}", "{82C448B6-9D85-47D0-A1BC-01C5D8802D46}",
                     "{349C5853-65DF-11DA-9384-00065B846F21}", "{349C5854-65DF-11DA-9384-00065B846F21}", "{349C5855-65DF-11DA-9384-00065B846F21}",
                     "{603C0E0C-DB56-11DC-BE95-000D561079B0}", "{603C0E0D-DB56-11DC-BE95-000D561079B0}", "{F85E285E-A4E0-4152-9332-AB1D724D3325}",
                     "{F85E285F-A4E0-4152-9332-AB1D724D3325}", "{E53F8FEB-EAE0-44A6-8774-FFD645390401}", "{E53F8FEC-EAE0-44A6-8774-FFD645390401}",
                     "{2F6AD3CD-6215-4895-B241-CE606A2491CD}", "{162F00EC-2232-4771-B72F-6BBFB0F7DCC1}", "{95BDF528-B2E4-44AC-A49A-EF4A6D3E8D76}",
                     "{051304A9-D214-47C2-9E07-8A6680691910}", "{4421DF55-0B3F-457C-9E90-9A5F1C2E0476}", "{39D444FD-B490-1554-5274-2D612A165298}",
                     "{4FD007E8-1A56-7E75-70CA-0466484D4F98}", "{7D6034C3-AFB8-05CB-2A75-DAA65E89BE83}", "{54435603-DBB4-11D2-8724-00A0C9A8B90C}",
                     "{B900F1C2-3D47-4FEC-85B3-04AAF18C3634}", "{84F32C53-93DA-46FD-993C-0C1875CBF4E6}", "{35F59093-63D9-4A89-B699-B64FAADAEEFB}",
                     "{8040559B-8C3E-411D-BB63-674DC53550CD}", "{3114F5B0-E435-4BC5-A03D-168E20D9BF83}", "{73A5A715-AF05-47AF-9C33-47A864AF9AE7}",
                     "{655D855E-0C08-45F8-A7DC-E8477E7F1213}", "{D28869C2-ABC6-4F84-9479-21CAAE941ADD}", "{5443560D-DBB4-11D2-8724-00A0C9A8B90C}",
                     "{2FD114D6-AAFE-4403-9581-C0B499166FDD}", "{D24BA5B7-7536-40BB-A637-5337AA82183D}", "{FB4431D6-6095-4D6F-8D01-6135C978F700}",
                     "{66E200F7-60E8-4616-90F5-E52B2F2F8298}", "{D236E6CA-A73B-4EDE-86F5-9BC20A84EF90}", "{96E2B04D-8817-42C6-938A-82C39BA4D311}",
                     "{14C1F6C6-984C-4AEE-BFA4-3226C06AAFF9}", "{17B8375C-1E54-49AD-8D94-471ECEE9AC00}", "{A41D24BA-B416-43A8-A6CF-BC925916EF94}",
                     "{4A5FD6AC-F72C-416B-B51A-364D1571A4CE}", "{B11A6AD6-2D76-4C13-BDD7-78ED7004C364}", "{911E67C6-3D85-4FCE-B560-20A9C3E3FF48}",
                     "{FE3BBBB6-72D5-11D2-9ACE-00C04F79A2A4}", "{01074E5A-9000-460E-AB81-3A9263818D40}", "{BC8A1FFA-BEE3-4634-8014-F334798102B3}",
                     "{3ECD74AA-4430-4C6B-AB7A-BF1E4B565EC1}", "{CD68A23B-F13C-4F03-A0AC-8501C79036F9}", "{AA11600A-52BD-49B1-86B1-B5F35331F9FA}",
                     "{57C4A424-B37B-4482-BBBC-AC0311B7E048}", "{006AC3C3-E446-4C8A-B35F-CBA0E2238D60}"
                    result = False
                Case Else
                    result = True
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Offers access levels as integers with C# and VB labels. GetCodeElementValue and
    ''' TryGetControlValue return the integer of the element's or control's access level, and a
    ''' condition matches when the numbers agree. The path is always Access, whatever display name
    ''' is passed, such as Modifiers for controls.
    ''' </summary>
    Private Shared Sub AddAccessProperty(ByVal host As AddInHost, ByVal name As String, ByVal properties As List(Of PropertyItem))
        Dim values As New List(Of NameValuePair)
        AddValue(values, "(default)", 2)
        AddValue(values, "public", 16)
        AddValue(values, "protected", 32)
        AddValue(values, "private", 4)
        AddValue(values, "internal (C#), Friend (VB.NET)", 8)
        AddValue(values, "protected internal (C#), Protected Friend (VB.NET)", 64)
        AddProperty(host, properties, name, cElementAccessProperty, "", AddInSupport.PropertyKind.Enum, values, Definitions.ItemAccess.AllowNone, "TextNone")
    End Sub

    ''' <summary>
    ''' Collects project type GUIDs from the Projects key under four Visual Studio registry roots.
    ''' Each GUID is looked up only the first time it appears, so one registered under several
    ''' versions is named from the earliest root in the list. Supported types with a non-empty name
    ''' become choices. The property is registered as FlagsEnum with TextProjectTypeGuid as its none
    ''' text.
    ''' </summary>
    Private Shared Sub AddProjectTypeGuidsProperty(ByVal host As AddInHost, ByVal properties As List(Of PropertyItem))
        Dim values As List(Of NameValuePair)
        Dim processedGuids As New System.Collections.Specialized.StringCollection()
        values = New List(Of NameValuePair)
        Dim typeName As String
        Dim subKeyNames() As String
        Dim projectsKey As String
        Dim rootKeys() As String = {"SOFTWARE\MICROSOFT\VISUALSTUDIO\8.0", "SOFTWARE\MICROSOFT\VISUALSTUDIO\9.0", "SOFTWARE\MICROSOFT\VISUALSTUDIO\10.0", "SOFTWARE\MICROSOFT\VISUALSTUDIO\11.0"}

        For Each rootKey As String In rootKeys
            projectsKey = rootKey & "\Projects"
            subKeyNames = RegistryHelper.GetSubKeyNames(Microsoft.Win32.RegistryHive.LocalMachine, projectsKey)
            If subKeyNames IsNot Nothing Then
                For Each subKeyName As String In subKeyNames
                    ' Upper-casing before the lookup makes the case-sensitive StringCollection
                    ' treat one GUID written in different cases as a single entry. The GUID is
                    ' recorded before the support check, so a GUID rejected under one root is not
                    ' tried again under a later root.
                    Dim projectTypeGuid As String = subKeyName.ToUpper()
                    If Not processedGuids.Contains(projectTypeGuid) Then
                        processedGuids.Add(projectTypeGuid)
                        If IsProjectTypeSupported(host, projectsKey, projectTypeGuid) Then
                            typeName = GetProjectTypeName(host, projectsKey, projectTypeGuid)
                            If typeName <> "" Then
                                AddValue(values, typeName, projectTypeGuid)
                            End If
                        End If
                    End If
                Next
            End If
        Next
        AddProperty(host, properties, cProjectTypeGuidsProperty, cTypeGuidsProperty, "", AddInSupport.PropertyKind.FlagsEnum, values, Definitions.ItemAccess.AllowNone, "TextProjectTypeGuid")
    End Sub

    ''' <summary>
    ''' Maps each code rule kind to the declaration kind it targets. CodeElementProperties, the
    ''' parent kinds and the non-code kinds give Unknown.
    ''' </summary>
    Friend Shared Function ToCodeElementKind(ByVal kind As Definitions.RuleKind) As AddInSupport.DeclarationKind
        Dim result As AddInSupport.DeclarationKind
        Select Case kind
            Case Definitions.RuleKind.NamespaceProperties
                result = AddInSupport.DeclarationKind.Namespace
            Case Definitions.RuleKind.ClassProperties
                result = AddInSupport.DeclarationKind.Class
            Case Definitions.RuleKind.StructProperties
                result = AddInSupport.DeclarationKind.Structure
            Case Definitions.RuleKind.ModuleProperties
                result = AddInSupport.DeclarationKind.Module
            Case Definitions.RuleKind.EnumProperties
                result = AddInSupport.DeclarationKind.Enum
            Case Definitions.RuleKind.EnumItemProperties
                result = AddInSupport.DeclarationKind.EnumMember
            Case Definitions.RuleKind.DelegateProperties
                result = AddInSupport.DeclarationKind.Delegate
            Case Definitions.RuleKind.InterfaceProperties
                result = AddInSupport.DeclarationKind.Interface
            Case Definitions.RuleKind.EventProperties
                result = AddInSupport.DeclarationKind.Event
            Case Definitions.RuleKind.PropertyProperties
                result = AddInSupport.DeclarationKind.Property
            Case Definitions.RuleKind.MethodProperties
                result = AddInSupport.DeclarationKind.Method
            Case Definitions.RuleKind.ClassConstantProperties
                result = AddInSupport.DeclarationKind.ClassConstant
            Case Definitions.RuleKind.ClassFieldProperties
                result = AddInSupport.DeclarationKind.ClassField
            Case Definitions.RuleKind.ModuleConstantProperties
                result = AddInSupport.DeclarationKind.ModuleConstant
            Case Definitions.RuleKind.ModuleFieldProperties
                result = AddInSupport.DeclarationKind.ModuleField
            Case Definitions.RuleKind.StructConstantProperties
                result = AddInSupport.DeclarationKind.StructConstant
            Case Definitions.RuleKind.StructFieldProperties
                result = AddInSupport.DeclarationKind.StructField
            Case Definitions.RuleKind.MethodConstantProperties
                result = AddInSupport.DeclarationKind.LocalConstant
            Case Definitions.RuleKind.MethodVariableProperties
                result = AddInSupport.DeclarationKind.LocalVariable
            Case Definitions.RuleKind.ParameterProperties
                result = AddInSupport.DeclarationKind.Parameter
            Case Definitions.RuleKind.AttributeProperties
                result = AddInSupport.DeclarationKind.Attribute
            Case Else
                result = AddInSupport.DeclarationKind.Unknown
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Reverses ToCodeElementKind, but a local constant meets the rules on locals. Any unmapped element kind falls back to CodeElementProperties.
    ''' </summary>
    Friend Shared Function FromCodeElementKind(ByVal elementKind As AddInSupport.DeclarationKind) As Definitions.RuleKind
        ' Round trips are not exact for locals:
        ' ToCodeElementKind(FromCodeElementKind(LocalConstant)) gives LocalVariable, and this
        ' method never returns MethodConstantProperties.
        Dim result As Definitions.RuleKind
        Select Case elementKind
            Case AddInSupport.DeclarationKind.Namespace
                result = Definitions.RuleKind.NamespaceProperties
            Case AddInSupport.DeclarationKind.Class
                result = Definitions.RuleKind.ClassProperties
            Case AddInSupport.DeclarationKind.Structure
                result = Definitions.RuleKind.StructProperties
            Case AddInSupport.DeclarationKind.Module
                result = Definitions.RuleKind.ModuleProperties
            Case AddInSupport.DeclarationKind.Enum
                result = Definitions.RuleKind.EnumProperties
            Case AddInSupport.DeclarationKind.EnumMember
                result = Definitions.RuleKind.EnumItemProperties
            Case AddInSupport.DeclarationKind.Delegate
                result = Definitions.RuleKind.DelegateProperties
            Case AddInSupport.DeclarationKind.Interface
                result = Definitions.RuleKind.InterfaceProperties
            Case AddInSupport.DeclarationKind.Event
                result = Definitions.RuleKind.EventProperties
            Case AddInSupport.DeclarationKind.Property
                result = Definitions.RuleKind.PropertyProperties
            Case AddInSupport.DeclarationKind.Method
                result = Definitions.RuleKind.MethodProperties
            Case AddInSupport.DeclarationKind.ClassConstant
                result = Definitions.RuleKind.ClassConstantProperties
            Case AddInSupport.DeclarationKind.ClassField
                result = Definitions.RuleKind.ClassFieldProperties
            Case AddInSupport.DeclarationKind.ModuleConstant
                result = Definitions.RuleKind.ModuleConstantProperties
            Case AddInSupport.DeclarationKind.ModuleField
                result = Definitions.RuleKind.ModuleFieldProperties
            Case AddInSupport.DeclarationKind.StructConstant
                result = Definitions.RuleKind.StructConstantProperties
            Case AddInSupport.DeclarationKind.StructField
                result = Definitions.RuleKind.StructFieldProperties
            Case AddInSupport.DeclarationKind.LocalConstant, AddInSupport.DeclarationKind.LocalVariable
                result = Definitions.RuleKind.MethodVariableProperties
            Case AddInSupport.DeclarationKind.Parameter
                result = Definitions.RuleKind.ParameterProperties
            Case AddInSupport.DeclarationKind.Attribute
                result = Definitions.RuleKind.AttributeProperties
            Case Else
                result = Definitions.RuleKind.CodeElementProperties
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Gets the rule kinds whose properties can be used in the conditions of a rule of the given kind
    ''' </summary>
    Friend Shared Function GetChildRuleKinds(ByVal kind As Definitions.RuleKind) As List(Of Definitions.RuleKind)
        ' Builds the kinds a condition may use, working outward from the rule's own kind. The kind
        ' itself comes first when it is a single-item kind, then VisualStudio, Solution, Project
        ' and File properties, stopping at the level the kind belongs to, then any parent or
        ' container kinds. For ClassProperties the list is ClassProperties,
        ' VisualStudioProperties, SolutionProperties, ProjectProperties, FileProperties and
        ' ParentCodeElementProperties. For ProjectProperties it stops after SolutionProperties,
        ' and VisualStudioProperties gets only itself.
        Dim result As New List(Of Definitions.RuleKind)

        If kind <> Definitions.RuleKind.None AndAlso GetRuleKindGroup(kind) = Definitions.RuleCategory.Item Then
            result.Add(kind)
        End If

        ' A collection kind is not added as its own child, so ProjectCollection yields only
        ' VisualStudioProperties and SolutionProperties.
        If kind <> Definitions.RuleKind.VisualStudioProperties Then
            result.Add(Definitions.RuleKind.VisualStudioProperties)
            Select Case kind
                Case Definitions.RuleKind.AnyItemProperties, Definitions.RuleKind.SolutionProperties
                    Return result
            End Select

            result.Add(Definitions.RuleKind.SolutionProperties)
            Select Case kind
                Case Definitions.RuleKind.SolutionBuildConfigurationNameCollection, Definitions.RuleKind.SolutionBuildConfigurationName,
                     Definitions.RuleKind.SolutionBuildPlatformNameCollection, Definitions.RuleKind.SolutionBuildPlatformName,
                     Definitions.RuleKind.SolutionFolderCollection, Definitions.RuleKind.SolutionFolderProperties,
                     Definitions.RuleKind.ProjectCollection, Definitions.RuleKind.ProjectProperties
                    Return result
            End Select

            result.Add(Definitions.RuleKind.ProjectProperties)
            Select Case kind
                Case Definitions.RuleKind.ProjectBuildConfigurationNameCollection, Definitions.RuleKind.ProjectBuildConfigurationName,
                     Definitions.RuleKind.ProjectBuildPlatformNameCollection, Definitions.RuleKind.ProjectBuildPlatformName,
                     Definitions.RuleKind.ProjectBuildConfigurationCollection, Definitions.RuleKind.ProjectBuildConfigurationProperties,
                     Definitions.RuleKind.ReferenceCollection, Definitions.RuleKind.ReferenceProperties,
                     Definitions.RuleKind.ProjectFolderCollection, Definitions.RuleKind.ProjectFolderProperties,
                     Definitions.RuleKind.FileCollection, Definitions.RuleKind.FileProperties
                    Return result
            End Select

            result.Add(Definitions.RuleKind.FileProperties)
            Select Case kind
                Case Definitions.RuleKind.ControlCollection
                    result.Add(Definitions.RuleKind.ParentFormProperties)
                    result.Add(Definitions.RuleKind.ParentUserControlProperties)

                Case Definitions.RuleKind.ControlProperties, Definitions.RuleKind.SpecificControlProperties
                    result.Add(Definitions.RuleKind.ContainerControlProperties)
                    result.Add(Definitions.RuleKind.ParentFormProperties)
                    result.Add(Definitions.RuleKind.ParentUserControlProperties)

                Case Definitions.RuleKind.CodeElementProperties, Definitions.RuleKind.NamespaceProperties, Definitions.RuleKind.ClassProperties,
                     Definitions.RuleKind.ClassConstantProperties, Definitions.RuleKind.ClassFieldProperties, Definitions.RuleKind.ModuleProperties,
                     Definitions.RuleKind.ModuleConstantProperties, Definitions.RuleKind.ModuleFieldProperties, Definitions.RuleKind.StructProperties,
                     Definitions.RuleKind.StructConstantProperties, Definitions.RuleKind.StructFieldProperties, Definitions.RuleKind.EnumProperties,
                     Definitions.RuleKind.EnumItemProperties, Definitions.RuleKind.DelegateProperties, Definitions.RuleKind.InterfaceProperties,
                     Definitions.RuleKind.EventProperties, Definitions.RuleKind.PropertyProperties, Definitions.RuleKind.MethodProperties,
                     Definitions.RuleKind.MethodConstantProperties, Definitions.RuleKind.MethodVariableProperties, Definitions.RuleKind.ParameterProperties
                    result.Add(Definitions.RuleKind.ParentCodeElementProperties)

                Case Definitions.RuleKind.ParameterCollection
                    result.Add(Definitions.RuleKind.ParameterCollectionParentCodeElementProperties)
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Prefixes the display name with one tab per indent level, so an indent of 2 gives two tabs,
    ''' and a zero or negative indent adds none. The item keeps the kind itself as its value.
    ''' </summary>
    Friend Shared Sub AddComboItem(ByVal host As AddInHost, ByVal comboBox As System.Windows.Forms.ComboBox, ByVal kind As Definitions.RuleKind, ByVal indent As Integer)
        Dim item As NameValuePair
        Dim text As String = Nothing
        If indent > 0 Then
            text = New String(ControlChars.Tab, indent)
        End If
        text &= GetTextRuleName(host, kind)
        item = New NameValuePair(text, kind)
        comboBox.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Lists the same thirteen names that GetCodeElementValue handles. GetElementValue uses this
    ''' list to choose between that method and reflection.
    ''' </summary>
    Private Shared Function IsCodeElementProperty(ByVal name As String) As Boolean
        Dim result As Boolean = False
        Select Case name
            Case cNameProperty, cElementNameLengthProperty, cElementFullNameProperty, cElementCodeProperty, cElementCodeLineCountProperty,
                 cElementDeclarationProperty, cElementAccessProperty, cElementDocCommentProperty, cElementCommentProperty,
                 cElementIsGenericProperty, cElementIsSharedProperty, cElementKindProperty, cElementIsCodeTypeProperty
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Starts at True, so collection kinds and kinds outside both groups stay excluded. Single-item
    ''' kinds are kept, except for the five parent and container kinds.
    ''' </summary>
    Private Shared Function IsRuleKindExcluded(ByVal kind As Definitions.RuleKind) As Boolean
        Dim result As Boolean = True
        Select Case GetRuleKindGroup(kind)
            Case Definitions.RuleCategory.Collection

            Case Definitions.RuleCategory.Item
                Select Case kind
                    Case Definitions.RuleKind.ParentCodeElementProperties, Definitions.RuleKind.ParameterCollectionParentCodeElementProperties,
                         Definitions.RuleKind.ContainerControlProperties, Definitions.RuleKind.ParentFormProperties, Definitions.RuleKind.ParentUserControlProperties
                        result = True
                    Case Else
                        result = False
                End Select
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Each exclusion filter returns True for a name that AddTypeProperties should leave out.
    ''' AssemblyOriginatorKeyFileType is excluded here because AddProjectProperties adds it
    ''' separately with its enum type.
    ''' </summary>
    Private Shared Function IsExcludedProjectProperty(ByVal name As String) As Boolean
        Dim result As Boolean = False
        Select Case name
            Case "AssemblyOriginatorKeyFileType"
                result = True
            Case "ExtenderCATID", "FileSharePath"
                result = True
            Case "__id", "AbsoluteProjectDirectory", "ActiveWebAccessMethod", "ActiveFileSharePath", "AspnetVersion"
                result = True
        End Select
        Return result
    End Function

    Private Shared Function IsExcludedConfigurationProperty(ByVal name As String) As Boolean
        Dim result As Boolean = False
        Select Case name
            Case "__id", "ExtenderCATID"
                result = True
        End Select
        Return result
    End Function

    Private Shared Function IsExcludedReferenceProperty(ByVal name As String) As Boolean
        Dim result As Boolean = False
        Select Case name
            Case "ExtenderCATID"
                result = True
            Case "RefType"
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' SpecificControl lists use this filter to drop the reflected Name, since (Name) has already
    ''' been added by hand.
    ''' </summary>
    Private Shared Function IsNameProperty(ByVal name As String) As Boolean
        Dim result As Boolean
        If name = cNameProperty Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Direct uses the reflected property name as its path. Prefixed wraps the name as
    ''' Properties.Item("name").Value, a form GetPropertyValue resolves by invoking Item with the
    ''' name.
    ''' </summary>
    Private Enum ItemAccessMode As Integer
        Direct = 0
        Prefixed = 1
    End Enum

    ''' <summary>
    ''' Both filters return True to exclude: RuleKindFilter for AddRuleKindProperty and NameFilter
    ''' for AddTypeProperties.
    ''' </summary>
    Private Delegate Function RuleKindFilter(ByVal kind As Definitions.RuleKind) As Boolean
    Private Delegate Function NameFilter(ByVal name As String) As Boolean

End Class
