' Runs a configurable set of code-quality review rules over a solution, its projects, their
' references and configurations, and each file's designer, controls, components and code elements.
' Rules are registered once under their keys, and FindCommand copies the keys listed by the
' ReviewContext into a QualityReviewSelection. Every review pass then hands its subject to the
' selected rules in that order, each with the option page the context returns for it, and stops at
' the first rule that sets cancel. ExecuteCommand computes currentReviewState and starts the
' rules, and ExecuteOnRange later reads that state when it walks code elements. PrepareCommand
' ends the reviews, CompleteCommand cleans up the selected rules and OnCleanup releases every
' registered one, while the On-prefixed handlers route a call addressed to a rule name to the
' matching selected rule.
Imports System.ComponentModel.Design
Imports EnvDTE
Imports EnvDTE80

Friend NotInheritable Class ReviewQualityCommand
    Inherits GuardedTextCommand

    ''' <summary>
    ''' Holds every registered rule under its Key. It stays Nothing until GetRules runs CreateRules,
    ''' and FindRuleByName, FindRuleOfType and FindCommand enumerate or index it without creating
    ''' it, so GetRules must have been called before them. Values enumerate in key order under the
    ''' default string comparer, not in registration order.
    ''' </summary>
    Private rulesByKey As SortedList(Of String, ReviewItem)
    ''' <summary>
    ''' Set by ExecuteCommand from the selected rules at the start of each run and passed unchanged
    ''' into every ReviewCodeElements call from ExecuteOnRange, where it reaches
    ''' GetLocalDeclarations. Until ExecuteCommand has run it holds the enum's default value.
    ''' </summary>
    Private currentReviewState As AddInSupport.ReviewState
    Private commandName As String
    ''' <summary>
    ''' The status labels from here down are filled in ConfigureOperation with their first letter
    ''' lowered, so they read inside a sentence. Each one is the first placeholder of the
    ''' TextReviewing and TextReviewed messages, and the item's name is the second.
    ''' </summary>
    Private referenceText As String
    Private controlText As String
    Private attributesText As String
    Private parametersText As String
    Private methodContentsText As String
    Private membersText As String
    ''' <summary>
    ''' Consulted only in automated runs. Interactive runs ask the user instead, so changing this
    ''' value has no effect there.
    ''' </summary>
    Private buildBeforeAutomatedRun As Boolean

    Friend Function GetBuildBeforeAutomatedRun() As Boolean
        Return buildBeforeAutomatedRun
    End Function

    ''' <summary>
    ''' Takes effect at the next EnsureSolutionBuilt, which BeginReviews calls only when the
    ''' activation reason is not Repeat.
    ''' </summary>
    Friend Sub SetBuildBeforeAutomatedRun(ByVal value As Boolean)
        buildBeforeAutomatedRun = value
    End Sub

    ''' <summary>
    ''' Replaces any previous list with a fresh one holding eight rule instances. SortedList.Add
    ''' throws on a duplicate key, so if two rules reported the same Key, creation would stop at the
    ''' second one. rulesByKey would then keep the rules added before it, and GetRules would not
    ''' retry because the field is no longer Nothing.
    ''' </summary>
    Private Sub CreateRules()
        rulesByKey = New SortedList(Of String, ReviewItem)
        AddRule(New TabIndexReviewRule())
        AddRule(New AccessKeysReviewRule())
        AddRule(New DeadCodeRule())
        AddRule(New NomenclatureRulesReview())
        AddRule(New ProgrammingRulesReviewCheck())
        AddRule(New WordSpellChecker())
        AddRule(New CommentsReviewRule())
        AddRule(New CodeElementsOrderRule())
    End Sub

    Private Sub AddRule(ByVal rule As ReviewItem)
        ' The rule is attached to this command before it is stored, so a rule whose Add then fails
        ' on a duplicate key has still been attached.
        rule.AttachCommand(Me)
        rulesByKey.Add(rule.Key, rule)
    End Sub

    ''' <summary>
    ''' Matches on the exact runtime type's full name, namespace included, not on the rule's Name or
    ''' Key. A subclass therefore does not match its base type's name. The first match in key order
    ''' wins, and Nothing is returned when no rule matches.
    ''' </summary>
    Friend Function FindRuleByName(ByVal typeName As String) As ReviewItem
        Dim found As ReviewItem = Nothing

        For Each rule As ReviewItem In rulesByKey.Values
            If rule.GetType().FullName = typeName Then
                found = rule
                Exit For
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' Goes through the full-name comparison, so passing a base or interface type returns Nothing
    ''' unless some rule's runtime type is exactly that type.
    ''' </summary>
    Friend Function FindRuleByType(ByVal type As Type) As ReviewItem
        Dim rule As ReviewItem = FindRuleByName(type.FullName)
        Return rule
    End Function

    ''' <summary>
    ''' Uses the same exact full-name match as FindRuleByName. Because the names are equal, the
    ''' DirectCast to T cannot fail for types from the same assembly. When nothing matches, the
    ''' result is Nothing.
    ''' </summary>
    Friend Function FindRuleOfType(Of T As ReviewItem)() As T
        Dim found As T = Nothing
        Dim rule As ReviewItem
        Dim typeName As String = GetType(T).FullName

        For Each rule In rulesByKey.Values
            If rule.GetType().FullName = typeName Then
                found = DirectCast(rule, T)
                Exit For
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' Looks only among the rules chosen for this run, and compares by Name rather than Key or
    ''' type, so a registered rule that was not selected is not found. The DirectCast throws
    ''' InvalidCastException if command is not a QualityReviewSelection.
    ''' </summary>
    Friend Function FindRuleInSet(ByVal name As String, ByVal command As CodeCommand) As ReviewItem
        Dim found As ReviewItem = Nothing
        Dim rules As List(Of ReviewItem)
        Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

        rules = selection.SelectedReviews

        For Each rule As ReviewItem In rules
            If rule.Name = name Then
                found = rule
                Exit For
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' Returns True as soon as one rule shares at least one flag bit with scope. For example,
    ''' Scopes = Scope2 Or Scope4 tested against Scope4 gives Scope4, which is non-zero, so the
    ''' result is True. An empty list gives False.
    ''' </summary>
    Private Function AnyRuleHasScope(ByVal rules As List(Of ReviewItem), ByVal scope As ScopeFlags) As Boolean
        Dim result As Boolean

        For Each rule As ReviewItem In rules
            If (rule.Scopes And scope) <> 0 Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Decides whether the review may go ahead. Interactively, Cancel at the prompt returns False,
    ''' and OK builds and returns True only when the build succeeds. In automated mode, skipping the
    ''' build returns True, while a failed build returns False.
    ''' </summary>
    Private Function EnsureSolutionBuilt() As Boolean
        Dim build As Boolean
        Dim result As Boolean = True
        Dim commandText As String = Host.GetString("TextCommandReviewQuality")

        ' In automated runs no prompt is shown. The build happens only while buildBeforeAutomatedRun is
        ' True, and buildBeforeAutomatedRun starts True in the constructor.
        If Host.RunMode = Definitions.CommandDefinition.Automated Then
            build = buildBeforeAutomatedRun
        Else
            If Host.ShowMessage(Host.GetString("MsgSolutionMustBeBuilt", New String() {commandText}), MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) = DialogResult.Cancel Then
                build = False
            Else
                build = True
            End If
        End If

        ' A failed build shows the build-error message in both modes, including automated runs,
        ' and ends the run by returning False.
        If build Then
            If Not Host.SolutionManager.BuildSolution(Definitions.BuildOption.Default) Then
                result = False
                Host.ShowMessage(Host.GetString("MsgSolutionWithBuildErrors"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        Else
            ' Reached when the user pressed Cancel or the automated flag is off. Only the
            ' interactive case counts as a refusal, so the automated case is turned back into True
            ' on the next lines.
            result = False
            If Host.RunMode = Definitions.CommandDefinition.Automated Then
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns False when the build check fails or a rule cancels in BeginReview. A Repeat
    ''' activation skips both the build check and the switch to detailed progress, and goes straight
    ''' to the rules.
    ''' </summary>
    Private Function BeginReviews(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal reason As Definitions.ActivationReason) As Boolean
        Dim cancel As Boolean = False
        Dim rule As ReviewItem
        Dim page As OptionsPageBase

        If reason <> Definitions.ActivationReason.Repeat Then
            cancel = Not EnsureSolutionBuilt()
            If Not cancel Then
                ' Lets pending window messages run after the prompt and build, so the UI can
                ' repaint before the detailed progress display takes over.
                Application.DoEvents()
                MyBase.SetProgressStyle(Definitions.ProgressStyle.Detailed)
            End If
        End If

        If Not cancel Then
            ' Each selected rule gets BeginReview with its own page. The first rule that sets
            ' cancel stops the loop, so rules after it are not started.
            For Each rule In selection.SelectedReviews
                page = context.GetPage(rule)
                rule.BeginReview(page, cancel)
                If cancel Then
                    Exit For
                End If
            Next
        End If

        Return Not cancel
    End Function

    ''' <summary>
    ''' Gives each selected rule its EndReview in selection order. A rule that sets cancel stops the
    ''' loop, so later rules do not get EndReview, and nothing is returned, so the caller cannot
    ''' tell.
    ''' </summary>
    Private Sub EndReviews(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection)
        Dim cancel As Boolean = False
        Dim rule As ReviewItem
        Dim page As OptionsPageBase

        For Each rule In selection.SelectedReviews
            page = context.GetPage(rule)
            rule.EndReview(page, cancel)
            If cancel Then
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Project-wide pass: every rule receives the same flattened project list built by
    ''' CollectProjects. The pass returns False when a rule cancels.
    ''' </summary>
    Private Function ReviewProjects(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal projects As List(Of ProjectInfo)) As Boolean
        Dim cancel As Boolean = False

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjects(page, projects, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Solution-level pass with no subject beyond the page. It follows the same stop-on-cancel loop
    ''' and return value as the other passes.
    ''' </summary>
    Private Function ReviewSolution(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection) As Boolean
        Dim cancel As Boolean = False

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewSolution(page, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' The distinct configuration names are computed once before the loop, and the same list
    ''' instance is handed to every rule. A Nothing collection yields an empty list rather than
    ''' skipping the rules.
    ''' </summary>
    Private Function ReviewSolutionConfigurations(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal configurations As SolutionConfigurations) As Boolean
        Dim cancel As Boolean = False
        Dim names As List(Of String) = GetSolutionConfigurationNames(configurations)

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewSolutionConfigurations(page, names, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Same shape as the configuration-name pass, but over the distinct platform names of the
    ''' solution configurations.
    ''' </summary>
    Private Function ReviewSolutionPlatforms(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal configurations As SolutionConfigurations) As Boolean
        Dim cancel As Boolean = False
        Dim names As List(Of String) = GetSolutionPlatformNames(configurations)

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewSolutionPlatforms(page, names, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Hands the whole reference list of one project to each rule at once. ReviewReferences later
    ''' visits the same references one by one.
    ''' </summary>
    Private Function ReviewProjectReferences(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo)) As Boolean
        Dim cancel As Boolean = False

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjectReferences(page, project, references, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' The project's own References property is passed along with the project, so rules get the
    ''' list without a separate call.
    ''' </summary>
    Private Function ReviewProject(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo) As Boolean
        Dim cancel As Boolean = False

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProject(page, project, project.References, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Row names come from the project's configuration manager. A Nothing manager or any failure
    ''' reading it gives an empty list, and the rules are still called with it.
    ''' </summary>
    Private Function ReviewProjectConfigurationNames(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo, ByVal manager As EnvDTE.ConfigurationManager) As Boolean
        Dim cancel As Boolean = False
        Dim names As List(Of String) = GetConfigurationRowNames(manager)

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjectConfigurationNames(page, project, names, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Platform names are read the same way as the row names, so a missing manager again reaches
    ''' the rules as an empty list.
    ''' </summary>
    Private Function ReviewProjectPlatforms(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo, ByVal manager As EnvDTE.ConfigurationManager) As Boolean
        Dim cancel As Boolean = False
        Dim names As List(Of String) = GetPlatformNames(manager)

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjectPlatforms(page, project, names, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Rules receive every row-and-platform combination that GetConfigurations could resolve before
    ''' any error occurred.
    ''' </summary>
    Private Function ReviewProjectConfigurations(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo, ByVal manager As EnvDTE.ConfigurationManager) As Boolean
        Dim cancel As Boolean = False
        Dim configurations As List(Of EnvDTE.Configuration) = GetConfigurations(manager)

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjectConfigurations(page, project, configurations, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' The outer loop is over references and the inner loop over rules, so every rule sees one
    ''' reference before the next reference starts. A Nothing list returns True without calling any
    ''' rule.
    ''' </summary>
    Private Function ReviewReferences(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo)) As Boolean
        Dim cancel As Boolean = False

        If references IsNot Nothing Then
            For Each reference As ReferenceInfo In references
                Dim rule As ReviewItem
                Dim page As OptionsPageBase
                Dim referenceName As String = reference.AssemblyName

                MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {referenceText, referenceName}))

                For Each rule In selection.SelectedReviews
                    page = context.GetPage(rule)
                    rule.ReviewReference(page, project, reference, cancel)
                    If cancel Then
                        Exit For
                    End If
                Next

                ' The Reviewed status is shown even when a rule has just cancelled, and only after
                ' that does the outer loop stop.
                MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {referenceText, referenceName}))

                If cancel Then
                    Exit For
                End If
            Next
        End If

        Return Not cancel
    End Function

    Private Function ReviewProjectItem(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper) As Boolean
        Dim cancel As Boolean = False

        For Each rule As ReviewItem In selection.SelectedReviews
            Dim page As OptionsPageBase = context.GetPage(rule)
            rule.ReviewProjectItem(page, item, cancel)
            If cancel Then
                Exit For
            End If
        Next

        Return Not cancel
    End Function

    ''' <summary>
    ''' Runs only when a designer context exists. ExecuteOnRange creates one only for items with a
    ''' designer and when some rule has Scope2, and otherwise this returns True without calling
    ''' rules. The controls argument may still be Nothing here.
    ''' </summary>
    Private Function ReviewDesigner(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList) As Boolean
        Dim cancel As Boolean = False

        If designer IsNot Nothing Then
            For Each rule As ReviewItem In selection.SelectedReviews
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ReviewDesigner(page, item, designer, controls, cancel)
                If cancel Then
                    Exit For
                End If
            Next
        End If

        Return Not cancel
    End Function

    ''' <summary>
    ''' Same gate as ReviewDesigner, but each rule's ReviewComponents is called, after the
    ''' per-control pass in ExecuteOnRange.
    ''' </summary>
    Private Function ReviewComponents(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList) As Boolean
        Dim cancel As Boolean = False

        If designer IsNot Nothing Then
            For Each rule As ReviewItem In selection.SelectedReviews
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ReviewComponents(page, item, designer, controls, cancel)
                If cancel Then
                    Exit For
                End If
            Next
        End If

        Return Not cancel
    End Function

    ''' <summary>
    ''' Needs both a designer and a control list. Each entry of the list is treated as a
    ''' ControlWrapper, and a status message brackets the rules run for each control.
    ''' </summary>
    Private Function ReviewControls(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList) As Boolean
        Dim cancel As Boolean = False

        If designer IsNot Nothing AndAlso controls IsNot Nothing Then
            For Each control As ControlWrapper In controls
                Dim rule As ReviewItem
                Dim page As OptionsPageBase
                Dim controlName As String = control.Name

                MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {controlText, controlName}))

                For Each rule In selection.SelectedReviews
                    page = context.GetPage(rule)
                    rule.ReviewControl(page, item, designer, control, cancel)
                    If cancel Then
                        Exit For
                    End If
                Next

                MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {controlText, controlName}))

                If cancel Then
                    Exit For
                End If
            Next
        End If

        Return Not cancel
    End Function

    Private Sub GetDesignerRegionLines(ByVal item As ProjectItemWrapper, ByVal language As ExecutionFlags, ByRef startLine As Integer, ByRef endLine As Integer)
        startLine = 0
        endLine = 0

        Dim found As Boolean
        Dim document As DocumentWrapper
        Dim startPoint As EditPoint
        Dim endPoint As EditPoint
        Dim foundEnd As EditPoint = Nothing
        Dim foundStart As EditPoint = Nothing

        If item IsNot Nothing Then
            document = item.Document
            If document IsNot Nothing Then
                startPoint = document.GetStartEditPoint
                endPoint = document.GetEndEditPoint
                If startPoint IsNot Nothing AndAlso endPoint IsNot Nothing Then
                    Dim regionStart As String = LanguageSyntax.DesignerRegionStart(language)
                    If regionStart <> "" Then
                        found = False
                        Dim regionEnd As String
                        Dim ranges As TextRanges = Nothing
                        ' FindPatternInRange must both return True and set found. Either alone is
                        ' not enough to trust foundStart.
                        If EditHelper.FindPatternInRange(Host, startPoint, endPoint, regionStart, AddInSupport.FindOption.None, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, language, foundStart, foundEnd, ranges, found) Then
                            If found Then
                                startLine = foundStart.Line
                                regionEnd = LanguageSyntax.RegionEnd(language)
                                ' The end search starts at the start-marker match rather than at
                                ' the top of the file, so an end marker above the designer region
                                ' is never taken.
                                startPoint = foundStart
                                found = False
                                ranges = Nothing
                                If EditHelper.FindPatternInRange(Host, startPoint, endPoint, regionEnd, AddInSupport.FindOption.None, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, language, foundStart, foundEnd, ranges, found) Then
                                    If found Then
                                        endLine = foundStart.Line
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A start without an end is discarded, so callers only ever see (0, 0) or a pair in which
        ' both lines were found.
        If endLine = 0 Then
            startLine = 0
        End If
    End Sub

    Private Function IsDesignerGenerated(ByVal element As CodeModelItem, ByVal startLine As Integer, ByVal endLine As Integer) As Boolean
        Dim result As Boolean = False

        If element IsNot Nothing Then
            If startLine <> 0 AndAlso endLine <> 0 Then
                Dim point As EditPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
                If point IsNot Nothing AndAlso point.Line > startLine AndAlso point.Line < endLine Then
                    result = True
                End If
            End If

            If Not result Then
                ' Independent of any region, members with these exact short names are treated as
                ' designer-generated in every file. A user-written Dispose method is therefore
                ' excluded from review as well.
                Dim name As String = element.Name(AddInSupport.AttributeNameKind.ShortName)
                Select Case name
                    Case "components"
                        result = True
                    Case "Dispose"
                        result = True
                    Case "designerPlaceholderDeclaration"
                        result = True
                End Select
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' An element is reviewed unless it is designer-generated or is a field that holds one of the
    ''' form's controls. Neither case is reviewed by any rule, and neither are that element's
    ''' attributes, parameters or members.
    ''' </summary>
    Private Function MustReviewCodeElement(ByVal element As CodeModelItem, ByVal startLine As Integer, ByVal endLine As Integer, ByVal controls As NamedItemList) As Boolean
        Dim result As Boolean = True

        If IsDesignerGenerated(element, startLine, endLine) Then
            result = False
        ElseIf IsControlField(element, controls) Then
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only variable declarations can match. The short name is looked up in the control list, and
    ''' an empty name or a Nothing list never matches. The list is only filled when ExecuteOnRange
    ''' checked controls, so without a Scope2 rule no fields are excluded this way.
    ''' </summary>
    Private Function IsControlField(ByVal element As CodeModelItem, ByVal controls As NamedItemList) As Boolean
        Dim result As Boolean = False

        If controls IsNot Nothing AndAlso element IsNot Nothing AndAlso element.GetKind = AddInSupport.DeclarationKind.Variable Then
            Dim name As String = element.Name(AddInSupport.AttributeNameKind.ShortName)
            If name <> "" AndAlso controls.FindByName(name) IsNot Nothing Then
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Walks a code-element tree depth first. For each element it reviews the element itself, then
    ''' its attributes, then its parameters, then either its local declarations for methods or its
    ''' immediate members for container kinds, recursing into each non-empty child list. parent is
    ''' the element that owns the list, and Nothing at the top level.
    ''' </summary>
    Private Function ReviewCodeElements(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper, ByVal elements As List(Of CodeModelItem), ByVal parent As CodeModelItem, ByVal state As AddInSupport.ReviewState, ByVal designerStartLine As Integer, ByVal designerEndLine As Integer, ByVal controls As NamedItemList) As Boolean
        Dim cancel As Boolean = False

        If elements IsNot Nothing Then
            For Each element As CodeModelItem In elements
                Dim children As List(Of CodeModelItem)
                Dim kind As AddInSupport.DeclarationKind

                If MustReviewCodeElement(element, designerStartLine, designerEndLine, controls) Then
                    kind = element.GetKind

                    Dim elementName As String
                    Dim kindText As String = StringHelpers.ChangeFirstLetterCase(CodeModelItem.GetKindText(Host, kind, ExecutionFlags.Option1, AddInSupport.MemberRole.Default), AddInSupport.CaseMode.Lower)

                    elementName = element.FullName

                    MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {kindText, elementName}))
                    ' Status text is set around the call, and the Reviewed message appears even
                    ' when the review cancels.
                    cancel = Not ReviewCodeElement(context, selection, item, element, parent)
                    MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {kindText, elementName}))

                    If Not cancel Then
                        MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {attributesText, elementName}))
                        children = element.GetAttributes
                        If children IsNot Nothing AndAlso children.Count <> 0 Then
                            ' Attributes are walked with designer lines (0, 0), so only the
                            ' name-based designer check applies to them and a control-named field
                            ' test is irrelevant to them.
                            cancel = Not ReviewCodeElements(context, selection, item, children, element, state, 0, 0, controls)
                        End If
                        MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {attributesText, elementName}))
                    End If

                    If Not cancel Then
                        MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {parametersText, elementName}))
                        children = element.Parameters
                        If children IsNot Nothing AndAlso children.Count <> 0 Then
                            ' Parameters inherit the caller's designer lines, so a parameter that
                            ' starts inside the designer region is skipped like its method.
                            cancel = Not ReviewCodeElements(context, selection, item, children, element, state, designerStartLine, designerEndLine, controls)
                        End If
                        MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {parametersText, elementName}))
                    End If

                    If Not cancel Then
                        Select Case kind
                            Case AddInSupport.DeclarationKind.Method
                                MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {methodContentsText, elementName}))
                                ' Local constants and variables are fetched using the run's review
                                ' state and the element cache. They are walked with designer lines
                                ' (0, 0) because their positions are inside method bodies.
                                children = element.GetLocalDeclarations(state, ElementCache, Definitions.DeclarationRole.Any)
                                If children IsNot Nothing AndAlso children.Count <> 0 Then
                                    cancel = Not ReviewCodeElements(context, selection, item, children, element, state, 0, 0, controls)
                                End If
                                MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {methodContentsText, elementName}))

                            ' Kinds not listed here, such as Property, Event, Accessor and the
                            ' module and structure field kinds, fall through to Case Else and are
                            ' asked for their immediate members.
                            Case AddInSupport.DeclarationKind.Constant,
                                 AddInSupport.DeclarationKind.Variable,
                                 AddInSupport.DeclarationKind.EnumMember,
                                 AddInSupport.DeclarationKind.Delegate,
                                 AddInSupport.DeclarationKind.ExternalDeclaration,
                                 AddInSupport.DeclarationKind.Parameter,
                                 AddInSupport.DeclarationKind.Attribute,
                                 AddInSupport.DeclarationKind.AttributeArgument,
                                 AddInSupport.DeclarationKind.ImportStatement,
                                 AddInSupport.DeclarationKind.LocalConstant,
                                 AddInSupport.DeclarationKind.LocalVariable,
                                 AddInSupport.DeclarationKind.Unknown
                                ' These elements have no members to review

                            Case Else
                                MyBase.SetStatusText(Host.GetString("TextReviewing", New String() {membersText, elementName}))
                                children = element.GetChildren(AddInSupport.SearchScope.Members, Definitions.ChildQuery.Immediate)
                                If children IsNot Nothing AndAlso children.Count <> 0 Then
                                    cancel = Not ReviewCodeElements(context, selection, item, children, element, state, designerStartLine, designerEndLine, controls)
                                End If
                                MyBase.SetStatusText(Host.GetString("TextReviewed", New String() {membersText, elementName}))
                        End Select
                    End If

                    If cancel Then
                        Exit For
                    End If
                End If
            Next

            ' Runs once per list after all its elements, so a deep tree reaches it once for every
            ' non-empty child list. WaitAndUpdate can itself set cancel.
            If Not cancel Then
                WaitAndUpdate(cancel)
            End If
        End If

        Return Not cancel
    End Function

    ''' <summary>
    ''' Only the declaration kinds listed are handed to rules. Any other kind, including Unknown,
    ''' and a Nothing element return True without a rule call, so the walk continues into their
    ''' children.
    ''' </summary>
    Private Function ReviewCodeElement(ByVal context As ReviewContext, ByVal selection As QualityReviewSelection, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parent As CodeModelItem) As Boolean
        Dim cancel As Boolean = False

        If element IsNot Nothing Then
            Dim kind As AddInSupport.DeclarationKind = element.GetKind
            Select Case kind
                Case AddInSupport.DeclarationKind.Namespace,
                     AddInSupport.DeclarationKind.Class,
                     AddInSupport.DeclarationKind.Module,
                     AddInSupport.DeclarationKind.Structure,
                     AddInSupport.DeclarationKind.Interface,
                     AddInSupport.DeclarationKind.Enum,
                     AddInSupport.DeclarationKind.Property,
                     AddInSupport.DeclarationKind.Event,
                     AddInSupport.DeclarationKind.Accessor,
                     AddInSupport.DeclarationKind.Method,
                     AddInSupport.DeclarationKind.Constant,
                     AddInSupport.DeclarationKind.Variable,
                     AddInSupport.DeclarationKind.ModuleConstant,
                     AddInSupport.DeclarationKind.ModuleField,
                     AddInSupport.DeclarationKind.StructConstant,
                     AddInSupport.DeclarationKind.StructField,
                     AddInSupport.DeclarationKind.EnumMember,
                     AddInSupport.DeclarationKind.Delegate,
                     AddInSupport.DeclarationKind.ExternalDeclaration,
                     AddInSupport.DeclarationKind.Parameter,
                     AddInSupport.DeclarationKind.Attribute,
                     AddInSupport.DeclarationKind.AttributeArgument,
                     AddInSupport.DeclarationKind.ImportStatement,
                     AddInSupport.DeclarationKind.LocalConstant,
                     AddInSupport.DeclarationKind.LocalVariable

                    For Each rule As ReviewItem In selection.SelectedReviews
                        Dim page As OptionsPageBase = context.GetPage(rule)
                        rule.ReviewCodeElement(page, item, element, parent, cancel)
                        If cancel Then
                            Exit For
                        End If
                    Next
            End Select
        End If

        Return Not cancel
    End Function

    ''' <summary>
    ''' Appends to result, which the caller supplies. A Nothing list adds nothing, and recursion
    ''' depth follows the nesting of child projects.
    ''' </summary>
    Private Sub CollectProjects(ByVal projects As List(Of ProjectInfo), ByVal result As List(Of ProjectInfo))
        Dim project As ProjectInfo

        If projects IsNot Nothing Then
            For Each project In projects
                ' Solution items and miscellaneous files are left out of the project-level passes.
                If Not project.IsSolutionItemsOrMiscFiles Then
                    result.Add(project)
                End If
                ' Child projects are always visited, even under an excluded
                ' project. Parents come before their children, depth first.
                CollectProjects(project.ChildProjects, result)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Extended as soon as one selected rule reports extended review for its page.
    ''' Otherwise, including for an empty selection, it returns Normal.
    ''' </summary>
    Private Function GetReviewState(ByVal context As ReviewContext, ByVal rules As List(Of ReviewItem)) As AddInSupport.ReviewState
        Dim state As AddInSupport.ReviewState = AddInSupport.ReviewState.Normal

        For Each rule As ReviewItem In rules
            Dim page As OptionsPageBase = context.GetPage(rule)
            If rule.UsesExtendedReview(page) Then
                state = AddInSupport.ReviewState.Extended
                Exit For
            End If
        Next

        Return state
    End Function

    ''' <summary>
    ''' Collects distinct configuration names in first-seen order, using the case-sensitive equality
    ''' of List.Contains. Solution configurations that differ only by platform share a name, so they
    ''' contribute one entry.
    ''' </summary>
    Private Function GetSolutionConfigurationNames(ByVal configurations As SolutionConfigurations) As List(Of String)
        Dim names As New List(Of String)
        Dim configuration As SolutionConfiguration
        Dim name As String

        If configurations IsNot Nothing Then
            For Each configuration In configurations
                name = configuration.Name
                If Not names.Contains(name) Then
                    names.Add(name)
                End If
            Next
        End If

        Return names
    End Function

    Private Function GetSolutionPlatformNames(ByVal configurations As SolutionConfigurations) As List(Of String)
        Dim names As New List(Of String)
        Dim configuration As SolutionConfiguration
        Dim name As String

        If configurations IsNot Nothing Then
            For Each configuration In configurations
                ' The cast to SolutionConfiguration2 is needed for PlatformName. If it throws, the
                ' exception escapes to ExecuteItems, which cancels the run.
                name = DirectCast(configuration, SolutionConfiguration2).PlatformName
                If Not names.Contains(name) Then
                    names.Add(name)
                End If
            Next
        End If

        Return names
    End Function

    ''' <summary>
    ''' Any exception is swallowed and whatever was collected so far is returned. A Nothing manager,
    ''' which ExecuteOnItem passes when the configuration manager cannot be read, therefore yields
    ''' an empty list.
    ''' </summary>
    Private Function GetConfigurationRowNames(ByVal manager As EnvDTE.ConfigurationManager) As List(Of String)
        Dim names As New List(Of String)
        Dim name As String

        Try
            For Each name In DirectCast(manager.ConfigurationRowNames, Object())
                names.Add(name)
            Next
        Catch ex As Exception
        End Try

        Return names
    End Function

    Private Function GetPlatformNames(ByVal manager As EnvDTE.ConfigurationManager) As List(Of String)
        Dim names As New List(Of String)
        Dim name As String

        Try
            ' Platform names are read from the same manager and swallow failures the same way, so
            ' a missing manager again gives an empty list.
            For Each name In DirectCast(manager.PlatformNames, Object())
                names.Add(name)
            Next
        Catch ex As Exception
        End Try

        Return names
    End Function

    ''' <summary>
    ''' Builds the cross product of row names and platform names in row-major order. For example,
    ''' rows Debug and Release with platforms x86 and x64 give four Item calls: Debug/x86,
    ''' Debug/x64, Release/x86 and Release/x64. An exception at any point keeps the entries added
    ''' before it and drops the rest.
    ''' </summary>
    Private Function GetConfigurations(ByVal manager As EnvDTE.ConfigurationManager) As List(Of EnvDTE.Configuration)
        Dim configurations As New List(Of EnvDTE.Configuration)

        Try
            For Each rowName As String In DirectCast(manager.ConfigurationRowNames, IEnumerable)
                Dim configuration As EnvDTE.Configuration
                For Each platformName As String In DirectCast(manager.PlatformNames, IEnumerable)
                    configuration = manager.Item(rowName, platformName)
                    configurations.Add(configuration)
                Next
            Next
        Catch ex As Exception
        End Try

        Return configurations
    End Function

    ''' <summary>
    ''' Enabled by default, so an automated run builds before reviewing unless SetBuildBeforeAutomatedRun(False)
    ''' is called.
    ''' </summary>
    Friend Sub New(ByVal commandName As String)
        ' Rules are not created here. rulesByKey stays Nothing until GetRules is first called.
        buildBeforeAutomatedRun = True
        Me.commandName = commandName
    End Sub

    ''' <summary>
    ''' Creates the rules on first call and afterwards returns the same instance, so every caller
    ''' shares, and can change, the one registry.
    ''' </summary>
    Friend Function GetRules() As SortedList(Of String, ReviewItem)
        If rulesByKey Is Nothing Then
            CreateRules()
        End If
        Return rulesByKey
    End Function

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)
        ' Besides filling the settings, which are passed on as they stand, this loads the status
        ' labels. Those labels stay Nothing until this method has run, and the reference, control
        ' and code-element passes rely on them.
        settings.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        settings.Kinds = ScopeFlags.Scope1 Or ScopeFlags.Scope2 Or ScopeFlags.Scope4 Or ScopeFlags.Scope8 Or ScopeFlags.Scope16
        settings.Includes = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project
        settings.Mode = Definitions.AvailabilityKind.SolutionOpen
        settings.Excludes = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project
        settings.Pattern = "ReviewQuality"
        settings.Index = 149
        settings.MatchMode = SearchOptions.Option1
        settings.Flags = Definitions.FlagGroup.ShowResults Or Definitions.FlagGroup.AllowCancel
        settings.Label = "ViewQualityReviewResults"
        settings.TargetType = GetType(RuleViolationResultPane)
        settings.Replacement = Host.GetString("TextCommandReviewQuality")

        referenceText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextReference"), AddInSupport.CaseMode.Lower)
        controlText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextControl"), AddInSupport.CaseMode.Lower)
        attributesText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextCodeElementKindAttributes"), AddInSupport.CaseMode.Lower)
        parametersText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextCodeElementKindParameters"), AddInSupport.CaseMode.Lower)
        methodContentsText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextCodeElementKindMethodConstantsAndVariables"), AddInSupport.CaseMode.Lower)
        membersText = StringHelpers.ChangeFirstLetterCase(Host.GetString("TextCodeElementKindMembers"), AddInSupport.CaseMode.Lower)
    End Sub

    ''' <summary>
    ''' A new ReviewContext is made for each operation. It supplies each rule's page through GetPage
    ''' and, for FindCommand, the ReviewsBeforeBuild key list.
    ''' </summary>
    Protected Overrides Function ResolveElement() As ContextualOperation
        Return New ReviewContext(Me, Definitions.ResourceProvider.Default)
    End Function

    ''' <summary>
    ''' Creates an active selection, but this method adds no rules to it, unlike FindCommand.
    ''' </summary>
    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand
        Dim selection As New QualityReviewSelection(Me, AddInSupport.ActivationState.Active)
        Return selection
    End Function

    ''' <summary>
    ''' Turns the context's key list into a selection of registered rules and returns Nothing when
    ''' the list is empty.
    ''' </summary>
    Protected Overrides Function FindCommand(ByVal operation As ContextualOperation) As CodeCommand
        Dim keys As List(Of String)
        Dim context As ReviewContext = DirectCast(operation, ReviewContext)
        keys = context.ReviewsBeforeBuild

        Dim selection As QualityReviewSelection = Nothing
        Dim rule As ReviewItem
        Dim key As String

        ' When keys exist but none are registered, the selection is still returned with no rules,
        ' so every pass then completes at once without calling any rule.
        If keys.Count > 0 Then
            selection = New QualityReviewSelection(Me, AddInSupport.ActivationState.Active)
            For Each key In keys
                ' Keys with no registered rule are ignored. Rules are added in the order of
                ' ReviewsBeforeBuild, not key order, and that order is the order in which every
                ' review pass calls them. A key listed twice adds its rule twice.
                If rulesByKey.ContainsKey(key) Then
                    rule = rulesByKey(key)
                    selection.SelectedReviews.Add(rule)
                End If
            Next
        End If

        Return selection
    End Function

    ''' <summary>
    ''' The base completion runs first, then each selected rule's Cleanup. An exception from any
    ''' rule stops the cleanup of the rules after it and is shown rather than rethrown.
    ''' </summary>
    Protected Overrides Sub CompleteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        Dim context As ReviewContext
        Dim selection As QualityReviewSelection
        Dim rule As ReviewItem
        Dim page As SymbolNodeBase

        Try
            MyBase.CompleteCommand(operation, command)

            context = DirectCast(operation, ReviewContext)
            selection = DirectCast(command, QualityReviewSelection)

            For Each rule In selection.SelectedReviews
                page = context.GetPage(rule)
                rule.Cleanup(page)
            Next
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Releases every registered rule, not just the selected ones, and does nothing if the rules
    ''' were never created. An exception stops the remaining releases.
    ''' </summary>
    Protected Overrides Sub OnCleanup()
        Dim rule As ReviewItem

        Try
            If rulesByKey IsNot Nothing Then
                For Each rule In rulesByKey.Values
                    rule.Release()
                Next
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' After the base step, the review state is fixed before the rules begin, so it reflects the
    ''' whole selection for the rest of the run. In automated mode an exception is rethrown after
    ''' cancel is set, and interactively it is only shown.
    ''' </summary>
    Protected Overrides Sub ExecuteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef cancel As Boolean)
        Try
            MyBase.ExecuteCommand(operation, command, reason, cancel)

            If Not cancel Then
                Dim context As ReviewContext = DirectCast(operation, ReviewContext)
                Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

                currentReviewState = GetReviewState(context, selection.SelectedReviews)
                cancel = Not BeginReviews(context, selection, reason)
            End If
        Catch ex As Exception
            cancel = True
            If Host.RunMode = Definitions.CommandDefinition.Automated Then
                Throw
            End If
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Ends the selected rules' reviews through EndReviews. An exception is shown and not passed
    ''' on.
    ''' </summary>
    Protected Overrides Sub PrepareCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            EndReviews(context, selection)
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the project tree, runs the project-wide pass, then the solution configuration-name
    ''' pass and the solution platform pass, stopping at the first cancel.
    ''' </summary>
    Protected Overrides Sub ExecuteItems(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal projects As List(Of ProjectInfo), ByRef cancel As Boolean)
        Dim allProjects As List(Of ProjectInfo)
        Dim configurations As SolutionConfigurations = Nothing

        Try
            Dim context As ReviewContext
            Dim selection As QualityReviewSelection
            Dim solutionManager As SolutionManager = Host.SolutionManager

            allProjects = New List(Of ProjectInfo)
            CollectProjects(projects, allProjects)

            context = DirectCast(operation, ReviewContext)
            selection = DirectCast(command, QualityReviewSelection)

            cancel = Not ReviewProjects(context, selection, allProjects)

            If Not cancel Then
                ' If the solution's configurations cannot be read, configurations stays Nothing.
                ' The next two passes then hand the rules empty name lists instead of stopping the
                ' run.
                Try
                    configurations = solutionManager.CurrentSolution.SolutionBuild.SolutionConfigurations
                Catch ex As Exception
                End Try
            End If

            If Not cancel Then
                cancel = Not ReviewSolutionConfigurations(context, selection, configurations)
            End If

            If Not cancel Then
                cancel = Not ReviewSolutionPlatforms(context, selection, configurations)
            End If
        Catch ex As Exception
            cancel = True
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the solution-level pass and turns any exception into cancel, after showing it.
    ''' </summary>
    Protected Overrides Sub ProcessCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByRef cancel As Boolean)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            cancel = Not ReviewSolution(context, selection)
        Catch ex As Exception
            cancel = True
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' For one project, this runs the reference-list pass, configuration names, platforms,
    ''' configuration objects, and then each reference on its own, in that order, until a pass
    ''' cancels.
    ''' </summary>
    Protected Overrides Sub ExecuteOnItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef cancel As Boolean)
        Dim references As List(Of ReferenceInfo)
        Dim manager As EnvDTE.ConfigurationManager = Nothing

        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            references = project.References

            ' Failure to get the configuration manager is tolerated and leaves it Nothing. The
            ' three configuration passes then see empty lists.
            Try
                manager = project.Project.ConfigurationManager
            Catch ex As Exception
            End Try

            cancel = Not ReviewProjectReferences(context, selection, project, references)

            If Not cancel Then
                cancel = Not ReviewProjectConfigurationNames(context, selection, project, manager)
            End If

            If Not cancel Then
                cancel = Not ReviewProjectPlatforms(context, selection, project, manager)
            End If

            If Not cancel Then
                cancel = Not ReviewProjectConfigurations(context, selection, project, manager)
            End If

            If Not cancel Then
                cancel = Not ReviewReferences(context, selection, project, references)
            End If

            ' Clears the status line after the passes, including after a cancellation. It is not
            ' cleared when an exception occurs.
            MyBase.SetStatusText("")
        Catch ex As Exception
            cancel = True
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the per-project pass and turns any exception into cancel, after showing it.
    ''' </summary>
    Protected Overrides Sub ProcessItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef cancel As Boolean)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            cancel = Not ReviewProject(context, selection, project)
        Catch ex As Exception
            cancel = True
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reviews one file. Generated items are skipped without touching cancel. For the rest, the
    ''' item, designer, control, component and code-element passes run in that order, with
    ''' WaitAndUpdate between them, stopping at the first cancel.
    ''' </summary>
    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef cancel As Boolean)
        Dim codeElements As List(Of CodeModelItem) = Nothing
        Dim controls As NamedItemList = Nothing
        Dim designerEndLine As Integer
        Dim designerStartLine As Integer
        Dim designer As DesignerContext = Nothing
        Dim checkControls As Boolean = False
        Dim checkCode As Boolean = False

        Try
            MyBase.SetStatusText("")

            Dim language As ExecutionFlags
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            If item IsNot Nothing Then
                If Not item.IsGenerated Then
                    language = item.Language

                    If item.HasDesigner Then
                        ' Controls are gathered only for items with a designer and only when at
                        ' least one selected rule carries Scope2. Otherwise designer and controls
                        ' stay Nothing, and the designer, control and component passes call no
                        ' rule.
                        checkControls = AnyRuleHasScope(selection.SelectedReviews, ScopeFlags.Scope2)
                    End If

                    If item.HasCode Then
                        ' Code elements are walked only for items with code and when some selected
                        ' rule carries Scope4. Otherwise codeElements stays Nothing, and the
                        ' code-element pass returns True at once.
                        checkCode = AnyRuleHasScope(selection.SelectedReviews, ScopeFlags.Scope4)
                    End If

                    If checkControls Then
                        designer = New DesignerContext(Host, designerHost, language)
                        controls = designer.CollectComponents(Definitions.ChildScope.All, Definitions.SelectionSource.Root Or Definitions.SelectionSource.Selection, Definitions.ArrangeFlags.Recursive Or Definitions.ArrangeFlags.Methods, Definitions.SortMode.ByName)
                    End If

                    If checkCode Then
                        designerStartLine = 0
                        designerEndLine = 0
                        ' Without a designer host the region lines stay (0, 0), so
                        ' designer-generated code is then recognised only by the fixed member
                        ' names in IsDesignerGenerated.
                        If designerHost IsNot Nothing Then
                            GetDesignerRegionLines(item, language, designerStartLine, designerEndLine)
                        End If
                        codeElements = item.CodeElements
                    End If

                    cancel = Not ReviewProjectItem(context, selection, item)

                    If Not cancel Then
                        WaitAndUpdate(cancel)
                    End If

                    If Not cancel Then
                        cancel = Not ReviewDesigner(context, selection, item, designer, controls)
                    End If

                    If Not cancel Then
                        WaitAndUpdate(cancel)
                    End If

                    If Not cancel Then
                        cancel = Not ReviewControls(context, selection, item, designer, controls)
                    End If

                    If Not cancel Then
                        WaitAndUpdate(cancel)
                    End If

                    If Not cancel Then
                        cancel = Not ReviewComponents(context, selection, item, designer, controls)
                    End If

                    If Not cancel Then
                        WaitAndUpdate(cancel)
                    End If

                    If Not cancel Then
                        ' The top-level walk starts with no parent and uses the state fixed in
                        ' ExecuteCommand. The controls list is passed on so fields holding
                        ' controls are left out.
                        cancel = Not ReviewCodeElements(context, selection, item, codeElements, Nothing, currentReviewState, designerStartLine, designerEndLine, controls)
                    End If
                End If
            End If

            MyBase.SetStatusText("")
        Catch ex As Exception
            cancel = True
            ' As in ExecuteCommand, an automated run rethrows after setting cancel. An interactive
            ' run only shows the exception.
            If Host.RunMode = Definitions.CommandDefinition.Automated Then
                Throw
            End If
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' File-level pass that calls each selected rule's ReviewFile for the item, stopping when a
    ''' rule cancels. Exceptions become cancel.
    ''' </summary>
    Protected Overrides Sub ExecuteOnElement(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim selection As QualityReviewSelection = DirectCast(command, QualityReviewSelection)

            For Each rule As ReviewItem In selection.SelectedReviews
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ReviewFile(page, item, cancel)
                If cancel Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            cancel = True
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the rule of this name among the selected rules and forwards data to its PreExecute. An
    ''' unknown name does nothing, and exceptions are shown even in automated runs.
    ''' </summary>
    Protected Overrides Sub OnPreExecute(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.PreExecute(page, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same name-based routing as OnPreExecute, ending in the rule's Execute with the caller's
    ''' data.
    ''' </summary>
    Protected Overrides Sub OnExecute(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.Execute(page, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Here the text comes before the rule name in the parameters. It is forwarded to
    ''' ExecuteWithText ahead of data.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithText(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal ruleName As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithText(page, text, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Name-based routing to PostExecute. A rule that is registered but not selected is not
    ''' reached.
    ''' </summary>
    Protected Overrides Sub OnPostExecute(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.PostExecute(page, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the string argument and data to ExecuteWithArg of the selected rule with this name.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithArg(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal argument As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithArg(page, argument, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Routes a project-scoped call to ExecuteWithItem of the named selected rule, with the
    ''' caller's project and data.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithItem(page, project, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the project and data to QueryItem of the named rule. Nothing is returned to the
    ''' caller from here.
    ''' </summary>
    Protected Overrides Sub OnQueryItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.QueryItem(page, project, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Project-scoped call carrying an extra string argument, forwarded unchanged to
    ''' ExecuteWithItemArg.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithItemArg(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithItemArg(page, project, argument, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Routes to PostExecuteWithItem with the project and data. Exceptions are shown, not passed
    ''' on.
    ''' </summary>
    Protected Overrides Sub OnPostExecuteWithItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.PostExecuteWithItem(page, project, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Project call with an argument, delivered to the named rule's PostExecuteWithItemArg.
    ''' </summary>
    Protected Overrides Sub OnPostExecuteWithItemArg(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.PostExecuteWithItemArg(page, project, argument, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the project and data to PreExecuteWithItem of the selected rule whose Name matches.
    ''' </summary>
    Protected Overrides Sub OnPreExecuteWithItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.PreExecuteWithItem(page, project, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Passes both texts, in the order received, with the project and data to ExecuteWithItemTexts.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithItemTexts(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal firstText As String, ByVal secondText As String, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithItemTexts(page, project, firstText, secondText, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Routes to ItemQuery of the named rule. An unmatched name is ignored without any message.
    ''' </summary>
    Protected Overrides Sub OnItemQuery(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal project As ProjectInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ItemQuery(page, project, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Hands a single reference and data to ExecuteWithTarget of the selected rule with this name.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithTarget(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal reference As ReferenceInfo, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithTarget(page, reference, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards a project item and data to ExecuteWithSource of the named selected rule.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithSource(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal item As ProjectItemWrapper, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithSource(page, item, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards a control wrapper and data to ExecuteWithCode of the named selected rule.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithCode(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal control As ControlWrapper, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithCode(page, control, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards a code element and data to ExecuteWithKind of the named selected rule.
    ''' </summary>
    Protected Overrides Sub OnExecuteWithKind(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal element As CodeModelItem, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteWithKind(page, element, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the document, the text and the start and end line and column, unchanged and in that
    ''' order, to ExecuteInDocument of the named selected rule.
    ''' </summary>
    Protected Overrides Sub OnExecuteInDocument(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal ruleName As String, ByVal document As TextDocument, ByVal text As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal data As Object)
        Try
            Dim context As ReviewContext = DirectCast(operation, ReviewContext)
            Dim rule As ReviewItem = FindRuleInSet(ruleName, command)
            If rule IsNot Nothing Then
                Dim page As OptionsPageBase = context.GetPage(rule)
                rule.ExecuteInDocument(page, document, text, startLine, startColumn, endLine, endColumn, data)
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

End Class
