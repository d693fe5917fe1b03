' Produces source text in several target syntaxes selected by an ExecutionFlags value. It covers
' comment prefixes, comment-line detection, keywords, reserved-name escaping, and whole procedure,
' function and property declarations. Small lookup functions map each value to a keyword or prefix
' and return "" for values they do not list. BuildMethodText and BuildFunctionText choose the
' keyword and type clause, then hand everything to BuildMemberBody, which writes the signature
' and, unless the member is abstract, a body. BuildPropertyText first builds each accessor with
' BuildVbPropertyAccessor or BuildCsPropertyAccessor, then passes those strings to the matching
' header builder, which wraps them. The class keeps no mutable state, and host and settings are
' passed into each call.
Imports System.Text

Partial Friend Class LanguageSyntax

#Region "Constants"

    Private Const CloseParen2 As String = ")"

    Private Const StaticKeyword2 As String = "static"

    Private Const AbstractKeyword2 As String = "abstract"

    ''' <summary>
    ''' Prefix that IsCommentLine tests as the start of a comment line for Option128, the only
    ''' branch that uses it.
    ''' </summary>
    Private Const DoubleDash As String = "--"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Option2 gets "End RaiseEvent". Option4, Option8, Option16 and Option32 are set to ""
    ''' explicitly, and any other value keeps the same "" start value.
    ''' </summary>
    Friend Shared Function GetBlockEnd(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "End RaiseEvent"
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
    ''' Option2 gets the capitalized "Return", and Option4, Option8, Option16 and Option32 get the
    ''' lowercase "return". Any other value, Option128 included, gets "" because result starts empty
    ''' and no case sets it.
    ''' </summary>
    Friend Shared Function GetReturnKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "Return"
            Case ExecutionFlags.Option4
                result = "return"
            Case ExecutionFlags.Option8
                result = "return"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "return"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Option2 gets the single-quote prefix and the other four listed values get "//". Option128 is
    ''' not listed here and gets "", although IsCommentLine recognizes "--" for it.
    ''' </summary>
    Friend Shared Function GetLineCommentPrefix(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "'"
            Case ExecutionFlags.Option4
                result = "//"
            Case ExecutionFlags.Option8
                result = "//"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "//"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Only Option2 has a REM form. The trailing space is part of the prefix, matching the "REM "
    ''' test in IsCommentLine, and every other value gets "".
    ''' </summary>
    Friend Shared Function GetRemCommentPrefix(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "REM "
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Each doc prefix is one character longer than the matching prefix from GetLineCommentPrefix,
    ''' and StripCommentPrefix relies on that extra character when it removes a doc prefix.
    ''' </summary>
    Friend Shared Function GetDocCommentPrefix(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "'''"
            Case ExecutionFlags.Option4
                result = "///"
            Case ExecutionFlags.Option8
                result = "///"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "///"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Removes a fixed number of leading characters, so the line must already start with the prefix
    ''' at index 0 and be at least that long, or Substring throws ArgumentOutOfRangeException. For
    ''' Option2, "''' text" loses one quote, the remaining "''" is then removed, and TrimStart gives
    ''' "text". For the other branches, "/// &lt;summary&gt;" loses "//", then the extra "/", giving
    ''' "&lt;summary&gt;".
    ''' </summary>
    Friend Shared Function StripCommentPrefix(ByVal language As ExecutionFlags, ByVal line As String) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = line.Substring("'".Length)
                If result.StartsWith("''") Then
                    result = result.Substring(2)
                End If
            Case ExecutionFlags.Option4
                result = line.Substring("//".Length)
                If result.StartsWith("/") Then
                    result = result.Substring(1)
                End If
            Case ExecutionFlags.Option8
                result = line.Substring("//".Length)
                If result.StartsWith("/") Then
                    result = result.Substring(1)
                End If
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = line.Substring("//".Length)
                If result.StartsWith("/") Then
                    result = result.Substring(1)
                End If
            ' A value with no known prefix leaves the text as it is, apart from the leading white
            ' space removed below.
            Case Else
                result = line
        End Select
        ' Leading spaces after the prefix are dropped in every branch, so "// note" and "//note"
        ' both give "note".
        result = result.TrimStart()
        Return result
    End Function

    ''' <summary>
    ''' Leading tabs and spaces are ignored, then the branch's prefixes are tested at the start of
    ''' the trimmed text. An empty string is never a comment, and any unlisted value returns False.
    ''' </summary>
    Friend Shared Function IsCommentLine(ByVal language As ExecutionFlags, ByVal line As String) As Boolean
        Dim result As Boolean = False
        If line <> "" Then
            line = line.TrimStart(New Char() {ControlChars.Tab, " "c})
            Select Case language
                Case ExecutionFlags.Option2
                    If line.StartsWith("'") Then
                        result = True
                    ElseIf line.StartsWith("REM ") Then
                        result = True
                    End If
                Case ExecutionFlags.Option4
                    If line.StartsWith("//") Then
                        result = True
                    ElseIf line.StartsWith("/*") And line.EndsWith("*/") Then
                        result = True
                    End If
                Case ExecutionFlags.Option8
                    If line.StartsWith("//") Then
                        result = True
                    End If
                Case ExecutionFlags.Option32, ExecutionFlags.Option16
                    If line.StartsWith("//") Then
                        result = True
                    ElseIf line.StartsWith("/*") And line.EndsWith("*/") Then
                        result = True
                    End If
                Case ExecutionFlags.Option128
                    If line.StartsWith(DoubleDash) Then
                        result = True
                    End If
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gives the keyword that fills the return-type slot of a procedure header: "Sub" for Option2,
    ''' "void" for the other listed values, and "" otherwise.
    ''' </summary>
    Friend Shared Function GetVoidKeyword(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "Sub"
            Case ExecutionFlags.Option4
                result = "void"
            Case ExecutionFlags.Option8
                result = "void"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                result = "void"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Builds a member with no return value. The void keyword takes the keyword slot, and the type
    ''' clause, result variable, return type and initial value are all passed as "". BuildMemberBody
    ''' therefore takes its Procedure branch and writes either the not-implemented placeholder or a
    ''' blank line as the body.
    ''' </summary>
    Friend Shared Function BuildMethodText(ByVal host As AddInHost, ByVal settings As TextEditorSettings, ByVal language As ExecutionFlags, ByVal name As String, ByVal access As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal isAbstract As Boolean, ByVal parameters As String, ByVal implementation As Definitions.ImplementationKind) As String
        Dim procedureEnd As String
        Dim keyword As String = GetVoidKeyword(language)
        procedureEnd = GetProcedureEnd(language)
        Return BuildMemberBody(host, settings, AddInSupport.MemberRole.Procedure, language, access, modifiers, keyword, name, parameters, "", "", "", "", isAbstract, procedureEnd, implementation)
    End Function

    ''' <summary>
    ''' Produces one Get or Set block using the Option2 keywords. An abstract accessor returns ""
    ''' because nothing is appended unless isAbstract is False, and BuildVbPropertyHeader then
    ''' writes only the header line. Only MultiLine and SingleLine set lineEnd, and
    ''' BuildPropertyText calls this function only for those two styles.
    ''' </summary>
    Private Shared Function BuildVbPropertyAccessor(ByVal host As AddInHost, ByVal settings As VbEditorSettings, ByVal kind As AccessorKind, ByVal access As AddInSupport.AccessLevel, ByVal fieldName As String, ByVal typeName As String, ByVal isAbstract As Boolean, ByVal style As Definitions.BodyStyle, ByVal valueName As String) As String
        Dim builder As New StringBuilder(2000)
        Dim endKeyword As String, keyword As String
        Select Case kind
            Case AccessorKind.Primary
                keyword = GetKeyword(ExecutionFlags.Option2)
                endKeyword = EndGetKeyword(ExecutionFlags.Option2)
            Case AccessorKind.Secondary
                keyword = SetKeyword(ExecutionFlags.Option2)
                endKeyword = EndSetKeyword(ExecutionFlags.Option2)
        End Select
        Dim indent As String, lineEnd As String
        ' MultiLine ends the body statement with CRLF, while SingleLine joins the statements with
        ' ColonSpace so the whole accessor fits on one line.
        Select Case style
            Case Definitions.BodyStyle.MultiLine
                lineEnd = vbCrLf
            Case Definitions.BodyStyle.SingleLine
                lineEnd = ColonSpace
        End Select
        indent = GetIndentText(host, settings)
        If Not isAbstract Then
            builder.Append(indent)
            If access <> AddInSupport.AccessLevel.NotSet Then
                builder.Append(GetAccessModifier(access, ExecutionFlags.Option2))
                builder.Append(" ")
            End If
            builder.Append(keyword)
            ' The setter declares its value parameter with the property type, e.g. valueName
            ' "value" and type "Integer" give "(ByVal value As Integer)" after the Set keyword.
            If kind = AccessorKind.Secondary Then
                builder.Append("(")
                builder.Append("ByVal")
                builder.Append(" ")
                builder.Append(valueName)
                builder.Append(" ")
                builder.Append("As")
                builder.Append(" ")
                builder.Append(typeName)
                builder.Append(")")
            End If
            If style = Definitions.BodyStyle.SingleLine Then
                builder.Append(ColonSpace)
            Else
                builder.Append(vbCrLf)
            End If
            ' The statement is indented twice only in MultiLine and only when there is a
            ' statement. With no field name, a MultiLine accessor gets an empty line as its body.
            If fieldName <> "" AndAlso style = Definitions.BodyStyle.MultiLine Then
                builder.Append(indent)
                builder.Append(indent)
            End If
            ' With field "_x" and a four-space indent, a MultiLine getter is the indent and Get
            ' keyword, CRLF, eight spaces plus "Return _x", CRLF, then the indent, end keyword and
            ' CRLF. In SingleLine the same parts sit on one line joined by ColonSpace, with no
            ' indent before the end keyword.
            Select Case kind
                Case AccessorKind.Primary
                    If fieldName <> "" Then
                        builder.Append("Return")
                        builder.Append(" ")
                        builder.Append(fieldName)
                    End If
                    builder.Append(lineEnd)
                Case AccessorKind.Secondary
                    If fieldName <> "" Then
                        builder.Append(fieldName)
                        builder.Append(" = ")
                        builder.Append(valueName)
                    End If
                    builder.Append(lineEnd)
            End Select
            ' The end line is always closed with CRLF, even in SingleLine, so the next accessor or
            ' "End Property" starts on a fresh line.
            If endKeyword <> "" Then
                If style = Definitions.BodyStyle.MultiLine Then
                    builder.Append(indent)
                End If
                builder.Append(endKeyword)
                builder.Append(vbCrLf)
            End If
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Builds one get or set accessor in C# syntax. An abstract accessor is just "get;" followed by
    ''' CRLF for MultiLine or a space for SingleLine and AutoImplemented. A non-abstract SingleLine
    ''' getter with field "_x" and a four-space indent gives "    get { return _x; }" plus CRLF.
    ''' AutoImplemented gives "get; " with any access modifier in front, e.g. "private set; ", so
    ''' the accessors share one line inside the braces written by BuildCsPropertyHeader.
    ''' </summary>
    Private Shared Function BuildCsPropertyAccessor(ByVal host As AddInHost, ByVal settings As CSharpEditorSettings, ByVal kind As AccessorKind, ByVal access As AddInSupport.AccessLevel, ByVal fieldName As String, ByVal typeName As String, ByVal isAbstract As Boolean, ByVal style As Definitions.BodyStyle, ByVal valueName As String) As String
        Dim keyword As String, indent As String, separator As String
        Dim builder As New StringBuilder(2000)
        Select Case kind
            Case AccessorKind.Primary
                keyword = GetKeyword(ExecutionFlags.Option4)
            Case AccessorKind.Secondary
                keyword = SetKeyword(ExecutionFlags.Option4)
        End Select
        ' separator is what goes between the keyword, the brace and the statement: CRLF in
        ' MultiLine, one space in SingleLine and nothing in AutoImplemented.
        Select Case style
            Case Definitions.BodyStyle.MultiLine
                separator = vbCrLf
            Case Definitions.BodyStyle.SingleLine
                separator = " "
            Case Definitions.BodyStyle.AutoImplemented
                separator = ""
        End Select
        ' An abstract accessor gets an indent only in MultiLine, where it stands on its own line
        ' inside the braces. For abstract AutoImplemented, indent stays Nothing, and
        ' StringBuilder.Append writes nothing for it.
        If isAbstract Then
            Select Case style
                Case Definitions.BodyStyle.MultiLine
                    indent = GetIndentText(host, settings)
                Case Definitions.BodyStyle.SingleLine
                    indent = ""
            End Select
        Else
            Select Case style
                Case Definitions.BodyStyle.MultiLine, Definitions.BodyStyle.SingleLine
                    indent = GetIndentText(host, settings)
                Case Definitions.BodyStyle.AutoImplemented
                    indent = ""
            End Select
        End If
        ' Abstract accessors ignore the access level and never reference the field; only the bare
        ' keyword and a semicolon are written.
        If isAbstract Then
            builder.Append(indent)
            builder.Append(keyword)
            builder.Append(";"c)
            Select Case style
                Case Definitions.BodyStyle.MultiLine
                    builder.Append(vbCrLf)
                Case Definitions.BodyStyle.SingleLine, Definitions.BodyStyle.AutoImplemented
                    builder.Append(" ")
            End Select
        Else
            builder.Append(indent)
            ' An access level of NotSet writes neither a modifier nor the space after it.
            If access <> AddInSupport.AccessLevel.NotSet Then
                builder.Append(GetAccessModifier(access, ExecutionFlags.Option4))
                builder.Append(" ")
            End If
            builder.Append(keyword)
            Select Case style
                ' MultiLine puts the keyword, each brace and the statement on separate lines, with
                ' the statement indented twice: "    get", "    {", "        return _x;", "    }".
                Case Definitions.BodyStyle.MultiLine
                    builder.Append(separator)
                    builder.Append(indent)
                    builder.Append("{")
                    builder.Append(separator)
                    Select Case kind
                        Case AccessorKind.Primary
                            If fieldName <> "" Then
                                builder.Append(indent)
                                builder.Append(indent)
                                builder.Append("return")
                                builder.Append(" ")
                                builder.Append(fieldName)
                                builder.Append(";"c)
                            End If
                            builder.Append(separator)
                        Case AccessorKind.Secondary
                            If fieldName <> "" Then
                                builder.Append(indent)
                                builder.Append(indent)
                                builder.Append(fieldName)
                                builder.Append(" = ")
                                builder.Append(valueName)
                                builder.Append(";"c)
                            End If
                            builder.Append(separator)
                    End Select
                    builder.Append(indent)
                    builder.Append("}")
                    builder.Append(vbCrLf)
                ' With no field name, the SingleLine body is empty and the result is "get {  }"
                ' with two spaces, because separator is written on both sides of the missing
                ' statement.
                Case Definitions.BodyStyle.SingleLine
                    builder.Append(separator)
                    builder.Append("{")
                    builder.Append(separator)
                    Select Case kind
                        Case AccessorKind.Primary
                            If fieldName <> "" Then
                                builder.Append("return")
                                builder.Append(" ")
                                builder.Append(fieldName)
                                builder.Append(";"c)
                            End If
                            builder.Append(separator)
                        Case AccessorKind.Secondary
                            If fieldName <> "" Then
                                builder.Append(fieldName)
                                builder.Append(" = ")
                                builder.Append(valueName)
                                builder.Append(";"c)
                            End If
                            builder.Append(separator)
                    End Select
                    builder.Append("}")
                    builder.Append(vbCrLf)
                Case Definitions.BodyStyle.AutoImplemented
                    builder.Append(";"c)
                    builder.Append(" ")
            End Select
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The settings object is cast to the editor-settings type of the branch:
    ''' VbEditorSettings for Option2 and CSharpEditorSettings for Option4. Passing the other
    ''' type throws InvalidCastException. Other languages give "". The getter and setter stay
    ''' Nothing when the property cannot be read or written, and the header builders treat Nothing
    ''' like "" and skip them.
    ''' </summary>
    Friend Shared Function BuildPropertyText(ByVal host As AddInHost, ByVal settings As TextEditorSettings, ByVal language As ExecutionFlags, ByVal name As String, ByVal access As AddInSupport.AccessLevel, ByVal getAccess As AddInSupport.AccessLevel, ByVal setAccess As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal isAbstract As Boolean, ByVal typeName As String, ByVal fieldName As String, ByVal initialValue As String, ByVal parameters As String, ByVal canRead As Boolean, ByVal canWrite As Boolean, ByVal style As Definitions.BodyStyle, ByVal valueName As String) As String
        Dim csSettings As CSharpEditorSettings
        Dim vbSettings As VbEditorSettings
        Dim indexName As String, getter As String, typeClause As String, keyword As String, setter As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                ' keyword starts as Nothing, which string concatenation treats as "". A property
                ' that cannot be read therefore becomes "WriteOnly Property", and one that cannot
                ' be written becomes "ReadOnly Property".
                vbSettings = CType(settings, VbEditorSettings)
                If Not canRead Then
                    keyword &= "WriteOnly "
                End If
                If Not canWrite Then
                    keyword &= "ReadOnly "
                End If
                keyword &= "Property"
                typeClause = "As " & typeName
                ' Accessor blocks are built only for MultiLine and SingleLine. An AutoImplemented
                ' property has no accessors and instead carries its initial value in the type
                ' clause, e.g. type "Integer" and value "5" give "As Integer = 5".
                Select Case style
                    Case Definitions.BodyStyle.MultiLine, Definitions.BodyStyle.SingleLine
                        If canRead Then
                            getter = BuildVbPropertyAccessor(host, vbSettings, AccessorKind.Primary, getAccess, fieldName, typeName, isAbstract, style, valueName)
                        End If
                        If canWrite Then
                            setter = BuildVbPropertyAccessor(host, vbSettings, AccessorKind.Secondary, setAccess, fieldName, typeName, isAbstract, style, valueName)
                        End If
                    Case Definitions.BodyStyle.AutoImplemented
                        If initialValue <> "" Then
                            typeClause = typeClause & " = " & initialValue
                        End If
                End Select
                ' The header builder receives the accessor strings ready-made and only decides
                ' where line breaks, parentheses and "End Property" go.
                result = BuildVbPropertyHeader(host, access, modifiers, isAbstract, style, keyword, name, parameters, typeClause, getter, setter)
            Case ExecutionFlags.Option4
                csSettings = CType(settings, CSharpEditorSettings)
                ' C# puts the type before the name, so the type goes into the keyword slot.
                ' typeClause stays Nothing, and BuildCsPropertyHeader writes no type clause because
                ' Visual Basic compares Nothing as equal to "".
                keyword = typeName
                ' An indexer's accessors have to reach one element, so the field is indexed by the
                ' parameter name. The name is the text after the first space of parameters: "int
                ' index" with field "_items" gives "_items[index]". With no field the accessors
                ' stay empty.
                If name = "this" AndAlso fieldName <> "" Then
                    indexName = StringHelpers.TextAfterFirst(parameters, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture).Trim()
                    fieldName = fieldName & "[" & indexName & "]"
                End If
                ' Unlike the Option2 branch, accessors are built for every style here, including
                ' AutoImplemented, where they come back as "get; " and "set; ".
                If canRead Then
                    getter = BuildCsPropertyAccessor(host, csSettings, AccessorKind.Primary, getAccess, fieldName, typeName, isAbstract, style, valueName)
                End If
                If canWrite Then
                    setter = BuildCsPropertyAccessor(host, csSettings, AccessorKind.Secondary, setAccess, fieldName, typeName, isAbstract, style, valueName)
                End If
                result = BuildCsPropertyHeader(host, access, modifiers, isAbstract, style, keyword, name, parameters, typeClause, getter, setter)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Option2 writes "Function" with an "As" clause after the parameters, while Option4 puts the
    ''' return type in the keyword slot with no clause. For any other value both stay Nothing, which
    ''' the &lt;&gt; "" tests in BuildMemberBody skip. Example: Option2, name "Count" and return
    ''' type "Integer" give the access text, then " Function Count", the parameter list and " As
    ''' Integer".
    ''' </summary>
    Friend Shared Function BuildFunctionText(ByVal host As AddInHost, ByVal settings As TextEditorSettings, ByVal language As ExecutionFlags, ByVal name As String, ByVal access As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal isAbstract As Boolean, ByVal resultVariable As String, ByVal returnType As String, ByVal initialValue As String, ByVal parameters As String, ByVal implementation As Definitions.ImplementationKind) As String
        Dim functionEnd As String, typeClause As String, keyword As String
        functionEnd = GetFunctionEnd(language)
        Select Case language
            Case ExecutionFlags.Option2
                keyword = "Function"
                typeClause = "As " & returnType
            Case ExecutionFlags.Option4
                keyword = returnType
                typeClause = ""
        End Select
        ' resultVariable, returnType and initialValue are passed on so that BuildMemberBody can
        ' declare and return a local result when a variable name is given.
        Return BuildMemberBody(host, settings, AddInSupport.MemberRole.Function, language, access, modifiers, keyword, name, parameters, typeClause, resultVariable, returnType, initialValue, isAbstract, functionEnd, implementation)
    End Function

    ''' <summary>
    ''' Only Option2 has a reserved-word list, so every other value returns False and its names are
    ''' never escaped. A name is reserved only when Select Case matches it to one of the listed
    ''' words or to the DeclareKeyword and EventKeyword constants.
    ''' </summary>
    Private Shared Function IsReservedWord(ByVal language As ExecutionFlags, ByVal word As String) As Boolean
        Dim result As Boolean = False
        Select Case language
            Case ExecutionFlags.Option2
                Select Case word
                    Case "Alias", "Ansi", "Assembly", "Auto", "Boolean", "Byte", "Call", "Case", "Catch", "Char",
                         "Class", "Date", "Decimal", DeclareKeyword, "Default", "Delegate", "Do", "Double", "End", "Enum",
                         "Erase", "Error", EventKeyword, "Exit", "False", "Friend", "Function", "Get", "Imports", "In",
                         "Interface", "Loop", "Me", "Mod", "Module", "Object", "Option", "Optional", "Preserve", "Private",
                         "Property", "Protected", "Public", "ReadOnly", "Resume", "Select", "Shadows", "Shared", "Short", "Single",
                         "Static", "Step", "Stop", "String", "Structure", "To", "Try", "Variant", "WriteOnly"
                        result = True
                End Select
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the name unchanged unless IsReservedWord reports it, in which case the prefix and
    ''' suffix from GetNameEscapes are put around it. With Option2, "Property" is wrapped and
    ''' "Count" comes back as is.
    ''' </summary>
    Friend Shared Function BracketReservedName(ByVal language As ExecutionFlags, ByVal name As String) As String
        Dim prefix As String, suffix As String
        Dim result As String = name
        If IsReservedWord(language, name) Then
            GetNameEscapes(language, prefix, suffix)
            result = prefix & name & suffix
        End If
        Return result
    End Function

    ''' <summary>
    ''' Assembles the Option2 property declaration around ready-made accessor text. Unlike in the
    ''' accessors, the access text is written first with no test for NotSet.
    ''' </summary>
    Private Shared Function BuildVbPropertyHeader(ByVal host As AddInHost, ByVal access As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal isAbstract As Boolean, ByVal style As Definitions.BodyStyle, ByVal keyword As String, ByVal name As String, ByVal parameters As String, ByVal typeClause As String, ByVal getter As String, ByVal setter As String) As String
        Dim builder As New StringBuilder(2000)
        builder.Append(GetAccessModifier(access, ExecutionFlags.Option2))
        If modifiers <> "" Then
            builder.Append(" ")
            builder.Append(modifiers)
        End If
        If keyword <> "" Then
            builder.Append(" ")
            builder.Append(keyword)
        End If
        builder.Append(" ")
        builder.Append(BracketReservedName(ExecutionFlags.Option2, name))
        ' A property that is not AutoImplemented always gets parentheses, empty ones when there
        ' are no parameters, e.g. "Property Count() As Integer". An AutoImplemented property gets
        ' none, even when parameters are given.
        If parameters = "" Then
            If style <> Definitions.BodyStyle.AutoImplemented Then
                builder.Append("(")
                builder.Append(")")
            End If
        ElseIf style <> Definitions.BodyStyle.AutoImplemented Then
            builder.Append("(")
            builder.Append(parameters)
            builder.Append(")")
        End If
        If typeClause <> "" Then
            builder.Append(" ")
            builder.Append(typeClause)
        End If
        ' The header line is broken here only when a body follows. AutoImplemented or abstract
        ' properties stay on one line, closed by the final CRLF below. In MultiLine the result is
        ' the header and CRLF, the getter and setter blocks, then "End Property" and CRLF.
        If Not (style = Definitions.BodyStyle.AutoImplemented Or isAbstract) Then
            builder.Append(vbCrLf)
        End If
        ' getter and setter are Nothing when the property cannot be read or written, and "" when
        ' it is abstract. Both compare equal to "" and are skipped.
        If getter <> "" Then
            builder.Append(getter)
        End If
        If setter <> "" Then
            builder.Append(setter)
        End If
        If Not (style = Definitions.BodyStyle.AutoImplemented Or isAbstract) Then
            builder.Append("End Property")
        End If
        builder.Append(vbCrLf)
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Writes the C# form. A parameter list is written only when parameters are given, and in
    ''' square brackets for "this", so an ordinary property has none. An AutoImplemented property,
    ''' abstract or not, keeps the braces on the header line: "public int Count { get; set; }" plus
    ''' CRLF. The closing "}" and its CRLF are always written.
    ''' </summary>
    Private Shared Function BuildCsPropertyHeader(ByVal host As AddInHost, ByVal access As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal isAbstract As Boolean, ByVal style As Definitions.BodyStyle, ByVal keyword As String, ByVal name As String, ByVal parameters As String, ByVal typeClause As String, ByVal getter As String, ByVal setter As String) As String
        Dim builder As New StringBuilder(2000)
        ' Follows the Option2 header, except that typeClause arrives as Nothing from
        ' BuildPropertyText because the type already stands in the keyword slot.
        builder.Append(GetAccessModifier(access, ExecutionFlags.Option4))
        If modifiers <> "" Then
            builder.Append(" ")
            builder.Append(modifiers)
        End If
        If keyword <> "" Then
            builder.Append(" ")
            builder.Append(keyword)
        End If
        builder.Append(" ")
        builder.Append(BracketReservedName(ExecutionFlags.Option4, name))
        If parameters <> "" Then
            If name = "this" Then
                builder.Append("[")
                builder.Append(parameters)
                builder.Append("]")
            Else
                builder.Append("(")
                builder.Append(parameters)
                builder.Append(")")
            End If
        End If
        If typeClause <> "" Then
            builder.Append(" ")
            builder.Append(typeClause)
        End If
        ' An abstract property keeps the brace inline for SingleLine as well as AutoImplemented.
        ' With modifiers "abstract", type "int" and name "Count", that gives the access text plus
        ' " abstract int Count { get; set; }". A non-abstract SingleLine property still puts the
        ' brace on its own line.
        If isAbstract Then
            Select Case style
                Case Definitions.BodyStyle.MultiLine
                    builder.Append(vbCrLf)
                    builder.Append("{")
                    builder.Append(vbCrLf)
                Case Definitions.BodyStyle.SingleLine, Definitions.BodyStyle.AutoImplemented
                    builder.Append(" ")
                    builder.Append("{")
                    builder.Append(" ")
            End Select
        Else
            Select Case style
                Case Definitions.BodyStyle.MultiLine, Definitions.BodyStyle.SingleLine
                    builder.Append(vbCrLf)
                    builder.Append("{")
                    builder.Append(vbCrLf)
                Case Definitions.BodyStyle.AutoImplemented
                    builder.Append(" ")
                    builder.Append("{")
                    builder.Append(" ")
            End Select
        End If
        If getter <> "" Then
            builder.Append(getter)
        End If
        If setter <> "" Then
            builder.Append(setter)
        End If
        ' The closing brace follows the accessors directly, and their own endings supply the break
        ' or space before it. MultiLine accessors end in CRLF, so "}" starts a new line with no
        ' indent.
        builder.Append("}")
        builder.Append(vbCrLf)
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Writes the layout shared by procedures and functions: one header line, then, for
    ''' non-abstract members only, the opening block text, a body chosen by kind, the closing block
    ''' text and the end text.
    ''' </summary>
    Private Shared Function BuildMemberBody(ByVal host As AddInHost, ByVal settings As TextEditorSettings, ByVal kind As AddInSupport.MemberRole, ByVal language As ExecutionFlags, ByVal access As AddInSupport.AccessLevel, ByVal modifiers As String, ByVal keyword As String, ByVal name As String, ByVal parameters As String, ByVal typeClause As String, ByVal resultVariable As String, ByVal returnType As String, ByVal initialValue As String, ByVal isAbstract As Boolean, ByVal endText As String, ByVal implementation As Definitions.ImplementationKind) As String
        Dim builder As New StringBuilder(2000)
        Dim blockStart As String, blockFinish As String
        Dim terminator As String = StatementTerminator(language)
        blockStart = OpenBrace(language)
        blockFinish = CloseBrace(language)
        Dim indent As String = GetIndentText(host, settings)
        builder.Append(GetAccessModifier(access, language))
        If modifiers <> "" Then
            builder.Append(" ")
            builder.Append(modifiers)
        End If
        If keyword <> "" Then
            builder.Append(" ")
            builder.Append(keyword)
        End If
        builder.Append(" ")
        ' Reserved names are escaped for the target language. parameters is written exactly as
        ' given between the OpenParen and CloseParen texts, with no check for an empty list.
        builder.Append(BracketReservedName(language, name))
        builder.Append(OpenParen(language))
        builder.Append(parameters)
        builder.Append(CloseParen(language))
        If typeClause <> "" Then
            builder.Append(" ")
            builder.Append(typeClause)
        End If
        ' An abstract member ends with this signature, plus the terminator only when
        ' StatementTerminator returns one; nothing after the following CRLF is written for it.
        If isAbstract AndAlso terminator <> "" Then
            builder.Append(terminator)
        End If
        builder.Append(vbCrLf)
        If Not isAbstract Then
            ' The CRLF after the opening block text is written even when that text is "", which
            ' leaves a blank line after the header.
            If blockStart <> "" Then
                builder.Append(blockStart)
            End If
            builder.Append(vbCrLf)
            ' A procedure, or a function without a result variable, gets a one-line body. When
            ' implementation is ThrowException, that line is the Name of the host's
            ' NotImplementedStatement placeholder, written without indent; otherwise it is an
            ' empty line.
            Select Case kind
                Case AddInSupport.MemberRole.Procedure
                    If implementation = Definitions.ImplementationKind.ThrowException Then
                        builder.Append(host.Placeholders()(Definitions.ExpressionItemId.NotImplementedStatement).Name)
                        builder.Append(vbCrLf)
                    Else
                        builder.Append(vbCrLf)
                    End If
                Case AddInSupport.MemberRole.Function
                    If resultVariable = "" Then
                        If implementation = Definitions.ImplementationKind.ThrowException Then
                            builder.Append(host.Placeholders()(Definitions.ExpressionItemId.NotImplementedStatement).Name)
                            builder.Append(vbCrLf)
                        Else
                            builder.Append(vbCrLf)
                        End If
                    Else
                        ' With a result variable, the body declares it, leaves room and returns
                        ' it. For Option2 with variable "result", type "Integer", initial value
                        ' "0" and a four-space indent, the lines are "    Dim result As Integer =
                        ' 0", a blank line, the indented placeholder or a blank line, another
                        ' blank line, then "    Return result".
                        Select Case language
                            Case ExecutionFlags.Option2
                                builder.Append(indent & "Dim " & resultVariable & " As " & returnType)
                                If initialValue <> "" Then
                                    builder.Append(" = " & initialValue)
                                End If
                                builder.Append(vbCrLf)
                                builder.Append(vbCrLf)
                                If implementation = Definitions.ImplementationKind.ThrowException Then
                                    builder.Append(indent & host.Placeholders()(Definitions.ExpressionItemId.NotImplementedStatement).Name & vbCrLf)
                                Else
                                    builder.Append(vbCrLf)
                                End If
                                builder.Append(vbCrLf)
                                builder.Append(indent & "Return " & resultVariable & vbCrLf)
                            Case ExecutionFlags.Option4
                                ' Option4 uses the same layout in C# order: "    int result = 0;",
                                ' blank lines around the placeholder, then "    return result;".
                                ' For any other language value, nothing is written in this part of
                                ' the body.
                                builder.Append(indent & returnType & " " & resultVariable)
                                If initialValue <> "" Then
                                    builder.Append(" = " & initialValue)
                                End If
                                builder.Append(";" & vbCrLf)
                                builder.Append(vbCrLf)
                                If implementation = Definitions.ImplementationKind.ThrowException Then
                                    builder.Append(indent & host.Placeholders()(Definitions.ExpressionItemId.NotImplementedStatement).Name & vbCrLf)
                                Else
                                    builder.Append(vbCrLf)
                                End If
                                builder.Append(vbCrLf)
                                builder.Append(indent & "return " & resultVariable & ";" & vbCrLf)
                        End Select
                    End If
            End Select
            ' The closing block text gets its own CRLF only when it exists. The end text from
            ' GetProcedureEnd or GetFunctionEnd is preceded by an extra CRLF, which leaves a blank
            ' line before it.
            If blockFinish <> "" Then
                builder.Append(blockFinish)
                builder.Append(vbCrLf)
            End If
            If endText <> "" Then
                builder.Append(vbCrLf)
                builder.Append(endText)
                builder.Append(vbCrLf)
            End If
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Gives the empty parameter-list brackets of each syntax: "()" for Option2, "[]" for Option4,
    ''' and "" for every other value.
    ''' </summary>
    Friend Shared Function GetParameterBrackets(ByVal language As ExecutionFlags) As String
        Dim result As String = ""
        Select Case language
            Case ExecutionFlags.Option2
                result = "()"
            Case ExecutionFlags.Option4
                result = "[]"
        End Select
        Return result
    End Function

#End Region

End Class
