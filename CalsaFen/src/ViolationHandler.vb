''' <summary>
''' Base of the reviews made of rules the user edits (nomenclature, programming rules). Each
''' result of such a review carries the violated rule, which the results window can show in the
''' review's rule editor.
''' </summary>
Friend MustInherit Class ViolationHandler
    Inherits ReviewItem

    ''' <summary>
    ''' The type of the editor of the review's rules, a RuleEditor.
    ''' </summary>
    Protected MustOverride Function ControlType() As Type

    ''' <summary>
    ''' The kind of the review's rules, which gives the editor its icon.
    ''' </summary>
    Protected MustOverride Function ReviewCategory() As Definitions.ConditionTypes

    ''' <summary>
    ''' Shows the violated rule, read-only, in the review's rule editor.
    ''' </summary>
    Friend Sub ShowViolation(ByVal rule As RuleNode, ByVal operation As ContextualOperation)
        If rule IsNot Nothing Then
            RuleEditor.ShowRule(Me.Host, ControlType(), ReviewCategory(), rule, Me.Title)
        End If
    End Sub

End Class
