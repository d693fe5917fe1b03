' Checks that the items of a collection satisfy a list of conditions joined by an operator. The
' work is split over the base class's three entry points and linked by the _valid flag.
' EvaluateItems clears the flag when the rule targets the collection, ApplyItems sets it again
' when an item passes the condition list, and CanApplyItems reports the collection when no item
' set it. In XML the operator is stored by name and the conditions are stored as child items.
Imports System.Xml
Imports EnvDTE

''' <summary>
''' Programming rule: conditions on the items of a collection
''' </summary>
Friend Class CollectionItemRule
    Inherits ConditionRuleBase

    ''' <summary>
    ''' ReadNode and WriteTo share these element names, so both must change together.
    ''' </summary>
    Private Const XmlElementOperator As String = "CollectionItemConditionsOperator"
    Private Const XmlElementConditions As String = "CollectionItemConditions"

    Private _operator As AddInSupport.ConditionsOperator
    Private _conditions As List(Of ItemCondition)
    ''' <summary>
    ''' A False value between EvaluateItems and CanApplyItems means no item has matched yet. It
    ''' starts True, so a CanApplyItems call without a prior EvaluateItems reports nothing.
    ''' </summary>
    Private _valid As Boolean

#Region "Properties"

    ''' <summary>
    ''' Gets the operator that joins the item conditions.
    ''' </summary>
    Friend Shadows ReadOnly Property IsEnabled() As AddInSupport.ConditionsOperator
        Get
            ' Shadows hides any base member named IsEnabled. Code holding this object as a base
            ' type reaches that member, not this operator.
            Return _operator
        End Get
    End Property

    ''' <summary>
    ''' Sets the operator that joins the item conditions.
    ''' </summary>
    Friend WriteOnly Property ItemsOperator() As AddInSupport.ConditionsOperator
        Set(ByVal value As AddInSupport.ConditionsOperator)
            _operator = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the field itself, so ReadNode and the editor page fill and change the rule's own
    ''' list.
    ''' </summary>
    Friend ReadOnly Property Conditions() As List(Of ItemCondition)
        Get
            Return _conditions
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CollectionItemRule" /> class.
    ''' </summary>
    ''' <param name="host">The host.</param>
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
        ' These defaults apply until ReadNode or the editor page sets the operator and conditions.
        _operator = AddInSupport.ConditionsOperator.All
        _conditions = New List(Of ItemCondition)
        _valid = True
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function EvaluateItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal items As IEnumerable, _
                                               ByVal solution As SolutionManager, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, _
                                               ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Dim success As Boolean = True

        If MatchesTarget(kind, control, codeItem) Then
            ' Clearing the flag starts a new search for a matching item. If the target or filters
            ' do not match, the flag keeps its previous value.
            If EvaluateAll(kind, solution, "", "", project, "", "", Nothing, Nothing, projectItem, designer, control, codeItem) Then
                ' OK, look until one condition is validate
                _valid = False
            End If
        End If
        ' success is never changed, so this returns True; reporting is left to CanApplyItems.
        Return success
    End Function

    Protected Overrides Sub ApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal itemKind As Definitions.RuleKind, _
                                       ByVal solution As SolutionManager, ByVal expression As String, ByVal item As String, ByVal project As ProjectInfo, _
                                       ByVal condition As String, ByVal subCondition As String, ByVal config As Configuration, ByVal reference As ReferenceInfo, _
                                       ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem)
        ' Here the filters see this item's expression, item, configuration and reference.
        ' EvaluateItems passes empty strings and Nothing in those places.
        If MatchesTarget(kind, control, codeItem) AndAlso _
                EvaluateAll(kind, solution, expression, item, project, condition, subCondition, config, reference, projectItem, designer, control, codeItem) Then
            ' EvaluateList tests the item against the conditions joined by _operator, using
            ' itemKind. One passing item is enough to set the flag, and later failing items never
            ' clear it.
            If EvaluateList(itemKind, _operator, _conditions, solution, expression, item, project, condition, subCondition, config, reference, projectItem, designer, control, codeItem) Then
                _valid = True
            End If
        End If
    End Sub

    Protected Overrides Function CanApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal solution As SolutionManager, _
                                               ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, _
                                               ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Dim success As Boolean = True

        If MatchesTarget(kind, control, codeItem) Then
            If EvaluateAll(kind, solution, "", "", project, "", "", Nothing, Nothing, projectItem, designer, control, codeItem) Then
                ' Example: in a collection of three items where none passes EvaluateList, _valid
                ' stays False from EvaluateItems, so one result carrying the rule's title is added
                ' for the whole collection.
                If Not _valid Then
                    Dim issue As String = GetDisplayTitle()

                    AddResultNode(check, kind, "", "", project, "", "", Nothing, projectItem, scope, designer, control, codeItem, "", 0, issue)
                End If
            End If
        End If
        ' This returns True whether or not a result was added.
        Return success
    End Function

    Protected Overrides Sub ReadNode(ByVal node As XmlNode)
        ' A missing operator element hands an empty string to ParseConditionsOperator.
        Dim operatorText As String = OptionsPageBase.ReadValue(node, XmlElementOperator, "")
        ItemsOperator = ParseConditionsOperator(operatorText)

        ' Conditions are loaded into the list that Conditions returns.
        FilterHelper.LoadChildItems(GetHost(), ExecutionFlags.Option1, node, Conditions, XmlElementConditions, AddressOf ItemCondition.Create)
    End Sub

    Protected Overrides Sub WriteTo(ByVal writer As XmlTextWriter)
        OptionsPageBase.WriteValue(writer, TypeAttributeName, CollectionItemRuleType)

        ' Written by name; ReadNode reads it back through ParseConditionsOperator.
        Dim operatorText As String = ConditionsOperatorName(IsEnabled)
        OptionsPageBase.WriteValue(writer, XmlElementOperator, operatorText)
        FilterHelper.WriteItems(writer, Conditions, XmlElementConditions)
    End Sub

#End Region
End Class
