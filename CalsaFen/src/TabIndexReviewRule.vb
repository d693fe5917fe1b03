''' <summary>
''' Review rule that reports each control that can take a tab index, is not tagged with SkipTag, and
''' whose SortKey differs from its Position, recording both values in a localized message added to
''' the results tree. ConfigureRule registers its name, title key, scope and image, and
''' CreateContext supplies a TabIndexReviewOptions for the rule. Controls, items or missing wrappers
''' that fail the early checks are skipped, and cancel becomes True when the results tree refuses an
''' entry.
''' </summary>
Friend Class TabIndexReviewRule
    Inherits ReviewItem

    Private Const TabIndexReviewControl As String = "TabIndexReview"

    ' Special tag of controls to skip for tab index review
    Friend Const SkipTag As String = "SkipCalsaFenTabIndexReview"


    Public Sub New()
    End Sub

    Protected Overrides Sub ConfigureRule(ByVal definition As RuleBuilder)
        With definition
            .SetName(TabIndexReviewControl)
            .SetTitleKey("TextTabIndexReview")
            .SetScope(ScopeFlags.Scope2)
            .SetImageIndex(43)
        End With
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        Return New TabIndexReviewOptions(Me)
    End Function

    Protected Overrides Sub CheckControl(ByVal options As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByRef cancel As Boolean)
        If control Is Nothing Then Exit Sub
        If Not control.CanHaveTabIndex Then Exit Sub 'Check if we should analyze this control
        If item Is Nothing Then Exit Sub

        Dim shouldReview As Boolean = True
        If control.TagContains(SkipTag) Then
            shouldReview = False
        End If

        If shouldReview AndAlso control.SortKey <> control.Position Then
            Dim errorText As String = Me.Host.GetString("MsgControlWithWrongTabIndex", New String() {control.Position.ToString(), control.SortKey.ToString()})
            cancel = Not Me.Operation.ResultsTree.AddControlResult(Me.Name, item, control, errorText, Nothing)
        End If
    End Sub

End Class
