''' <summary>
''' Reports the code elements, of the kinds chosen in the review's options, that have no header
''' comment above their declaration.
''' </summary>
Friend Class CommentsReviewRule
    Inherits ReviewItem

    Private Const RuleName As String = "CodeElementHeadersReview"

    Public Sub New()
    End Sub

    Protected Overrides Sub ConfigureRule(ByVal builder As RuleBuilder)
        builder.SetName(RuleName)
        builder.SetTitleKey("TextCodeElementHeadersReview")
        builder.SetScope(ScopeFlags.Scope4)
        builder.SetImageIndex(46)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        Return New CodeElementHeadersReviewAdminOptions(Me)
    End Function

    Protected Overrides Sub CheckElement(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parent As CodeModelItem, ByRef cancel As Boolean)
        If element Is Nothing OrElse item Is Nothing Then Exit Sub

        Dim options As CodeElementHeadersReviewAdminOptions = CType(page, CodeElementHeadersReviewAdminOptions)
        Dim kind As AddInSupport.HeaderKinds = InsertCodeElementHeaderCommand.GetHeaderKind(element)

        ' Only the kinds checked in the options are reviewed, as Insert Code Element Headers does.
        If kind <> AddInSupport.HeaderKinds.None AndAlso (options.Values And kind) <> 0 Then
            Dim headerLines As List(Of String) = element.GetTextLines(Definitions.ElementQuery.Standard)
            If headerLines Is Nothing OrElse headerLines.Count = 0 Then
                Dim message As String = Me.Host.GetString("MsgCodeElementWithoutHeader", InsertCodeElementHeaderCommand.GetKindName(Me.Host, kind), element.FullName())
                cancel = Not Me.Operation.ResultsTree.AddCodeElementResult(Me.Name, item, element, message, Nothing)
            End If
        End If
    End Sub

End Class
