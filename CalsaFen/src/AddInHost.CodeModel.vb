Imports EnvDTE

Partial Class AddInHost

    ''' <summary>
    ''' Selects a node of Solution Explorer and shows the window: the solution, a project (by
    ''' unique name), its References folder, one of its references, or one of its items (by
    ''' name, searched through the folders). The nodes on the way are expanded. False when the
    ''' node is not found.
    ''' </summary>
    Friend Function SelectInSolutionExplorer(ByVal projectUniqueName As String, ByVal itemName As String, ByVal kind As Definitions.ReferenceMessageKind, ByVal mode As AddInSupport.ExpandMode) As Boolean
        ' Stays False unless a node is selected, including when a non-fatal exception is caught
        ' below.
        Dim result As Boolean = False
        Try
            Dim window As Window = Me.Ide.Windows.Item(EnvDTE.Constants.vsWindowKindSolutionExplorer)
            Dim hierarchy As UIHierarchy = TryCast(window.Object, UIHierarchy)
            If hierarchy Is Nothing OrElse hierarchy.UIHierarchyItems.Count = 0 Then
                Return False
            End If
            ' The hierarchy's items are indexed from 1; the first top-level item is the solution
            ' node, which is the target when kind is Solution.
            Dim target As UIHierarchyItem = hierarchy.UIHierarchyItems.Item(1)
            If kind <> Definitions.ReferenceMessageKind.Solution Then
                ' When no project matches, target becomes Nothing and the method returns False
                ' without activating the window.
                target = FindProjectNode(target, projectUniqueName)
                If target IsNot Nothing Then
                    Select Case kind
                        Case Definitions.ReferenceMessageKind.ReferencesFolder
                            ' The References folder is found by its display name among the
                            ' project's direct children only.
                            target = FindChildNode(target, "References", False)
                        Case Definitions.ReferenceMessageKind.Reference
                            target = FindChildNode(target, "References", False)
                            If target IsNot Nothing Then target = FindChildNode(target, itemName, False)
                        Case Definitions.ReferenceMessageKind.ProjectItem, Definitions.ReferenceMessageKind.File, Definitions.ReferenceMessageKind.Folder
                            ' Project items, files and folders may sit inside folders, so only
                            ' this search is recursive; references are looked up directly under
                            ' References.
                            target = FindChildNode(target, itemName, True)
                    End Select
                End If
            End If
            If target IsNot Nothing Then
                window.Activate()
                target.Select(vsUISelectionType.vsUISelectionTypeSelect)
                result = True
            End If
        Catch ex As Exception
            ' Only exceptions that FilterHelper judges fatal are rethrown; the rest leave result
            ' False.
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Walks projects depth-first. A child counts as a project either directly or as a ProjectItem
    ''' holding a sub-project; only such nodes are descended into, and every node searched is left
    ''' expanded.
    ''' </summary>
    Private Shared Function FindProjectNode(ByVal parent As UIHierarchyItem, ByVal projectUniqueName As String) As UIHierarchyItem
        parent.UIHierarchyItems.Expanded = True
        For Each child As UIHierarchyItem In parent.UIHierarchyItems
            Dim project As Project = TryCast(child.Object, Project)
            If project Is Nothing AndAlso TypeOf child.Object Is ProjectItem Then
                project = ProjectItemWrapper.GetSubProject(DirectCast(child.Object, ProjectItem))
            End If
            If project IsNot Nothing Then
                ' Unique names are compared ignoring case.
                If String.Compare(ProjectInfo.GetUniqueName(project), projectUniqueName, True) = 0 Then
                    Return child
                End If
                Dim nested As UIHierarchyItem = FindProjectNode(child, projectUniqueName)
                If nested IsNot Nothing Then Return nested
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks all direct children before descending, so a match at this level wins over a deeper
    ''' one with the same name; names are compared ignoring case.
    ''' </summary>
    Private Shared Function FindChildNode(ByVal parent As UIHierarchyItem, ByVal name As String, ByVal recursive As Boolean) As UIHierarchyItem
        parent.UIHierarchyItems.Expanded = True
        For Each child As UIHierarchyItem In parent.UIHierarchyItems
            If String.Compare(child.Name, name, True) = 0 Then
                Return child
            End If
        Next
        If recursive Then
            For Each child As UIHierarchyItem In parent.UIHierarchyItems
                If child.UIHierarchyItems.Count > 0 Then
                    Dim found As UIHierarchyItem = FindChildNode(child, name, True)
                    If found IsNot Nothing Then Return found
                    ' A subtree that held no match is collapsed again, so only the path to the
                    ' found node stays expanded.
                    child.UIHierarchyItems.Expanded = False
                End If
            Next
        End If
        Return Nothing
    End Function

End Class
