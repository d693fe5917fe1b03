' Implements the method-callers command: from the caret it finds the enclosing type and innermost
' member, collects the names a call to that member can appear under, and picks which projects or
' files to scan. DefineCommand registers it for method, property and event members in the code
' editor and the context menu. CreateSelectionResult calls BuildCallersResult, which packs the
' names, role and search scope into a MethodCallersResult. QueryStatus searches text with that
' result's pattern and flags. TryResolveExpression inspects a matched name, rebuilds its qualifier
' from the line text and resolves it to decide whether to report a call, a warning or nothing.
Imports EnvDTE
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Friend NotInheritable Class MethodCallersCommand
    Inherits CommandBase3

#Region "Overridden Methods"

    ''' <summary>
    ''' Fixed registration settings; Includes limits the command to method, property and event
    ''' members, the roles GetCallers builds names for.
    ''' </summary>
    Protected Overrides Sub DefineCommand(ByVal settings As OperationSettings)
        settings.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        settings.Kinds = ScopeFlags.Scope4
        settings.Index = 137
        settings.Pattern = "MethodCallers"
        settings.MatchMode = SearchOptions.Option1 Or SearchOptions.Option2
        settings.Includes = AddInSupport.CommandFlags2.MethodMember Or AddInSupport.CommandFlags2.PropertyMember Or AddInSupport.CommandFlags2.EventMember
        settings.Excludes = AddInSupport.CommandFlags2.None
        settings.Label = "ViewMethodCallersResults"
        settings.TargetType = GetType(ShowCodeElementsOption)
        settings.Flags = Definitions.FlagGroup.CodeEditor Or Definitions.FlagGroup.ContextMenu
        settings.Replacement = Me.Host.GetString("TextCommandMethodCallers")
    End Sub

    ''' <summary>
    ''' Returns Nothing unless the caret lies inside a class, module, structure or interface and
    ''' also inside a member; both lookups use the silent error policy. A Nothing from
    ''' BuildCallersResult, for example for an unsupported member kind, also yields Nothing.
    ''' </summary>
    Protected Overrides Function CreateSelectionResult(ByVal context As ContextualOperation) As CodeCommand
        Dim typeElement As CodeModelItem
        Dim result As MethodCallersResult = Nothing
        Dim memberElement As CodeModelItem
        Dim kinds(3) As AddInSupport.DeclarationKind

        kinds(0) = AddInSupport.DeclarationKind.Class
        kinds(1) = AddInSupport.DeclarationKind.Module
        kinds(2) = AddInSupport.DeclarationKind.Structure
        kinds(3) = AddInSupport.DeclarationKind.Interface

        typeElement = CodeModelItem.FindElementAt(Me.Host, Me.Scope, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Whole, AddInSupport.SearchScope.All, kinds)

        If typeElement IsNot Nothing Then
            memberElement = EditHelper.FindMethodForDocument(Me.Host, Me.Scope, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Whole, Definitions.LookupMode3.Innermost)

            If memberElement IsNot Nothing Then
                result = BuildCallersResult(typeElement, memberElement)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Ignores the designer host and runs the same search as QueryStatus.
    ''' </summary>
    Protected Overrides Sub QueryStatusWithHost(ByVal context As ContextualOperation, _
            ByVal result As CodeCommand, _
            ByVal item As ProjectItemWrapper, _
            ByVal startPoint As EditPoint, _
            ByVal endPoint As EditPoint, _
            ByVal designerHost As IDesignerHost, _
            ByRef handled As Boolean)

        QueryStatus(context, result, item, startPoint, endPoint, handled)
    End Sub

    ''' <summary>
    ''' Starts from the result's pattern flags and adds MatchCase for C-style languages, whose
    ''' identifiers are case-sensitive.
    ''' </summary>
    Protected Overrides Sub QueryStatus(ByVal context As ContextualOperation, _
            ByVal result As CodeCommand, _
            ByVal item As ProjectItemWrapper, _
            ByVal startPoint As EditPoint, _
            ByVal endPoint As EditPoint, _
            ByRef handled As Boolean)

        Dim flags As AddInSupport.FindOption
        Dim callersResult As MethodCallersResult = DirectCast(result, MethodCallersResult)

        flags = callersResult.CallerFlags
        If LanguageSyntax.IsCStyleLanguage(item.Language) Then
            flags = flags Or AddInSupport.FindOption.MatchCase
        End If

        ' handled is set to the opposite of what RunSearch returns.
        handled = Not RunSearch(startPoint, endPoint, item, context, callersResult, callersResult.TargetNames, flags, _
            AddInSupport.CommentHandling.Line, AddInSupport.ContentFilter.SkipStrings)
    End Sub

    ''' <summary>
    ''' Judges one matched name between startPoint and endPoint. It returns True, with message and
    ''' visibility set, when the match is reported as a found call or as an unresolved-expression
    ''' warning. It returns False and leaves both untouched in four cases: item is Nothing, the
    ''' point is outside a class, structure or module, IsValidLocation fails, or resolution gives
    ''' None.
    ''' </summary>
    Protected Overrides Function TryResolveExpression(ByVal context As ContextualOperation, _
            ByVal result As CodeCommand, _
            ByVal item As ProjectItemWrapper, _
            ByVal startPoint As EditPoint, _
            ByVal endPoint As EditPoint, _
            ByVal pattern As String, _
            ByVal flags As AddInSupport.FindOption, _
            ByVal commentHandling As AddInSupport.CommentHandling, _
            ByVal contentFilter As AddInSupport.ContentFilter, _
            ByVal matchedText As String, _
            ByVal replacementText As String, _
            ByVal element As CodeModelItem, _
            ByRef message As String, _
            ByRef visibility As Definitions.CommandVisibility) As Boolean

        Dim found As Boolean = False
        Dim status As ResolveStatus = ResolveStatus.None
        Dim typeElement As CodeModelItem
        Dim methodElement As CodeModelItem
        Dim callersResult As MethodCallersResult
        Dim memberName As String
        Dim qualifiedName As String
        Dim fullExpression As String = Nothing

        If item IsNot Nothing Then
            callersResult = DirectCast(result, MethodCallersResult)

            Dim qualifier As String
            Dim textAfter As String
            Dim textBefore As String
            Dim kinds(2) As AddInSupport.DeclarationKind

            kinds(0) = AddInSupport.DeclarationKind.Class
            kinds(1) = AddInSupport.DeclarationKind.Structure
            kinds(2) = AddInSupport.DeclarationKind.Module

            ' Interfaces are left out here, unlike CreateSelectionResult, so matches inside
            ' interface declarations are never reported.
            typeElement = CodeModelItem.FindElementInDocument(Me.Host, startPoint, Definitions.ErrorPolicy.Normal, Definitions.ElementKind.Whole, AddInSupport.SearchScope.All, kinds)

            If typeElement IsNot Nothing Then
                Dim methodKinds(0) As AddInSupport.DeclarationKind
                methodKinds(0) = AddInSupport.DeclarationKind.Method

                ' methodElement may be Nothing at type level; IsValidLocation decides whether such
                ' a point still counts.
                methodElement = CodeModelItem.FindElementInDocument(Me.Host, startPoint, Definitions.ErrorPolicy.Normal, Definitions.ElementKind.Whole, AddInSupport.SearchScope.All, methodKinds)

                If IsValidLocation(callersResult.TargetKind, item, typeElement, methodElement, startPoint) Then
                    ' Event matches skip qualifier resolution and count as found.
                    If callersResult.TargetKind = AddInSupport.MemberRole.Event Then
                        status = ResolveStatus.Found

                    ElseIf Not LanguageSyntax.EndsInOpenTypeClause(Me.Host, item.Language, startPoint) Then
                        ' For a line prefix 'x = obj.' GetTextBefore returns 'obj.', and for
                        ' following text '.Count + 1' GetTextAfter returns '.Count'.
                        textBefore = GetTextBefore(Me.Host, startPoint)
                        textAfter = GetTextAfter(endPoint)

                        ' A leading '.' has no object written on the line, so the text from
                        ' LanguageSyntax.FindWithTarget is prepended to complete the qualifier.
                        If textBefore.StartsWith(".") Then
                            qualifier = LanguageSyntax.FindWithTarget(Me.Host, item.Language, startPoint) & textBefore
                        Else
                            qualifier = textBefore
                        End If

                        ' The trailing dot is removed, so 'obj.' becomes 'obj' and a matched 'Run'
                        ' gives qualifiedName 'obj.Run'.
                        If qualifier.EndsWith(".") Then
                            qualifier = qualifier.Substring(0, qualifier.Length - ".".Length)
                        End If

                        memberName = matchedText
                        If qualifier = "" Then
                            qualifiedName = memberName
                        Else
                            qualifiedName = qualifier & "." & memberName
                        End If

                        ' Shows the qualified name and line in the status text while resolution
                        ' runs.
                        Me.SetStatusText(Me.Host.GetString("TextResolvingExpressionAtLine", New String() {qualifiedName, startPoint.Line.ToString()}))

                        ' fullExpression keeps any member access after the match, such as
                        ' 'obj.Run.Count'; ResolveCall tries it last and the warning quotes it.
                        fullExpression = qualifiedName & textAfter
                        status = ResolveCall(item, typeElement, methodElement, matchedText, startPoint, callersResult, qualifier, qualifiedName, fullExpression)
                    End If

                    ' None matches neither case, so found stays False and the match is not shown.
                    Select Case status
                        Case ResolveStatus.Found
                            AppendFoundText(replacementText, message)
                            visibility = Definitions.CommandVisibility.Normal
                            found = True
                        Case ResolveStatus.Unresolved
                            message = Me.Host.GetString("TextUnableToResolveExpression", New String() {fullExpression, callersResult.MethodName})
                            visibility = Definitions.CommandVisibility.Warning
                            found = True
                    End Select

                    ' Clears the progress text, whichever status was reached.
                    Me.SetStatusText("")
                End If
            End If
        End If

        Return found
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing in three cases: either element is Nothing, the type has no project item or
    ''' project, or GetCallers yields no names. Otherwise it picks where to search from
    ''' GetCallerScope and builds the MethodCallersResult that the later phases read.
    ''' </summary>
    Friend Function BuildCallersResult(ByVal typeElement As CodeModelItem, ByVal memberElement As CodeModelItem) As MethodCallersResult
        Dim isModule As Boolean
        Dim callers As List(Of CallerItem)
        Dim parts As List(Of CodeModelItem)
        Dim projects As List(Of ProjectInfo) = Nothing
        Dim items As List(Of ProjectItemWrapper) = Nothing
        Dim scope As CallerScope
        Dim kind As Definitions.CommandKind
        Dim role As AddInSupport.MemberRole
        Dim state As AddInSupport.ActivationState
        Dim result As MethodCallersResult = Nothing
        Dim parentElement As CodeModelItem
        Dim partElement As CodeModelItem
        Dim partItem As ProjectItemWrapper
        Dim project As ProjectInfo
        Dim item As ProjectItemWrapper
        Dim targetElement As CodeModelItem = Nothing

        If typeElement IsNot Nothing AndAlso memberElement IsNot Nothing Then
            item = typeElement.GetContext()
            If item IsNot Nothing Then
                project = item.Project
                If project IsNot Nothing Then
                    role = memberElement.GetMemberKind()
                    Select Case role
                        ' A Get or Set accessor is replaced by its property, so the property's
                        ' name is searched and the role becomes Property. An accessor without a
                        ' parent keeps its role, and GetCallers then refuses it through its
                        ' default case.
                        Case AddInSupport.MemberRole.PropertyGet, AddInSupport.MemberRole.PropertySet
                            parentElement = memberElement.GetParent()
                            If parentElement IsNot Nothing Then
                                memberElement = parentElement
                                role = AddInSupport.MemberRole.Property
                            End If
                    End Select

                    callers = GetCallers(project, item, typeElement, memberElement)
                    If callers.Count > 0 Then
                        scope = GetCallerScope(typeElement, memberElement, callers)
                        Select Case scope
                            ' Searches the current project and the projects FindReferencingProjects
                            ' returns for the same flags as the command scope.
                            Case CallerScope.Direct
                                kind = Definitions.CommandKind.Projects
                                projects = project.FindReferencingProjects(ExecutionFlags.Option2 Or ExecutionFlags.Option4)
                                ' The current project is appended to the referencing projects so
                                ' its own calls are searched too.
                                projects.Add(project)
                            Case CallerScope.Implementations
                                kind = Definitions.CommandKind.Projects
                                ' Only the current project is searched.
                                projects = New List(Of ProjectInfo)
                                projects.Add(project)
                            Case CallerScope.Overrides
                                ' Searches only the files holding the type's partial parts, and
                                ' kind becomes PartialFiles when there is more than one. If
                                ' GetPartialClassParts returns Nothing, the list stays empty with
                                ' kind CurrentFile. The type element is passed to the result as
                                ' its target.
                                items = New List(Of ProjectItemWrapper)
                                kind = Definitions.CommandKind.CurrentFile
                                parts = typeElement.GetPartialClassParts()
                                If parts IsNot Nothing Then
                                    If parts.Count > 1 Then
                                        kind = Definitions.CommandKind.PartialFiles
                                    End If
                                    For Each partElement In parts
                                        partItem = partElement.GetContext()
                                        If partItem IsNot Nothing Then
                                            items.Add(partItem)
                                        End If
                                    Next
                                End If
                                targetElement = typeElement
                        End Select

                        ' The Module flag becomes the result's isExactMatch, which lets
                        ' ResolveCall accept any unqualified match.
                        If typeElement.GetKind() = AddInSupport.DeclarationKind.Module Then
                            isModule = True
                        Else
                            isModule = False
                        End If

                        ' Foreground only when the host runs in Separate mode, otherwise
                        ' Background.
                        state = AddInSupport.ActivationState.Background
                        If Me.Host.RunMode = Definitions.CommandDefinition.Separate Then
                            state = AddInSupport.ActivationState.Foreground
                        End If

                        ' projects is Nothing for the Overrides scope and items is Nothing for the
                        ' other two; IsSharedMember becomes the result's IsTypeMember.
                        result = New MethodCallersResult(Me, state, kind, projects, items, targetElement, memberElement.FullName, callers, isModule, role, memberElement.IsSharedMember, memberElement.IsOverloadedMember)
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the names a call can appear under: first the member's own short name as Declared,
    ''' then interface names as Implemented. Unsupported members show a message and return an empty
    ''' list, which makes BuildCallersResult return Nothing.
    ''' </summary>
    Private Function GetCallers(ByVal project As ProjectInfo, _
            ByVal item As ProjectItemWrapper, _
            ByVal typeElement As CodeModelItem, _
            ByVal memberElement As CodeModelItem) As List(Of CallerItem)

        Dim callers As New List(Of CallerItem)
        Dim itemLanguage As ExecutionFlags
        Dim role As AddInSupport.MemberRole = memberElement.GetMemberKind()
        itemLanguage = item.Language
        Dim caller As CallerItem
        Dim typeName As String
        Dim prefix As String
        Dim kindText As String
        Dim memberName As String

        Select Case role
            Case AddInSupport.MemberRole.Event
                ' Events get one Declared entry for each dotted suffix of the type's full name.
                ' For 'A.B.C' the texts are the prefix followed by 'A.B.C', 'B.C' and 'C', each
                ' with the full type name as Name. The loop ends when TextAfterFirst finds no dot
                ' and returns an empty string.
                prefix = LanguageSyntax.GetNewModifier(ExecutionFlags.Option4)
                typeName = typeElement.FullName
                Do
                    caller = New CallerItem(typeElement.FullName, prefix & " " & typeName, AddInSupport.CallerItemKind.Declared)
                    callers.Add(caller)
                    typeName = StringHelpers.TextAfterFirst(typeName, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                    If typeName = "" Then
                        Exit Do
                    End If
                Loop

            Case AddInSupport.MemberRole.Sub, AddInSupport.MemberRole.Function
                memberName = memberElement.Name(AddInSupport.AttributeNameKind.ShortName)
                caller = New CallerItem(typeElement.FullName, memberName, AddInSupport.CallerItemKind.Declared)
                callers.Add(caller)
                AddInheritedCallers(callers, project, item, typeElement, memberElement, itemLanguage)

            Case AddInSupport.MemberRole.Property
                ' Indexers in Option4 items and default properties in Option2 items are refused
                ' with a message, leaving the list empty.
                If itemLanguage = ExecutionFlags.Option4 AndAlso memberElement.IsIndexer() Then
                    Me.Host.ShowMessage(Me.Host.GetString("MsgMethodKindNotValidForMethodCallers", New String() {"Indexer"}), _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf itemLanguage = ExecutionFlags.Option2 AndAlso memberElement.HasDefaultOrVolatileModifier() Then
                    Me.Host.ShowMessage(Me.Host.GetString("MsgMethodKindNotValidForMethodCallers", New String() {"Default Property"}), _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    memberName = memberElement.Name(AddInSupport.AttributeNameKind.ShortName)
                    caller = New CallerItem(typeElement.FullName, memberName, AddInSupport.CallerItemKind.Declared)
                    callers.Add(caller)
                    AddInheritedCallers(callers, project, item, typeElement, memberElement, itemLanguage)
                End If

            Case Else
                ' Any other role, including an accessor that could not be merged into its
                ' property, is named through GetKindText in the refusal message.
                kindText = CodeModelItem.GetKindText(Me.Host, AddInSupport.DeclarationKind.Method, ExecutionFlags.None, role)
                Me.Host.ShowMessage(Me.Host.GetString("MsgMethodKindNotValidForMethodCallers", New String() {kindText}), _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select

        Return callers
    End Function

    ''' <summary>
    ''' Adds Implemented entries for interfaces the member fulfils. Basic items read the member's
    ''' Implements clause; other languages compare the member with the type's directly implemented
    ''' interfaces.
    ''' </summary>
    Private Sub AddInheritedCallers(ByVal callers As List(Of CallerItem), _
            ByVal project As ProjectInfo, _
            ByVal item As ProjectItemWrapper, _
            ByVal typeElement As CodeModelItem, _
            ByVal memberElement As CodeModelItem, _
            ByVal itemLanguage As ExecutionFlags)

        Dim interfaces As List(Of CodeModelItem)
        Dim implementedNames As List(Of String)
        Dim children As List(Of CodeModelItem)
        Dim interfaceElement As CodeModelItem
        Dim declarationPoint As EditPoint
        Dim caller As CallerItem
        Dim resolved As ResolvedSymbol
        Dim resolver As ProjectTypeResolver
        Dim implementedName As String
        Dim displayName As String
        Dim interfaceName As String

        If LanguageSyntax.IsBasicOnly(itemLanguage) Then
            implementedNames = memberElement.GetImplementsClauseNames()
            If implementedNames IsNot Nothing Then
                ' Each interface name is resolved at the member's declaration start with the
                ' silent policy; names that do not resolve add no entry.
                declarationPoint = memberElement.FindDeclarationStart(Definitions.ElementKind.Whole)
                For Each implementedName In implementedNames
                    displayName = StringHelpers.RemoveQualifierBefore(implementedName, itemLanguage)
                    ' For 'IFoo.Run' the interface part is 'IFoo', the text before the last dot.
                    ' The entry's Name is the resolved type's full name, not the written text.
                    interfaceName = StringHelpers.TextBeforeLast(implementedName, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                    resolver = Me.GetResultFor(project)
                    resolved = resolver.ResolveType(interfaceName, Definitions.DeclarationRole.TypeName, item, typeElement, declarationPoint, Definitions.ErrorPolicy.Silent)
                    If resolved IsNot Nothing Then
                        caller = New CallerItem(resolved.FullName, displayName, AddInSupport.CallerItemKind.Implemented)
                        callers.Add(caller)
                    End If
                Next
            End If
        Else
            interfaces = typeElement.GetImplementedInterfaces(Definitions.ChildQuery.Immediate)
            If interfaces IsNot Nothing Then
                For Each interfaceElement In interfaces
                    ' An explicitly named member such as 'IFoo.Run' on interface 'IFoo' yields
                    ' display text 'Run', the part after the interface name and its dot.
                    If memberElement.Name(AddInSupport.AttributeNameKind.ShortName).StartsWith(interfaceElement.Name(AddInSupport.AttributeNameKind.ShortName) & ".") Then
                        caller = New CallerItem(interfaceElement.FullName, _
                            memberElement.Name(AddInSupport.AttributeNameKind.ShortName).Substring(interfaceElement.Name(AddInSupport.AttributeNameKind.ShortName).Length + 1), _
                            AddInSupport.CallerItemKind.Implemented)
                        callers.Add(caller)
                    Else
                        ' Otherwise an entry is added only when the interface declares an
                        ' immediate child with the member's short name and declaration kind.
                        children = interfaceElement.GetChildren(AddInSupport.SearchScope.All, Definitions.ChildQuery.Immediate)
                        If children IsNot Nothing Then
                            If CodeModelItem.FindByNameAndKind(children, memberElement.Name(AddInSupport.AttributeNameKind.ShortName), _
                                    New AddInSupport.DeclarationKind() {memberElement.GetKind()}) IsNot Nothing Then
                                caller = New CallerItem(interfaceElement.FullName, memberElement.Name(AddInSupport.AttributeNameKind.ShortName), AddInSupport.CallerItemKind.Implemented)
                                callers.Add(caller)
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public, friend and protected-friend access map to Direct, private to Overrides (the type's
    ''' own files) and any other level to Implementations (the current project).
    ''' </summary>
    Private Function GetCallerScope(ByVal access As AddInSupport.AccessLevel) As CallerScope
        Dim scope As CallerScope

        Select Case access
            Case AddInSupport.AccessLevel.PublicAccess, AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                scope = CallerScope.Direct
            Case AddInSupport.AccessLevel.PrivateAccess
                scope = CallerScope.Overrides
            Case Else
                scope = CallerScope.Implementations
        End Select

        Return scope
    End Function

    ''' <summary>
    ''' An Implemented entry forces Direct, so interface calls are also looked for in referencing
    ''' projects. Otherwise the member's access decides, and a broad member in a narrower type is
    ''' cut down. For example, a Public member of a Private class gives Implementations, so only the
    ''' current project is searched.
    ''' </summary>
    Private Function GetCallerScope(ByVal typeElement As CodeModelItem, _
            ByVal memberElement As CodeModelItem, _
            ByVal callers As List(Of CallerItem)) As CallerScope

        Dim hasImplemented As Boolean
        Dim scope As CallerScope = CallerScope.Direct

        hasImplemented = False
        For Each caller As CallerItem In callers
            If caller.Kind = AddInSupport.CallerItemKind.Implemented Then
                hasImplemented = True
                Exit For
            End If
        Next

        If hasImplemented Then
            scope = CallerScope.Direct
        ElseIf typeElement IsNot Nothing AndAlso memberElement IsNot Nothing Then
            scope = GetCallerScope(memberElement.GetAccessLevel())
            If scope = CallerScope.Direct Then
                Select Case GetCallerScope(typeElement.GetAccessLevel())
                    Case CallerScope.Implementations, CallerScope.Overrides
                        scope = CallerScope.Implementations
                End Select
            End If
        End If

        Return scope
    End Function

    ''' <summary>
    ''' Decides a match's status from its qualifier. An unqualified match is found at once for a
    ''' Module target; otherwise it is checked against the enclosing type and its bases, then
    ''' against imports. A qualified match resolves the qualifier: a symbol without a code item is
    ''' compared by type name, a type symbol is searched like an unqualified call, and any other
    ''' symbol leaves None.
    ''' </summary>
    Private Function ResolveCall(ByVal item As ProjectItemWrapper, _
            ByVal typeElement As CodeModelItem, _
            ByVal methodElement As CodeModelItem, _
            ByVal memberName As String, _
            ByVal startPoint As EditPoint, _
            ByVal callersResult As MethodCallersResult, _
            ByVal qualifier As String, _
            ByVal qualifiedName As String, _
            ByVal fullExpression As String) As ResolveStatus

        Dim status As ResolveStatus = ResolveStatus.None

        If item IsNot Nothing Then
            If callersResult.IsExactMatch And qualifier = "" Then
                status = ResolveStatus.Found
            ElseIf qualifier = "" Then
                status = ResolveUnqualified(item.Language, typeElement, callersResult, memberName)
                If status <> ResolveStatus.Found Then
                    status = ResolveByImports(item, callersResult)
                End If
            Else
                Dim resolver As SymbolResolver = Me.GetResultFor(item.Project)
                Dim symbol As ResolvedSymbol = resolver.ResolveSymbol(qualifier, item, typeElement, methodElement, startPoint)
                If symbol IsNot Nothing Then
                    If symbol.CodeItem Is Nothing Then
                        status = ResolveByTypeName(symbol.FullName, callersResult, memberName)
                    Else
                        Select Case symbol.CodeItem.GetKind()
                            Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure, _
                                    AddInSupport.DeclarationKind.Interface, AddInSupport.DeclarationKind.Module
                                status = ResolveUnqualified(item.Language, symbol.CodeItem, callersResult, memberName)
                        End Select
                    End If
                Else
                    ' When the qualifier alone fails, the whole name and then the full expression
                    ' are tried. If either resolves, the match is dropped silently with None; only
                    ' when all three fail is it reported as Unresolved.
                    symbol = resolver.ResolveSymbol(qualifiedName, item, typeElement, methodElement, startPoint)
                    If symbol IsNot Nothing Then
                        status = ResolveStatus.None
                    Else
                        symbol = resolver.ResolveSymbol(fullExpression, item, typeElement, methodElement, startPoint)
                        If symbol IsNot Nothing Then
                            status = ResolveStatus.None
                        Else
                            status = ResolveStatus.Unresolved
                        End If
                    End If
                End If
            End If
        End If

        Return status
    End Function

    ''' <summary>
    ''' Applies only to shared members in managed languages. A call counts as found when the file
    ''' imports any caller's Name, or failing that when the project does. For a caller Name
    ''' 'Lib.Tools', HasImport reporting 'Lib.Tools' makes an unqualified 'Run' count.
    ''' </summary>
    Private Function ResolveByImports(ByVal item As ProjectItemWrapper, ByVal callersResult As MethodCallersResult) As ResolveStatus
        Dim status As ResolveStatus = ResolveStatus.None

        If callersResult IsNot Nothing AndAlso item IsNot Nothing AndAlso callersResult.IsTypeMember AndAlso _
                LanguageSyntax.IsManagedLanguage(item.Language) AndAlso callersResult.Callers IsNot Nothing Then
            Dim caller As CallerItem

            For Each caller In callersResult.Callers
                If item.HasImport(caller.Name) Then
                    status = ResolveStatus.Found
                    Exit For
                End If
            Next

            If status = ResolveStatus.None Then
                Dim project As ProjectInfo = item.Project
                If project IsNot Nothing Then
                    For Each caller In callersResult.Callers
                        If project.HasImport(caller.Name) Then
                            status = ResolveStatus.Found
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return status
    End Function

    ''' <summary>
    ''' Compares the matched text with each caller's display text, ignoring case except in C-style
    ''' languages, and for each equal entry asks ResolveInType whether typeElement reaches that
    ''' caller's type. The first status other than None ends the loop.
    ''' </summary>
    Private Function ResolveUnqualified(ByVal itemLanguage As ExecutionFlags, _
            ByVal typeElement As CodeModelItem, _
            ByVal callersResult As MethodCallersResult, _
            ByVal memberName As String) As ResolveStatus

        Dim ignoreCase As Boolean
        Dim status As ResolveStatus = ResolveStatus.None

        If typeElement IsNot Nothing AndAlso callersResult.Callers IsNot Nothing Then
            ignoreCase = Not LanguageSyntax.IsCStyleLanguage(itemLanguage)
            For Each caller As CallerItem In callersResult.Callers
                If String.Compare(caller.DisplayText, memberName, ignoreCase) = 0 Then
                    status = ResolveInType(typeElement, caller.Name, caller.DisplayText, callersResult.TargetKind, callersResult.IsTypeMember)
                    If status <> ResolveStatus.None Then
                        Exit For
                    End If
                End If
            Next
        End If

        Return status
    End Function

    Private Function ResolveByTypeName(ByVal typeName As String, _
            ByVal callersResult As MethodCallersResult, _
            ByVal memberName As String) As ResolveStatus

        Dim status As ResolveStatus = ResolveStatus.None

        ' Found only when some caller has the matched display text and a Name equal to the
        ' resolved type's full name.
        If callersResult.Callers IsNot Nothing Then
            For Each caller As CallerItem In callersResult.Callers
                If caller.DisplayText = memberName AndAlso typeName = caller.Name Then
                    status = ResolveStatus.Found
                    Exit For
                End If
            Next
        End If

        Return status
    End Function

    ''' <summary>
    ''' A match counts inside the found method, anywhere for an event, or with no enclosing method
    ''' when EditHelper.IsAssignmentLine accepts the line for the type.
    ''' </summary>
    Private Function IsValidLocation(ByVal role As AddInSupport.MemberRole, _
            ByVal item As ProjectItemWrapper, _
            ByVal typeElement As CodeModelItem, _
            ByVal methodElement As CodeModelItem, _
            ByVal point As EditPoint) As Boolean

        Dim valid As Boolean = False

        If EditHelper.IsWithinElement(methodElement, point) Then
            valid = True
        ElseIf role = AddInSupport.MemberRole.Event Then
            valid = True
        ElseIf methodElement Is Nothing AndAlso EditHelper.IsAssignmentLine(Me.Host, typeElement, point) Then
            valid = True
        End If

        Return valid
    End Function

    ''' <summary>
    ''' Walks outward from element's parent through enclosing classes, structures and modules
    ''' looking for the full name typeName. The element itself is not compared, and the walk is
    ''' skipped entirely for non-shared members.
    ''' </summary>
    Private Function IsInParentType(ByVal element As CodeModelItem, ByVal typeName As String, ByVal isTypeMember As Boolean) As Boolean
        Dim found As Boolean = False

        If isTypeMember AndAlso element IsNot Nothing Then
            Dim parentElement As CodeModelItem = element
            Do
                parentElement = parentElement.GetParent()
                If parentElement Is Nothing Then
                    Exit Do
                End If
                Select Case parentElement.GetKind()
                    Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure, AddInSupport.DeclarationKind.Module
                        If parentElement.FullName = typeName Then
                            found = True
                            Exit Do
                        End If
                End Select
            Loop
        End If

        Return found
    End Function

    ''' <summary>
    ''' Found when typeElement is the caller's type, lies inside it for shared members, or inherits
    ''' from it through its base types. If the type itself declares a same-named member of the
    ''' matching kind, that branch gives None without looking at its bases.
    ''' </summary>
    Private Function ResolveInType(ByVal typeElement As CodeModelItem, _
            ByVal typeName As String, _
            ByVal memberName As String, _
            ByVal role As AddInSupport.MemberRole, _
            ByVal isTypeMember As Boolean) As ResolveStatus

        Dim baseTypes As List(Of CodeModelItem)
        Dim kind As AddInSupport.DeclarationKind
        Dim status As ResolveStatus = ResolveStatus.None

        If typeElement IsNot Nothing Then
            If typeElement.FullName = typeName Then
                status = ResolveStatus.Found
            ElseIf IsInParentType(typeElement, typeName, isTypeMember) Then
                status = ResolveStatus.Found
            Else
                Dim baseType As CodeModelItem
                Dim member As CodeModelItem

                ' Properties are looked up as Property declarations, every other role as Method.
                If role = AddInSupport.MemberRole.Property Then
                    kind = AddInSupport.DeclarationKind.Property
                Else
                    kind = AddInSupport.DeclarationKind.Method
                End If

                member = CodeModelItem.FindByNameAndKind(typeElement.GetChildren(AddInSupport.SearchScope.All, Definitions.ChildQuery.All), _
                    memberName, New AddInSupport.DeclarationKind() {kind})

                If member IsNot Nothing Then
                    status = ResolveStatus.None
                Else
                    ' Only immediate base types are read here; the recursion reaches deeper ones,
                    ' and one Found from any base is enough.
                    baseTypes = typeElement.GetBaseTypes(Definitions.ChildQuery.Immediate)
                    If baseTypes IsNot Nothing Then
                        For Each baseType In baseTypes
                            If ResolveInType(baseType, typeName, memberName, role, isTypeMember) = ResolveStatus.Found Then
                                status = ResolveStatus.Found
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        Return status
    End Function

    ''' <summary>
    ''' Returns the name chain that ends at the point: the line text toward its start, cut after the
    ''' last unnested separator. '.' and closing brackets are not separators, so 'x = obj.' gives
    ''' 'obj.'; when there is no separator, the whole text is kept.
    ''' </summary>
    Friend Shared Function GetTextBefore(ByVal host As AddInHost, ByVal point As EditPoint) As String
        Dim index As Integer
        Dim text As String = EditHelper.GetTextMoved(host, point, AddInSupport.EditAction.StartOfLine)

        If text <> "" Then
            Dim separators As Char() = New Char() {ControlChars.Tab, " "c, "!"c, "#"c, "$"c, "%"c, "&"c, "'"c, "("c, "*"c, ","c, "+"c, _
                "-"c, "/"c, ":"c, ";"c, "="c, "?"c, "@"c, "["c, "\"c, ">"c, "<"c, "{"c}

            index = EditHelper.IndexOfUnnested(text, Definitions.SearchDirection.Backward, separators)
            If index <> -1 Then
                text = text.Substring(index + 1)
            End If
        End If

        Return text
    End Function

    ''' <summary>
    ''' Returns the text after the match up to the first unnested separator; closing brackets count
    ''' as separators here. A separator right at the start gives an empty string, so 'Run()' adds
    ''' nothing, while '.Count + 1' gives '.Count'; with no separator the rest of the line is kept.
    ''' </summary>
    Private Function GetTextAfter(ByVal point As EditPoint) As String
        Dim index As Integer
        Dim text As String = EditHelper.GetTextMoved(Me.Host, point, AddInSupport.EditAction.EndOfLine)

        If text <> "" Then
            Dim separators As Char() = New Char() {ControlChars.Tab, " "c, "!"c, "#"c, "$"c, "%"c, "&"c, "'"c, "("c, ")"c, "*"c, ","c, "+"c, _
                "-"c, "/"c, ":"c, ";"c, "="c, "?"c, "@"c, "["c, "]"c, "\"c, ">"c, "<"c, "{"c, "}"c}

            index = EditHelper.IndexOfUnnested(text, Definitions.SearchDirection.Forward, separators)
            If index = 0 Then
                text = ""
            ElseIf index > 0 Then
                text = text.Substring(0, index)
            End If
        End If

        Return text
    End Function

#End Region

#Region "Private Types"

    ''' <summary>
    ''' None means nothing to report, Found a confirmed call, and Unresolved an expression that
    ''' could not be resolved and is shown as a warning.
    ''' </summary>
    Private Enum ResolveStatus As Integer
        None = 0
        Found = 1
        Unresolved = 2
    End Enum

    ''' <summary>
    ''' Overrides limits the search to the type's partial files, Implementations to the current
    ''' project, and Direct to that project plus the referencing projects.
    ''' </summary>
    Private Enum CallerScope As Integer
        [Overrides] = 0
        Implementations = 1
        Direct = 3
    End Enum

#End Region

End Class
