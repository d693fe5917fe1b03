' Maps the editor's ExecutionFlags language values to language facts and keyword text, and finds
' parts of declarations in the editor buffer. Most functions are plain Select Case lookups that
' return a Boolean or a keyword, where an empty string means the language has no such keyword. The
' access and static getters can also capitalize their result. The buffer functions take an
' AddInHost and a CodeModelItem, copy EditPoints through EditHelper and search with
' FindPatternInRange, skipping comments and strings. GetEditorSettingOrDefault builds its registry
' key from GetLanguageDisplayName, and IsEventHandlerAttached uses IsCStyleLanguage to choose its
' search options.
Imports EnvDTE

Partial Friend Class LanguageSyntax

    ''' <summary>
    ''' Keyword texts returned by the getters below: DeclareKeyword and WithEventsKeyword serve the
    ''' Option2 branch, while NullKeyword, ForeachKeyword, CsReadonlyKeyword, InternalKeyword,
    ''' VolatileKeyword, ExternKeyword and CsPartialKeyword are returned as they are for Option4.
    ''' </summary>
    Private Const DeclareKeyword As String = "Declare"
    Private Const DeclareFunctionKeyword As String = "Declare Function"
    Private Const WithEventsKeyword As String = "WithEvents"
    Private Const CsPartialKeyword As String = "partial"
    Private Const NullKeyword As String = "null"
    Private Const ForeachKeyword As String = "foreach"
    Private Const NewKeyword As String = "new"
    Private Const Comma As Char = ","c
    Private Const CsReadonlyKeyword As String = "readonly"
    Private Const InternalKeyword As String = "internal"
    Private Const ContinueKeyword As String = "continue"
    Private Const VolatileKeyword As String = "volatile"
    Private Const ExternKeyword As String = "extern"
    Private Const OpenParenFifth As String = "("
    Private Const CloseBracket3 As String = "]"

    ''' <summary>
    ''' result starts True, so Option2 is the only value that gives False; every other value, listed
    ''' or not (Option128 and up included), counts as C-style here. IsEventHandlerAttached relies on
    ''' this to decide whether hidden text is searched.
    ''' </summary>
    Friend Shared Function IsCStyleLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = True

        Select Case language
            Case ExecutionFlags.Option2
                result = False

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = True

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' result starts False, so only Option2 gives True and every other value, listed or not, gives
    ''' False.
    ''' </summary>
    Friend Shared Function IsBasicFileType(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Same truth table as IsBasicFileType: True for Option2 only.
    ''' </summary>
    Friend Shared Function IsBasicModuleType(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Same truth table as IsBasicFileType: True for Option2 only.
    ''' </summary>
    Friend Shared Function IsBasicClassType(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True for Option2 and Option4, the values GetLanguageDisplayName names "Basic" and "CSharp";
    ''' Option8, Option16, Option32 and any unlisted value give False.
    ''' </summary>
    Friend Shared Function IsVbOrCSharp(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = False

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = False
        End Select

        Return result
    End Function

    ''' <summary>
    ''' A single tab when InsertTabs is on, otherwise IndentSize spaces; for example IndentSize 4
    ''' gives four spaces and 0 gives an empty string. A negative IndentSize makes the String
    ''' constructor throw ArgumentOutOfRangeException.
    ''' </summary>
    Friend Shared Function GetIndentText(ByVal host As AddInHost, ByVal settings As TextEditorSettings) As String
        Dim spacesLength As Integer
        Dim result As String

        If settings.InsertTabs Then
            result = vbTab
        Else
            spacesLength = settings.IndentSize
            result = New String(" "c, spacesLength)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Produces the language name used as the Text Editor subkey in GetEditorSettingOrDefault.
    ''' Every branch assigns a non-empty name: Option2 and Option16384 both give "Basic", and
    ''' Option8, Option32768 and any unlisted value give "Plain Text".
    ''' </summary>
    Friend Shared Function GetLanguageDisplayName(ByVal host As AddInHost, ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Basic"
            Case ExecutionFlags.Option4
                result = "CSharp"
            Case ExecutionFlags.Option8
                result = "Plain Text"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "C/C++"
            Case ExecutionFlags.Option128
                ' For Option128 the name depends on host.Ide().Version(): VS2008 and VS2010 give
                ' "SQL Script", VS2012 gives "SQL", and any other version gives "SQL Server
                ' Tools".
                Select Case host.Ide().Version()
                    Case PageKindRequest.VS2008, PageKindRequest.VS2010
                        result = "SQL Script"
                    Case PageKindRequest.VS2012
                        result = "SQL"
                    Case Else
                        result = "SQL Server Tools"
                End Select
            Case ExecutionFlags.Option256
                result = "HTML"
            Case ExecutionFlags.Option512
                result = "CSS"
            Case ExecutionFlags.Option1024
                result = "XML"
            Case ExecutionFlags.Option2048
                ' Under VS2008, Option2048 falls back to "Plain Text" and every other version
                ' gives "XAML"; Option4096 below follows the same rule with "XOML".
                Select Case host.Ide().Version()
                    Case PageKindRequest.VS2008
                        result = "Plain Text"
                    Case Else
                        result = "XAML"
                End Select
            Case ExecutionFlags.Option4096
                Select Case host.Ide().Version()
                    Case PageKindRequest.VS2008
                        result = "Plain Text"
                    Case Else
                        result = "XOML"
                End Select
            Case ExecutionFlags.Option8192
                result = "JScript"
            Case ExecutionFlags.Option16384
                result = "Basic"
            Case ExecutionFlags.Option32768
                result = "Plain Text"
            Case Else
                result = "Plain Text"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Reads valueName from HKEY_CURRENT_USER under host.Ide().RegistryRoot() &amp; "\Text Editor\"
    ''' &amp; display name; for Option4 the key is that root followed by "\Text Editor\CSharp". A
    ''' failed read returns defaultValue. When host is Nothing the function returns Nothing, not
    ''' defaultValue.
    ''' </summary>
    Friend Shared Function GetEditorSettingOrDefault(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal valueName As String, ByVal defaultValue As Object) As Object
        Dim result As Object = Nothing
        Dim languageName As String = ""

        If host IsNot Nothing Then
            languageName = GetLanguageDisplayName(host, language)
            ' TryReadValue fills result through its ByRef argument on success, so only a failed
            ' read replaces result with defaultValue. AndAlso means no read is attempted for an
            ' empty name.
            If languageName <> "" AndAlso Not RegistryHelper.TryReadValue(host, Microsoft.Win32.RegistryHive.CurrentUser, host.Ide().RegistryRoot() & "\Text Editor\" & languageName, valueName, Nothing, result) Then
                result = defaultValue
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' For Option2 the answer comes from candidate.CanHaveBody, with errors silenced. For Option4,
    ''' candidate is ignored and element's whole text is read instead: empty text or text without
    ''' "{" means no body. Because Contains is a plain text search, a "{" anywhere in that text
    ''' counts. Every other language returns True.
    ''' </summary>
    Friend Shared Function HasBlockBody(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal candidate As CodeModelItem) As Boolean
        Dim result As Boolean = True
        Dim startPoint As EditPoint
        Dim endPoint As EditPoint
        Dim text As String

        Select Case element.GetLanguage()
            Case ExecutionFlags.Option2
                result = candidate.CanHaveBody(Definitions.ErrorPolicy.Silent)

            Case ExecutionFlags.Option4
                ' Whole-element start and end points, so the text checked for "{" covers header
                ' and body together.
                startPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
                endPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
                text = EditHelper.GetTextRange(host, startPoint, endPoint)
                If text = "" Then
                    result = False
                ElseIf Not text.Contains("{") Then
                    result = False
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Puts the language's EscapeCharacter in front of every double quote. With an escape of X, the
    ''' text a"b becomes aX"b. Empty text, or a language whose escape is empty, comes back
    ''' unchanged.
    ''' </summary>
    Friend Shared Function EscapeQuotes(ByVal language As ExecutionFlags, ByVal text As String) As String
        Dim escape As String
        Dim result As String

        result = text
        If text <> "" Then
            escape = EscapeCharacter(language)
            If escape <> "" Then
                result = text.Replace("""", escape & """")
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives the same answers as IsCStyleLanguage for the listed values, but starts False, so
    ''' unlisted values (Option128 and up) give False here and True there.
    ''' </summary>
    Friend Shared Function IsCStyleBlockLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = False

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = True

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "#If" for Option2 and lower-case "#if" for Option4, Option8, Option16 and Option32; any
    ''' other value gives an empty string, meaning no directive text is known.
    ''' </summary>
    Friend Shared Function GetPreprocessorIf(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "#If"
            Case ExecutionFlags.Option4
                result = "#if"
            Case ExecutionFlags.Option8
                result = "#if"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "#if"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True only for Option2; all other values give False.
    ''' </summary>
    Friend Shared Function IsBasicOnly(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True

            Case ExecutionFlags.Option4
                result = False

            Case ExecutionFlags.Option8
                result = False

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = False
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True for Option2, Option4 and Option8 only. Option16 and Option32 give False here even
    ''' though several getters below supply keywords for them.
    ''' </summary>
    Friend Shared Function IsSupportedLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True only for Option16 and Option32, the pair GetLanguageDisplayName calls "C/C++".
    ''' </summary>
    Friend Shared Function IsCppLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Same truth table as IsCStyleBlockLanguage: False for Option2 and for unlisted values, True
    ''' for Option4, Option8, Option16 and Option32.
    ''' </summary>
    Friend Shared Function IsCStyleSyntax(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = False

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = True

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True only for Option4.
    ''' </summary>
    Friend Shared Function IsCSharpLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = False

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = False

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = False
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True for Option2, Option4 and Option8; Option16, Option32 and unlisted values give False.
    ''' </summary>
    Friend Shared Function IsManagedLanguage(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True

            Case ExecutionFlags.Option4
                result = True

            Case ExecutionFlags.Option8
                result = True

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = False
        End Select

        Return result
    End Function

    ''' <summary>
    ''' True only for Option2.
    ''' </summary>
    Friend Shared Function IsVbOnly(ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean = False

        Select Case language
            Case ExecutionFlags.Option2
                result = True

            Case ExecutionFlags.Option4
                result = False

            Case ExecutionFlags.Option8
                result = False

            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = False
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "this" only for Option4; every other value, Option2 included, gets an empty string.
    ''' </summary>
    Friend Shared Function GetCSharpSelfKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option4
                result = "this"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "Nothing" for Option2 and "null" for Option4; other languages get an empty string.
    ''' </summary>
    Friend Shared Function GetNullLiteral(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Nothing"
            Case ExecutionFlags.Option4
                result = NullKeyword
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option2 has this keyword; every other value gives an empty string.
    ''' </summary>
    Friend Shared Function GetDefaultKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Default"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "For Each" for Option2 and "foreach" for Option4; empty for all others.
    ''' </summary>
    Friend Shared Function GetForEachStatement(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "For Each"
            Case ExecutionFlags.Option4
                result = ForeachKeyword
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Option2 text is already capitalized, while the other listed values are lower case. With
    ''' CasingMode.Capitalized only the first character is upper-cased, so Option4 "public" becomes
    ''' "Public". The non-empty check keeps Substring(0, 1) from throwing on an unlisted language.
    ''' </summary>
    Friend Shared Function GetPublicModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Public"
            Case ExecutionFlags.Option4
                result = "public"
            Case ExecutionFlags.Option8
                result = "public"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "public"
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same pattern as GetPublicModifier: with Capitalized, "private" becomes "Private"; an
    ''' unlisted value stays empty.
    ''' </summary>
    Friend Shared Function GetPrivateModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Private"
            Case ExecutionFlags.Option4
                result = "private"
            Case ExecutionFlags.Option8
                result = "private"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "private"
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same pattern as GetPublicModifier: with Capitalized, "protected" becomes "Protected".
    ''' </summary>
    Friend Shared Function GetProtectedModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Protected"
            Case ExecutionFlags.Option4
                result = "protected"
            Case ExecutionFlags.Option8
                result = "protected"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "protected"
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' "Friend" for Option2 and "internal" for Option4. Case Else empties the result for Option8,
    ''' Option16, Option32 and anything else, so capitalizing only ever yields "Friend" or
    ''' "Internal".
    ''' </summary>
    Friend Shared Function GetInternalModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Friend"
            Case ExecutionFlags.Option4
                result = InternalKeyword
            Case Else
                result = ""
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Capitalizing changes only the first character: "protected internal" becomes "Protected
    ''' internal", not "Protected Internal". Option8, Option16 and Option32 have no such modifier
    ''' and stay empty.
    ''' </summary>
    Friend Shared Function GetProtectedInternalModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Protected Friend"
            Case ExecutionFlags.Option4
                result = "protected internal"
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns a copy of containerStartPoint unless the element is Option4, is not an attribute,
    ''' and its start is followed by "[". In that case the leading bracket groups on the line are
    ''' skipped so the result lands on the code after them. Example: if "[Serializable] [Obsolete]"
    ''' fills a line, both pairs are skipped, the line is used up, and the result moves to the first
    ''' non-blank of the next line. Returns Nothing only when containerStartPoint is Nothing.
    ''' </summary>
    Friend Shared Function FindClosingBracketPoint(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal containerStartPoint As EditPoint) As EditPoint
        Dim found As Boolean
        Dim language As ExecutionFlags
        Dim matchEnd As EditPoint = Nothing
        Dim result As EditPoint = Nothing
        Dim lineEnd As EditPoint
        Dim searchStart As EditPoint
        Dim matchStart As EditPoint = Nothing

        found = False
        If containerStartPoint IsNot Nothing Then
            result = EditHelper.CreateEditPoint(host, containerStartPoint)

            If element IsNot Nothing Then
                language = element.GetLanguage()
                Select Case language
                    Case ExecutionFlags.Option4
                        ' The one-character text to the right of the start point tells whether the
                        ' declaration opens with a bracket group.
                        If element.GetKind() <> AddInSupport.DeclarationKind.Attribute AndAlso EditHelper.GetTextMoved(host, containerStartPoint, AddInSupport.EditAction.CharRight) = "[" Then
                            searchStart = EditHelper.CreateEditPoint(host, containerStartPoint)
                            If searchStart IsNot Nothing Then
                                ' Each pass searches only up to the end of the line holding
                                ' searchStart. A "[" whose "]" sits on a later line therefore ends
                                ' the loop, and the result stays at the container start.
                                Do While True
                                    lineEnd = EditHelper.CreateEditPoint(host, searchStart)
                                    EditHelper.MoveCursor(host, lineEnd, AddInSupport.EditAction.EndOfLine)

                                    ' If the search call itself fails, the loop ends and the
                                    ' untouched copy of the start point is returned.
                                    If Not EditHelper.FindPatternInRange(host, searchStart, lineEnd, "[", AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), matchStart, matchEnd, Nothing, found) Then
                                        Exit Do
                                    End If
                                    ' A "[" whose following word reads "this" is treated as no
                                    ' match, so it ends the skipping instead of being consumed as
                                    ' a bracket group.
                                    If found AndAlso EditHelper.GetTextMoved(host, matchStart, AddInSupport.EditAction.WordRight) = "this" Then
                                        found = False
                                    End If
                                    If found Then
                                        searchStart = EditHelper.CreateEditPoint(host, matchEnd)
                                        ' Looks for the closing "]" after the "[" on the same
                                        ' line. If it is missing, the loop ends with result still
                                        ' at the container start.
                                        If Not EditHelper.FindPatternInRange(host, searchStart, lineEnd, "]", AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), matchStart, matchEnd, Nothing, found) OrElse Not found Then
                                            Exit Do
                                        End If
                                        ' Steps past the "]" so the next pass searches for another
                                        ' "[" only in the rest of the line.
                                        EditHelper.MoveCursor(host, matchEnd, AddInSupport.EditAction.CharRight)
                                        searchStart = EditHelper.CreateEditPoint(host, matchEnd)
                                    Else
                                        ' No further bracket group: result starts at the end of
                                        ' the last skipped group and is moved with FirstNonBlank.
                                        result = EditHelper.CreateEditPoint(host, searchStart)
                                        EditHelper.MoveCursor(host, result, AddInSupport.EditAction.FirstNonBlank)
                                        ' Code follows on the same line, so that position is the
                                        ' answer.
                                        If Not result.AtEndOfLine Then
                                            Exit Do
                                        End If
                                        ' The groups ended the line, so the result moves to the
                                        ' first non-blank character of the next line.
                                        EditHelper.MoveCursor(host, result, AddInSupport.EditAction.NextLineStart)
                                        EditHelper.MoveCursor(host, result, AddInSupport.EditAction.FirstNonBlank)
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                End Select
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Searches the container range for the first "{" as Option4 text, skipping comments and
    ''' strings. When the trimmed line holding the brace starts with "{" (the brace stands on its
    ''' own line, as in "    {"), the result moves to the start of the next line. Otherwise it moves
    ''' one character right only when GetTextMoved reports a single space. Returns Nothing when
    ''' containerEndPoint is Nothing, the search fails or no brace is found.
    ''' </summary>
    Friend Shared Function FormatBraceLine(ByVal host As AddInHost, ByVal containerStartPoint As EditPoint, ByVal containerEndPoint As EditPoint) As EditPoint
        Dim found As Boolean
        Dim matchEnd As EditPoint = Nothing
        Dim result As EditPoint = Nothing
        Dim matchStart As EditPoint = Nothing
        Dim text As String

        If containerEndPoint IsNot Nothing Then
            If EditHelper.FindPatternInRange(host, containerStartPoint, containerEndPoint, "{", AddInSupport.FindOption.SkipComments Or AddInSupport.FindOption.SkipStrings, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, ExecutionFlags.Option4, matchStart, matchEnd, Nothing, found) Then
                If found Then
                    result = EditHelper.CreateEditPoint(host, matchStart)
                    ' GetLines reads the single line at the match so leading whitespace can be
                    ' trimmed before the StartsWith test.
                    text = EditHelper.GetLines(result, 1)
                    text = text.Trim
                    If text.StartsWith("{") Then
                        EditHelper.MoveCursor(host, result, AddInSupport.EditAction.NextLineStart)
                    ElseIf EditHelper.GetTextMoved(host, result, AddInSupport.EditAction.CharRight) = " " Then
                        EditHelper.MoveCursor(host, result, AddInSupport.EditAction.CharRight)
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Finds where the element's name is written, searching forward from startPoint with no end
    ''' point, case-sensitive and skipping comments and strings. Returns True with nameStart and
    ''' nameEnd set to the match. Both outputs are reset to Nothing first, so they are Nothing
    ''' whenever the result is False. Type-like kinds first skip past their type signature;
    ''' attributes try their full name; any remaining case falls back to the simple name.
    ''' </summary>
    Friend Shared Function TryGetNameSpan(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal startPoint As EditPoint, _
                                          ByRef nameStart As EditPoint, ByRef nameEnd As EditPoint) As Boolean
        Dim matchEnd As EditPoint = Nothing
        Dim keywordEnd As EditPoint = Nothing
        Dim matchStart As EditPoint = Nothing
        Dim keywordStart As EditPoint = Nothing
        Dim result As Boolean = False
        Dim found As Boolean = False
        Dim kind As AddInSupport.DeclarationKind
        Dim findOptions As AddInSupport.FindOption
        Dim language As ExecutionFlags
        Dim searchPoint As EditPoint
        Dim fullName As String
        Dim name As String
        Dim signature As String

        nameStart = Nothing
        nameEnd = Nothing

        If element IsNot Nothing AndAlso startPoint IsNot Nothing Then
            searchPoint = EditHelper.CreateEditPoint(host, startPoint)
            If searchPoint IsNot Nothing Then
                kind = element.GetKind()
                Select Case kind
                    ' For classes, structures, interfaces, enums, modules and delegates in
                    ' Option4, Option8, Option16 and Option32, the signature from GetTypeSignature
                    ' is found first. Option2 types skip this step and search for the name
                    ' straight from startPoint.
                    Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure, AddInSupport.DeclarationKind.Interface, _
                         AddInSupport.DeclarationKind.Enum, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Delegate
                        language = element.GetLanguage()
                        Select Case language
                            Case ExecutionFlags.Option4, ExecutionFlags.Option8, ExecutionFlags.Option32, ExecutionFlags.Option16
                                signature = element.GetTypeSignature()
                                If signature <> "" Then
                                    findOptions = AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments
                                    If EditHelper.FindPatternInRange(host, searchPoint, Nothing, signature, findOptions, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), keywordStart, keywordEnd, Nothing, found) Then
                                        If found Then
                                            ' searchPoint now points at the signature's end, so
                                            ' the simple-name search below begins after the
                                            ' signature text.
                                            searchPoint = keywordEnd
                                        End If
                                    End If
                                End If
                        End Select

                    Case AddInSupport.DeclarationKind.Attribute
                        ' Attributes try their FullName first; a match sets the span directly and
                        ' skips the simple-name fallback.
                        fullName = element.FullName()
                        If fullName <> "" Then
                            If EditHelper.FindPatternInRange(host, searchPoint, Nothing, fullName, AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), matchStart, matchEnd, Nothing, found) Then
                                If found AndAlso matchStart IsNot Nothing And matchEnd IsNot Nothing Then
                                    nameStart = matchStart
                                    nameEnd = matchEnd
                                    result = True
                                End If
                            End If
                            ' found is False here when the first search failed or matched nothing.
                            ' The "Attribute" suffix is then dropped and the search repeated,
                            ' since usage may omit it: "ObsoleteAttribute" becomes "Obsolete".
                            If Not found AndAlso fullName.EndsWith("Attribute") Then
                                fullName = fullName.Substring(0, fullName.Length - "Attribute".Length)
                                If EditHelper.FindPatternInRange(host, searchPoint, Nothing, fullName, AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), matchStart, matchEnd, Nothing, found) Then
                                    If found AndAlso matchStart IsNot Nothing And matchEnd IsNot Nothing Then
                                        nameStart = matchStart
                                        nameEnd = matchEnd
                                        result = True
                                    End If
                                End If
                            End If
                        End If
                End Select

                ' Fallback for every kind not yet matched, attributes whose full-name searches
                ' failed included: the simple name is searched from searchPoint, which may already
                ' have been moved past a type signature.
                If Not result Then
                    name = element.Name(AddInSupport.AttributeNameKind.Simple)
                    If name <> "" Then
                        findOptions = AddInSupport.FindOption.MatchInHiddenText Or AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.SkipComments
                        If EditHelper.FindPatternInRange(host, searchPoint, Nothing, name, findOptions, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, element.GetLanguage(), matchStart, matchEnd, Nothing, found) Then
                            If found AndAlso matchStart IsNot Nothing And matchEnd IsNot Nothing Then
                                nameStart = matchStart
                                nameEnd = matchEnd
                                result = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads the text between the element's header start and end points and passes it to
    ''' CodeModelItem.NormalizeDeclaration with the simple name, kind, language and requested
    ''' declarationKind. If either point is Nothing, an empty text is normalized instead. Returns an
    ''' empty string for a Nothing element.
    ''' </summary>
    Private Shared Function GetNameFromStartPoint(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal declarationKind As AddInSupport.DeclarationKind) As String
        Dim kind As AddInSupport.DeclarationKind
        Dim endPoint As EditPoint
        Dim startPoint As EditPoint
        Dim result As String = ""

        If element IsNot Nothing Then
            kind = element.GetKind()
            startPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
            endPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Header)
            If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                result = EditHelper.GetTextRange(host, startPoint, endPoint)
            End If
            result = CodeModelItem.NormalizeDeclaration(element.Name(AddInSupport.AttributeNameKind.Simple), kind, result, element.GetLanguage(), declarationKind)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Second attempt for GetElementName: the text runs from the header start to the body start
    ''' instead of the header end. Fields are given no body point, so their text stays empty before
    ''' normalizing.
    ''' </summary>
    Private Shared Function GetNameFromFallbackPoint(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal declarationKind As AddInSupport.DeclarationKind) As String
        Dim kind As AddInSupport.DeclarationKind
        Dim endPoint As EditPoint = Nothing
        Dim startPoint As EditPoint
        Dim result As String = ""

        If element IsNot Nothing Then
            startPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
            If startPoint IsNot Nothing Then
                kind = element.GetKind()
                If kind <> AddInSupport.DeclarationKind.Field Then
                    endPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
                End If
            End If
            If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                result = EditHelper.GetTextRange(host, startPoint, endPoint)
            End If
            result = CodeModelItem.NormalizeDeclaration(element.Name(AddInSupport.AttributeNameKind.Simple), kind, result, element.GetLanguage(), declarationKind)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tries the header range first and uses the header-start-to-body-start range only when the
    ''' first result is empty. A Nothing element gives an empty string from both helpers.
    ''' </summary>
    Friend Shared Function GetElementName(ByVal host As AddInHost, ByVal element As CodeModelItem, ByVal declarationKind As AddInSupport.DeclarationKind) As String
        Dim result As String = ""

        result = GetNameFromStartPoint(host, element, declarationKind)
        If result = "" Then
            result = GetNameFromFallbackPoint(host, element, declarationKind)
        End If

        Return result
    End Function

    ''' <summary>
    ''' "New" for Option2 and "new" for Option4, Option8, Option16 and Option32; empty for unlisted
    ''' values.
    ''' </summary>
    Friend Shared Function GetNewModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "New"
            Case ExecutionFlags.Option4
                result = "new"
            Case ExecutionFlags.Option8
                result = "new"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "new"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Option8 gets an empty string while Option16 and Option32 get "const".
    ''' </summary>
    Friend Shared Function GetConstModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Const"
            Case ExecutionFlags.Option4
                result = "const"
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "const"
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option2 ("ReadOnly") and Option4 ("readonly") have a field modifier; all others are
    ''' empty.
    ''' </summary>
    Friend Shared Function GetReadOnlyModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "ReadOnly"
            Case ExecutionFlags.Option4
                result = CsReadonlyKeyword
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ' Get Property's ReadOnly keyword.
    Friend Shared Function GetReadOnlyPropertyKeyword(ByVal language As ExecutionFlags) As String
        ' Unlike GetReadOnlyModifier, Option4 gets an empty string here; only Option2 has a
        ' property-level keyword.
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "ReadOnly"
            Case ExecutionFlags.Option4
                result = ""
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ' Get Property's WriteOnly keyword.
    Friend Shared Function GetWriteOnlyKeyword(ByVal language As ExecutionFlags) As String
        ' Only Option2 returns a keyword; all other languages get an empty string.
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "WriteOnly"
            Case ExecutionFlags.Option4
                result = ""
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option4 returns a keyword; Option2 and the others get an empty string.
    ''' </summary>
    Friend Shared Function GetVolatileModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = ""
            Case ExecutionFlags.Option4
                result = VolatileKeyword
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option4 returns a keyword; every other value gives an empty string.
    ''' </summary>
    Friend Shared Function GetExternModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = ""
            Case ExecutionFlags.Option4
                result = ExternKeyword
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option2 returns "Declare"; every other value gives an empty string.
    ''' </summary>
    Friend Shared Function GetDeclareKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = DeclareKeyword
            Case ExecutionFlags.Option4
                result = ""
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option2 returns "WithEvents"; every other value gives an empty string.
    ''' </summary>
    Friend Shared Function GetWithEventsKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = WithEventsKeyword
            Case ExecutionFlags.Option4
                result = ""
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "Partial" for Option2 and "partial" for Option4; Option8, Option16 and Option32 get an empty
    ''' string.
    ''' </summary>
    Friend Shared Function GetPartialModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Partial"
            Case ExecutionFlags.Option4
                result = CsPartialKeyword
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Only Option2 returns "Overloads"; every other value gives an empty string.
    ''' </summary>
    Friend Shared Function GetOverloadsModifier(ByVal language As ExecutionFlags) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Overloads"
            Case ExecutionFlags.Option4
                result = ""
            Case ExecutionFlags.Option8
                result = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = ""
        End Select

        Return result
    End Function

    ''' <summary>
    ''' "Shared" for Option2 and "static" for the C-style values. With Capitalized, "static" becomes
    ''' "Static", while "Shared" is unchanged.
    ''' </summary>
    Friend Shared Function GetStaticModifier(ByVal language As ExecutionFlags, ByVal keywordCase As Definitions.CasingMode) As String
        Dim result As String = ""

        Select Case language
            Case ExecutionFlags.Option2
                result = "Shared"
            Case ExecutionFlags.Option4
                result = "static"
            Case ExecutionFlags.Option8
                result = "static"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "static"
        End Select
        If result <> "" AndAlso keywordCase = Definitions.CasingMode.Capitalized Then
            result = result.Substring(0, 1).ToUpper & result.Substring(1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Decides whether a non-constructor method is wired to an event, in one of two ways. An
    ''' Option2 declaration containing " Handles " answers True at once. Otherwise a per-language
    ''' regular expression is searched across every part of the containing type. Languages other
    ''' than Option2, Option4 and Option8 get no pattern and return False.
    ''' </summary>
    Friend Shared Function IsEventHandlerAttached(ByVal host As AddInHost, ByVal element As CodeModelItem) As Boolean
        Dim endPointOfHandles As EditPoint = Nothing
        Dim container As CodeModelItem = Nothing
        Dim startPointOfHandles As EditPoint = Nothing
        Dim usedObject As String = Nothing
        Dim regularExpression As String = ""
        Dim result As Boolean = False
        Dim found As Boolean
        Dim members As List(Of CodeModelItem)
        Dim findOptions As AddInSupport.FindOption
        Dim language As ExecutionFlags
        Dim endPoint As EditPoint
        Dim member As CodeModelItem
        Dim startPoint As EditPoint
        Dim name As String
        Dim declaration As String

        If element IsNot Nothing AndAlso element.GetKind() = AddInSupport.DeclarationKind.Method AndAlso element.GetMemberKind() <> AddInSupport.MemberRole.Constructor Then
            language = element.GetLanguage()
            name = element.Name(AddInSupport.AttributeNameKind.Simple)
            Select Case language
                Case ExecutionFlags.Option2
                    declaration = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
                    ' IndexOf is case-sensitive and needs a space on each side, so only " Handles
                    ' " written exactly this way is detected.
                    If declaration.IndexOf(" Handles ") >= 0 Then
                        result = True
                    Else
                        ' Shared methods are referenced through their type name and instance
                        ' methods through Me. For a shared OnClick in Form1 the pattern is
                        ' "AddressOf (Form1\.)*OnClick", which matches both "AddressOf OnClick"
                        ' and "AddressOf Form1.OnClick".
                        If element.IsSharedMember() Then
                            container = element.GetParent()
                            If container IsNot Nothing Then
                                usedObject = container.Name(AddInSupport.AttributeNameKind.Simple)
                            End If
                        Else
                            usedObject = "Me"
                        End If
                        regularExpression = "AddressOf (" & usedObject & "\.)*" & name
                    End If

                Case ExecutionFlags.Option4, ExecutionFlags.Option8
                    ' Matches delegate subscriptions such as "+= new EventHandler(OnClick)" and
                    ' "+= new EventHandler(this.OnClick)".
                    regularExpression = "\+= new (.)*\((this.)*" & name & "\)"
            End Select

            If Not result And regularExpression <> "" Then
                ' The shared-method branch may already have fetched the parent; otherwise it is
                ' fetched here.
                If container Is Nothing Then
                    container = element.GetParent()
                End If

                If container IsNot Nothing Then
                    ' Every part of a partial type is searched, since the subscription can live in
                    ' another part; when GetPartialClassParts returns Nothing, the container alone
                    ' is searched.
                    members = container.GetPartialClassParts()
                    If members Is Nothing Then
                        members = New List(Of CodeModelItem)
                        members.Add(container)
                    End If
                    findOptions = AddInSupport.FindOption.MatchCase Or AddInSupport.FindOption.RegularExpression Or AddInSupport.FindOption.SkipComments
                    ' IsCStyleLanguage is False only for Option2, so hidden text is searched for
                    ' every language except Option2.
                    If IsCStyleLanguage(language) Then
                        findOptions = findOptions Or AddInSupport.FindOption.MatchInHiddenText
                    End If

                    For Each member In members
                        ' found is reset for each part so a value left by the previous part's
                        ' search cannot report a match.
                        found = False
                        startPoint = member.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
                        endPoint = member.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
                        If EditHelper.FindPatternInRange(host, startPoint, endPoint, regularExpression, findOptions, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, language, startPointOfHandles, endPointOfHandles, Nothing, found) Then
                            If found Then
                                result = True
                                ' The first part with a match settles the answer, so the remaining
                                ' parts are not searched.
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return result
    End Function

End Class
