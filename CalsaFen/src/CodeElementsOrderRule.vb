''' <summary>
''' Review rule that flags code elements and regions appearing out of the configured sort order. For
''' each project item, CheckItemPath builds two outline trees of the same document. It sorts one of
''' them with the sort options for the document's project kind. CompareChildren then walks both
''' trees in step, and ReportUnexpectedElement adds a result for the first element whose name
''' differs. The results tree's return value feeds back through the ByRef cancel flag, letting the
''' caller stop the review.
''' </summary>
Friend Class CodeElementsOrderRule
    Inherits ReviewItem

    Private Const CEOR As String = "CodeElementsOrderReview"

    Sub New()
    End Sub

    Protected Overrides Sub ConfigureRule(ByVal ruleInfo As RuleBuilder)
        ' rule info
        ruleInfo.SetName(CEOR)
        ruleInfo.SetTitleKey("TextCodeElementsOrderReview")
        ' These settings identify the rule and set how it appears, and
        ' CodeElementsOrderReviewAdminOptions from CreateContext supplies its options page.
        ruleInfo.SetScope(ScopeFlags.Scope4)
        ruleInfo.SetImageIndex(48)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        Return New CodeElementsOrderReviewAdminOptions(Me)
    End Function

    Protected Overrides Sub CheckItemPath(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
        If item IsNot Nothing Then
            Dim currentTree As SortItem
            Dim comparer As SortItemComparer
            Dim document As DocumentWrapper = item.Document
            ' Documents for which FindIfDirectiveOutsideMethod returns True are not checked and produce no
            ' result.
            If document IsNot Nothing AndAlso Not SortCodeElementsCommand.FindIfDirectiveOutsideMethod(Me.Host, document, Definitions.ErrorPolicy.Silent) Then
                Dim expectedTree As SortItem
                Dim sortOptions As SortOptionsBase
                Dim adminPage As SortCodeElementsAdminOptionsPage = Me.Host.OptionsManager.GetPage(Of SortCodeElementsAdminOptionsPage)()
                ' The expected order depends on the project kind, so different kinds of projects
                ' can be checked against different sort settings.
                sortOptions = adminPage.GetPage(document.GetProjectKind())

                ' Build the current order and the expected order
                currentTree = SortCodeElementsCommand.BuildTree(Me.Host, item.Document, AddInSupport.TreeBuildMode.Outline, AddInSupport.RegionMode.Include)
                ' Both trees are built identically from the same document; only the copy sorted
                ' below differs, so any mismatch in names means the file is not in sorted order.
                expectedTree = SortCodeElementsCommand.BuildTree(Me.Host, item.Document, AddInSupport.TreeBuildMode.Outline, AddInSupport.RegionMode.Include)
                comparer = New SortItemComparer(sortOptions)
                SortCodeElementsCommand.SortNodes(expectedTree, comparer)

                ' Compare both orders
                CompareChildren(item, currentTree, expectedTree, cancel)
            End If
        End If
    End Sub

    Private Function ReportUnexpectedElement(ByVal item As ProjectItemWrapper, ByVal found As SortItem, ByVal expected As SortItem) As Boolean
        Dim result As Boolean = True
        Dim element As CodeModelItem
        Dim region As CodeElementRange
        Dim message As String

        If TypeOf found.Source Is CodeModelItem Then
            element = CType(found.Source, CodeModelItem)
            message = Me.Host.GetString("MsgUnexpectedCodeElement")
            ' With no expected element, the message carries no hint about what should have been
            ' there.
            If expected Is Nothing Then
            ElseIf TypeOf expected.Source Is CodeModelItem Then
                message = message & " " & Me.Host.GetString("MsgCodeElementExpected", expected.SortName)
            ElseIf TypeOf expected.Source Is CodeElementRange Then
                message = message & " " & Me.Host.GetString("MsgCodeRegionExpected", expected.SortName)
            End If
            result = Me.Operation.ResultsTree.AddCodeElementResult(Me.Name, item, element, message, Nothing)
        ElseIf TypeOf found.Source Is CodeElementRange Then
            region = CType(found.Source, CodeElementRange)
            message = Me.Host.GetString("MsgUnexpectedCodeRegion", region.Name)
            If expected Is Nothing Then
            ElseIf TypeOf expected.Source Is CodeModelItem Then
                message = message & " " & Me.Host.GetString("MsgCodeElementExpected", expected.SortName)
            ElseIf TypeOf expected.Source Is CodeElementRange Then
                message = message & " " & Me.Host.GetString("MsgCodeRegionExpected", expected.SortName)
            End If
            ' Regions are reported as a text span on their start line, from column 1 to 1 + the
            ' length of the region text.
            result = Me.Operation.ResultsTree.AddTextResult(Me.Name, item, Nothing, message, Definitions.CommandVisibility.Visible, region.Text, region.StartLine, 1, region.StartLine, 1 + region.Text.Length, Nothing, Nothing)
        End If
        ' Stays True when the source is neither a code element nor a region, so such items never
        ' set cancel.
        Return result
    End Function

    ''' <summary>
    ''' Walks both trees in parallel by child index and stops at the first mismatch, returning False
    ''' up through every level. For example, current children [B, A] against expected [A, B] reports
    ''' B with an "A expected" hint, and nothing after it is checked. Children missing from the
    ''' current tree are not reported, because the loop runs only over the current tree's children.
    ''' </summary>
    Private Function CompareChildren(ByVal item As ProjectItemWrapper, ByVal current As SortItem, ByVal expected As SortItem, ByRef cancel As Boolean) As Boolean
        Dim result As Boolean = True
        Dim currentChild As SortItem, expectedChild As SortItem = Nothing

        For i As Integer = 0 To current.Children.Count - 1
            currentChild = current.Children(i)
            ' The current node has more children than the expected node, so this extra child is
            ' reported without a hint.
            If i > expected.Children.Count - 1 Then
                ' More elements than expected
                cancel = Not ReportUnexpectedElement(item, currentChild, Nothing)
                result = False
            Else
                expectedChild = expected.Children(i)
                ' Only SortName is compared, so two different elements with the same sort name
                ' count as a match at this position.
                If currentChild.SortName <> expectedChild.SortName Then
                    ' Different element found
                    cancel = Not ReportUnexpectedElement(item, currentChild, expectedChild)
                    result = False
                End If
            End If
            ' Descends only when the names match; expectedChild then belongs to this same index,
            ' because result is False whenever the index was out of range.
            If result Then
                result = CompareChildren(item, currentChild, expectedChild, cancel)
            End If
            If Not result Then
                Exit For
            End If
        Next
        Return result
    End Function

End Class
