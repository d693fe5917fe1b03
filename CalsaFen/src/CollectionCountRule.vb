' Checks the number of items in a collection against one stored comparison. The constructor fixes
' the condition to a numeric property named Count. CheckItems in the base class leads to
' EvaluateItems, which reads the collection's Count and records a result when the comparison
' fails. The per-item hook does nothing and the closing hook only returns True, so the whole check
' happens in that single call. The condition is saved to XML under its own child element, together
' with the type attribute that CreateFromXml maps back to this class.
Imports System.Xml
Imports EnvDTE

''' <summary>
''' Programming rule: number of items of a collection
''' </summary>
Friend Class CollectionCountRule
    Inherits ConditionRuleBase

    ''' <summary>
    ''' ReadNode and WriteTo share this child element name, so changing it in only one place would
    ''' leave saved rules unreadable.
    ''' </summary>
    Private Const XmlNodeName As String = "CollectionCountCondition"
    ''' <summary>
    ''' Exposed through the Condition property.
    ''' </summary>
    Private _condition As ItemCondition

#Region "Properties"

    ''' <summary>
    ''' Gets the condition on the number of items.
    ''' </summary>
    Friend ReadOnly Property Condition() As ItemCondition
        Get
            Return _condition
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CollectionCountRule" /> class.
    ''' </summary>
    ''' <param name="host">The host.</param>
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
        ' Only the property name, display name and kind are fixed here. The operator and value
        ' come later from XML or from the editor page.
        _condition = New ItemCondition(host)

        _condition.PropertyName = "Count"
        _condition.DisplayName = "Count"
        _condition.PropertyKind = AddInSupport.PropertyKind.Number
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function EvaluateItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal items As IEnumerable, _
                                               ByVal solution As SolutionManager, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, _
                                               ByVal scope As ScopeFlags, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Dim success As Boolean = True

        If MatchesTarget(kind, control, codeItem) Then
            If EvaluateAll(kind, solution, "", "", project, "", "", Nothing, Nothing, projectItem, designer, control, codeItem) Then
                ' OperatorNone means no comparison was chosen, so the rule passes without reading
                ' the collection.
                If _condition.ComparisonOperator <> AddInSupport.CountOperatorKind.OperatorNone Then
                    ' Count is read by property name rather than by enumerating items. Only an
                    ' Integer result goes on; any other result, such as a Long or Nothing, skips
                    ' the comparison and the method returns True.
                    Dim collectionCount As Object = GetPropertyValue(items, "Count")
                    If TypeOf collectionCount Is Integer Then
                        Dim actualCount As Integer = CInt(collectionCount)

                        If Not FilterHelper.EvaluateCondition(actualCount, _condition).IsValid Then
                            ' success takes AddResultNode's return, so it can be False only after
                            ' a failing count has been reported.
                            success = AddResultNode(check, kind, "", "", project, "", "", Nothing, projectItem, scope, designer, control, codeItem, "", 0, GetDisplayTitle())
                        End If
                    End If
                End If
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' There is no per-item work here, because the count is judged once in EvaluateItems.
    ''' </summary>
    Protected Overrides Sub ApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal itemKind As Definitions.RuleKind, _
                                       ByVal solution As SolutionManager, ByVal expression As String, ByVal item As String, ByVal project As ProjectInfo, _
                                       ByVal condition As String, ByVal subCondition As String, ByVal config As Configuration, ByVal reference As ReferenceInfo, _
                                       ByVal projectItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem)
    End Sub

    ''' <summary>
    ''' Returns True without reporting, since any failure was already added in EvaluateItems.
    ''' </summary>
    Protected Overrides Function CanApplyItems(ByVal check As ProgrammingRulesReviewCheck, ByVal kind As Definitions.RuleKind, ByVal solution As SolutionManager, _
                                               ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal scope As ScopeFlags, _
                                               ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByVal codeItem As CodeModelItem) As Boolean
        Return True
    End Function

    Protected Overrides Sub ReadNode(ByVal node As XmlNode)
        ' SelectSingleNode returns Nothing when the child element is absent, and that Nothing is
        ' passed on to LoadFromXml.
        Dim subNode As XmlNode = node.SelectSingleNode(XmlNodeName)
        Condition.LoadFromXml(subNode)
    End Sub

    Protected Overrides Sub WriteTo(ByVal writer As XmlTextWriter)
        ' This type attribute value lets CreateFromXml rebuild a CollectionCountRule when the
        ' settings are read back.
        OptionsPageBase.WriteValue(writer, TypeAttributeName, CollectionCountRuleType)
        Condition.SaveToXml(writer, XmlNodeName)
    End Sub

#End Region

End Class
