Option Explicit On
Option Strict On
Option Infer Off

Imports EnvDTE

''' <summary>
''' Resolves the type of an expression typed in the editor, one instance per project, reached
''' through GetOrCreateResolver. Lookups of types in scope and in assemblies are passed to the base
''' class's Resolve as callbacks defined in the partial file.
''' </summary>
Friend Class SymbolResolver
    Inherits ProjectTypeResolver

    Friend Sub New( _
            ByVal host As AddInHost, _
            ByVal project As ProjectInfo, _
            ByVal resolvers As Dictionary(Of String, SymbolResolver))

        MyBase.New(host, project, resolvers)
    End Sub

    ''' <summary>
    ''' Resolves the type of an expression in the context of the active member
    ''' </summary>
    Friend Function ResolveSymbol( _
            ByVal expression As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal previousMember As CodeModelItem, _
            ByVal editPoint As EditPoint) _
        As ResolvedSymbol
        Dim language As ExecutionFlags
        Dim project As ProjectInfo
        Dim symbol As ResolvedSymbol = Nothing
        Dim namespaceName As String
        Dim remainder As String = ""
        namespaceName = ""
        Dim head As String = Nothing

        ' Without a project item, or without a project for it, the result is Nothing.
        If projectItem IsNot Nothing Then
            language = projectItem.Language()
            project = projectItem.Project()

            If project IsNot Nothing Then
                If activeMember IsNot Nothing Then
                    namespaceName = activeMember.FullNamespaceName()
                End If

                ' The strategies run in a fixed order and the first non-Nothing result wins: cast,
                ' conversion function, the self, base and MyClass keywords, locals of the previous
                ' member, members of the class, then types. Because of this order a local
                ' declaration hides a class member of the same name.
                If expression <> "" Then
                    '' remove surrounding parenthesis (when the expression is in the form (expr))
                    expression = RemoveSurroundingParentheses(expression)

                    '' split the first member from the rest of the expression
                    SplitFirstMember(expression, head, remainder)

                    ' The base name drops arguments, so a keyword followed by an argument list
                    ' still matches the keyword strategies.
                    Dim baseName As String = GetBaseName(head)

                    '' C-style cast: (Type)expression
                    If symbol Is Nothing Then
                        symbol = ResolveCast(head, projectItem, activeMember, editPoint, language)
                    End If

                    '' conversion functions
                    If symbol Is Nothing Then
                        symbol = ResolveConversionFunction(head, remainder, projectItem, activeMember, editPoint, language)
                    End If

                    '' keywords that refer to the current instance or its base
                    If symbol Is Nothing Then
                        symbol = ResolveSelfKeyword(head, baseName, remainder, activeMember, language)
                    End If

                    If symbol Is Nothing Then
                        symbol = ResolveBaseKeyword(head, baseName, remainder, activeMember, language)
                    End If

                    If symbol Is Nothing Then
                        symbol = ResolveMyClassKeyword(head, baseName, remainder, activeMember, language)
                    End If

                    '' parameters and local variables of the procedure
                    If symbol Is Nothing Then
                        symbol = ResolveLocalSymbol(head, remainder, projectItem, activeMember, previousMember, editPoint, language)
                    End If

                    '' members of the class (and of its partial parts)
                    If symbol Is Nothing Then
                        symbol = ResolveInPartialParts(head, remainder, activeMember, language)
                    End If

                    '' types of the references and of the project
                    If symbol Is Nothing Then
                        ' Unlike the strategies above, this call receives the whole expression
                        ' rather than head and remainder, with FindTypeInAssembly and
                        ' FindTypeInScope as the lookups.
                        symbol = Resolve(expression, language, Definitions.DeclarationRole.Declared, project, projectItem, activeMember, New TypeResolver.AssemblyTypeLookup(AddressOf FindTypeInAssembly), New TypeResolver.ScopedTypeLookup(AddressOf FindTypeInScope))
                    End If

                    If symbol Is Nothing Then
                        ' As the last fallback, only the head is looked up by type name and the
                        ' remainder is then resolved from it.
                        symbol = ResolveTypeName(head, remainder, language)
                    End If
                End If
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' The cache is keyed by the project's UniqueName, and each new resolver receives the same
    ''' dictionary. A null dictionary or project gives Nothing, and no resolver is created.
    ''' </summary>
    Friend Shared Function GetOrCreateResolver( _
            ByVal host As AddInHost, _
            ByVal resolvers As Dictionary(Of String, SymbolResolver), _
            ByVal project As ProjectInfo) As SymbolResolver

        Dim result As SymbolResolver = Nothing

        If resolvers IsNot Nothing AndAlso project IsNot Nothing Then
            Dim key As String = project.UniqueName()

            If resolvers.ContainsKey(key) Then
                result = resolvers(key)
            Else
                result = New SymbolResolver(host, project, resolvers)
                resolvers.Add(key, result)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the base type of the specified type
    ''' </summary>
    Friend Function GetBaseTypeSymbol(ByVal symbol As ResolvedSymbol) As ResolvedSymbol
        ' For a .NET type this is Type.BaseType, which is Nothing for Object and for interfaces;
        ' for a source type it is the first immediate base type resolved by name.
        Dim type As Type
        Dim baseResult As ResolvedSymbol = Nothing

        If symbol IsNot Nothing Then
            Dim dotNetType As Type = symbol.SymbolType
            If dotNetType IsNot Nothing Then
                type = dotNetType.BaseType
                If type Is Nothing Then
                    baseResult = Nothing
                Else
                    baseResult = New ResolvedSymbol(type)
                End If
            ElseIf symbol.CodeItem IsNot Nothing Then
                baseResult = ResolveFirstBaseType(symbol.CodeItem)
            End If
        End If

        Return baseResult
    End Function

    ''' <summary>
    ''' Nothing is tried without a previous member. Child declarations are searched first, then
    ''' parameters, then a For Each variable, then a Catch variable, all within that member.
    ''' </summary>
    Private Function ResolveLocalSymbol( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal previousMember As CodeModelItem, _
            ByVal editPoint As EditPoint, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing

        If previousMember IsNot Nothing Then
            If symbol Is Nothing Then
                symbol = ResolveChildMember(head, remainder, previousMember, language)
            End If

            If symbol Is Nothing Then
                symbol = ResolveParameter(head, remainder, previousMember, language)
            End If

            If symbol Is Nothing Then
                symbol = ResolveDeclarationByPattern(head, remainder, projectItem, activeMember, previousMember, editPoint, language)
            End If

            If symbol Is Nothing Then
                symbol = ResolveDeclarationByScan(head, remainder, projectItem, activeMember, previousMember, editPoint, language)
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Resolves the rest of a member chain (e.g. a.b.c) starting from the specified type
    ''' </summary>
    Private Function ResolveRemainder( _
            ByVal symbol As ResolvedSymbol, _
            ByVal memberText As String, _
            ByVal source As Definitions.ResolutionSource, _
            ByVal remainder As String, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim nextMember As String = ""

        ' The indexer is skipped when the symbol came from a type name, so "Foo(1)" naming a type
        ' is not read as indexing into it.
        If symbol IsNot Nothing AndAlso source <> Definitions.ResolutionSource.TypeName Then
            symbol = ApplyIndexer(symbol, memberText, remainder, language)
        End If

        ' For "a.b.c" resolved from a, the remainder "b.c" splits into "b" and "c"; b's type is
        ' found by ResolveMember, and the recursion continues with "c" until the remainder is
        ' empty or a step returns Nothing.
        If symbol IsNot Nothing And remainder <> "" Then
            ' Passing remainder as both input and ByRef output works because text is taken by
            ' value before SplitFirstMember resets remainder.
            SplitFirstMember(remainder, nextMember, remainder)
            symbol = ResolveMember(symbol, nextMember, remainder, language)
            symbol = ResolveRemainder(symbol, nextMember, Definitions.ResolutionSource.Member, remainder, language)
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Splits at the first dot that IndexOfUnnested reports: "a.b.c" gives "a" and "b.c". Without
    ''' such a dot, head is the whole text and remainder is "".
    ''' </summary>
    Private Sub SplitFirstMember(ByVal text As String, ByRef head As String, ByRef remainder As String)
        Dim pos As Integer

        head = text
        remainder = ""

        pos = EditHelper.IndexOfUnnested(text, Definitions.SearchDirection.Forward, New Char() {"."c})
        If pos >= 0 Then
            head = text.Substring(0, pos)
            remainder = text.Substring(pos + 1)
        End If
    End Sub

    ''' return the name without arguments or indexes
    Private Function GetBaseName(ByVal expression As String) As String
        Dim pos As Integer
        Dim result As String = ""

        result = expression.Trim()

        pos = result.IndexOf("(")
        If pos <> 0 AndAlso pos >= 1 Then
            result = result.Substring(0, pos)
        End If

        pos = result.IndexOf("[")
        If pos <> 0 AndAlso pos >= 1 Then
            result = result.Substring(0, pos)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Peels one pair of outer parentheses per pass, so "((x))" becomes "x". Peeling stops when the
    ''' text does not both start with "(" and end with ")", or when IndexOfUnnested finds a ")" in
    ''' the inner text. "()" becomes "".
    ''' </summary>
    Private Function RemoveSurroundingParentheses(ByVal expression As String) As String
        Dim result As String = expression

        If result <> "" Then
            Do
                result = result.Trim()
                If Not (result.StartsWith("(") And result.EndsWith(")") AndAlso EditHelper.IndexOfUnnested(result.Substring(1, result.Length - 2), Definitions.SearchDirection.Forward, ")"c) = -1) Then
                    Exit Do
                End If
                result = result.Substring(1, result.Length - 2).Trim()
            Loop
        End If

        Return result
    End Function

    ''' <summary>
    ''' C-style cast: (Type)expression
    ''' </summary>
    Private Function ResolveCast( _
            ByVal head As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal editPoint As EditPoint, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        ' Only for C-style languages, when head starts with "(": the text between the first "("
        ' and ")" is resolved as a type, with errors kept silent.
        Dim symbol As ResolvedSymbol = Nothing

        If LanguageSyntax.IsCStyleSyntax(language) AndAlso head <> "" Then
            head = head.Trim()
            If head.StartsWith("(") Then
                Dim typeName As String = StringHelpers.TextBetween(head, "(", ")")
                If typeName <> "" Then
                    symbol = ResolveType(typeName, Definitions.DeclarationRole.Declared, projectItem, activeMember, editPoint, Definitions.ErrorPolicy.Silent)
                End If
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Conversion functions, whose last argument is the type
    ''' </summary>
    Private Function ResolveConversionFunction( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal editPoint As EditPoint, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        ' The type is taken after the last comma of head, without its closing parenthesis. When
        ' the language lists CType, "CType(x, Foo)" gives " Foo)", which becomes "Foo" after the
        ' last character is cut and the text trimmed. The loop stops at the first name that head
        ' starts with, including when head has no comma.
        Dim symbol As ResolvedSymbol = Nothing

        If projectItem IsNot Nothing AndAlso head.EndsWith(")") Then
            Dim functionNames As List(Of String) = LanguageSyntax.ConversionFunctionNames(language)

            For Each functionName As String In functionNames
                Dim pos As Integer
                If head.StartsWith(functionName) Then
                    pos = head.LastIndexOf(",")
                    If pos < 0 Then
                        Exit For
                    End If
                    Dim typeName As String = head.Substring(pos + 1)
                    If typeName.Length > 0 Then
                        typeName = typeName.Substring(0, typeName.Length - 1).Trim()
                        symbol = ResolveType(typeName, Definitions.DeclarationRole.Declared, projectItem, activeMember, editPoint, Definitions.ErrorPolicy.Silent)
                        If symbol IsNot Nothing Then
                            symbol = ResolveRemainder(symbol, "", Definitions.ResolutionSource.TypeName, remainder, language)
                        End If
                    End If
                    Exit For
                End If
            Next
        End If

        Return symbol
    End Function

    Private Function ResolveMember( _
            ByVal symbol As ResolvedSymbol, _
            ByVal memberName As String, _
            ByVal remainder As String, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim baseSymbol As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        ' The member is looked up on the .NET type or on the source item, then on each base type
        ' in turn. A non-fatal exception during the lookup gives Nothing instead of escaping.
        Try
            If symbol IsNot Nothing Then
                If symbol.SymbolType IsNot Nothing Then
                    result = ResolveDotNetMember(symbol.SymbolType, memberName, remainder)
                ElseIf symbol.CodeItem IsNot Nothing Then
                    result = ResolveCodeMember(symbol.CodeItem, memberName, remainder, language)
                End If

                '' try the base type
                If result Is Nothing Then
                    baseSymbol = GetBaseTypeSymbol(symbol)
                    If baseSymbol IsNot Nothing Then
                        result = ResolveMember(baseSymbol, memberName, remainder, language)
                    End If
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Only the first immediate base type is used. It is resolved by full name from the item's own
    ''' file, at the start of its declaration, with errors kept silent.
    ''' </summary>
    Private Function ResolveFirstBaseType(ByVal item As CodeModelItem) As ResolvedSymbol
        Dim baseTypes As List(Of CodeModelItem)
        Dim baseType As CodeModelItem
        Dim startPoint As EditPoint
        Dim context As ProjectItemWrapper
        Dim symbol As ResolvedSymbol = Nothing

        If item IsNot Nothing Then
            baseTypes = item.GetBaseTypes(Definitions.ChildQuery.Immediate)
            If baseTypes IsNot Nothing AndAlso baseTypes.Count > 0 Then
                baseType = baseTypes(0)
                context = item.GetContext()
                startPoint = item.FindDeclarationStart(Definitions.ElementKind.Declaration)
                Dim baseTypeName As String = baseType.FullName()
                symbol = ResolveType(baseTypeName, Definitions.DeclarationRole.Declared, context, Nothing, startPoint, Definitions.ErrorPolicy.Silent)
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveParameter( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim parameters As List(Of CodeModelItem)
        Dim parameter As CodeModelItem
        Dim symbol As ResolvedSymbol = Nothing

        ' Parameters are matched by simple name against head stripped of arguments, so "p(0).X"
        ' finds parameter p and then resolves the rest.
        If head <> "" Then
            Dim name As String = GetBaseName(head)
            If member IsNot Nothing Then
                parameters = member.Parameters()
                If parameters IsNot Nothing Then
                    For Each parameter In parameters
                        If parameter.Name(AddInSupport.AttributeNameKind.Simple) = name Then
                            symbol = parameter.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        If symbol IsNot Nothing Then
            symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Parameter, remainder, language)
        End If

        Return symbol
    End Function

    Private Function ResolveDeclarationByScan( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal member As CodeModelItem, _
            ByVal point As TextPoint, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim startPoint As EditPoint
        Dim endPoint As EditPoint
        Dim symbol As ResolvedSymbol = Nothing

        ' The text from the start of the member's body up to the given point is searched for a
        ' Catch variable named head; the type found is resolved from the body's start.
        If head <> "" Then
            Dim name As String = GetBaseName(head)
            If member IsNot Nothing Then
                startPoint = member.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
                If startPoint IsNot Nothing Then
                    endPoint = EditHelper.CreateEditPoint(Host(), point)
                    If endPoint IsNot Nothing Then
                        Dim typeName As String = LanguageSyntax.FindCatchVariableType(Host(), language, startPoint, endPoint, name)
                        If typeName <> "" Then
                            symbol = ResolveType(typeName, Definitions.DeclarationRole.Declared, projectItem, activeMember, startPoint, Definitions.ErrorPolicy.Silent)
                        End If
                    End If
                End If
            End If
        End If

        If symbol IsNot Nothing Then
            symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
        End If

        Return symbol
    End Function

    Private Function ResolveDeclarationByPattern( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal projectItem As ProjectItemWrapper, _
            ByVal activeMember As CodeModelItem, _
            ByVal member As CodeModelItem, _
            ByVal point As TextPoint, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim startPoint As EditPoint
        Dim endPoint As EditPoint
        Dim symbol As ResolvedSymbol = Nothing

        If head <> "" Then
            Dim name As String = GetBaseName(head)
            ' Only for VB and C#: the text from the start of the body up to the point is searched
            ' for a For Each variable named head.
            If LanguageSyntax.IsVbOrCSharp(language) AndAlso member IsNot Nothing Then
                startPoint = member.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
                If startPoint IsNot Nothing Then
                    endPoint = EditHelper.CreateEditPoint(Host(), point)
                    If endPoint IsNot Nothing Then
                        Dim typeName As String = LanguageSyntax.FindForEachVariableType(Host(), language, startPoint, endPoint, name)
                        If typeName <> "" Then
                            symbol = ResolveType(typeName, Definitions.DeclarationRole.Declared, projectItem, activeMember, startPoint, Definitions.ErrorPolicy.Silent)
                        End If
                    End If
                End If
            End If
        End If

        If symbol IsNot Nothing Then
            symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
        End If

        Return symbol
    End Function

    Private Function ResolveChildMember( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim child As CodeModelItem
        Dim symbol As ResolvedSymbol = Nothing

        If head <> "" Then
            Dim name As String = GetBaseName(head)
            ' The member's children are searched recursively by simple name, with this resolver
            ' passed to ResolveChild.
            child = member.ResolveChild(AddInSupport.ReviewState.Recursive, name, Me, Definitions.DeclarationRole.Declared, Nothing)
            If child IsNot Nothing Then
                symbol = child.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
            End If
        End If

        If symbol IsNot Nothing Then
            symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
        End If

        Return symbol
    End Function

    Private Function ResolveSelfKeyword( _
            ByVal head As String, _
            ByVal baseName As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing
        Dim keyword As String = LanguageSyntax.GetSelfKeyword(language)

        ' The self keyword resolves to the active member itself, and the rest of the chain is
        ' resolved from there.
        If baseName = keyword AndAlso member IsNot Nothing Then
            symbol = New ResolvedSymbol(member)
            If symbol IsNot Nothing Then
                symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveMyClassKeyword( _
            ByVal head As String, _
            ByVal baseName As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing
        Dim keyword As String = LanguageSyntax.GetMyClassKeyword(language)

        ' The check for an empty keyword keeps this strategy from matching in a language that
        ' returns "" for it.
        If keyword <> "" AndAlso baseName = keyword AndAlso member IsNot Nothing Then
            symbol = New ResolvedSymbol(member)
            If symbol IsNot Nothing Then
                symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveBaseKeyword( _
            ByVal head As String, _
            ByVal baseName As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing
        Dim keyword As String = LanguageSyntax.GetBaseKeyword(language)

        ' The base keyword resolves to the first base type of the active member, not to the
        ' member.
        If baseName = keyword AndAlso member IsNot Nothing Then
            symbol = ResolveFirstBaseType(member)
            If symbol IsNot Nothing Then
                symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Variable, remainder, language)
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveInPartialParts( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal member As CodeModelItem, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing

        If member IsNot Nothing Then
            ' Every partial part of the class is tried, because members can be declared in any of
            ' them; when no parts are reported, only the member itself is searched.
            Dim parts As List(Of CodeModelItem) = member.GetPartialClassParts()
            If parts Is Nothing Then
                parts = New List(Of CodeModelItem)()
                parts.Add(member)
            End If

            For Each part As CodeModelItem In parts
                symbol = ResolveMember(New ResolvedSymbol(part), head, remainder, language)
                If symbol IsNot Nothing Then
                    Exit For
                End If
            Next

            If symbol IsNot Nothing Then
                symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Member, remainder, language)
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Matches by simple name. An indexer also matches "Item", or the name given by an IndexerName
    ''' attribute with its quotes trimmed, so [IndexerName("Cells")] matches "Cells". An empty
    ''' attribute value leaves "", which no name passed here can match.
    ''' </summary>
    Private Function IsMemberNamed(ByVal item As CodeModelItem, ByVal name As String) As Boolean
        Dim matches As Boolean
        Dim attributes As List(Of CodeModelItem)
        Dim attribute As CodeModelItem
        Dim indexerName As String = ""

        matches = False

        If item IsNot Nothing AndAlso name <> "" Then
            If item.Name(AddInSupport.AttributeNameKind.Simple) = name Then
                matches = True
            ElseIf item.IsIndexer() Then
                '' indexer: default name or the one given by the IndexerName attribute
                indexerName = "Item"
                attributes = item.GetAttributes()
                If attributes IsNot Nothing Then
                    For Each attribute In attributes
                        If attribute.Name(AddInSupport.AttributeNameKind.Simple).IndexOf("IndexerName") >= 0 Then
                            indexerName = attribute.GetAttributeValue()
                            If indexerName = "" Then
                                Exit For
                            End If
                            indexerName = StringHelpers.TrimEnclosing(indexerName, """"c, """"c)
                            Exit For
                        End If
                    Next
                End If

                If indexerName = name Then
                    matches = True
                End If
            End If
        End If

        Return matches
    End Function

    ''' <summary>
    ''' The first child named memberName wins. For an overloaded child, its type is kept only when
    ''' it has the next member of the remainder. With Get() As Foo and Get(i) As Bar, "Get(1).Width"
    ''' keeps whichever type has Width.
    ''' </summary>
    Private Function ResolveCodeMember( _
            ByVal item As CodeModelItem, _
            ByVal memberName As String, _
            ByVal remainder As String, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim symbol As ResolvedSymbol = Nothing
        Dim children As List(Of CodeModelItem)
        Dim child As CodeModelItem
        Dim name As String = GetBaseName(memberName)

        If name <> "" Then
            remainder = GetBaseName(remainder)
            Dim nextMember As String = StringHelpers.TextBeforeFirst(remainder, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
            Dim rest As String = StringHelpers.TextAfterFirst(remainder, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)

            If item IsNot Nothing Then
                children = item.GetChildren(AddInSupport.SearchScope.Members, Definitions.ChildQuery.All)
                If children IsNot Nothing Then
                    For Each child In children
                        If child IsNot Nothing AndAlso IsMemberNamed(child, name) Then
                            If Not child.IsOverloadedMember() Then
                                symbol = child.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
                            Else
                                '' overloaded: the next member must be resolved by the type
                                symbol = child.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
                                If nextMember <> "" AndAlso symbol IsNot Nothing Then
                                    If symbol.SymbolType IsNot Nothing Then
                                        ' A .NET type is checked by reflection; a source type is
                                        ' checked by recursing into ResolveCodeMember with the
                                        ' rest of the chain.
                                        If FindMemberType(symbol.SymbolType, nextMember, rest) Is Nothing Then
                                            symbol = Nothing
                                        End If
                                    ElseIf symbol.CodeItem IsNot Nothing AndAlso ResolveCodeMember(symbol.CodeItem, nextMember, rest, language) Is Nothing Then
                                        symbol = Nothing
                                    End If
                                End If
                            End If

                            If symbol IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveTypeName( _
            ByVal head As String, _
            ByVal remainder As String, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        ' GetTypeByName receives only the head; the remainder is then resolved as members of the
        ' type it returns.
        Dim symbol As ResolvedSymbol = GetTypeByName(head, language)

        If symbol IsNot Nothing Then
            symbol = ResolveRemainder(symbol, head, Definitions.ResolutionSource.Member, remainder, language)
        End If

        Return symbol
    End Function

End Class
