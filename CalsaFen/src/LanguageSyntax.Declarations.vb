' Builds small pieces of source text for the language chosen by an ExecutionFlags value, such as
' field declaration lines, multi-line string literal expressions, line-continuation markers and
' switch headers. It also scans a method body to find its local variable and constant
' declarations. The scan runs FindDeclarations, then ScanLineForDeclarations for each line; that
' method filters with LooksLikeDeclaration and hands the statement to FindMatchingVbDeclarations
' for Option2 or FindMatchingDeclarations for Option4, which end in AddVbDeclaration or
' AddMatchedDeclaration. All of them append CodeModelItem entries to one results list passed down
' the chain, while a ByRef found flag travels the same path and ends the scan once a requested
' name matches. Types are resolved through ProjectTypeResolver only in Detailed search mode, and
' SplitTopLevel is the splitter both statement parsers use to cut at commas outside bracket pairs.
Partial Friend Class LanguageSyntax

    ''' <summary>
    ''' The keyword constants below are lower-case and IsCandidateStatement matches them with
    ''' case-sensitive String.StartsWith, so the same words in another casing are not excluded by
    ''' them.
    ''' </summary>
    Private Const ForKeyword As String = "for"
    Private Const PipeOperator As String = "|"
    Private Const OpenBracket2 As String = "["
    Private Const IfKeyword As String = "if"
    Private Const ElseKeyword As String = "else"
    Private Const ThrowKeyword As String = "throw"
    Private Const TryKeyword As String = "try"
    Private Const FinallyKeyword As String = "finally"
    Private Const DoKeyword As String = "do"
    Private Const WhileKeyword As String = "while"
    Private Const LockKeyword As String = "lock"
    Private Const UnsafeKeyword As String = "unsafe"
    Private Const GotoKeyword As String = "goto"
    Private Const CheckedKeyword As String = "checked"
    Private Const UncheckedKeyword As String = "unchecked"
    Private Const EndRegionDirective As String = "#endregion"
    Private Const OpenBraceAlt As String = "{"

    ''' <summary>
    ''' Generates a field declaration line using the given information
    ''' </summary>
    ''' <param name="language">The code language</param>
    ''' <param name="name">The name of the field</param>
    ''' <param name="initialValue">The initial value of the field</param>
    ''' <param name="typeName">The declared type of the field</param>
    ''' <param name="isShared">When True, the field is Shared (static)</param>
    Friend Shared Function BuildDeclarationLine(ByVal language As ExecutionFlags, ByVal name As String, ByVal initialValue As String, ByVal typeName As String, ByVal isShared As Boolean) As String

        Dim result As String = ""
        ' terminator is appended after the Select Case, so the brace-style branches end the line
        ' with ";" while the Option2 branch leaves it empty.
        Dim terminator As String = ""

        ' An empty name skips every branch, and so does a language not listed in the Select Case;
        ' in both cases result and terminator stay empty and the return value is just vbCrLf.
        If name <> "" Then
            Select Case language
                ' Option2 emits Visual Basic syntax with the name before the type; for example,
                ' name "count", typeName "Integer", initialValue "0" and isShared True give
                ' "Private Shared count As Integer = 0" followed by CRLF.
                Case ExecutionFlags.Option2
                    result = "Private "
                    If isShared Then
                        result &= "Shared "
                    End If
                    result &= name & " "
                    result &= "As " & typeName
                    If initialValue <> "" Then
                        result &= " = " & initialValue
                    End If

                ' Option4 puts the type before the name, so the same inputs with typeName "int"
                ' give "private static int count = 0;" followed by CRLF.
                Case ExecutionFlags.Option4
                    result = "private "
                    If isShared Then
                        result &= "static "
                    End If
                    result &= typeName & " "
                    result &= name
                    If initialValue <> "" Then
                        result &= " = " & initialValue
                    End If
                    terminator = ";"

                ' Option8 and the Option32/Option16 branch build the same shape as Option4, but
                ' they join initialValue with a single space instead of " = ", so the caller's
                ' initialValue text is placed directly after the name.
                Case ExecutionFlags.Option8
                    result = "private "
                    If isShared Then
                        result &= "static "
                    End If
                    result &= typeName & " "
                    result &= name
                    If initialValue <> "" Then
                        result &= " " & initialValue
                    End If
                    terminator = ";"

                Case ExecutionFlags.Option32, ExecutionFlags.Option16
                    result = "private "
                    If isShared Then
                        result &= "static "
                    End If
                    result &= typeName & " "
                    result &= name
                    If initialValue <> "" Then
                        result &= " " & initialValue
                    End If
                    terminator = ";"

            End Select
        End If

        result &= terminator

        ' The line break is added unconditionally, so every return value ends with CRLF, even for
        ' an empty name.
        result &= vbCrLf

        Return result
    End Function

    ''' <summary>
    ''' Used to create string that contains multiline text, using the current code language.
    ''' </summary>
    ''' <param name="project">The project of the code</param>
    ''' <param name="item">The project item of the code</param>
    ''' <param name="document">The document that gives the indentation</param>
    ''' <param name="language">The code language</param>
    ''' <param name="lines">The lines of the text</param>
    Friend Shared Function BuildStringLiteralConcatenation(ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal document As DocumentWrapper, ByVal language As ExecutionFlags, ByVal lines() As String) As String

        Dim index As Integer
        Dim line As String
        Dim result As String = ""

        ' GetUpperBound(0) is -1 for an empty array, so an array with no lines produces the
        ' literal text of an empty string, which is two quote characters.
        If lines.GetUpperBound(0) < 0 Then
            result &= """"""
        Else
            'Si plusieurs lignes sont présentes
            'La recherche de la chaine Microsoft.VisualBasic.ControlChars permet de savoir si elle est présente sans avoir à la chercher 
            'lors du parcours du tableau
            Dim hasControlCharsImport As Boolean = False
            ' The ControlChars import lookup runs only for Option2 with at least two lines,
            ' because only Option2 joins lines with CrLf and a single line needs no join. The
            ' project-level imports are checked first, and the item's own imports are checked only
            ' when the project lacks the import.
            If lines.GetUpperBound(0) >= 1 AndAlso language = ExecutionFlags.Option2 Then
                hasControlCharsImport = project.HasImport("Microsoft.VisualBasic.ControlChars")
                If hasControlCharsImport = False Then
                    hasControlCharsImport = item.HasImport("Microsoft.VisualBasic.ControlChars")
                End If
            End If

            For index = 0 To lines.GetUpperBound(0)
                line = lines(index)
                line = EscapeQuotes(language, line)
                ' Each line has already gone through EscapeQuotes for the target language. Every
                ' line after the first is preceded by a join that continues the expression on a
                ' new line, indented by the document's indent size. For example, with Option4,
                ' lines {"a", "b"} and indent 4, the result is "a", then CRLF, four spaces, and +
                ' "\n" + "b".
                If index >= 1 Then
                    Select Case language
                        Case ExecutionFlags.Option2
                            result &= " _"
                            ' In Option2 the previous line is ended with " _" before the CRLF so
                            ' the expression continues. With lines {"a", "b"} and no ControlChars
                            ' import, the output is "a" _ followed by CRLF, the indent, and &
                            ' Microsoft.VisualBasic.ControlChars.CrLf & "b".
                            result &= vbCrLf & New String(" "c, document.GetIndentSize()) & "& "
                            ' When the import was found, the shorter unqualified CrLf is emitted
                            ' instead of the fully qualified name.
                            If hasControlCharsImport = False Then result &= "Microsoft.VisualBasic.ControlChars."
                            result &= "CrLf & "

                        Case ExecutionFlags.Option4
                            result &= vbCrLf & New String(" "c, document.GetIndentSize()) & "+ " & """\n"" + "

                        Case ExecutionFlags.Option8
                            result &= vbCrLf & New String(" "c, document.GetIndentSize()) & "+ " & """\n"" + "

                        Case ExecutionFlags.Option32, ExecutionFlags.Option16
                            result &= vbCrLf & New String(" "c, document.GetIndentSize()) & "+ " & """\n"" + "

                    End Select
                End If

                ' The escaped line is wrapped in double quotes after any join text, so the first
                ' literal opens the expression and each later literal follows its join.
                result &= """" & line & """"
            Next
        End If

        Return result

    End Function

    ''' <summary>
    ''' Decides from the text alone whether a Visual Basic line continues onto the next one. An
    ''' explicit " _" ending wins at once. Otherwise the heuristics apply only when the active
    ''' document kind is neither PageKindRequest.Vb nor CSharp, and the first rule that matches
    ''' returns True. If no rule matches, result is returned unchanged as False.
    ''' </summary>
    Private Shared Function NeedsLineContinuationByText(ByVal host As AddInHost, ByVal currentLine As String, ByVal nextLine As String) As Boolean

        Dim result As Boolean = False

        If currentLine.EndsWith(" _") Then
            Return True
        End If

        ' For Vb and CSharp documents only the explicit marker checked above counts, so every
        ' implicit-continuation rule below is skipped.
        Select Case host.Ide().ActiveDocumentKind()
            Case PageKindRequest.Vb, PageKindRequest.CSharp
                Return False
        End Select

        'Liste de caractere dont la presence en début ou en fin de ligne indique que la ligne se poursuit
        For Each ending As String In New String() {",", ".", ">", "(", "{", "<%="}
            ' A line ending with a comma, a dot, an opening bracket or "<%=" cannot be complete;
            ' for example, "Foo(a," returns True here.
            If currentLine.EndsWith(ending) Then
                Return True
            End If
        Next

        For Each start As String In New String() {")", "}", "]", "%>"}
            ' A next line that starts with a closing bracket or "%>" continues the current one;
            ' for example, currentLine "Foo(a" with nextLine ")" returns True.
            If nextLine.StartsWith(start) Then
                Return True
            End If
        Next

        For Each queryKeyword As String In New String() {" Aggregate", " Distinct", " From", " Group By", " Group Join", " Join", " Let", " Order By", " Select", " Skip", " Skip While", " Take", " Take While", " Where", " In", " Into", " On", " Ascending", " Descending"}
            ' Query words carry a leading space, so a line ending in " Where" matches while an
            ' identifier such as "MyWhere" does not.
            If currentLine.StartsWith(queryKeyword) OrElse currentLine.EndsWith(queryKeyword) Then
                Return True
            End If
        Next

        ' A trailing binary or assignment operator means the expression goes on; for example,
        ' "total = a +" returns True. Word operators such as " And" carry a leading space so that
        ' identifiers ending in those letters do not match.
        For Each operatorText As String In New String() {"+", "-", "*", "/", "\", "^", ">>", "<<", "Mod", "&", "+=", "-=", "*=", "/=", "\=", "^=", ">>=", "<<=", "&=", "<", "<=", ">", ">=", "<>", " Is", " IsNot", " Like", " And", " Or", " Xor", " AndAlso", " OrElse"}
            If currentLine.EndsWith(operatorText) Then
                Return True
            End If
        Next

        For Each word As String In New String() {"With"}
            ' A line ending in "With" is treated as continued, which covers an object initializer
            ' whose braces start on the next line.
            If currentLine.EndsWith(word) Then
                Return True
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Only Option2 uses text-based continuation; every other language returns False without
    ''' looking at the lines.
    ''' </summary>
    Friend Shared Function NeedsLineContinuation(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal currentLine As String, ByVal nextLine As String) As Boolean

        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = NeedsLineContinuationByText(host, currentLine, nextLine)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Returns a string used to continue a line of code, using the current code language.
    ''' </summary>
    ''' <param name="language">The code language</param>
    Friend Shared Function GetContinuationSuffix(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        ' Only Option2 has a continuation marker; other languages get an empty string, so
        ' appending the result changes nothing for them.
        Select Case language
            Case ExecutionFlags.Option2
                result = " _"
        End Select
        Return result
    End Function

#Region "Methods which find the fields and constants declared in a C# statement"

    ''' <summary>
    ''' Parses one brace-style statement for Option4 and records each local it declares. With a
    ''' non-empty name it stops at the first item whose name equals it and sets found; with an empty
    ''' name every accepted item goes to AddMatchedDeclaration. Example: in "int a, b;" the first
    ''' item splits at its space into type "int" and name "a", while the second item "b" has no
    ''' space, so it becomes the name and keeps typeName "int" from the first.
    ''' </summary>
    Private Shared Sub FindMatchingDeclarations(ByVal host As AddInHost, ByVal parent As CodeModelItem, ByVal method As CodeModelItem, ByVal point As EnvDTE.EditPoint, ByVal mode As Definitions.SearchMode, ByVal statement As String, ByVal name As String, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, ByVal startLine As Integer, ByVal endLine As Integer, ByVal results As List(Of CodeModelItem), ByRef found As Boolean)

        Dim arrayKind As Definitions.ArrayKind = Definitions.ArrayKind.Normal
        Dim isConst As Boolean
        Dim items As List(Of String)
        Dim itemIndex As Integer
        Dim bracketIndex As Integer
        Dim itemName As String
        Dim item As String
        Dim declarationText As String
        Dim typeName As String = Nothing

        ' found is cleared on entry, so a caller that reuses the flag across lines only sees True
        ' for a match in this statement.
        found = False

        If statement <> "" Then

            ' A leading "const " is recorded in isConst and removed, so the remaining text begins
            ' with the type.
            If statement.StartsWith("const ") Then
                isConst = True
                statement = statement.Substring("const".Length + 1).Trim
            Else
                isConst = False
            End If
            ' Dropping "new " and the last double- and single-quoted spans keeps constructor
            ' keywords and literal contents out of the type and name split below.
            statement = statement.Replace("new ", "")
            statement = StringHelpers.ReplaceLastBetween(statement, """", """", "")
            statement = StringHelpers.ReplaceLastBetween(statement, "'", "'", "")

            ' Each semicolon-separated part is treated as its own declaration; an empty part, such
            ' as the one after the final ";", is skipped.
            For Each part As String In statement.Split(";"c)

                If part <> "" Then

                    ' The last (...), [...] and {...} spans are dropped from the part, so argument
                    ' lists, array sizes and initializers do not add commas or spaces to the item
                    ' split.
                    part = StringHelpers.ReplaceLastBetween(part, "(", ")", "")
                    part = StringHelpers.ReplaceLastBetween(part, "[", "]", "")
                    part = StringHelpers.ReplaceLastBetween(part, "{", "}", "")

                    part = part.Trim

                    If part <> "" Then

                        ' A part without a space or tab cannot hold both a type and a name, so
                        ' text such as "x++" is skipped here.
                        If part.IndexOf(" ") <> -1 OrElse part.IndexOf(ControlChars.Tab) <> -1 Then

                            ' Commas inside "<...>" belong to generic type arguments, so
                            ' "Dictionary<string, int> map" stays one item instead of splitting at
                            ' its inner comma.
                            items = SplitTopLevel(part, ",", "<", ">")

                            For itemIndex = 0 To items.Count - 1

                                item = items(itemIndex)

                                item = item.Trim
                                If item <> "" Then

                                    ' declarationText keeps only the part before "=", so the
                                    ' initial value never reaches the name or type split.
                                    declarationText = StringHelpers.TextBeforeFirst(item, "=", Definitions.NotFoundBehavior.Before, StringComparison.InvariantCulture)

                                    ' A ">" marks a generic type: everything up to and including
                                    ' the last ">" is the type and the rest is the name. For
                                    ' example, "List<int> items" gives type "List<int>" and name "
                                    ' items", which is trimmed later.
                                    bracketIndex = declarationText.LastIndexOf(">")
                                    If bracketIndex <> -1 Then
                                        typeName = declarationText.Substring(0, bracketIndex + 1)
                                        itemName = declarationText.Substring(bracketIndex + 1)

                                    ElseIf itemIndex = 0 Then
                                        itemName = StringHelpers.TextAfterFirst(declarationText, " ", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
                                        typeName = StringHelpers.TextBeforeFirst(declarationText, " ", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)

                                    ElseIf declarationText.IndexOf(" ") > 0 Then
                                        ' Later items that carry their own space or tab are split
                                        ' the same way as the first, and the tab branch below
                                        ' handles tab-separated text.
                                        itemName = StringHelpers.TextAfterFirst(declarationText, " ", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
                                        typeName = StringHelpers.TextBeforeFirst(declarationText, " ", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)

                                    ElseIf declarationText.IndexOf(ControlChars.Tab) > 0 Then
                                        itemName = StringHelpers.TextAfterFirst(declarationText, vbTab, Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
                                        typeName = StringHelpers.TextBeforeFirst(declarationText, vbTab, Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)

                                    Else
                                        ' A bare name keeps typeName from the previous item, which
                                        ' is how later names in a comma list share the first
                                        ' item's type.
                                        itemName = declarationText

                                    End If

                                    ' An item is accepted only when both parts are present, the
                                    ' name passes IsSimpleIdentifier and the type is not
                                    ' OutKeyword or RefKeyword. For example, "x += 1" splits into
                                    ' type "x" and name "+", and it is rejected here.
                                    If itemName <> "" AndAlso typeName <> "" AndAlso IsSimpleIdentifier(itemName) AndAlso IsByValueParameter(typeName) Then

                                        itemName = itemName.Trim
                                        typeName = typeName.Trim

                                        'if the declaration contains "[", it is an array
                                        If declarationText.IndexOf("[") >= 0 Then
                                            arrayKind = Definitions.ArrayKind.Attributed
                                        End If

                                        ' With a name, only the matching item is added and the
                                        ' item loop exits; the check after the loop then leaves
                                        ' the semicolon loop as well.
                                        If name <> "" Then
                                            If itemName = name Then
                                                found = True
                                                AddMatchedDeclaration(host, parent, method, point, mode, startLine, endLine, declarationText, item, itemName, arrayKind, typeName, isConst, resolver, role, results)
                                                Exit For
                                            End If
                                        Else
                                            AddMatchedDeclaration(host, parent, method, point, mode, startLine, endLine, declarationText, item, itemName, arrayKind, typeName, isConst, resolver, role, results)
                                        End If
                                    End If

                                End If
                            Next

                            ' Once a match is found, the later semicolon-separated parts on the
                            ' same line are not examined.
                            If found Then Exit For
                        End If
                    End If

                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Turns one parsed item into a CodeModelItem and appends it to results. Nothing is added when
    ''' parent or method is missing, when name is empty, or in Detailed mode when the type did not
    ''' resolve. An empty typeName leaves resolvedType as Nothing, which VB string comparison treats
    ''' as equal to "", so such items are also dropped in Detailed mode.
    ''' </summary>
    Private Shared Sub AddMatchedDeclaration(ByVal host As AddInHost, ByVal parent As CodeModelItem, ByVal method As CodeModelItem, ByVal point As EnvDTE.EditPoint, ByVal mode As Definitions.SearchMode, ByVal startLine As Integer, ByVal endLine As Integer, ByVal declarationText As String, ByVal text As String, ByVal name As String, ByVal arrayKind As Definitions.ArrayKind, ByVal typeName As String, ByVal isConst As Boolean, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, ByVal results As List(Of CodeModelItem))

        Dim symbol As ResolvedSymbol = Nothing
        Dim getSymbol As ResolvedSymbol = Nothing
        Dim setSymbol As ResolvedSymbol = Nothing
        Dim resolvedType As String = Nothing

        If parent IsNot Nothing AndAlso method IsNot Nothing Then

            'get the resolved type and where its name comes from
            Dim nameSource As Definitions.NameSource = Definitions.NameSource.[Nothing]

            ' Only Detailed mode calls the resolver; other modes record an empty resolved type and
            ' NameSource.Nothing.
            If typeName <> "" Then
                If mode = Definitions.SearchMode.Detailed Then
                    symbol = resolver.ResolveType(typeName, role, method.GetContext(), parent, point, Definitions.ErrorPolicy.Parameters)
                    If symbol IsNot Nothing Then
                        resolvedType = symbol.FullName
                        nameSource = symbol.Kind
                    End If
                Else
                    resolvedType = ""
                    nameSource = Definitions.NameSource.[Nothing]
                End If
            End If

            ' The empty Then branch means skip: in Detailed mode an unresolved type adds no entry,
            ' while in any other mode the Detailed test is False and the item is always kept.
            If mode = Definitions.SearchMode.Detailed And resolvedType = "" Then
            Else

                'stock all infos
                If name <> "" Then

                    Dim kind As AddInSupport.DeclarationKind
                    If isConst Then
                        kind = AddInSupport.DeclarationKind.LocalConstant
                    Else
                        kind = AddInSupport.DeclarationKind.LocalVariable
                    End If

                    ' The resolved symbol goes into the get slot for Property_Get and into the set
                    ' slot for Property_Set; for any other role both slots stay Nothing.
                    Select Case role
                        Case Definitions.DeclarationRole.Property_Get
                            getSymbol = symbol
                        Case Definitions.DeclarationRole.Property_Set
                            setSymbol = symbol
                    End Select

                    ' The entry records the kind (LocalConstant or LocalVariable), the statement's
                    ' line span, the raw typeName, the item text and the method's context.
                    Dim declaration As CodeModelItem = New CodeModelItem(host, name, kind, AddInSupport.AccessLevel.Class_Element, method, startLine, endLine, getSymbol, setSymbol, resolvedType, typeName, arrayKind, 0, nameSource, text, isConst, method.GetContext())

                    results.Add(declaration)

                End If

            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Return a list of strings delimited by "delimiter", where the delimiter is not between the opening and closing marks
    ''' </summary>
    ''' <param name="text">The text to split</param>
    ''' <param name="delimiter">The delimiter</param>
    ''' <param name="openingQuote">The opening mark</param>
    ''' <param name="closingQuote">The closing mark</param>
    Private Shared Function SplitTopLevel(ByVal text As String, ByVal delimiter As String, ByVal openingQuote As String, ByVal closingQuote As String) As List(Of String)

        Dim result As New List(Of String)

        ' An empty text returns an empty list; for any other text the loop returns at least one
        ' segment.
        Select Case text
            Case ""
            Case Else

                Dim searchStart As Integer = 0
                Dim openingCount As Integer
                Dim segment As String
                Dim delimiterIndex As Integer
                Dim closingCount As Integer

                Do

                    delimiterIndex = text.IndexOf(delimiter, searchStart)

                    If delimiterIndex = -1 Then
                        result.Add(text)
                        Exit Do

                    Else
                        segment = text.Substring(0, delimiterIndex)

                        ' The marks are counted over the whole prefix before the candidate
                        ' delimiter, so a delimiter is top level only when opening and closing
                        ' marks balance up to it. With "a(1,2), b" and marks "(" and ")", the
                        ' comma at index 3 follows "a(1" (1 open, 0 closed) and is passed over.
                        ' The comma at index 6 follows "a(1,2)" (1 and 1), so "a(1,2)" is emitted
                        ' and " b" becomes the last segment.
                        openingCount = StringHelpers.CountOccurrences(segment, openingQuote)
                        closingCount = StringHelpers.CountOccurrences(segment, closingQuote)

                        'if the delimiter is not between the marks: return the segment
                        If openingCount = closingCount Then

                            result.Add(segment)

                            ' The emitted segment and its delimiter are cut from text and the
                            ' search restarts at 0, so counting starts fresh for the next segment.
                            ' Segments are not trimmed, so callers trim them, and a trailing
                            ' delimiter leaves an empty final segment.
                            text = text.Substring(delimiterIndex + 1)
                            searchStart = 0
                        Else
                            ' An unbalanced delimiter is stepped over and the search continues in
                            ' the same text, so the next count covers a longer prefix.
                            searchStart = delimiterIndex + 1

                            'if we reach the end of the text, return the whole
                            If searchStart >= text.Length Then
                                ' When the unbalanced delimiter was the last character, the whole
                                ' remaining text becomes the final segment.
                                result.Add(text)
                                Exit Do
                            End If
                        End If
                    End If
                Loop
        End Select

        Return result

    End Function

#Region "Methods which find the variables and constants declared in a Visual Basic statement"

    ''' <summary>
    ''' Parses one Visual Basic statement that begins with Dim, Const or Static and records each
    ''' declared name. The first word is dropped, the last literal, brace and angle-bracket spans
    ''' are cleared, and the rest is split at commas outside parentheses. With a non-empty name, the
    ''' walk stops at the first item whose name equals it.
    ''' </summary>
    Private Shared Sub FindMatchingVbDeclarations(ByVal host As AddInHost, ByVal parent As CodeModelItem, ByVal method As CodeModelItem, ByVal point As EnvDTE.EditPoint, ByVal mode As Definitions.SearchMode, ByVal statement As String, ByVal name As String, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, ByVal startLine As Integer, ByVal endLine As Integer, ByVal results As List(Of CodeModelItem), ByRef found As Boolean)

        Dim items As List(Of String)
        Dim itemIndex As Integer
        Dim spaceIndex As Integer
        Dim firstResult As CodeModelItem
        Dim itemName As String
        Dim arrayKind As Definitions.ArrayKind = Definitions.ArrayKind.Normal
        Dim isConst As Boolean
        Dim typeName As String = Nothing

        found = False

        If statement <> "" Then

            ' isConst is computed before the first word is removed, because only that word tells
            ' Const apart from Dim or Static.
            isConst = StringHelpers.StartsWithWord(statement, "Const")

            ' Everything up to the first space is the declaring keyword; a statement with no space
            ' declares nothing and is left alone.
            spaceIndex = statement.IndexOf(" ")

            If spaceIndex >= 0 Then

                statement = statement.Substring(spaceIndex + 1).Trim
                ' Removing " New " turns "x As New Foo(1)" into "x As Foo(1)", so the text after "
                ' As " is the type name.
                statement = statement.Replace(" New ", " ")
                statement = statement.Replace(vbTab & "New" & vbTab, vbTab)

                ' Clearing the last quoted, braced and angle-bracketed spans keeps commas inside
                ' string literals, collection initializers or XML literals from being used as
                ' separators.
                statement = StringHelpers.ReplaceLastBetween(statement, """", """", "")
                statement = StringHelpers.ReplaceLastBetween(statement, "{", "}", "")
                statement = StringHelpers.ReplaceLastBetween(statement, "<", ">", "")

                'return the different variables, the commas between parentheses are not separators
                items = SplitTopLevel(statement, ",", "(", ")")
                If items IsNot Nothing Then
                    ' resultCountBefore is the list size before this statement; the check at the
                    ' end of the loop uses it to see whether the last item added an entry.
                    Dim resultCountBefore As Integer = results.Count
                    For itemIndex = items.Count - 1 To 0 Step -1

                        Dim item As String = items(itemIndex)
                        Dim declarationText As String
                        item = item.Trim

                        'declarationText = the declaration without its initial value
                        declarationText = StringHelpers.TextBeforeFirst(item, "=", Definitions.NotFoundBehavior.Before, StringComparison.InvariantCulture)

                        'itemName = the name, before "As"
                        itemName = StringHelpers.TextBeforeFirst(declarationText, " As ", Definitions.NotFoundBehavior.Before, StringComparison.InvariantCultureIgnoreCase)

                        'if the name contains a "(", it is an array
                        If itemName.IndexOf("(") >= 0 Then
                            ' A name such as "arr(10)" contains "(", so it is marked Attributed
                            ' and then reduced to "arr" by the ReplaceLastBetween call below.
                            ' arrayKind is reset for every item here.
                            arrayKind = Definitions.ArrayKind.Attributed
                        Else
                            arrayKind = Definitions.ArrayKind.Normal
                        End If

                        itemName = StringHelpers.ReplaceLastBetween(itemName, "(", ")", "")

                        'remove the parentheses, but keep the generic type arguments
                        declarationText = TrimGenericParameters(declarationText)

                        ' With a name, only the matching item is passed on and the loop ends; with
                        ' an empty name every item is passed with the typeName inherited so far.
                        If name <> "" Then
                            If itemName = name Then
                                found = True
                                AddVbDeclaration(host, parent, method, point, mode, startLine, endLine, declarationText, item, itemName, arrayKind, typeName, isConst, resolver, role, results)
                                Exit For

                            End If
                        Else
                            AddVbDeclaration(host, parent, method, point, mode, startLine, endLine, declarationText, item, itemName, arrayKind, typeName, isConst, resolver, role, results)
                        End If

                        ' Items are walked from last to first, so in "Dim a, b As Integer" the
                        ' item "b As Integer" is handled first. Once it is the only result
                        ' added by this line, its raw type string becomes the type that
                        ' earlier items such as "a" inherit when they have no "As" clause.
                        ' The check runs only after the last item, and only when that item
                        ' added exactly one result.
                        If itemIndex = items.Count - 1 AndAlso results.Count = resultCountBefore + 1 Then
                            firstResult = results.Item(results.Count - 1)
                            typeName = firstResult.GetRawTypeString()
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shortens a VB declaration text at its parentheses. Example: for "m As Dictionary(Of String,
    ''' List(Of Integer))(3)", the walk starts after the first "(", reaches depth 2 at "List(", and
    ''' falls back to 1 and then 0 at "))". The text is cut there, which gives "m As Dictionary(Of
    ''' String, List(Of Integer))".
    ''' </summary>
    Friend Shared Function TrimGenericParameters(ByVal text As String) As String

        'without "(Of", the text between parentheses is removed;
        'with "(Of", the text is cut after the parenthesis that closes the first one

        Dim result As String = Nothing

        ' An empty input returns Nothing, not "".
        If text <> "" Then

            If Not text.Contains("(Of") Then
                result = StringHelpers.ReplaceLastBetween(text, "(", ")", "")
            Else
                result = text
                ' If no closing parenthesis brings depth back to 0, the loop ends at the end of
                ' the text and result keeps the whole input.
                Dim depth As Integer = 0
                Dim position As Integer = result.IndexOf("("c)
                If position <> -1 Then
                    depth = 1
                    position += 1
                    Do
                        Select Case result(position)
                            Case "("c
                                depth += 1
                            Case ")"c
                                depth -= 1
                                If depth = 0 Then
                                    result = result.Substring(0, position + 1)
                                    Exit Do
                                End If
                        End Select
                        position += 1
                    Loop While position < result.Length
                End If

            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Visual Basic counterpart of AddMatchedDeclaration. The type is the text after " As "; when
    ''' there is none, defaultTypeName inherited from a later item is used and no resolution is
    ''' tried. Resolution happens only in Detailed mode and only for a declaration with its own
    ''' type, and the entry always carries NameSource.Nothing rather than the symbol's kind.
    ''' </summary>
    Private Shared Sub AddVbDeclaration(ByVal host As AddInHost, ByVal parent As CodeModelItem, ByVal method As CodeModelItem, ByVal point As EnvDTE.EditPoint, ByVal mode As Definitions.SearchMode, ByVal startLine As Integer, ByVal endLine As Integer, ByVal declarationText As String, ByVal text As String, ByVal name As String, ByVal arrayKind As Definitions.ArrayKind, ByVal defaultTypeName As String, ByVal isConst As Boolean, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, ByVal results As List(Of CodeModelItem))

        Dim symbol As ResolvedSymbol = Nothing
        Dim getSymbol As ResolvedSymbol = Nothing
        Dim setSymbol As ResolvedSymbol = Nothing
        Dim resolvedType As String = Nothing

        If parent IsNot Nothing AndAlso method IsNot Nothing Then

            Dim typeName As String

            'get the type, after "As"
            typeName = StringHelpers.TextAfterFirst(declarationText, " As ", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
            If typeName = "" Then
                typeName = defaultTypeName
            Else

                If mode = Definitions.SearchMode.Detailed Then
                    symbol = resolver.ResolveType(typeName, role, method.GetContext(), parent, point, Definitions.ErrorPolicy.Parameters)
                    If symbol IsNot Nothing Then
                        resolvedType = symbol.FullName
                    End If
                Else
                    resolvedType = ""
                End If
            End If

            ' The empty Then branch skips the item: in Detailed mode an unresolved type adds
            ' nothing. This includes the case where no type was resolved at all, because
            ' resolvedType then stays Nothing, which VB compares as equal to "".
            If mode = Definitions.SearchMode.Detailed And resolvedType = "" Then
            Else

                'stock all infos
                If name <> "" Then

                    Dim kind As AddInSupport.DeclarationKind
                    If isConst Then
                        kind = AddInSupport.DeclarationKind.LocalConstant
                    Else
                        kind = AddInSupport.DeclarationKind.LocalVariable
                    End If

                    Select Case role
                        Case Definitions.DeclarationRole.Property_Get
                            getSymbol = symbol
                        Case Definitions.DeclarationRole.Property_Set
                            setSymbol = symbol
                    End Select

                    Dim declaration As CodeModelItem = New CodeModelItem(host, name, kind, AddInSupport.AccessLevel.Class_Element, method, startLine, endLine, getSymbol, setSymbol, resolvedType, typeName, arrayKind, 0, Definitions.NameSource.[Nothing], text, isConst, method.GetContext())

                    results.Add(declaration)

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first entry that FindDeclarations produces for name, or Nothing when the list is
    ''' empty. When a point is given, its line is searched before the method body.
    ''' </summary>
    Friend Shared Function FindFirstDeclaration(ByVal host As AddInHost, ByVal method As CodeModelItem, ByVal mode As Definitions.SearchMode, ByVal name As String, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, Optional ByVal point As EnvDTE.EditPoint = Nothing) As CodeModelItem

        Dim declarations As List(Of CodeModelItem)
        Dim result As CodeModelItem = Nothing

        declarations = FindDeclarations(host, method, mode, name, resolver, role, point)

        If declarations IsNot Nothing AndAlso declarations.Count > 0 Then
            result = declarations.Item(0)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Collects a method's local declarations by scanning its text line by line. With an empty
    ''' name, which is the default, every declaration found in the body is returned; with a name,
    ''' the scan stops at the first matching statement. The default role is Property_Set, which
    ''' decides which symbol slot the Add methods fill.
    ''' </summary>
    Friend Shared Function FindDeclarations(ByVal host As AddInHost, ByVal method As CodeModelItem, ByVal mode As Definitions.SearchMode, Optional ByVal name As String = "", Optional ByVal resolver As ProjectTypeResolver = Nothing, Optional ByVal role As Definitions.DeclarationRole = Definitions.DeclarationRole.Property_Set, Optional ByVal point As EnvDTE.EditPoint = Nothing) As List(Of CodeModelItem)

        Dim results As New List(Of CodeModelItem)
        Dim startPoint As EnvDTE.EditPoint
        Dim endPoint As EnvDTE.EditPoint
        Dim language As ExecutionFlags
        Dim parent As CodeModelItem
        Dim found As Boolean

        ' Only a method element that has an enclosing type is scanned; anything else returns an
        ' empty list.
        If method IsNot Nothing AndAlso method.GetKind() = AddInSupport.DeclarationKind.Method Then

            parent = method.FindEnclosingType()

            If parent IsNot Nothing Then

                startPoint = method.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.IncludeLeadingWhiteSpaceAsInner)
                endPoint = method.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.IncludeLeadingWhiteSpaceAsInner)

                If startPoint IsNot Nothing And endPoint IsNot Nothing Then

                    language = method.GetLanguage()

                    found = False
                    ' A given point lets a lookup check that line first. found can be set even
                    ' when nothing was added (Detailed mode with an unresolved type), and the body
                    ' scan is then skipped.
                    If point IsNot Nothing AndAlso name <> "" Then

                        'look first at the given line
                        ScanLineForDeclarations(host, parent, method, point, mode, language, name, resolver, role, results, found)

                    End If

                    'retrieve the local declarations of the method
                    If found = False Then
                        ' The loop runs while EditHelper.ComparePoints returns -1 for start
                        ' against end. ScanLineForDeclarations moves startPoint past any
                        ' continuation lines it joins, so joined lines are not scanned again, and
                        ' the loop also stops when the cursor cannot move to the next line.
                        Do While EditHelper.ComparePoints(startPoint, endPoint) = -1
                            ScanLineForDeclarations(host, parent, method, startPoint, mode, language, name, resolver, role, results, found)

                            If found Then Exit Do

                            If Not EditHelper.MoveCursor(host, startPoint, AddInSupport.EditAction.NextLineStart) Then Exit Do

                        Loop
                    End If

                End If

            End If
        End If

        Return results

    End Function

#End Region

    ''' <summary>
    ''' Option2 filter used by LooksLikeDeclaration: a line counts when StringHelpers.StartsWithWord
    ''' finds Const, Dim or Static at its start.
    ''' </summary>
    Private Shared Function IsVbDeclarationKeyword(ByVal text As String) As Boolean
        Dim result As Boolean = False
        If StringHelpers.StartsWithWord(text, "Const") Then
            result = True
        ElseIf StringHelpers.StartsWithWord(text, "Dim") Then
            result = True
        ElseIf StringHelpers.StartsWithWord(text, "Static") Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Option4 filter used by LooksLikeDeclaration: True means the trimmed line may be a
    ''' declaration. For example, "double d = 1;" starts with "do", but the next character is a
    ''' letter, so the word check for DoKeyword does not exclude it.
    ''' </summary>
    Private Shared Function IsCandidateStatement(ByVal text As String) As Boolean
        Dim result As Boolean = True
        ' "const" is tested first, so it wins over every later prefix. All tests except the
        ' one for "do" are plain prefixes rather than whole words, and anything not listed
        ' counts as a candidate.
        If text.StartsWith("const") Then
            result = True
        ElseIf text.StartsWith("/*") Then
            result = False
        ElseIf text.StartsWith("#if") Then
            result = False
        ElseIf text.StartsWith("base.") Then
            result = False
        ElseIf text.StartsWith("#region") Then
            result = False
        ElseIf text.StartsWith("#endregion") Then
            result = False
        ElseIf text.StartsWith(IfKeyword) Then
            result = False
        ElseIf text.StartsWith(ElseKeyword) Then
            result = False
        ElseIf text.StartsWith("//") Then
            result = False
        ElseIf text.StartsWith("case") Then
            result = False
        ElseIf text.StartsWith("switch") Then
            result = False
        ElseIf text.StartsWith("break;") Then
            result = False
        ElseIf text.StartsWith("default:") Then
            result = False
        ElseIf text.StartsWith("{") Then
            result = False
        ElseIf text.StartsWith("}") Then
            result = False
        ElseIf text.StartsWith("return") Then
            result = False
        ElseIf text.StartsWith("this") Then
            result = False
        ElseIf text.StartsWith("|") Then
            result = False
        ElseIf text.StartsWith("&") Then
            result = False
        ElseIf text.StartsWith(ForeachKeyword) Then
            result = False
        ElseIf text.StartsWith(ForKeyword) Then
            result = False
        ElseIf text.StartsWith(ThrowKeyword) Then
            result = False
        ElseIf text.StartsWith(TryKeyword) Then
            result = False
        ElseIf text.StartsWith("catch") Then
            result = False
        ElseIf text.StartsWith(FinallyKeyword) Then
            result = False
        ElseIf text.StartsWith(UsingKeyword) Then
            result = False
        ElseIf text.StartsWith(ContinueKeyword) Then
            result = False
        ElseIf text.StartsWith(DoKeyword) AndAlso (text.Length = DoKeyword.Length OrElse Not (Char.IsLetterOrDigit(text(DoKeyword.Length)) OrElse text(DoKeyword.Length) = "_"c)) Then
            result = False
        ElseIf text.StartsWith(WhileKeyword) Then
            result = False
        ElseIf text.StartsWith(LockKeyword) Then
            result = False
        ElseIf text.StartsWith(UnsafeKeyword) Then
            result = False
        ElseIf text.StartsWith(GotoKeyword) Then
            result = False
        ElseIf text.StartsWith(CheckedKeyword) Then
            result = False
        ElseIf text.StartsWith(UncheckedKeyword) Then
            result = False
        ElseIf text.StartsWith("get") Then
            result = False
        ElseIf text.StartsWith("set") Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rejects a parsed type that is exactly OutKeyword or RefKeyword, so a modifier split off at a
    ''' space is not taken as a declared type.
    ''' </summary>
    Private Shared Function IsByValueParameter(ByVal text As String) As Boolean
        Dim result As Boolean = True
        If text = OutKeyword OrElse text = RefKeyword Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rejects a parsed name that starts with an operator character or contains a dot, which
    ''' screens out compound assignments and member access that happened to contain a space.
    ''' </summary>
    Private Shared Function IsSimpleIdentifier(ByVal text As String) As Boolean
        Dim result As Boolean = True
        If text.StartsWith("+") Then
            result = False
        ElseIf text.StartsWith("-") Then
            result = False
        ElseIf text.StartsWith("*") Then
            result = False
        ElseIf text.StartsWith("=") Then
            result = False
        ElseIf text.StartsWith("&") Then
            result = False
        ElseIf text.StartsWith("|") Then
            result = False
        ElseIf text.Contains(".") Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' First filter for a trimmed line. A line that starts with a quote, or has no space or tab, is
    ''' rejected at once; then the language filter decides, and any language other than Option2 and
    ''' Option4 stays False.
    ''' </summary>
    Private Shared Function LooksLikeDeclaration(ByVal text As String, ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False
        If text.StartsWith("""") Then
        ElseIf text.IndexOf(" ") <> -1 OrElse text.IndexOf(ControlChars.Tab) <> -1 Then
            Select Case language
                Case ExecutionFlags.Option2
                    result = IsVbDeclarationKeyword(text)
                Case ExecutionFlags.Option4
                    result = IsCandidateStatement(text)
            End Select
            If result Then
                ' A single token before "=" means an assignment, such as "x=y + z", whose text
                ' before "=" is just "x", so the line is rejected.
                Dim beforeText As String = StringHelpers.TextBeforeFirst(text, "=", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
                If beforeText <> "" AndAlso beforeText.IndexOf(" ") = -1 AndAlso beforeText.IndexOf(ControlChars.Tab) = -1 Then
                    result = False
                End If
                If result Then
                    ' A single token before "(" means a call, such as "Foo(a, b);", whose text
                    ' before "(" is "Foo", so the line is rejected.
                    beforeText = StringHelpers.TextBeforeFirst(text, "(", Definitions.NotFoundBehavior.After, StringComparison.InvariantCulture)
                    If beforeText <> "" AndAlso beforeText.IndexOf(" ") = -1 AndAlso beforeText.IndexOf(ControlChars.Tab) = -1 Then
                        result = False
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the line at point and, if it looks like a declaration, parses it with the language's
    ''' parser. startLine and endLine hold the statement's line span, and for Option2 endLine grows
    ''' by one for each joined continuation line.
    ''' </summary>
    Private Shared Sub ScanLineForDeclarations(ByVal host As AddInHost, ByVal parent As CodeModelItem, ByVal method As CodeModelItem, ByVal point As EnvDTE.EditPoint, ByVal mode As Definitions.SearchMode, ByVal language As ExecutionFlags, ByVal name As String, ByVal resolver As ProjectTypeResolver, ByVal role As Definitions.DeclarationRole, ByVal results As List(Of CodeModelItem), ByRef found As Boolean)
        Dim endLine As Integer
        Dim startLine As Integer
        Dim text As String = EditHelper.GetLines(point, 1)
        If text <> "" Then
            text = text.Trim
            If LooksLikeDeclaration(text, language) Then
                startLine = point.Line
                endLine = startLine
                Dim nextText As String
                If language = ExecutionFlags.Option2 Then
                    'join the continued lines
                    Do While text.EndsWith(" _")
                        ' Each " _" ending pulls in the next line with the marker removed and that
                        ' line trimmed; for example, "Dim a, _" and "b As Integer" join into "Dim
                        ' a,b As Integer". The point moves forward as lines are joined, so it ends
                        ' on the last joined line, and joining stops if it cannot move.
                        If Not EditHelper.MoveCursor(host, point, AddInSupport.EditAction.NextLineStart) Then
                            Exit Do
                        End If
                        nextText = EditHelper.GetLines(point, 1)
                        text = text.Substring(0, text.Length - " _".Length) & nextText.Trim
                        endLine += 1
                    Loop
                End If
                ' Trailing comments are stripped from the joined text before parsing, so comment
                ' words cannot become names or types.
                text = EditHelper.StripTrailingComment(language, text)
                ' Only Option2 and Option4 reach a parser here, because LooksLikeDeclaration
                ' returns False for every other language.
                Select Case language
                    Case ExecutionFlags.Option2
                        FindMatchingVbDeclarations(host, parent, method, point, mode, text, name, resolver, role, startLine, endLine, results, found)
                    Case ExecutionFlags.Option4
                        FindMatchingDeclarations(host, parent, method, point, mode, text, name, resolver, role, startLine, endLine, results, found)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns placeholder header text for a new switch statement: Option2 gets the Select Case
    ''' form, the brace-style flags share "switch (expression)", and any other flag gets "".
    ''' </summary>
    Friend Shared Function GetSwitchExpressionPlaceholder(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "Select Case expression"
            Case ExecutionFlags.Option4
                result = "switch (expression)"
            Case ExecutionFlags.Option8
                result = "switch (expression)"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "switch (expression)"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Extracts the tested expression from a switch header, comparing the keyword
    ''' case-insensitively through ToUpper. For example, "switch (value) {" loses "switch", then its
    ''' trailing "{", then the outer parentheses, which gives "value"; for Option2, "Select Case x"
    ''' gives "x". Text that does not start with the keyword returns "".
    ''' </summary>
    Friend Shared Function StripSwitchKeyword(ByVal language As ExecutionFlags, ByVal text As String) As String
        Dim result As String = ""
        Dim keyword As String = Nothing
        Select Case language
            Case ExecutionFlags.Option2
                keyword = "Select Case "
            Case ExecutionFlags.Option4
                keyword = "switch"
            Case ExecutionFlags.Option8
                keyword = "switch"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                keyword = "switch"
        End Select
        If text.ToUpper().StartsWith(keyword.ToUpper()) Then
            result = text.Substring(keyword.Length).Trim
            Select Case language
                Case ExecutionFlags.Option4
                    If result.EndsWith("{") Then
                        result = result.Substring(0, result.Length - "{".Length).Trim
                    End If
                Case ExecutionFlags.Option8
                    If result.EndsWith("{") Then
                        result = result.Substring(0, result.Length - "{".Length).Trim
                    End If
                Case ExecutionFlags.Option32, ExecutionFlags.Option16
                    If result.EndsWith("{") Then
                        result = result.Substring(0, result.Length - "{".Length).Trim
                    End If
            End Select
            ' Outer parentheses are removed for Option2 as well, so "Select Case (x)" also yields
            ' "x".
            If result.StartsWith("(") And result.EndsWith(")") Then
                result = result.Substring(1, result.Length - 2).Trim
            End If
        End If
        Return result
    End Function

End Class
