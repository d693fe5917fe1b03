' Checks one item condition against the object a programming rule review is visiting, and records
' a result node when the condition fails. It also saves and restores that condition as XML. The
' constructor creates the condition, ReadNode fills it from the child element that WriteTo writes,
' and both use ConditionNodeName, so the two must keep that name in step. Evaluate works in
' stages: MatchesTarget first, then EvaluateAll, then the condition node itself, and only a
' failing condition reaches AddResultNode.
Imports Definitions

''' <summary>
''' Object Properties condition for Programming Rule
''' </summary>
Friend Class ObjectPropertiesConditionCheck
    Inherits ProgrammingRuleBase

#Region "Private variables"
    Private Const ConditionNodeName As String = "ObjectPropertiesCondition"
    ''' <summary>
    ''' Created once in the constructor and then only refilled by ReadNode, so the Condition
    ''' property never returns Nothing.
    ''' </summary>
    Private _condition As ItemCondition
#End Region

#Region "Properties"
    ''' <summary>
    ''' The condition record that Evaluate checks.
    ''' </summary>
    Friend ReadOnly Property Condition() As ItemCondition
        Get
            Return _condition
        End Get
    End Property
#End Region

#Region "Constructors"
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)

        Me._condition = New ItemCondition(host)
    End Sub
#End Region

#Region "Public methods"
    Friend Function Evaluate(ByVal review As ProgrammingRulesReviewCheck, ByVal kind As RuleKind, _
            ByVal solution As SolutionManager, _
            ByVal solutionConfigurationName As String, ByVal solutionPlatformName As String, ByVal project As ProjectInfo, _
            ByVal configuration As EnvDTE.Configuration, ByVal projectConfigurationName As String, ByVal projectPlatformName As String, _
            ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, ByVal scope As ScopeFlags, _
            ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        ' True is kept when the target kind does not match, when the rule filters reject the
        ' object, or when the condition holds. Only a failed condition changes it, and then to
        ' whatever AddResultNode returns.
        Dim result As Boolean = True
        Dim objectPropertiesConditionDescription As String
        Dim evaluation As ParseResult
        ' AndAlso makes EvaluateAll run only for a matching target, and EvaluateNode runs only
        ' when both pass.
        If MatchesTarget(kind, control, element) AndAlso _
            EvaluateAll(kind, solution, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, _
            projectPlatformName, configuration, reference, item, designer, control, element) Then

            evaluation.IsValid = EvaluateNode(kind, _
                Me._condition, solution, solutionConfigurationName, _
                solutionPlatformName, project, projectConfigurationName, projectPlatformName, configuration, reference, item, _
                designer, control, element)

            'Checks object properties condition
            If Not evaluation.IsValid Then
                ' The rule's display title becomes the description of the reported result, next to
                ' the text and code that the evaluation produced.
                objectPropertiesConditionDescription = Me.GetDisplayTitle()

                result = AddResultNode(DirectCast(review, ReviewItem), kind, solutionConfigurationName, solutionPlatformName, project, projectConfigurationName, _
                    projectPlatformName, reference, item, _
                    scope, designer, control, element, evaluation.Text, evaluation.Code, _
                    objectPropertiesConditionDescription)
            End If
        End If
        Return result
    End Function

#End Region

#Region "Protected methods"
    Protected Overrides Sub ReadNode(ByVal node As System.Xml.XmlNode)
        Dim selectedNode As System.Xml.XmlNode = node.SelectSingleNode(ConditionNodeName)
        ' The condition is read from the child element named ConditionNodeName, the same name
        ' WriteTo uses when saving.
        Me.Condition.LoadFromXml(selectedNode)
    End Sub

    Protected Overrides Sub WriteTo(ByVal xml As System.Xml.XmlTextWriter)
        ' The type attribute marks the saved node as an object-properties rule, and the condition
        ' follows as its named child element.
        OptionsPageBase.WriteValue(xml, ProgrammingRuleBase.TypeAttributeName, ProgrammingRuleBase.ObjectPropertiesRuleType)
        Me.Condition.SaveToXml(xml, ConditionNodeName)
    End Sub
#End Region

End Class
