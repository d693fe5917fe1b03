' Collapses the Solution Explorer tree so that the top two levels of item collections stay
' expanded and every deeper collection is collapsed, then selects the solution node. Execute
' attaches a SolutionExplorerHook, passes its hierarchy to a recursive depth-first walk, and
' always detaches the hook in Finally. The walk handles each item's children before it sets the
' expansion of the collection that holds the item. Non-fatal exceptions are reported through the
' host instead of being propagated.
Imports EnvDTE
Imports EnvDTE80

Friend Class CollapseSolutionProjectsCommand
    Inherits CommandBase

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "CollapseSolutionProjects", 109, _
                   AddInSupport.CommandFlags2.Button Or AddInSupport.CommandFlags2.KeyboardShortcut Or AddInSupport.CommandFlags2.Done, _
                   AddInSupport.CommandFlags2.Solution, _
                   SearchOptions.Option1 Or SearchOptions.Option2, _
                   AddInSupport.CommandCategory.Solution)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host().GetString("TextCommandCollapseSolutionProjects")
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        ' hook stays Nothing if the constructor throws, so the Finally check skips DetachHook in
        ' that case.
        Dim hook As SolutionExplorerHook
        Dim success As Boolean = False
        Try
            hook = New SolutionExplorerHook(Host())
            hook.AttachHook()
            CollapseProjects(hook.Hierarchy())
            success = True
        Catch exc As Exception
            ' Fatal exceptions are rethrown; any other error is shown to the user and Execute
            ' returns False.
            If FilterHelper.IsFatalException(exc) Then
                Throw
            End If
            Host().ShowException(exc, "")
        Finally
            If hook IsNot Nothing Then
                hook.DetachHook()
            End If
        End Try
        Return success
    End Function

    Private Sub CollapseProjects(ByVal hierarchy As UIHierarchy)
        Dim uihItems As UIHierarchyItems

        If hierarchy Is Nothing Then Exit Sub

        uihItems = hierarchy.UIHierarchyItems
        If uihItems Is Nothing Then Exit Sub

        ' The root collection counts as level 1, so the solution's children are level 2 and the
        ' projects' contents are level 3.
        CollapseHierarchyChildrens(hierarchy, uihItems, 1)

        ' Select solution node
        If uihItems.Count >= 1 Then
            ' The COM collection is 1-based, so Item(1) is the first root node.
            uihItems.Item(1).Select(vsUISelectionType.vsUISelectionTypeSelect)
        End If
    End Sub

    Private Sub CollapseHierarchyChildrens(ByVal hierarchy As UIHierarchy, ByVal uihItems As UIHierarchyItems, ByVal level As Integer)
        Dim uihChildrens As UIHierarchyItems, levelLimit As Integer, uihItem As UIHierarchyItem

        ' A collection whose count cannot be read reports 0 and is skipped.
        If uihItems Is Nothing OrElse GetUIHierarchyItemsCount(uihItems) <= 0 Then Exit Sub

        For Each uihItem In uihItems
            uihChildrens = Nothing
            Try
                ' If reading the children fails with a non-fatal error, uihChildrens stays Nothing
                ' and the recursive call returns at once.
                uihChildrens = uihItem.UIHierarchyItems
            Catch exc As Exception
                If FilterHelper.IsFatalException(exc) Then
                    Throw
                End If
            End Try

            CollapseHierarchyChildrens(hierarchy, uihChildrens, level + 1)
        Next

        ' Collapse items starting from third level or the one assigned to a project
        levelLimit = 3
        ' Example: levels 1 and 2 are set to expanded, while level 3 and any deeper level go to
        ' CollapseHierarchySubitems.
        If level >= levelLimit Then
            CollapseHierarchySubitems(uihItems, hierarchy)
        Else
            uihItems.Expanded = True
        End If
    End Sub

    Private Function GetUIHierarchyItemsCount(ByVal uihItems As UIHierarchyItems) As Integer
        Dim count As Integer, name As String

        ' Any failure leaves count at 0. Access violations are ignored silently, and other errors
        ' are shown with the parent name when it could be read.
        Try
            If TypeOf uihItems.Parent Is UIHierarchyItem Then name = DirectCast(uihItems.Parent, UIHierarchyItem).Name
            count = uihItems.Count
        Catch exc As AccessViolationException
        Catch exc As Exception
            Host().ShowException(exc, "HierarchyItem parent name: " & name)
        End Try
        Return count
    End Function

    Private Sub CollapseHierarchySubitems(ByVal uihItems As UIHierarchyItems, ByVal hierarchy As UIHierarchy)
        Dim uihParent As UIHierarchyItem, prjItem As EnvDTE.ProjectItem, oProject As ProjectItemWrapper

        uihItems.Expanded = False
        ' This branch runs only when setting Expanded to False did not take effect. If the parent
        ' item wraps a subproject, the code falls back to collapsing it through the default
        ' action.
        If uihItems.Expanded Then
            If TypeOf uihItems.Parent Is UIHierarchyItem Then
                uihParent = DirectCast(uihItems.Parent, UIHierarchyItem)
                If TypeOf uihParent.Object Is ProjectItem Then
                    prjItem = DirectCast(uihParent.Object, ProjectItem)
                    oProject = New ProjectItemWrapper(Host(), prjItem, Nothing, Nothing, Nothing)
                    If oProject.SubProject() IsNot Nothing Then
                        ' If current hierarchy level corresponds to a project, collapse hierarchy level
                        CollapseHierarchyItem(uihParent, hierarchy)
                    End If
                End If
            End If
        End If
    End Sub

    ' Collapse a UIHierarchyItem
    Private Sub CollapseHierarchyItem(ByVal uihItem As UIHierarchyItem, ByVal hierarchy As UIHierarchy)
        If uihItem Is Nothing OrElse hierarchy Is Nothing Then Exit Sub
        ' The item gets both selection and the caret, so DoDefaultAction acts on this item and not
        ' on a previous selection.
        uihItem.Select(vsUISelectionType.vsUISelectionTypeSelect)
        uihItem.Select(vsUISelectionType.vsUISelectionTypeSetCaret)
        hierarchy.DoDefaultAction()
    End Sub

End Class
