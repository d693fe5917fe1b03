' Defines the three-stage evaluation used by rules that look at a whole collection and its items.
' Callers reach a rule only through the Friend methods CheckItems, ApplyItem and CheckOperator.
' Each of these forwards its arguments unchanged to the matching protected hook that a subclass
' overrides. The split lets a rule judge the collection before any item is seen, handle one item
' at a time, and decide after the last item whether to report. The constructor passes the host
' straight to ProgrammingRuleBase.
Imports EnvDTE

''' <summary>
''' Base class of the rules that check the items of a collection
''' </summary>
Friend MustInherit Class ConditionRuleBase
    Inherits ProgrammingRuleBase

#Region "Constructor"

    ''' <summary>
    ''' Being Protected, this constructor can only be reached from the concrete rules.
    ''' </summary>
    Protected Sub New(ByVal host As AddInHost)
        MyBase.New(host)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The first hook receives the whole collection as an IEnumerable, and CheckItems hands its
    ''' Boolean back unchanged.
    ''' </summary>
    Protected MustOverride Function EvaluateItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal items As IEnumerable, _
                                                  ByVal solution As SolutionManager, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, _
                                                  ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean

    ''' <summary>
    ''' The per-item hook has no return value. In CollectionItemRule, kind goes to the target and
    ''' filter checks, while itemKind goes to the item conditions.
    ''' </summary>
    Protected MustOverride Sub ApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal itemKind As Definitions.RuleKind, _
                                          ByVal solution As SolutionManager, ByVal expression As String, ByVal item As String, ByVal project As ProjectInfo, _
                                          ByVal condition As String, ByVal subCondition As String, ByVal config As Configuration, ByVal reference As ReferenceInfo, _
                                          ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem)

    ''' <summary>
    ''' The final hook receives no items, so a rule that needs results from earlier hooks must keep
    ''' them in its own fields.
    ''' </summary>
    Protected MustOverride Function CanApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal solution As SolutionManager, _
                                                  ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, _
                                                  ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean

    ''' <summary>
    ''' CollectionItemRule keeps state across these three entry points. It reports correctly
    ''' only when they run in the order CheckItems, ApplyItem for each item, then
    ''' CheckOperator.
    ''' </summary>
    Friend Function CheckItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal items As IEnumerable, _
                               ByVal solution As SolutionManager, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, _
                               ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        ' Forwards without any checks; testing the kind or target is left to the override.
        Return EvaluateItems(check, kind, items, solution, project, projectItem, scope, designer, control, codeItem)
    End Function

    Friend Sub ApplyItem(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal itemKind As Definitions.RuleKind, _
                           ByVal solution As SolutionManager, ByVal expression As String, ByVal item As String, ByVal project As ProjectInfo, _
                           ByVal condition As String, ByVal subCondition As String, ByVal config As Configuration, ByVal reference As ReferenceInfo, _
                           ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem)
        ' Call once per item, after CheckItems and before CheckOperator, so that state set by the
        ' first hook is still in place.
        ApplyItems(check, kind, itemKind, solution, expression, item, project, condition, subCondition, config, reference, projectItem, designer, control, codeItem)
    End Sub

    Friend Function CheckOperator(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal solution As SolutionManager, _
                                  ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, _
                                  ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        ' In CollectionItemRule this call turns the flag gathered over the items into a report. In
        ' CollectionCountRule it only returns True.
        Return CanApplyItems(check, kind, solution, project, projectItem, scope, designer, control, codeItem)
    End Function

#End Region

End Class
