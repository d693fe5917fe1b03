' Maps a language selector of type ExecutionFlags to the literal source text for that language's
' keywords, delimiters, modifiers and statement fragments. It also includes one parsing helper,
' ExtractParameterModifier, which pulls a parameter modifier out of signature text. Every function
' here is Shared and keeps no state of its own; the private string constants at the top are the
' only data they share, so they can be called in any order. Each lookup is a Select Case on the
' selector. Wherever Option32 and Option16 appear they share one branch, and a selector value that
' is not listed ends in an empty string (an empty list for ConversionFunctionNames), so
' concatenating the result for an unsupported combination adds nothing. GetAccessModifier is the
' one lookup that delegates, routing each access level to a separate modifier helper with normal
' casing.
Imports EnvDTE

Partial Friend Class LanguageSyntax


#Region " Strings "

    ''' <summary>
    ''' ConversionFunctionNames adds these three conversion names to its list for Option2, in the
    ''' order CType, DirectCast, TryCast.
    ''' </summary>
    Private Const DirectCastKeyword As String = "DirectCast"
    Private Const KeywordTryCast As String = "TryCast"
    Private Const CTypeKeyword As String = "CType"

    ''' <summary>
    ''' Holds two words separated by a space. DeclarationKeyword returns the whole phrase as a
    ''' single token for MemberRole.DeclareSub under Option2, so a caller gets both words at once.
    ''' </summary>
    Private Const DeclareSubKeyword As String = "Declare Sub"
    ''' <summary>
    ''' NamedArgumentSeparator returns this for Option2; it is the text placed between an argument
    ''' name and its value.
    ''' </summary>
    Private Const NamedArgOperator As String = ":="
    ''' <summary>
    ''' DeclarationKeyword returns this capitalised form for DeclarationKind.Event under Option2,
    ''' while CsEventKeyword below supplies the lower-case form for Option4.
    ''' </summary>
    Private Const EventKeyword As String = "Event"

    ''' <summary>
    ''' Lower-case. DeclarationKeyword returns it for DeclarationKind.ImportStatement under Option4,
    ''' the same case that yields "Imports" for Option2.
    ''' </summary>
    Private Const UsingKeyword As String = "using"

    ''' <summary>
    ''' The lower-case constants from here down to CsEventKeyword feed the Option4 branches:
    ''' OverrideModifier, SealedModifier and FinalModifier, the add and remove accessor keywords,
    ''' the operator and event cases of DeclarationKeyword, and the ref/out/params test in
    ''' ExtractParameterModifier.
    ''' </summary>
    Private Const OverrideKeyword As String = "override"
    Private Const SealedKeyword As String = "sealed"
    Private Const AddKeyword As String = "add"
    Private Const RemoveKeyword As String = "remove"
    ''' <summary>
    ''' The Option4 case of ExtractParameterModifier matches RefKeyword, OutKeyword and
    ''' ParamsKeyword with StartsWith, testing them in that order; the first match wins.
    ''' </summary>
    Private Const RefKeyword As String = "ref"
    Private Const OutKeyword As String = "out"
    Private Const ParamsKeyword As String = "params"
    Private Const CsOperatorKeyword As String = "operator"
    Private Const CsEventKeyword As String = "event"

    ''' <summary>
    ''' The trailing space is part of the value, so named-argument text built with
    ''' NamedArgumentSeparator under Option4 reads "name: value" without the caller adding a space.
    ''' </summary>
    Private Const ColonSpace As String = ": "

    ''' <summary>
    ''' ExtendsKeyword and JSharpImplementsKeyword give the Option8 results of BaseTypeSeparator and
    ''' ImplementsClause. FinalKeyword is shared by SealedModifier, FinalModifier and the Option8
    ''' parameter-modifier test.
    ''' </summary>
    Private Const ExtendsKeyword As String = "extends"
    Private Const JSharpImplementsKeyword As String = "implements"
    Private Const FinalKeyword As String = "final"

    Private Const AttributeDocOpen As String = "/** attribute"

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Find the modifier of the member in the specified string and remove it from the source string
    ''' </summary>
    ''' <param name="sString">The text to find</param>
    ''' <param name="nLanguage">The language of the string</param>
    ''' <param name="sString2">The string to search</param>
    ''' <param name="sNewString">The new string after modifier have been removed</param>
    ''' <returns>The modifier</returns>
    ''' -----------------------------------------------------------------------------
    Friend Overloads Shared Function ExtractParameterModifier(ByVal sString As String, ByVal nLanguage As ExecutionFlags, ByVal sString2 As String, ByRef sNewString As String) As String

        ' Finds the parameter name sString inside the signature text sString2 and reads the words
        ' between the previous comma (or the start of the text) and the name. The modifier is
        ' taken from those words, and sNewString is cut so it begins just after the name. If the
        ' name is never found, the modifier is empty and sNewString is the input unchanged.
        Dim nSpacePos As Integer
        Dim nPos As Integer
        Dim nPos2 As Integer
        Dim sPrefix As String
        Dim sModifier As String = ""
        ' sNewString is assigned before any search, so a caller whose name is not found still gets
        ' the original text back through the ByRef parameter.
        sNewString = sString2

        ' Search for the string
        nPos = sNewString.IndexOf(" " & sString & " ")
        ' Patterns are tried from most to least specific. The order is: name between spaces, name
        ' after a comma, name before a comma, name before "(", name before "[", and finally a bare
        ' leading space plus the name with anything after it. Whichever pattern hits, nPos points
        ' at the single separator character just before the name, which the cut at the end relies
        ' on.
        If nPos < 0 Then
            nPos = sNewString.IndexOf("," & sString & " ")
        End If
        If nPos < 0 Then
            nPos = sNewString.IndexOf(" " & sString & ",")
        End If
        If nPos < 0 Then
            nPos = sNewString.IndexOf(" " & sString & "(")
        End If
        If nPos < 0 Then
            nPos = sNewString.IndexOf(" " & sString & "[")
        End If
        If nPos < 0 Then
            nPos = sNewString.IndexOf(" " & sString)
        End If

        ' If found
        If nPos >= 0 Then

            ' Each language branch only sets sModifier. A selector not listed here leaves the
            ' modifier empty, but sNewString is still trimmed past the name afterwards.
            Select Case nLanguage

                Case ExecutionFlags.Option2

                    ' Option2 takes the trimmed text between the previous comma and the name.
                    ' Example: in "a As Integer, ByVal x As Integer" with name "x", " x " is found
                    ' at 19 and the last comma at 12. Substring(13, 6) is " ByVal", which trims to
                    ' "ByVal". Without a comma, the slice starts at position 0.
                    nPos2 = sNewString.LastIndexOf(",", nPos)
                    If nPos2 < 0 Then
                        sModifier = sNewString.Substring(0, nPos).Trim
                    Else
                        sModifier = sNewString.Substring(nPos2 + 1, nPos - nPos2 - 1).Trim
                    End If

                    ' Everything up to the last ">" is dropped so an attribute block in front of
                    ' the parameter is not returned as the modifier. For example, "<Out()> ByRef"
                    ' becomes "ByRef".
                    nSpacePos = sModifier.LastIndexOf(">")
                    If nSpacePos >= 0 Then sModifier = sModifier.Substring(nSpacePos + 1).Trim

                Case ExecutionFlags.Option4

                    ' Option4 uses the same comma-to-name slice, but keeps a result only when the
                    ' slice begins with one of three known keywords. A slice holding just a type
                    ' name such as "int" leaves sModifier empty.
                    nPos2 = sNewString.LastIndexOf(",", nPos)
                    If nPos2 < 0 Then
                        sPrefix = sNewString.Substring(0, nPos).Trim
                    Else
                        sPrefix = sNewString.Substring(nPos2 + 1, nPos - nPos2 - 1).Trim
                    End If

                    ' The text before the last "]" is dropped unless that "]" is the final
                    ' character. For example, "[In] ref int" becomes "ref int" and then yields
                    ' "ref", while "int[]" keeps its array brackets intact and yields no modifier.
                    nSpacePos = sPrefix.LastIndexOf("]")
                    If nSpacePos >= 0 AndAlso nSpacePos <> sPrefix.Length - 1 Then sPrefix = sPrefix.Substring(nSpacePos + 1).Trim
                    ' StartsWith is checked against the whole remaining prefix, so "ref int"
                    ' matches RefKeyword. Because ref is tested first, a prefix starting with it
                    ' never reaches the out or params tests.
                    If sPrefix.StartsWith(RefKeyword) Then
                        sModifier = RefKeyword
                    ElseIf sPrefix.StartsWith(OutKeyword) Then
                        sModifier = OutKeyword
                    ElseIf sPrefix.StartsWith(ParamsKeyword) Then
                        sModifier = ParamsKeyword
                    End If

                Case ExecutionFlags.Option8

                    ' Option8 takes the same slice without stripping any attribute text, and
                    ' recognises only FinalKeyword at its start.
                    nPos2 = sNewString.LastIndexOf(",", nPos)
                    If nPos2 < 0 Then
                        sPrefix = sNewString.Substring(0, nPos).Trim
                    Else
                        sPrefix = sNewString.Substring(nPos2 + 1, nPos - nPos2 - 1).Trim
                    End If
                    If sPrefix.StartsWith(FinalKeyword) Then sModifier = FinalKeyword

            End Select

            ' Since nPos sits on the separator before the name, skipping sString.Length + 1
            ' characters lands on the character right after the name. Example: for "ByVal x As
            ' Integer", nPos is 5 and 5 + 1 + 1 = 7, leaving " As Integer" with its leading space
            ' kept.
            sNewString = sNewString.Substring(nPos + sString.Length + 1)

        End If

        ' An empty string here means no modifier was recognised, or that the name was not found at
        ' all; the caller can tell these apart by comparing sNewString with the input.
        Return sModifier

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as named parameter for the language
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function NamedArgumentSeparator(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 gets ":=" and Option4 gets ": " with its space. Option8, Option32 and Option16
        ' get an empty string explicitly, and any other value reaches the same empty result
        ' through the Return after End Select.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return NamedArgOperator
            Case ExecutionFlags.Option4
                Return ColonSpace
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
        End Select
        Return ""

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as the start of a method body
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function OpenBrace(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 gets an empty string while every other listed value gets "{". CloseBrace mirrors
        ' this case by case, so output built from the pair stays balanced only if both are changed
        ' together.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ""
            Case ExecutionFlags.Option4
                Return "{"
            Case ExecutionFlags.Option8
                Return "{"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "{"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as the end of a method body
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function CloseBrace(ByVal nLanguage As ExecutionFlags) As String

        ' Mirrors OpenBrace exactly: empty for Option2 and for unlisted values, "}" for the rest.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ""
            Case ExecutionFlags.Option4
                Return "}"
            Case ExecutionFlags.Option8
                Return "}"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "}"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as the start of a region
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function RegionStart(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 uses the capitalised "#Region", while Option4 and Option8 use lower-case
        ' "#region". Option32 and Option16 have no region marker and get an empty string;
        ' RegionEnd follows the same split.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "#Region"
            Case ExecutionFlags.Option4
                Return "#region"
            Case ExecutionFlags.Option8
                Return "#region"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as the start of the region for VB windows forms designer
    ''' generated code
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function DesignerRegionStart(ByVal nLanguage As ExecutionFlags) As String

        ' Only the Option2 form puts the region name inside double quotes; each doubled quote in
        ' the literal stands for one quote character. The Option4 and Option8 forms are identical
        ' and carry the name unquoted.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "#Region "" Windows Form Designer generated code """
            Case ExecutionFlags.Option4
                Return "#region Windows Form Designer generated code"
            Case ExecutionFlags.Option8
                Return "#region Windows Form Designer generated code"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as the end of a region
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function RegionEnd(ByVal nLanguage As ExecutionFlags) As String

        ' Pairs with RegionStart: Option2 returns the two-word closing directive, Option4 and
        ' Option8 the lower-case one-word form, and Option32 and Option16 nothing.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "#End Region"
            Case ExecutionFlags.Option4
                Return "#endregion"
            Case ExecutionFlags.Option8
                Return "#endregion"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used for inheritance
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function BaseTypeSeparator(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 uses the word "Inherits" and Option8 uses ExtendsKeyword. Option4, Option32 and
        ' Option16 all use ":", which ImplementsClause also returns for them, so for those values
        ' base types and interfaces share one separator.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Inherits"
            Case ExecutionFlags.Option4
                Return ":"
            Case ExecutionFlags.Option8
                Return ExtendsKeyword
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ":"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used for implements and interface
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function ImplementsClause(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 and Option8 have a keyword distinct from BaseTypeSeparator ("Implements" against
        ' "Inherits", JSharpImplementsKeyword against ExtendsKeyword). The other listed languages share
        ' ":".
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Implements"
            Case ExecutionFlags.Option4
                Return ":"
            Case ExecutionFlags.Option8
                Return JSharpImplementsKeyword
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ":"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used for Handles
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function HandlesKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 yields a keyword; every other value, listed or not, returns an empty
        ' string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Handles"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used after Implements
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function ImplementsInterfaceKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Returns the same word as ImplementsClause for Option2, but an empty string for every
        ' other value, whereas ImplementsClause gives ":" to Option4, Option32 and Option16.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Implements"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to hide a member
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function ShadowingKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 gets "Shadows" and Option4 gets "new"; all other values return an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Shadows"
            Case ExecutionFlags.Option4
                Return "new"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to override a member
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function OverrideModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 gets "Overrides" and Option4 gets the lower-case constant. Option8, Option32 and
        ' Option16 return an empty string here, unlike VirtualModifier, where Option32 and
        ' Option16 get a keyword.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Overrides"
            Case ExecutionFlags.Option4
                Return OverrideKeyword
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to make a method overridable
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function VirtualModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Option32 and Option16 share "virtual" with Option4. Option8 and unlisted values return
        ' an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Overridable"
            Case ExecutionFlags.Option4
                Return "virtual"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "virtual"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to make a method must be overrided
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function AbstractModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Option4 and Option8 both return "abstract" and Option2 returns "MustOverride". Option32
        ' and Option16 return an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "MustOverride"
            Case ExecutionFlags.Option4
                Return "abstract"
            Case ExecutionFlags.Option8
                Return "abstract"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to make a class that must be inherited
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function AbstractClassModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 and Option4 are listed. Every other value, Option8 included, reaches the
        ' Return after End Select, so this differs from AbstractModifier, which gives Option8
        ' "abstract".
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "MustInherit"
            Case ExecutionFlags.Option4
                Return "abstract"
        End Select
        Return ""

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to make a class that cannot be inherited
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function SealedModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Option8 returns FinalKeyword, and Option4 returns the same SealedKeyword constant that
        ' FinalModifier uses. The two functions differ only in the Option2 word.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "NotInheritable"
            Case ExecutionFlags.Option4
                Return SealedKeyword
            Case ExecutionFlags.Option8
                Return FinalKeyword
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to make a method that cannot be overriden
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function FinalModifier(ByVal nLanguage As ExecutionFlags) As String

        ' For Option4 and Option8 this returns the same constants as SealedModifier. Only the
        ' Option2 result differs: "NotOverridable" here versus "NotInheritable" there.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "NotOverridable"
            Case ExecutionFlags.Option4
                Return SealedKeyword
            Case ExecutionFlags.Option8
                Return FinalKeyword
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the end of a select case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function BlockEnd(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 closes with a two-word statement. Every other listed value returns "}", the same
        ' text as CloseBrace, so switch blocks and method bodies end identically for them.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "End Select"
            Case ExecutionFlags.Option4
                Return "}"
            Case ExecutionFlags.Option8
                Return "}"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "}"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as an Or in a case
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function BitwiseOrOperator(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 returns the word "Or", spelled with a capital O. Every other listed value
        ' returns the single character "|".
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Or"
            Case ExecutionFlags.Option4
                Return "|"
            Case ExecutionFlags.Option8
                Return "|"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "|"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string foreach cast operator
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function ConversionFunctionNames(ByVal nLanguage As ExecutionFlags) As List(Of String)

        ' A new list is built on every call, so a caller may add to or clear it without affecting
        ' later calls. Non-Option2 selectors get an empty list rather than Nothing. Example:
        ' Option2 yields three entries, {"CType", "DirectCast", "TryCast"}.
        Dim arr As New List(Of String)

        Select Case nLanguage
            Case ExecutionFlags.Option2
                arr.Add(CTypeKeyword)
                arr.Add(DirectCastKeyword)
                arr.Add(KeywordTryCast)
        End Select

        Return arr

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string foreach open parenthesis
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function OpenParen(ByVal nLanguage As ExecutionFlags) As String

        ' Every listed value returns "(", so an empty result here can only come from a selector
        ' outside the listed set.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "("
            Case ExecutionFlags.Option4
                Return "("
            Case ExecutionFlags.Option8
                Return "("
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "("
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string foreach close parenthesis
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function CloseParen(ByVal nLanguage As ExecutionFlags) As String

        ' Mirrors OpenParen: ")" for every listed value, and an empty string only for unlisted
        ' selectors.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ")"
            Case ExecutionFlags.Option4
                Return ")"
            Case ExecutionFlags.Option8
                Return ")"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ")"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string foreach open bracket
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function OpenGroup(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 groups with "(" and Option4 with "[". Option8, Option32 and Option16 get an
        ' empty string, and CloseGroup returns the matching closers for the same split.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "("
            Case ExecutionFlags.Option4
                Return "["
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string foreach close bracket
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function CloseGroup(ByVal nLanguage As ExecutionFlags) As String

        ' Pairs with OpenGroup: ")" for Option2, "]" for Option4, and nothing for the rest.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ")"
            Case ExecutionFlags.Option4
                Return "]"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to open an attribute
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function AttributeOpen(ByVal nLanguage As ExecutionFlags) As String

        ' Option8 returns a multi-character comment opener (AttributeDocOpen) instead of a single
        ' bracket character. Option4, Option32 and Option16 share "[", and Option2 uses "<".
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "<"
            Case ExecutionFlags.Option4
                Return "["
            Case ExecutionFlags.Option8
                Return AttributeDocOpen
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "["
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to close an attribute
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function AttributeClose(ByVal nLanguage As ExecutionFlags) As String

        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ">"
            Case ExecutionFlags.Option4
                Return "]"
            Case ExecutionFlags.Option8
                Return "*/"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "]"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the beginning of a Select-Case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function SwitchKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Returns only the keyword. SwitchStatement builds the full header with the expression
        ' and, except for Option2, the parentheses.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Select Case"
            Case ExecutionFlags.Option4
                Return "switch"
            Case ExecutionFlags.Option8
                Return "switch"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "switch"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the beginning of a Select-Case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <param name="varName">The expression to evaluate</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function SwitchStatement(ByVal nLanguage As ExecutionFlags, ByVal varName As String) As String

        ' Option2 appends the expression after a single space with no parentheses; the other
        ' listed values wrap it in parentheses. Example with varName "n": "Select Case n" versus
        ' "switch (n)". No brace, terminator or line break is added.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Select Case " & varName
            Case ExecutionFlags.Option4
                Return "switch (" & varName & ")"
            Case ExecutionFlags.Option8
                Return "switch (" & varName & ")"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "switch (" & varName & ")"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the end of a particular Case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function BreakStatement(ByVal nLanguage As ExecutionFlags) As String

        ' For non-Option2 values, the break statement is surrounded by a line break on each side,
        ' so it can be appended straight after a case body and the next label starts on a fresh
        ' line. Option2 returns an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ""
            Case ExecutionFlags.Option4
                Return vbCrLf & "break;" & vbCrLf
            Case ExecutionFlags.Option8
                Return vbCrLf & "break;" & vbCrLf
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return vbCrLf & "break;" & vbCrLf
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the beginning of a Case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <param name="vValue">The value of the case</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function CaseLabel(ByVal nLanguage As ExecutionFlags, ByVal vValue As String) As String

        ' The value is inserted as given, without quoting, and a line break is appended. Example
        ' with vValue "1": Option2 gives "Case 1" followed by CRLF, and the others give "case 1:"
        ' followed by CRLF.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Case " & vValue & vbCrLf
            Case ExecutionFlags.Option4
                Return "case " & vValue & ":" & vbCrLf
            Case ExecutionFlags.Option8
                Return "case " & vValue & ":" & vbCrLf
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "case " & vValue & ":" & vbCrLf
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the beginning of a Case statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function CaseKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Returns the bare word without a value, colon or line break, unlike CaseLabel. Only
        ' Option2 is capitalised.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Case"
            Case ExecutionFlags.Option4
                Return "case"
            Case ExecutionFlags.Option8
                Return "case"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "case"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as Static modifier
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function StaticModifier(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 is capitalised and the other listed values share lower-case "static". Unlisted
        ' values return an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Static"
            Case ExecutionFlags.Option4
                Return "static"
            Case ExecutionFlags.Option8
                Return "static"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "static"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used as a double quote character in a string
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function EscapeCharacter(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 returns a single double-quote character, because the four-quote literal holds
        ' one escaped quote; a quote inside such a string is written doubled. The other listed
        ' values return a backslash. Placing the result before a quote therefore gives two quote
        ' characters for Option2, or a backslash and a quote for the rest.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return """"
            Case ExecutionFlags.Option4
                Return "\"
            Case ExecutionFlags.Option8
                Return "\"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return "\"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to introduce a keyword
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function VerbatimPrefix(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option4 gets "@"; every other value, listed elsewhere or not, returns an empty
        ' string.
        Select Case nLanguage
            Case ExecutionFlags.Option4
                Return "@"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to introduce generics
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function GenericOpen(ByVal nLanguage As ExecutionFlags) As String

        ' The Option2 opener has no trailing space, so the caller supplies the separator before
        ' the first type argument. Option4 uses "<". Option8, Option32 and Option16 fall to Case
        ' Else and get an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "(Of"
            Case ExecutionFlags.Option4
                Return "<"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at the end of generics
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function GenericClose(ByVal nLanguage As ExecutionFlags) As String

        ' The Option2 closer is ")", the same character CloseParen returns. Option4 uses ">", and
        ' every other value returns an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ")"
            Case ExecutionFlags.Option4
                Return ">"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare an element
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <param name="nElementKind">The code element type</param>
    ''' <param name="nMemberKind">The kind of member</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function DeclarationKeyword(ByVal nLanguage As ExecutionFlags, ByVal nElementKind As AddInSupport.DeclarationKind, Optional ByVal nMemberKind As AddInSupport.MemberRole = AddInSupport.MemberRole.None) As String

        ' Chooses first by element kind and then by language. For methods, nMemberKind picks
        ' between function, sub, accessor, event and operator keywords. Any kind, role or language
        ' combination not matched drops out to the final empty return. nMemberKind is read only
        ' for DeclarationKind.Method; its default None matches no role there and yields an empty
        ' string.
        Select Case nElementKind
            ' Only Option2 and Option4 are listed for imports, so every other value gets an empty
            ' string through the final return.
            Case AddInSupport.DeclarationKind.ImportStatement
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Imports"
                    Case ExecutionFlags.Option4
                        Return UsingKeyword
                End Select

            Case AddInSupport.DeclarationKind.Namespace
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Namespace"
                    Case ExecutionFlags.Option4
                        Return "namespace"
                    Case ExecutionFlags.Option8
                        Return "namespace"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "namespace"
                End Select

            Case AddInSupport.DeclarationKind.Class
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Class"
                    Case ExecutionFlags.Option4
                        Return "class"
                    Case ExecutionFlags.Option8
                        Return "class"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "class"
                End Select

            Case AddInSupport.DeclarationKind.Structure
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Structure"
                    Case ExecutionFlags.Option4
                        Return "struct"
                    Case ExecutionFlags.Option8
                        Return "struct"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "struct"
                End Select

            ' Only Option2 has a module keyword; the other listed values return an empty string
            ' explicitly.
            Case AddInSupport.DeclarationKind.Module
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Module"
                    Case ExecutionFlags.Option4
                        Return ""
                    Case ExecutionFlags.Option8
                        Return ""
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return ""
                End Select

            Case AddInSupport.DeclarationKind.Interface
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Interface"
                    Case ExecutionFlags.Option4
                        Return "interface"
                    Case ExecutionFlags.Option8
                        Return "interface"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "interface"
                End Select

            Case AddInSupport.DeclarationKind.Delegate
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Delegate"
                    Case ExecutionFlags.Option4
                        Return "delegate"
                    Case ExecutionFlags.Option8
                        Return "delegate"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "delegate"
                End Select

            Case AddInSupport.DeclarationKind.Enum
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Enum"
                    Case ExecutionFlags.Option4
                        Return "enum"
                    Case ExecutionFlags.Option8
                        Return "enum"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return "enum"
                End Select

            ' Option4 uses the lower-case CsEventKeyword constant, while Option8, Option32 and
            ' Option16 get an empty string.
            Case AddInSupport.DeclarationKind.Event
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return EventKeyword
                    Case ExecutionFlags.Option4
                        Return CsEventKeyword
                    Case ExecutionFlags.Option8
                        Return ""
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return ""
                End Select

            ' Only Option2 returns a property keyword; every other listed value gets an empty
            ' string.
            Case AddInSupport.DeclarationKind.Property
                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Property"
                    Case ExecutionFlags.Option4
                        Return ""
                    Case ExecutionFlags.Option8
                        Return ""
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return ""
                End Select

            Case AddInSupport.DeclarationKind.Method

                ' Checked only inside the Method case, and it decides which of the role tables
                ' below is consulted.
                Select Case nMemberKind

                    Case AddInSupport.MemberRole.Function

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "Function"
                            Case ExecutionFlags.Option4
                                Return ""
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    Case AddInSupport.MemberRole.DeclareFunction

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return DeclareFunctionKeyword
                            Case ExecutionFlags.Option4
                                Return ""
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    Case AddInSupport.MemberRole.Sub

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "Sub"
                            Case ExecutionFlags.Option4
                                Return ""
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    ' Returns the two-word DeclareSubKeyword phrase for Option2; every other
                    ' listed value gets an empty string.
                    Case AddInSupport.MemberRole.DeclareSub

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return DeclareSubKeyword
                            Case ExecutionFlags.Option4
                                Return ""
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    ' For every selector, the Get and Set roles return the same text as GetKeyword
                    ' and SetKeyword: a capitalised word for Option2, a lower-case word for
                    ' Option4, and nothing for the others.
                    Case AddInSupport.MemberRole.PropertyGet

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "Get"
                            Case ExecutionFlags.Option4
                                Return "get"
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    Case AddInSupport.MemberRole.PropertySet

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "Set"
                            Case ExecutionFlags.Option4
                                Return "set"
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    ' The EventAdd and EventRemove roles return the same text as AddHandlerKeyword
                    ' and RemoveHandlerKeyword, with Option4 using the AddKeyword and
                    ' RemoveKeyword constants.
                    Case AddInSupport.MemberRole.EventAdd

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "AddHandler"
                            Case ExecutionFlags.Option4
                                Return AddKeyword
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    Case AddInSupport.MemberRole.EventRemove

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "RemoveHandler"
                            Case ExecutionFlags.Option4
                                Return RemoveKeyword
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    Case AddInSupport.MemberRole.EventRaise

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "RaiseEvent"
                            Case ExecutionFlags.Option4
                                Return ""
                            Case ExecutionFlags.Option8
                                Return ""
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                    ' Option8 is not listed for operators, so it reaches the final empty return,
                    ' as do unlisted selectors.
                    Case AddInSupport.MemberRole.Operator

                        Select Case nLanguage
                            Case ExecutionFlags.Option2
                                Return "Operator"
                            Case ExecutionFlags.Option4
                                Return CsOperatorKeyword
                            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                                Return ""
                        End Select

                End Select

            ' Constants, locals and fields all map to the same constant keyword. Option8 is not
            ' listed here, so it gets an empty string through the final return.
            Case AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.Local, AddInSupport.DeclarationKind.Field

                Select Case nLanguage
                    Case ExecutionFlags.Option2
                        Return "Const"
                    Case ExecutionFlags.Option4
                        Return "const"
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        Return ""
                End Select

        End Select

        ' The single fallback for every unmatched combination: an unknown kind, a method with an
        ' unmatched role, or a language left out of an inner table.
        Return ""

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the access modifier of the specified access level for the language
    ''' </summary>
    ''' <param name="nAccess">The access level</param>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function GetAccessModifier(ByVal nAccess As AddInSupport.AccessLevel, ByVal nLanguage As ExecutionFlags) As String

        ' The access level comes first here, while the helpers it calls take the language first.
        ' Each call passes CasingMode.Normal, so casing cannot be changed through this entry
        ' point. Access levels not listed return an empty string.
        Select Case nAccess
            Case AddInSupport.AccessLevel.PrivateAccess
                Return GetPrivateModifier(nLanguage, Definitions.CasingMode.Normal)
            Case AddInSupport.AccessLevel.FriendAccess
                Return GetInternalModifier(nLanguage, Definitions.CasingMode.Normal)
            Case AddInSupport.AccessLevel.ProtectedFriendAccess
                Return GetProtectedInternalModifier(nLanguage, Definitions.CasingMode.Normal)
            Case AddInSupport.AccessLevel.PublicAccess
                Return GetPublicModifier(nLanguage, Definitions.CasingMode.Normal)
            Case AddInSupport.AccessLevel.ProtectedAccess
                Return GetProtectedModifier(nLanguage, Definitions.CasingMode.Normal)
        End Select

        Return ""

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to terminate a statement
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function StatementTerminator(ByVal nLanguage As ExecutionFlags) As String

        ' Option2 statements get no terminator, and every other listed value ends statements with
        ' ";".
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return ""
            Case ExecutionFlags.Option4
                Return ";"
            Case ExecutionFlags.Option8
                Return ";"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ";"
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the value of a Property Set
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function ValueKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' ToLower turns the Option2 literal into "value", so Option2 and Option4 return identical
        ' text. Option8, Option32 and Option16 return an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Value".ToLower
            Case ExecutionFlags.Option4
                Return "value"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare a Get property
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function GetKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Matches the MemberRole.PropertyGet case of DeclarationKeyword for every selector: "Get"
        ' for Option2, "get" for Option4, and an empty string for the rest.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Get"
            Case ExecutionFlags.Option4
                Return "get"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at end of a Get property
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function EndGetKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 has a closing line for the getter; for all other values the accessor ends
        ' with whatever brace the caller emits.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "End Get"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare a Set property
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function SetKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Matches the MemberRole.PropertySet case of DeclarationKeyword: "Set" for Option2, "set"
        ' for Option4, and an empty string for the rest.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "Set"
            Case ExecutionFlags.Option4
                Return "set"
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at end of a Set property
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function EndSetKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 returns the two-word closer for the setter; every other value returns an
        ' empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "End Set"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare an AddHandler method
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function AddHandlerKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Option4 returns the AddKeyword constant and Option2 the capitalised keyword. The same
        ' split appears in DeclarationKeyword's EventAdd role.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "AddHandler"
            Case ExecutionFlags.Option4
                Return AddKeyword
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at end of an AddHandler method
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function EndAddHandlerKeyword2(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 has an end statement for the add accessor; the other listed values get an
        ' empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "End AddHandler"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare an RemoveHandler method
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function RemoveHandlerKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Option4 returns the RemoveKeyword constant and Option2 the capitalised keyword, matching
        ' DeclarationKeyword's EventRemove role.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "RemoveHandler"
            Case ExecutionFlags.Option4
                Return RemoveKeyword
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used at end of an RemoveHandler method
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function EndRemoveHandlerKeyword2(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 returns the closing statement for the remove accessor; every other value
        ' returns an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "End RemoveHandler"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the string used to declare an RaiseEvent method
    ''' </summary>
    ''' <param name="nLanguage">The language</param>
    ''' <returns>The string</returns>
    ''' -----------------------------------------------------------------------------
    Friend Shared Function RaiseEventKeyword(ByVal nLanguage As ExecutionFlags) As String

        ' Only Option2 returns a raise keyword, matching DeclarationKeyword's EventRaise role;
        ' every other value returns an empty string.
        Select Case nLanguage
            Case ExecutionFlags.Option2
                Return "RaiseEvent"
            Case ExecutionFlags.Option4
                Return ""
            Case ExecutionFlags.Option8
                Return ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                Return ""
            Case Else
                Return ""
        End Select

    End Function


End Class
