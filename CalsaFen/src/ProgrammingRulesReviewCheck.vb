' Runs a programming rule review over a solution and its projects, references, folders, files,
' configurations, designer controls and code elements, and cancels the review when a check fails.
' BeginSession splits the session's active rules into object-property rules and automation rules,
' and every later callback reads those two lists. Each callback either evaluates object-property
' rules on one object through CheckObjectProperties, or hands a collection to the automation rules
' through a CheckProgRules or CheckProgRule overload. Overloads are picked by argument count:
' eight-argument CheckProgRules also applies each item and checks the operator, nine-argument
' CheckProgRules only checks items, and eight-argument CheckProgRule only checks the operator.
Imports EnvDTE
Imports Definitions

''' <summary>
''' Programming rule review
''' </summary>
Friend Class ProgrammingRulesReviewCheck
    Inherits ViolationHandler

#Region "Private variables"
    Private Const ReviewName As String = "ProgrammingRulesReview"
    Private host As AddInHost
    ''' <summary>
    ''' Read by every helper that calls a rule, so BeginSession must have set it before any check
    ''' callback runs.
    ''' </summary>
    Private solution As SolutionManager
    ''' <summary>
    ''' Filled by BeginSession with active ObjectPropertiesConditionCheck rules only.
    ''' CheckObjectProperties relies on that when it casts each entry.
    ''' </summary>
    Private ObjectPropertiesCriteria As New List(Of ProgrammingRuleBase) 'Condition of type Object Properties
    ''' <summary>
    ''' Holds the other active ConditionRuleBase rules. Every CheckProgRule and CheckProgRules
    ''' overload casts each entry to ConditionRuleBase.
    ''' </summary>
    Private AutomationCriteria As New List(Of ProgrammingRuleBase)      'Condition of type Programmation Rule Automation
    ''' <summary>
    ''' Rebuilt on each CheckProjectNames call from the selected projects that have an EnvDTE
    ''' project.
    ''' </summary>
    Private ProjectFiles As List(Of Project)
    ''' <summary>
    ''' SelectedProjectItems and ClassesInFile are replaced by each CheckProjFileReview call whose
    ''' project has child items; otherwise they keep their previous lists.
    ''' </summary>
    Private SelectedProjectItems As List(Of ProjectItem)
    Private ClassesInFile As List(Of ProjectItem)
#End Region

#Region "Protected methods"
    Protected Overrides Sub ConfigureRule(ByVal builder As RuleBuilder)
        builder.SetName(ReviewName)
        builder.SetTitleKey("TextProgrammingRulesReview")
        ' Both flags are combined with Or; the designer callbacks below pass Scope2 and the code
        ' element callback passes Scope4.
        builder.SetScope(ScopeFlags.Scope2 Or ScopeFlags.Scope4)
        builder.SetImageIndex(40)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        Return New ReviewSession(Me)
    End Function

    Protected Overrides Function ControlType() As System.Type
        Return GetType(ProgrammingRuleEditor)
    End Function

    Protected Overrides Function ReviewCategory() As ConditionTypes
        Return ConditionTypes.al
    End Function

    ''' <summary>
    ''' Must run before the check callbacks. It takes host and solution from the current operation
    ''' and rebuilds both rule lists from the session's rules.
    ''' </summary>
    Protected Overrides Sub BeginSession(ByVal objects As OptionsPageBase, ByRef cancel As Boolean)
        Dim cond As ProgrammingRuleBase
        Dim reviewTool As ReviewSession = DirectCast(objects, ReviewSession)
        Me.host = Me.Operation.Host
        Me.solution = Me.host.SolutionManager()

        'Store System.Conditions for review process
        Me.ObjectPropertiesCriteria.Clear()
        Me.AutomationCriteria.Clear()
        For Each cond In reviewTool.Rules
            ' Inactive rules, and rules of neither type, go into no list, so no helper ever sees
            ' them.
            If cond.GetActive() Then
                ' The object-properties test comes first, so a rule passing both tests is filed
                ' only as an object-properties rule.
                If TypeOf (cond) Is ObjectPropertiesConditionCheck Then
                    Me.ObjectPropertiesCriteria.Add(cond)
                ElseIf TypeOf (cond) Is ConditionRuleBase Then
                    AutomationCriteria.Add(cond)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks run in this order: RuleKind.c, RuleKind.d, the loaded projects, then the selected
    ''' projects under RuleKind.k. Each step runs only if every step before it passed.
    ''' </summary>
    Protected Overrides Sub CheckProjectNames(ByVal objects As OptionsPageBase, ByVal selectedObjects As List(Of ProjectInfo), ByRef cancel As Boolean)
        Dim value As Boolean = True

        ' A fresh list each call, so projects from an earlier selection are not checked again.
        ProjectFiles = New List(Of Project)

        value = CheckAllProjKinds()

        If value Then
            value = CheckReferencedProj()
        End If

        If value Then
            value = CheckLoadedProjects()
        End If

        ' With no selection, the RuleKind.k step is skipped and value keeps the result of the
        ' earlier steps.
        If value AndAlso Not selectedObjects Is Nothing Then
            For Each proj As ProjectInfo In selectedObjects
                Dim projectFile As Project = proj.Project
                If Not projectFile Is Nothing Then
                    ProjectFiles.Add(projectFile)
                End If
            Next
            ' Nine arguments select the CheckProgRules overload that only runs CheckItems, so
            ' nothing is applied per project here.
            value = CheckProgRules(ProjectFiles, RuleKind.k, Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        End If

        If Not value Then
            cancel = True
        End If
    End Sub

    Protected Overrides Sub CheckSolution(ByVal objects As OptionsPageBase, ByRef cancel As Boolean)
        Dim value As Boolean = True

        ' Eight arguments select the CheckProgRule overload that only runs CheckOperator for each
        ' automation rule under RuleKind.k.
        value = CheckProgRule(RuleKind.k, Nothing, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

        If Not value Then
            cancel = True
        End If
    End Sub

    Protected Overrides Sub CheckNames(ByVal objects As OptionsPageBase, ByVal selectedProjectItemFullNames As List(Of String), ByRef cancel As Boolean)
        ' Automation rules first see the whole list under RuleKind.e. That overload applies each
        ' name as RuleKind.f, the same kind that the per-item loop below evaluates.
        cancel = Not CheckProgRules(selectedProjectItemFullNames, RuleKind.e, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        If Not cancel AndAlso Not selectedProjectItemFullNames Is Nothing Then
            For Each projectItemFullName As String In selectedProjectItemFullNames
                ' Each name goes in the objectName slot, the same slot the RuleKind.e case of
                ' CheckProgRules fills. The first failure leaves cancel True and ends the loop.
                cancel = Not CheckObjectProperties(RuleKind.f, projectItemFullName, "", Nothing, "", "", Nothing, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

                If cancel Then Exit For
            Next
        End If
    End Sub

    Protected Overrides Sub CheckParentNames(ByVal objects As OptionsPageBase, ByVal selectedFolderFullNames As List(Of String), ByRef cancel As Boolean)
        ' Same pattern as CheckNames, for folders: RuleKind.g for the list, RuleKind.h for each
        ' folder, with the folder name in the objectFullName slot.
        cancel = Not CheckProgRules(selectedFolderFullNames, RuleKind.g, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        If Not cancel AndAlso Not selectedFolderFullNames Is Nothing Then
            For Each folderFullName As String In selectedFolderFullNames
                cancel = Not CheckObjectProperties(RuleKind.h, "", folderFullName, Nothing, "", "", Nothing, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

                If cancel Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' For one project, checks the project's own properties, then its references, then its folders
    ''' and files. It stops at the first failure, and does nothing when targetProject is Nothing.
    ''' </summary>
    Protected Overrides Sub CheckSubjectItems(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
        Dim value As Boolean = True

        If Not targetProject Is Nothing Then
            ' CheckProjProp evaluates RuleKind.l object properties and, when they pass, applies
            ' RuleKind.k automation rules to the project.
            value = CheckProjProp(targetProject)

            If value Then
                ' Nine arguments, so the references only go through CheckItems under RuleKind.s.
                value = CheckProgRules(references, RuleKind.s, targetProject, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
            End If

            If value Then
                value = CheckProjFileReview(targetProject)
            End If
        End If

        If Not value Then
            cancel = True
        End If
    End Sub

    Protected Overrides Sub CheckProjectItemNames(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
        Dim value As Boolean = True

        ' Operator checks for RuleKind.w, RuleKind.u and RuleKind.s run in that order, and the
        ' remaining checks are skipped after a failure.
        value = CheckProgRule(RuleKind.w, targetProject, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

        If value Then
            value = CheckProgRule(RuleKind.u, targetProject, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        End If
        If value Then
            value = CheckProgRule(RuleKind.s, targetProject, Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        End If

        If Not value Then
            cancel = True
        End If
    End Sub

    Protected Overrides Sub CheckSubjectNames(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal selectedProjectSubFolders As List(Of String), ByRef cancel As Boolean)
        ' Subfolders follow the CheckNames pattern with RuleKind.m and RuleKind.n. The subfolder
        ' name goes in the parentName slot, together with targetProject.
        cancel = Not CheckProgRules(selectedProjectSubFolders, RuleKind.m, targetProject, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        If Not cancel AndAlso Not selectedProjectSubFolders Is Nothing Then
            For Each projectSubFolderFullName As String In selectedProjectSubFolders
                cancel = Not CheckObjectProperties(RuleKind.n, "", "", targetProject, projectSubFolderFullName, "", Nothing, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

                If cancel Then Exit For
            Next
        End If
    End Sub

    Protected Overrides Sub CheckSubjectItems(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal selectedProjectFiles As List(Of String), ByRef cancel As Boolean)
        ' Files use RuleKind.o for the list and RuleKind.p for each file, with the file name in
        ' the parentFullName slot.
        cancel = Not CheckProgRules(selectedProjectFiles, RuleKind.o, targetProject, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        If Not cancel AndAlso Not selectedProjectFiles Is Nothing Then
            For Each projectFileFullName As String In selectedProjectFiles
                cancel = Not CheckObjectProperties(RuleKind.p, "", "", targetProject, "", projectFileFullName, Nothing, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

                If cancel Then Exit For
            Next
        End If
    End Sub

    Protected Overrides Sub CheckConfigurations(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal selectedConfigurations As List(Of Configuration), ByRef cancel As Boolean)
        ' Configurations use RuleKind.q and RuleKind.r. The configuration and platform names fill
        ' the two parent slots, and the Configuration object is passed as well.
        cancel = Not CheckProgRules(selectedConfigurations, RuleKind.q, targetProject, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        If Not cancel AndAlso Not selectedConfigurations Is Nothing Then
            For Each config As Configuration In selectedConfigurations
                cancel = Not CheckObjectProperties(RuleKind.r, "", "", targetProject, config.ConfigurationName, config.PlatformName, config, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)

                If cancel Then Exit For
            Next
        End If
    End Sub

    Protected Overrides Sub CheckItemCondition(ByVal objects As OptionsPageBase, ByVal targetProject As ProjectInfo, ByVal reference As ReferenceInfo, ByRef cancel As Boolean)
        ' RuleKind.t object properties alone decide cancel. RuleKind.s automation is then applied
        ' to this reference when they pass.
        cancel = Not CheckProgRule(RuleKind.s, RuleKind.t, "", _
            "", targetProject, Nothing, "", "", reference, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' cancel is left unchanged when there is no item or the item has no project.
    ''' </summary>
    Protected Overrides Sub CheckProjectItems(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByRef cancel As Boolean)
        If Not selectedItem Is Nothing Then
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing Then
                ' Project items pair RuleKind.x object properties with RuleKind.w automation.
                cancel = Not CheckProgRule(RuleKind.w, RuleKind.x, "", _
                    "", projFile, Nothing, "", "", _
                    Nothing, selectedItem, _
                    ScopeFlags.Scope1, Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    Protected Overrides Sub CheckItemPath(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByRef cancel As Boolean)
        If Not selectedItem Is Nothing Then
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing Then
                ' Same as CheckProjectItems, but pairs RuleKind.v with RuleKind.u.
                cancel = Not CheckProgRule(RuleKind.u, RuleKind.v, "", _
                    "", projFile, Nothing, "", "", _
                    Nothing, selectedItem, _
                    ScopeFlags.Scope1, Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a designer nothing is checked and cancel stays unchanged. Because value starts True,
    ''' a root that is not a form skips only the RuleKind.y check, and RuleKind.z still runs.
    ''' </summary>
    Protected Overrides Sub CheckElementFilter(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal elements As NamedItemList, ByRef cancel As Boolean)
        Dim value As Boolean = True

        If Not selectedItem Is Nothing Then
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing AndAlso Not designer Is Nothing Then
                Dim rootComponent As ControlWrapper = designer.RootComponent()
                If Not rootComponent Is Nothing AndAlso rootComponent.IsForm() Then
                    value = CheckObjectProperties(RuleKind.y, "", _
                        "", projFile, "", "", Nothing, _
                        Nothing, selectedItem, _
                        ScopeFlags.Scope2, designer, rootComponent, Nothing)
                End If
                If value Then
                    ' Nine arguments, so the elements only go through CheckItems under RuleKind.z,
                    ' with selectedItem in the item slot. A Nothing list returns True.
                    value = CheckProgRules(elements, RuleKind.z, projFile, Nothing, selectedItem, _
                        ScopeFlags.Scope2, designer, Nothing, Nothing)
                End If
            End If
        End If

        If Not value Then
            cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike CheckElementFilter, this runs the RuleKind.z operator check without requiring a
    ''' designer or a form root component.
    ''' </summary>
    Protected Overrides Sub CheckElementAttributes(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal elements As NamedItemList, ByRef cancel As Boolean)
        Dim value As Boolean = True

        If Not selectedItem Is Nothing Then
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing Then
                ' designer is passed on even when it is Nothing.
                value = CheckProgRule(RuleKind.z, projFile, _
                    Nothing, selectedItem, _
                    ScopeFlags.Scope2, designer, _
                    Nothing, Nothing)
            End If
        End If

        If Not value Then
            cancel = True
        End If
    End Sub

    Protected Overrides Sub CheckControl(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByRef cancel As Boolean)
        ' Both the control and the item are required; otherwise cancel is left unchanged.
        If Not control Is Nothing AndAlso Not selectedItem Is Nothing Then
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing Then
                ' RuleKind.aa object properties with RuleKind.z automation come first. RuleKind.ab
                ' object properties run only if they pass.
                cancel = Not CheckProgRule(RuleKind.z, RuleKind.aa, "", _
                                       "", projFile, Nothing, _
                                           "", "", Nothing, _
                                           selectedItem, _
                                           ScopeFlags.Scope2, designer, control, Nothing)
                If Not cancel Then
                    cancel = Not CheckObjectProperties(RuleKind.ab, "", _
                                     "", projFile, "", _
                                     "", Nothing, _
                                     Nothing, selectedItem, ScopeFlags.Scope2, designer, control, Nothing)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub CheckElement(ByVal objects As OptionsPageBase, ByVal selectedItem As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parent As CodeModelItem, ByRef cancel As Boolean)
        If Not element Is Nothing AndAlso Not selectedItem Is Nothing Then
            Dim procedures As List(Of CodeModelItem)
            Dim elementKind As AddInSupport.DeclarationKind
            Dim kind As RuleKind
            Dim projFile As ProjectInfo = selectedItem.Project()
            If Not projFile Is Nothing Then

                elementKind = element.GetKind()
                ' The rule kind follows the code element's declaration kind, so one callback
                ' serves every element kind that FromCodeElementKind maps.
                kind = RuleNode.FromCodeElementKind(elementKind)
                cancel = Not CheckObjectProperties(kind, "", _
                                "", projFile, "", _
                                "", Nothing, _
                                Nothing, selectedItem, _
                                ScopeFlags.Scope4, Nothing, Nothing, element)

                If Not cancel Then
                    ' Reached only when the element passed. The Parameters() list is checked under
                    ' RuleKind.aw, whose case in CheckProgRules applies each entry as RuleKind.ax
                    ' in the element slot.
                    procedures = element.Parameters()
                    ' A Nothing list leaves cancel as the element check set it.
                    If Not procedures Is Nothing Then
                        cancel = Not CheckProgRules(procedures, RuleKind.aw, projFile, selectedItem, ScopeFlags.Scope4, _
                                    Nothing, Nothing, element)
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Private methods"

    ''' <summary>
    ''' Items are split by kind: files go to the third list, folders to the second. Items whose
    ''' x() is Nothing are dropped, and a Nothing input list adds nothing. Both target lists must
    ''' already exist.
    ''' </summary>
    Private Sub CheckProjectItemIn(ByVal projectItems As List(Of ProjectItemWrapper), ByVal fileItems As List(Of ProjectItem), _
       ByVal selectedProjItemsClassInFile As List(Of ProjectItem))

        Dim projectFileToBeReviewed As ProjectItem
        Dim item As ProjectItemWrapper
        If Not projectItems Is Nothing Then
            For Each item In projectItems
                projectFileToBeReviewed = item.ProjectItem()

                If Not projectFileToBeReviewed Is Nothing Then
                    If Not item.IsFolder Then
                        selectedProjItemsClassInFile.Add(projectFileToBeReviewed)

                    Else
                        fileItems.Add(projectFileToBeReviewed)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the object-properties rules in list order against one object and returns False at the
    ''' first rule whose Evaluate returns False; later rules are not evaluated. With no such rules
    ''' it returns True. The string and object slots reach Evaluate by position, so each caller
    ''' picks the slot that fits its RuleKind.
    ''' </summary>
    Private Function CheckObjectProperties(ByVal objectType As RuleKind, ByVal objectName As String, _
            ByVal objectFullName As String, ByVal objectProject As ProjectInfo, _
            ByVal parentName As String, ByVal parentFullName As String, _
            ByVal config As Configuration, _
            ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, _
            ByVal scope As ScopeFlags, ByVal designer As DesignerContext, _
            ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        Dim result As Boolean = True

        For Each obj As ProgrammingRuleBase In Me.ObjectPropertiesCriteria
            ' The cast holds because BeginSession puts only ObjectPropertiesConditionCheck rules
            ' in this list.
            Dim condition As ObjectPropertiesConditionCheck = DirectCast(obj, ObjectPropertiesConditionCheck)
            result = condition.Evaluate(Me, objectType, Me.solution, _
                objectName, objectFullName, _
                objectProject, config, parentName, parentFullName, _
                reference, item, _
                scope, designer, control, element)

            If Not result Then
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' RuleKind.None in either kind turns that half off. The automation rules are applied only when
    ''' the object-property check passed, and their outcome is not part of the returned value.
    ''' </summary>
    Private Function CheckProgRule(ByVal ruletype As RuleKind, ByVal propertiesType As RuleKind, _
            ByVal elementToBeAnalysedName As String, ByVal elementFolderName As String, _
            ByVal targetProject As ProjectInfo, ByVal config As Configuration, _
            ByVal projectConfigurationName As String, ByVal projectPlatformName As String, _
            ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, _
            ByVal scope As ScopeFlags, ByVal designer As DesignerContext, _
            ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        Dim value As Boolean = True

        If propertiesType <> RuleKind.None Then
            ' The element and folder names take the objectName and objectFullName slots, and the
            ' project configuration and platform names take the two parent slots.
            value = CheckObjectProperties(propertiesType, elementToBeAnalysedName, elementFolderName, targetProject, _
                projectConfigurationName, projectPlatformName, config, reference, item, scope, _
                designer, control, element)
        End If

        If value AndAlso ruletype <> RuleKind.None Then
            ' ApplyItem runs for each automation rule in turn, with no early exit, and its results
            ' are not collected.
            For Each rule As ProgrammingRuleBase In Me.AutomationCriteria
                Dim currautomcond As ConditionRuleBase = DirectCast(rule, ConditionRuleBase)

                currautomcond.ApplyItem(Me, ruletype, propertiesType, Me.solution, _
                                elementToBeAnalysedName, elementFolderName, targetProject, _
                                projectConfigurationName, projectPlatformName, _
                                config, reference, _
                                item, designer, control, element)
            Next
        End If

        Return value
    End Function

    ''' <summary>
    ''' For each automation rule, CheckItems runs first. On success, each item is applied under its
    ''' paired kind, and then the operator is checked. The first False is returned at once. Kinds
    ''' outside the Select Case apply nothing. Returns True with no rules, no items or RuleKind.None.
    ''' </summary>
    Private Function CheckProgRules(ByVal items As System.Collections.IEnumerable, _
            ByVal objectType As RuleKind, ByVal targetProject As ProjectInfo, _
            ByVal item As ProjectItemWrapper, _
            ByVal scope As ScopeFlags, ByVal designer As DesignerContext, _
            ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        Dim value As Boolean = True

        If objectType <> RuleKind.None AndAlso Not items Is Nothing Then
            For Each rule As ProgrammingRuleBase In Me.AutomationCriteria
                Dim currautomcond As ConditionRuleBase = DirectCast(rule, ConditionRuleBase)

                ' value is overwritten for each rule. Any rule that fails returns at once, so
                ' reaching the end of the loop means every rule passed.
                value = currautomcond.CheckItems(Me, objectType, items, Me.solution, _
                    targetProject, item, _
                    scope, designer, control, element)

                If value Then

                    ' Each case pairs the collection kind with the per-item kind, for example
                    ' RuleKind.e with RuleKind.f. Each item goes in the same slot that the
                    ' matching direct CheckObjectProperties call uses: e names go first, g folders
                    ' second, i projects in the project slot.
                    Select Case objectType
                        Case RuleKind.e
                            ' The typed For Each casts every element, so items must hold the type
                            ' the case expects: strings for e, g, m and o, ProjectInfo for i,
                            ' Configuration for q, and CodeModelItem for aw.
                            For Each projectItemFullName As String In items
                                currautomcond.ApplyItem(Me, RuleKind.e, RuleKind.f, Me.solution, _
                                                   projectItemFullName, "", Nothing, "", "", _
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.g
                            For Each folderFullName As String In items
                                currautomcond.ApplyItem(Me, RuleKind.g, RuleKind.h, Me.solution, _
                                                                    "", folderFullName, Nothing, "", "", _
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.i
                            For Each projectFile As ProjectInfo In items
                                currautomcond.ApplyItem(Me, RuleKind.i, RuleKind.j, Me.solution, _
                                                               "", "", projectFile, "", "", _
                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.m
                            For Each projectSubFolderFullName As String In items
                                currautomcond.ApplyItem(Me, RuleKind.m, RuleKind.n, Me.solution, _
                                                             "", "", targetProject, projectSubFolderFullName, "", _
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.o
                            For Each projectFileFullName As String In items
                                currautomcond.ApplyItem(Me, RuleKind.o, RuleKind.p, Me.solution, _
                                                               "", "", targetProject, "", projectFileFullName, _
                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.q
                            For Each config As Configuration In items
                                ' The configuration's own names fill the two name slots, as in
                                ' CheckConfigurations.
                                currautomcond.ApplyItem(Me, RuleKind.q, RuleKind.r, Me.solution, _
                                                                "", "", targetProject, config.ConfigurationName, config.PlatformName, _
                                                                config, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Next

                        Case RuleKind.aw
                            For Each procedure As CodeModelItem In items
                                ' The current entry takes the element slot and the project item
                                ' takes the item slot.
                                currautomcond.ApplyItem(Me, RuleKind.aw, RuleKind.ax, Me.solution, _
                                                                "", "", targetProject, "", "", _
                                                                Nothing, Nothing, item, Nothing, Nothing, procedure)
                            Next
                    End Select

                End If
                If value Then
                    ' CheckOperator runs only after CheckItems succeeded for the same rule.
                    value = currautomcond.CheckOperator(Me, objectType, Me.solution, targetProject, item, _
                                           scope, designer, control, element)
                End If
                If Not value Then Return value
            Next
        End If
        Return value

    End Function

    ''' <summary>
    ''' Reached with nine arguments. It only runs CheckItems for each automation rule and returns at
    ''' the first False. RuleKind.None or a Nothing list returns True without calling any rule.
    ''' </summary>
    Private Function CheckProgRules(ByVal items As System.Collections.IEnumerable, _
            ByVal objectType As RuleKind, ByVal targetProject As ProjectInfo, _
            ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, _
            ByVal scope As ScopeFlags, ByVal designer As DesignerContext, _
            ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        Dim value As Boolean = True

        If objectType <> RuleKind.None AndAlso Not items Is Nothing Then
            For Each rule As ProgrammingRuleBase In Me.AutomationCriteria
                Dim currautomcond As ConditionRuleBase = DirectCast(rule, ConditionRuleBase)
                value = currautomcond.CheckItems(Me, objectType, items, Me.solution, _
                    targetProject, item, _
                    scope, designer, control, element)

                If Not value Then Return value
            Next
        End If

        Return value
    End Function

    ''' <summary>
    ''' Runs the operator check only, with no item collection. Unlike the other helpers, it has no
    ''' RuleKind.None guard.
    ''' </summary>
    Private Function CheckProgRule(ByVal objectType As RuleKind, ByVal targetProject As ProjectInfo, _
            ByVal reference As ReferenceInfo, ByVal item As ProjectItemWrapper, _
            ByVal scope As ScopeFlags, ByVal designer As DesignerContext, _
            ByVal control As ControlWrapper, ByVal element As CodeModelItem) As Boolean
        Dim value As Boolean = True

        ' With no automation rules the loop does not run and True is returned.
        For Each rule As ProgrammingRuleBase In Me.AutomationCriteria
            Dim currautomcond As ConditionRuleBase = DirectCast(rule, ConditionRuleBase)

            value = currautomcond.CheckOperator(Me, objectType, Me.solution, targetProject, item, _
                scope, designer, control, element)

            If Not value Then Return value
        Next

        Return value
    End Function


    Private Function CheckAllProjKinds() As Boolean
        Dim value As Boolean = True

        ' Solution-wide object-properties check under RuleKind.c, with no object in any slot.
        value = CheckObjectProperties(RuleKind.c, "", "", _
            Nothing, "", "", Nothing, _
            Nothing, Nothing, ScopeFlags.Scope1, _
            Nothing, Nothing, Nothing)
        Return value
    End Function

    Private Function CheckReferencedProj() As Boolean
        Dim value As Boolean = True

        ' As CheckAllProjKinds, but under RuleKind.d.
        value = CheckObjectProperties(RuleKind.d, "", "", _
                   Nothing, "", "", Nothing, _
                   Nothing, Nothing, ScopeFlags.Scope1, _
                   Nothing, Nothing, Nothing)

        Return value
    End Function

    Private Function CheckLoadedProjects() As Boolean
        Dim value As Boolean = True

        Dim loadedProjects As List(Of ProjectInfo) = Me.solution.GetLoadedProjects()
        ' When GetLoadedProjects returns Nothing, both steps are skipped and True is returned.
        If Not loadedProjects Is Nothing Then
            ' Eight arguments select the applying overload, whose RuleKind.i case applies each
            ' project as RuleKind.j.
            value = CheckProgRules(loadedProjects, _
                                        RuleKind.i, Nothing, _
                                         Nothing, _
                                         ScopeFlags.Scope1, _
                                         Nothing, Nothing, Nothing)

            If value Then
                ' Each loaded project is then evaluated under RuleKind.j in the project slot, and
                ' the first failure ends the loop.
                For Each projectFile As ProjectInfo In loadedProjects
                    value = CheckObjectProperties(RuleKind.j, "", _
                    "", projectFile, "", _
                    "", Nothing, _
                    Nothing, Nothing, ScopeFlags.Scope1, _
                    Nothing, Nothing, Nothing)

                    If Not value Then
                        Exit For
                    End If
                Next
            End If
        End If

        Return value
    End Function

    Private Function CheckProjProp(ByVal targetProject As ProjectInfo) As Boolean
        Dim value As Boolean = True

        If Not targetProject Is Nothing Then
            ' Pairs RuleKind.l object properties with RuleKind.k automation. A Nothing project
            ' returns True.
            value = CheckProgRule(RuleKind.k, RuleKind.l, "", _
                                   "", targetProject, Nothing, _
                                   "", "", Nothing, Nothing, _
                                   ScopeFlags.Scope1, Nothing, Nothing, Nothing)
        End If

        Return value
    End Function

    ''' <summary>
    ''' targetProject must not be Nothing, and the only caller checks that first. Folders are
    ''' checked under RuleKind.w before the files that CheckProjectItemIn routes to ClassesInFile,
    ''' which use RuleKind.u.
    ''' </summary>
    Private Function CheckProjFileReview(ByVal targetProject As ProjectInfo) As Boolean
        Dim value As Boolean = True

        Dim projFolderFiles As List(Of ProjectItemWrapper) = targetProject.ChildItems()

        ' When ChildItems returns Nothing, both lists keep their previous contents and True is
        ' returned.
        If Not projFolderFiles Is Nothing Then
            SelectedProjectItems = New List(Of ProjectItem)
            ClassesInFile = New List(Of ProjectItem)

            CheckProjectItemIn(projFolderFiles, SelectedProjectItems, ClassesInFile)

            ' Nine arguments, so both lists only go through CheckItems.
            value = CheckProgRules(SelectedProjectItems, _
                                       RuleKind.w, targetProject, Nothing, Nothing, _
                                       ScopeFlags.Scope1, _
                                       Nothing, Nothing, Nothing)

            If value Then
                value = CheckProgRules(ClassesInFile, _
                    RuleKind.u, targetProject, _
                    Nothing, Nothing, ScopeFlags.Scope1, Nothing, Nothing, Nothing)
            End If
        End If

        Return value
    End Function
#End Region

End Class
