Option Explicit On
Option Strict On
Option Infer Off

Imports System.Reflection

Partial Class SymbolResolver

#Region "Indexers"
    ''' <summary>
    ''' Returns the text between the first openText and a closeText that must end the text. For
    ''' "Items(1, 2)" with "(" and ")", the close is cut to give "Items(1, 2", and the text after
    ''' the first "(" is "1, 2". Text that does not end with closeText gives "".
    ''' </summary>
    Private Function GetTrailingArguments(ByVal text As String, ByVal openText As String, ByVal closeText As String) As String
        Dim arguments As String = ""

        If text <> "" AndAlso text.EndsWith(closeText) Then
            text = text.Substring(0, text.Length - closeText.Length)
            arguments = StringHelpers.TextAfterFirst(text, openText, Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
        End If

        Return arguments
    End Function

    Private Function GetParenthesisArguments(ByVal text As String, ByVal language As ExecutionFlags) As String
        Dim openText As String
        Dim closeText As String
        Dim arguments As String = ""

        openText = LanguageSyntax.OpenParen(language)
        closeText = LanguageSyntax.CloseParen(language)
        arguments = GetTrailingArguments(text, openText, closeText)

        Return arguments
    End Function

    ''' <summary>
    ''' Some languages have no bracket delimiters; when either is empty the result stays "" and no
    ''' search is made.
    ''' </summary>
    Private Function GetBracketArguments(ByVal text As String, ByVal language As ExecutionFlags) As String
        Dim openText As String
        Dim closeText As String
        Dim arguments As String = ""

        openText = LanguageSyntax.GetOpenBracket(language)
        closeText = LanguageSyntax.GetCloseBracket(language)
        If openText <> "" And closeText <> "" Then
            arguments = GetTrailingArguments(text, openText, closeText)
        End If

        Return arguments
    End Function

    ''' <summary>
    ''' True when an open parenthesis or open bracket appears anywhere in the text, not only at its
    ''' end; the bracket is checked only when the language defines one.
    ''' </summary>
    Private Function HasArguments(ByVal text As String, ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False
        Dim bracket As String
        Dim parenthesis As String = LanguageSyntax.OpenParen(language)

        If text.IndexOf(parenthesis) <> -1 Then
            result = True
        Else
            bracket = LanguageSyntax.GetOpenBracket(language)
            If bracket <> "" AndAlso text.IndexOf(bracket) <> -1 Then
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Parenthesised arguments take precedence; brackets are tried only when the parenthesis form
    ''' yields nothing, for example when the text ends with a bracket.
    ''' </summary>
    Private Function GetArguments(ByVal text As String, ByVal language As ExecutionFlags) As String
        Dim arguments As String = ""

        arguments = GetParenthesisArguments(text, language)
        If arguments = "" Then
            arguments = GetBracketArguments(text, language)
        End If

        Return arguments
    End Function

    ''' <summary>
    ''' When the member is used with arguments that match the default indexer, returns the type of the indexer
    ''' </summary>
    Private Function ApplyIndexer( _
            ByVal symbol As ResolvedSymbol, _
            ByVal memberText As String, _
            ByVal remainder As String, _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        Dim parameterCount As Integer
        Dim indexerType As ResolvedSymbol = Nothing
        Dim result As ResolvedSymbol = symbol
        Dim indexerName As String = Nothing

        ' The indexer is considered only when the member text carries an argument list; a bare
        ' name keeps the member's own type.
        If symbol IsNot Nothing AndAlso memberText <> "" AndAlso HasArguments(memberText, language) Then
            GetDefaultIndexer(symbol, indexerName, indexerType, parameterCount)
            If indexerType IsNot Nothing AndAlso indexerName <> "" Then
                Dim arguments As String = GetArguments(memberText, language)
                ' The arguments are counted by their commas. For a two-parameter indexer, "m(1,
                ' 2)" has one comma, which equals 2 - 1, so the result becomes the indexer's type;
                ' "m(1)" keeps the member's type.
                If parameterCount > 0 AndAlso arguments <> "" AndAlso StringHelpers.CountOccurrences(arguments, ",") = parameterCount - 1 Then
                    result = indexerType
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' The outputs are reset first, so a caller sees "", Nothing and 0 when no indexer exists. A
    ''' compiled .NET type is inspected by reflection; a source type is searched through
    ''' FindDefaultIndexer, which may return either form.
    ''' </summary>
    Private Sub GetDefaultIndexer( _
            ByVal symbol As ResolvedSymbol, _
            ByRef indexerName As String, _
            ByRef indexerType As ResolvedSymbol, _
            ByRef parameterCount As Integer)

        indexerName = ""
        indexerType = Nothing
        parameterCount = 0

        If symbol IsNot Nothing Then
            Dim parameters As List(Of CodeModelItem)
            Dim item As CodeModelItem
            Dim indexerProperty As PropertyInfo

            If symbol.SymbolType IsNot Nothing Then
                indexerProperty = ReflectionHelper.GetDefaultIndexerProperty(symbol.SymbolType)
                If indexerProperty IsNot Nothing Then
                    indexerName = indexerProperty.Name
                    ' The number of index parameters is the length of the array returned by
                    ' GetIndexParameters.
                    parameterCount = indexerProperty.GetIndexParameters().GetLength(0)
                    indexerType = New ResolvedSymbol(indexerProperty.PropertyType)
                End If
            ElseIf symbol.CodeItem IsNot Nothing Then
                Dim indexer As Object = FindDefaultIndexer(symbol.CodeItem)
                If indexer IsNot Nothing Then
                    If TypeOf indexer Is PropertyInfo Then
                        indexerProperty = DirectCast(indexer, PropertyInfo)
                        indexerName = indexerProperty.Name
                        parameterCount = indexerProperty.GetIndexParameters().GetLength(0)
                        indexerType = New ResolvedSymbol(indexerProperty.PropertyType)
                    ElseIf TypeOf indexer Is CodeModelItem Then
                        ' For a source indexer, the count comes from its declared parameters and
                        ' stays 0 when Parameters returns Nothing, which makes ApplyIndexer ignore
                        ' it.
                        item = DirectCast(indexer, CodeModelItem)
                        indexerName = item.Name(AddInSupport.AttributeNameKind.Simple)
                        parameters = item.Parameters()
                        If parameters IsNot Nothing Then
                            parameterCount = parameters.Count
                        End If
                        indexerType = item.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Object because the indexer can be a PropertyInfo, found on a compiled base type, or
    ''' a CodeModelItem, found in source. When the item has none, the first base type is tried, and
    ''' the search recurses up the chain of source base types until an indexer is found or a base
    ''' cannot be resolved.
    ''' </summary>
    Private Function FindDefaultIndexer(ByVal item As CodeModelItem) As Object
        Dim indexer As Object = Nothing

        If item IsNot Nothing Then
            indexer = item.FindFirstIndexer()
            If indexer Is Nothing Then
                '' try the base type
                Dim baseSymbol As ResolvedSymbol = ResolveFirstBaseType(item)
                If baseSymbol IsNot Nothing Then
                    If baseSymbol.SymbolType IsNot Nothing Then
                        indexer = ReflectionHelper.GetDefaultIndexerProperty(baseSymbol.SymbolType)
                    ElseIf baseSymbol.CodeItem IsNot Nothing Then
                        indexer = FindDefaultIndexer(baseSymbol.CodeItem)
                    End If
                End If
            End If
        End If

        Return indexer
    End Function
#End Region

#Region "FindTypeInAssembly"
    ''' <summary>
    ''' Get the .net type of the expression from the specified assembly
    ''' </summary>
    Private Function FindTypeInAssembly( _
        ByVal expression As String, _
        ByVal mode As Definitions.LookupMode2, _
        ByVal language As ExecutionFlags, _
        ByVal targetAssembly As Assembly) As ResolvedSymbol

        Dim types As Type()
        Dim symbol As ResolvedSymbol = Nothing

        If targetAssembly IsNot Nothing Then
            ' Only assemblies that IsSystemAssemblyFor accepts for this expression are scanned;
            ' for any other assembly the result is Nothing.
            Dim assemblyName As String = targetAssembly.GetName().Name

            If ReflectionHelper.IsSystemAssemblyFor(assemblyName, expression) Then
                ' The exported types are read through a helper that takes the host and an error
                ' policy which shows a message.
                types = ReflectionHelper.GetExportedTypesSafe(Host(), targetAssembly, Definitions.ErrorPolicy.ShowMessage)

                If types IsNot Nothing Then
                    Dim typeName As String
                    Dim subExpression As String

                    '' try to find a type in this assembly
                    For Each candidate As Type In types
                        ' The candidate's full name is normalized for nested types before it is
                        ' compared with the expression.
                        typeName = ReflectionHelper.NormalizeNestedTypeName(candidate.FullName)

                        ' An exact match yields the type itself. A prefix match resolves the rest
                        ' as a member chain: for "System.Text.StringBuilder.Length", the type
                        ' "System.Text.StringBuilder" leaves "Length". The added "." keeps
                        ' "System.Text.StringBuilderX" from matching.
                        If expression = typeName Then
                            symbol = New ResolvedSymbol(candidate)

                        ElseIf expression.StartsWith(typeName & ".") Then
                            subExpression = expression.Substring(typeName.Length + ".".Length)

                            If subExpression <> "" Then
                                symbol = ResolveRemainder(New ResolvedSymbol(candidate), typeName, Definitions.ResolutionSource.TypeName, subExpression, language)
                            End If
                        End If

                        ' The first candidate that resolves ends the scan; a prefix match whose
                        ' chain fails to resolve lets the loop go on to later types.
                        If symbol IsNot Nothing Then
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return symbol
    End Function
#End Region

#Region "FindTypeInScope"
    ''' <summary>
    ''' Splits at the first argument list: "Foo(1).Bar.Baz" gives typeName "Foo" and remainder
    ''' "Bar.Baz", and text without an open parenthesis is all typeName. When no close follows the
    ''' open, both ByRef outputs keep the caller's values, which FindTypeInScope initialises to "".
    ''' </summary>
    Private Sub SplitTypeAndRemainder( _
            ByVal text As String, _
            ByVal language As ExecutionFlags, _
            ByRef typeName As String, _
            ByRef remainder As String)

        Dim openPos As Integer
        Dim closePos As Integer
        Dim openText As String = LanguageSyntax.OpenParen(language)
        Dim closeText As String = LanguageSyntax.CloseParen(language)

        openPos = text.IndexOf(openText)
        If openPos < 0 Then
            typeName = text
            remainder = ""
        Else
            ' The search for the close starts at the open position, so it finds the first close
            ' text after it.
            closePos = text.IndexOf(closeText, openPos)
            If closePos > openPos Then
                typeName = text.Substring(0, openPos)
                ' A close at the very end leaves no remainder; otherwise the dot after the close
                ' is dropped so the remainder begins with a member name.
                If closePos = text.Length - 1 Then
                    remainder = ""
                Else
                    remainder = text.Substring(closePos + 1)
                    If remainder <> "" AndAlso remainder.StartsWith(".") Then
                        remainder = remainder.Substring(".".Length)
                    End If
                End If
            End If
        End If
    End Sub

    Private Function FindTypeInScope( _
            ByVal expression As String, _
            ByVal mode As Definitions.LookupMode2, _
            ByVal language As ExecutionFlags, _
            ByVal project As ProjectInfo, _
            ByVal projectItem As ProjectItemWrapper) As ResolvedSymbol

        Dim elements As List(Of CodeModelItem)
        Dim symbol As ResolvedSymbol = Nothing
        Dim typeName As String = ""
        Dim remainder As String = ""

        ' The code of the current document is searched before the code of the whole project, so a
        ' match in the document wins.
        If expression <> "" Then
            SplitTypeAndRemainder(expression, language, typeName, remainder)
            If typeName <> "" Then
                '' first the code of the document, next the code of the project
                If projectItem IsNot Nothing Then
                    elements = projectItem.CodeElements()
                    symbol = ResolveInCodeElements(typeName, remainder, elements, language)
                End If

                If symbol Is Nothing AndAlso project IsNot Nothing Then
                    elements = project.ProjectCodeElements()
                    symbol = ResolveInCodeElements(typeName, remainder, elements, language)
                End If
            End If
        End If

        Return symbol
    End Function

    Private Function ResolveInCodeElements( _
            ByVal typeName As String, _
            ByVal remainder As String, _
            ByVal elements As List(Of CodeModelItem), _
            ByVal language As ExecutionFlags) As ResolvedSymbol

        ' FindCodeElement can return a containing element whose full name is only a prefix of
        ' typeName; the unmatched tail is prepended to the remainder. For typeName
        ' "NS.Outer.Field" found as "NS.Outer" with remainder "X", rest is "Field" and the
        ' remainder becomes "Field.X".
        Dim element As CodeModelItem = FindCodeElement(typeName, elements)
        Dim symbol As ResolvedSymbol = Nothing

        If element IsNot Nothing Then
            Dim fullName As String = element.FullName()
            If typeName.Length > fullName.Length Then
                Dim rest As String = typeName.Substring(fullName.Length + 1)
                If remainder = "" Then
                    remainder = rest
                Else
                    remainder = rest & "." & remainder
                End If
            End If

            symbol = element.ResolveTypeSymbol(Providers(), Definitions.DeclarationRole.Declared)
            If remainder <> "" Then
                ' Variable as the source lets ResolveRemainder apply a default indexer when
                ' typeName carries arguments.
                symbol = ResolveRemainder(symbol, typeName, Definitions.ResolutionSource.Variable, remainder, language)
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Depth-first search by full name. An exact match wins at once. For an element whose full name
    ''' is a prefix of the name, its members are searched (delegates excepted), and when none
    ''' matches the element itself is returned, unless it is a namespace, so a name inside a type
    ''' resolves to that type.
    ''' </summary>
    Private Function FindCodeElement(ByVal name As String, ByVal elements As List(Of CodeModelItem)) As CodeModelItem
        Dim children As List(Of CodeModelItem) = Nothing
        Dim found As CodeModelItem = Nothing

        If elements IsNot Nothing Then
            For Each element As CodeModelItem In elements
                Dim kind As AddInSupport.DeclarationKind
                Dim fullName As String = element.FullName()

                If fullName = name Then
                    found = element
                ElseIf name.StartsWith(fullName & ".") Then
                    kind = element.GetKind()
                    If kind <> AddInSupport.DeclarationKind.Delegate Then
                        children = element.GetChildren(AddInSupport.SearchScope.Members, Definitions.ChildQuery.All)
                    End If
                    If children IsNot Nothing Then
                        found = FindCodeElement(name, children)
                    End If
                    If found Is Nothing AndAlso kind <> AddInSupport.DeclarationKind.Namespace Then
                        found = element
                    End If
                End If

                If found IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return found
    End Function
#End Region

#Region "Reflection"
    ''' <summary>
    ''' The member name is stripped of arguments first, so "Item(0)" is looked up as "Item"; the
    ''' remainder is passed on to choose among overloads.
    ''' </summary>
    Private Function ResolveDotNetMember(ByVal targetType As Type, ByVal memberName As String, ByVal remainder As String) As ResolvedSymbol
        Dim memberType As Type
        Dim symbol As ResolvedSymbol = Nothing
        Dim name As String = GetBaseName(memberName)

        If name <> "" AndAlso targetType IsNot Nothing Then
            memberType = FindMemberType(targetType, name, remainder)
            If memberType IsNot Nothing Then
                symbol = New ResolvedSymbol(memberType)
            End If
        End If

        Return symbol
    End Function

    ''' <summary>
    ''' Picks among same-named members, which include overloads. Only methods and properties supply
    ''' a type. A candidate is accepted at once when no member follows, and otherwise only when its
    ''' type has the next member of the remainder, which is searched with FindMemberType.
    ''' </summary>
    Private Function FindMemberTypeInMembers(ByVal members As MemberInfo(), ByVal name As String, ByVal remainder As String) As Type
        remainder = GetBaseName(remainder)
        Dim member As MemberInfo
        Dim memberType As Type = Nothing
        Dim method As MethodInfo
        Dim prop As PropertyInfo
        Dim result As Type = Nothing
        ' For remainder "Length.ToString", nextMember is "Length" and rest is "ToString"; without
        ' a dot nextMember is the whole remainder and rest is "".
        Dim nextMember As String = StringHelpers.TextBeforeFirst(remainder, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
        Dim rest As String = StringHelpers.TextAfterFirst(remainder, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)

        For Each member In members
            If member.Name = name Then
                If TypeOf member Is MethodInfo Then
                    method = DirectCast(member, MethodInfo)
                    memberType = method.ReturnType
                ElseIf TypeOf member Is PropertyInfo Then
                    prop = DirectCast(member, PropertyInfo)
                    memberType = prop.PropertyType
                End If

                If memberType IsNot Nothing Then
                    If nextMember = "" Then
                        result = memberType
                        Exit For
                    End If
                    '' overloads: take the one whose type has the next member
                    If FindMemberType(memberType, nextMember, rest) IsNot Nothing Then
                        result = memberType
                        Exit For
                    End If
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Public lookup by name is tried first, a method before a property. An interface is then
    ''' searched through the interfaces it inherits, since reflection on an interface type does not
    ''' return their members.
    ''' </summary>
    Private Function FindMemberType(ByVal targetType As Type, ByVal name As String, ByVal remainder As String) As Type
        Dim members As MemberInfo()
        Dim interfaceType As Type
        Dim method As MethodInfo
        Dim prop As PropertyInfo
        Dim result As Type = Nothing

        If targetType IsNot Nothing AndAlso name <> "" Then
            Try
                method = targetType.GetMethod(name)
                If method IsNot Nothing Then
                    result = method.ReturnType
                End If

                If result Is Nothing Then
                    prop = targetType.GetProperty(name)
                    If prop IsNot Nothing Then
                        result = prop.PropertyType
                    End If
                End If

                If result Is Nothing AndAlso targetType.IsInterface Then
                    For Each interfaceType In targetType.GetInterfaces()
                        result = FindMemberType(interfaceType, name, remainder)
                        If result IsNot Nothing Then
                            Exit For
                        End If
                    Next
                End If
            Catch ex As AmbiguousMatchException
                '' overloaded members are searched below
            End Try

            If result Is Nothing Then
                ' The broad flags bring in static, instance, public, non-public and inherited
                ' members, and FindMemberTypeInMembers then uses the remainder to choose a
                ' candidate.
                members = targetType.GetMembers(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy Or BindingFlags.InvokeMethod Or BindingFlags.GetProperty Or BindingFlags.SetProperty)
                result = FindMemberTypeInMembers(members, name, remainder)
            End If
        End If

        Return result
    End Function
#End Region

End Class
