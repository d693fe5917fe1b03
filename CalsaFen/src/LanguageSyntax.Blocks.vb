' Maps an ExecutionFlags value to the syntax fragments, file extension and resource strings that
' code generation needs. Most functions switch on the flag and return an empty string when they
' have no branch for it. BuildSelectBlock puts together a multi-case select or switch body from
' caller-supplied case values, choosing opener, case, default and closer text for each flag.
' FindWithTarget walks the editor text backward to rebuild the object that an enclosing With block
' refers to. GetLanguageFromGuid turns a project kind string into the flag the other functions
' take, and GetImageIndex finds a code element's glyph through an overload taking the element's
' own attributes. The class here keeps only string constants, so the functions can be called in
' any order.
Partial Friend Class LanguageSyntax

    ''' <summary>
    ''' Returned by GetBaseKeyword for Option4.
    ''' </summary>
    Private Const BaseKeyword As String = "base"
    ''' <summary>
    ''' Returned by GetBaseKeyword for Option8.
    ''' </summary>
    Private Const SuperKeyword As String = "super"

    Private Const AmpersandAlt As String = "&"

    ''' <summary>
    ''' Returns the full 'With XX.YY.ZZ' clause before start point.
    ''' </summary>
    Friend Shared Function FindWithTarget(applicationObject As AddInHost, lang As ExecutionFlags, startPoint As EnvDTE.TextPoint) As String
        ' Walks backward to the header of the enclosing procedure. Each trimmed, comment-stripped
        ' line exactly equal to "End With" opens a nested block to skip. Each line starting with
        ' "With " either closes such a block or adds a target. Targets are prepended, so a chain
        ' of dot-relative With lines joins outermost first, and the walk stops at the first target
        ' that does not start with a dot. Only Option2 is handled; other flags, a missing edit
        ' point or no enclosing procedure give an empty string.
        FindWithTarget = ""
        Select Case lang
            Case ExecutionFlags.Option2
                ' Iterate through the lines preceeding the start
                Dim line As EnvDTE.EditPoint = EditHelper.CreateEditPoint(applicationObject, startPoint)
                If Not line Is Nothing Then
                    ' Go to beginning of previous line
                    line.MoveToLineAndOffset(line.Line - 1, 1)
                    ' Counts End With lines met while walking up that their With has not yet
                    ' matched, so the With lines of closed sibling blocks are skipped. Example:
                    ' walking up over "End With" and then "With x" raises the count to 1 and back
                    ' to 0 without using x.
                    Dim nbOfUnresolvedEndWith As Integer = 0
                    ' Uses the silent error policy; a Nothing result leaves the function returning
                    ' an empty string.
                    Dim codeElement As CodeModelItem = EditHelper.FindMethodAtPoint(applicationObject, startPoint, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Procedure, Definitions.LookupMode3.Normal)
                    If Not codeElement Is Nothing Then
                        ' The header line marks the upper limit of the walk, because With lines
                        ' above it belong to other code.
                        Dim point As EnvDTE.TextPoint = codeElement.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
                        If Not point Is Nothing Then
                            ' Stop at the start of the current element
                            Do While point.Line <= line.Line
                                Dim sLine As String
                                sLine = EditHelper.GetLines(line, 1)
                                ' Stripping the trailing comment and trimming lets indented or
                                ' commented lines match. The comparisons below are case-sensitive,
                                ' so other casings are not recognised.
                                sLine = EditHelper.StripTrailingComment(lang, sLine).Trim
                                If sLine = "End With" Then
                                    nbOfUnresolvedEndWith += 1
                                ElseIf sLine.StartsWith("With ") Then
                                    If nbOfUnresolvedEndWith > 0 Then
                                        nbOfUnresolvedEndWith -= 1
                                    Else
                                        ' Drops the five-character "With " prefix and prepends the
                                        ' rest. Example: walking up over "With .Items" and then
                                        ' "With order" gives ".Items" and then "order.Items". That
                                        ' result does not start with a dot, so the walk ends.
                                        FindWithTarget = sLine.Substring("With".Length + 1) & FindWithTarget
                                        ' A dot-relative target needs an enclosing With to
                                        ' complete it, so the walk goes on. If the header is
                                        ' reached first, the returned text still starts with a
                                        ' dot.
                                        If Not FindWithTarget.StartsWith(".") Then Exit Do
                                    End If
                                End If
                                ' Steps one line up for the next pass; the loop ends once this
                                ' line lies above the header line.
                                line.MoveToLineAndOffset(line.Line - 1, 1)
                            Loop
                        End If
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Option2 gets the Select Case title resource, and Option4, Option8, Option32 and Option16 all
    ''' get the switch title resource. Other flags give an empty string.
    ''' </summary>
    Friend Shared Function GetAssistantTitle(applicationObject As AddInHost, lang As ExecutionFlags) As String
        GetAssistantTitle = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetAssistantTitle = applicationObject.GetString("TextSelectCaseAssistantTitle")
            Case ExecutionFlags.Option4
                GetAssistantTitle = applicationObject.GetString("TextSwitchAssistantTitle")
            Case ExecutionFlags.Option8
                GetAssistantTitle = applicationObject.GetString("TextSwitchAssistantTitle")
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetAssistantTitle = applicationObject.GetString("TextSwitchAssistantTitle")
        End Select
    End Function

    ''' <summary>
    ''' Uses the same flag-to-wording split as GetAssistantTitle, so the title and description
    ''' fetched for one flag always match.
    ''' </summary>
    Friend Shared Function GetAssistantDescription(applicationObject As AddInHost, lang As ExecutionFlags) As String
        GetAssistantDescription = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetAssistantDescription = applicationObject.GetString("TextSelectCaseAssistantDescription")
            Case ExecutionFlags.Option4
                GetAssistantDescription = applicationObject.GetString("TextSwitchAssistantDescription")
            Case ExecutionFlags.Option8
                GetAssistantDescription = applicationObject.GetString("TextSwitchAssistantDescription")
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetAssistantDescription = applicationObject.GetString("TextSwitchAssistantDescription")
        End Select
    End Function

    ''' <summary>
    ''' Option2 uses a parenthesis and the other handled flags a square bracket. Unhandled flags
    ''' give an empty string.
    ''' </summary>
    Friend Shared Function GetOpenBracket(lang As ExecutionFlags) As String
        GetOpenBracket = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetOpenBracket = "("
            Case ExecutionFlags.Option4
                GetOpenBracket = "["
            Case ExecutionFlags.Option8
                GetOpenBracket = "["
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetOpenBracket = "["
        End Select
    End Function

    ''' <summary>
    ''' Must stay in step with GetOpenBracket, so that an opener and closer fetched for one flag
    ''' pair up.
    ''' </summary>
    Friend Shared Function GetCloseBracket(lang As ExecutionFlags) As String
        GetCloseBracket = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetCloseBracket = ")"
            Case ExecutionFlags.Option4
                GetCloseBracket = "]"
            Case ExecutionFlags.Option8
                GetCloseBracket = "]"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetCloseBracket = "]"
        End Select
    End Function

    ''' <summary>
    ''' Builds the body of a select or switch block in this order: an opening part chosen by
    ''' blockType, one case section for each value in caseValues, an optional default section, then
    ''' a closing part chosen by defaultStyle. A Nothing caseValues gives an empty string.
    ''' </summary>
    Friend Shared Function BuildSelectBlock(applicationObject As AddInHost, lang As ExecutionFlags, caseValues As List(Of String), addCaseElse As Boolean, blockType As Definitions.SelectBlockPart, defaultStyle As Definitions.SelectBlockPart) As String
        BuildSelectBlock = ""
        If Not caseValues Is Nothing Then
            Dim i As Integer
            Dim sCaseValue As String
            ' Opening line (depends on language and opener style)
            Select Case lang
                Case ExecutionFlags.Option2
                    BuildSelectBlock &= vbNewLine
                Case ExecutionFlags.Option4
                    If blockType = Definitions.SelectBlockPart.OpenerAndCloser Then
                        BuildSelectBlock &= "{"
                        BuildSelectBlock &= vbNewLine
                    ElseIf blockType = Definitions.SelectBlockPart.Closer Then
                        BuildSelectBlock &= vbNewLine
                    End If
                Case ExecutionFlags.Option8
                    If blockType = Definitions.SelectBlockPart.OpenerAndCloser Then
                        BuildSelectBlock &= "{"
                        BuildSelectBlock &= vbNewLine
                    End If
                Case ExecutionFlags.Option32, ExecutionFlags.Option16
                    If blockType = Definitions.SelectBlockPart.OpenerAndCloser Then
                        BuildSelectBlock &= "{"
                        BuildSelectBlock &= vbNewLine
                    End If
            End Select

            ' Each value becomes a case header followed by a body line, and the brace flags add
            ' "break;" and a blank separator. Example for Option4 with values "1" and "2": "case
            ' 1:", the placeholder, "break;", a blank line, then "case 2:", an empty line,
            ' "break;", a blank line.
            For i = 0 To caseValues.Count - 1
                sCaseValue = caseValues(i)
                Select Case lang
                    Case ExecutionFlags.Option2
                        BuildSelectBlock &= "Case " & sCaseValue & vbNewLine
                        ' Append default return value
                        If i = 0 Then BuildSelectBlock &= applicationObject.Placeholders()(Definitions.ExpressionItemId.DefaultReturnValue).Name
                        BuildSelectBlock &= vbNewLine
                    Case ExecutionFlags.Option4
                        BuildSelectBlock &= "case " & sCaseValue & ":" & vbNewLine
                        ' Append default return value
                        If i = 0 Then BuildSelectBlock &= applicationObject.Placeholders()(Definitions.ExpressionItemId.DefaultReturnValue).Name
                        BuildSelectBlock &= vbNewLine
                        BuildSelectBlock &= "break;" & vbNewLine
                        BuildSelectBlock &= vbNewLine
                    Case ExecutionFlags.Option8
                        BuildSelectBlock &= "case " & sCaseValue & ":" & vbNewLine
                        ' Append default return value
                        If i = 0 Then BuildSelectBlock &= applicationObject.Placeholders()(Definitions.ExpressionItemId.DefaultReturnValue).Name
                        BuildSelectBlock &= vbNewLine
                        BuildSelectBlock &= "break;" & vbNewLine
                        BuildSelectBlock &= vbNewLine
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        BuildSelectBlock &= "case " & sCaseValue & ":" & vbNewLine
                        ' Append default return value
                        If i = 0 Then BuildSelectBlock &= applicationObject.Placeholders()(Definitions.ExpressionItemId.DefaultReturnValue).Name
                        BuildSelectBlock &= vbNewLine
                        BuildSelectBlock &= "break;" & vbNewLine
                        BuildSelectBlock &= vbNewLine
                End Select
            Next i

            ' The default section has an empty body line like the cases. For the brace flags it
            ' also gets its own "break;" and a blank line.
            If addCaseElse Then
                Select Case lang
                    Case ExecutionFlags.Option2
                        BuildSelectBlock &= "Case Else" & vbNewLine & vbNewLine
                    Case ExecutionFlags.Option4
                        BuildSelectBlock &= "default:" & vbNewLine & vbNewLine & "break;" & vbNewLine & vbNewLine
                    Case ExecutionFlags.Option8
                        BuildSelectBlock &= "default:" & vbNewLine & vbNewLine & "break;" & vbNewLine & vbNewLine
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        BuildSelectBlock &= "default:" & vbNewLine & vbNewLine & "break;" & vbNewLine & vbNewLine
                End Select
            End If

            ' The closer follows defaultStyle, not blockType. OpenerAndCloser appends "End Select"
            ' or "}", Opener appends nothing, NoOpenerNoCloser removes the final line break, and
            ' any other value leaves the text as built.
            Select Case defaultStyle
                Case Definitions.SelectBlockPart.OpenerAndCloser
                    Select Case lang
                        Case ExecutionFlags.Option2
                            BuildSelectBlock &= "End Select" & vbNewLine
                        Case ExecutionFlags.Option4
                            BuildSelectBlock &= "}" & vbNewLine
                        Case ExecutionFlags.Option8
                            BuildSelectBlock &= "}" & vbNewLine
                        Case ExecutionFlags.Option32, ExecutionFlags.Option16
                            BuildSelectBlock &= "}" & vbNewLine
                    End Select
                Case Definitions.SelectBlockPart.Opener
                    ' NOP
                Case Definitions.SelectBlockPart.NoOpenerNoCloser
                    ' Cuts the last vbNewLine so the block ends without a line break. Example:
                    ' text ending in "break;" followed by two vbNewLine loses only the final
                    ' two-character pair.
                    BuildSelectBlock = BuildSelectBlock.Substring(0, BuildSelectBlock.Length - vbNewLine.Length)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Returns the extension with its leading dot. Option32 and Option16 share ".cpp", and
    ''' unhandled flags give an empty string.
    ''' </summary>
    Friend Shared Function GetFileExtension(lang As ExecutionFlags) As String
        GetFileExtension = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetFileExtension = ".vb"
            Case ExecutionFlags.Option4
                GetFileExtension = ".cs"
            Case ExecutionFlags.Option8
                GetFileExtension = ".jsl"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetFileExtension = ".cpp"
        End Select
    End Function

    ''' <summary>
    ''' Writes the index brackets through the ByRef arguments: parentheses for Option2 and square
    ''' brackets for the other handled flags. For any other flag the arguments keep the values the
    ''' caller passed in, so those values act as the default.
    ''' </summary>
    Friend Shared Sub GetArrayBrackets(lang As ExecutionFlags, ByRef opener As String, ByRef closer As String)
        Select Case lang
            Case ExecutionFlags.Option2
                opener = "("
                closer = ")"
            Case ExecutionFlags.Option4
                opener = "["
                closer = "]"
            Case ExecutionFlags.Option8
                opener = "["
                closer = "]"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                opener = "["
                closer = "]"
        End Select
    End Sub

    ''' <summary>
    ''' Writes the characters that escape an identifier: square brackets around it for Option2, or
    ''' an "@" prefix with an empty closer for Option4. Option8, Option32, Option16 and unhandled
    ''' flags assign nothing, so the caller's values stay as they were.
    ''' </summary>
    Friend Shared Sub GetNameEscapes(lang As ExecutionFlags, ByRef opener As String, ByRef closer As String)
        Select Case lang
            Case ExecutionFlags.Option2
                opener = "["
                closer = "]"
            Case ExecutionFlags.Option4
                opener = "@"
                closer = ""
            Case ExecutionFlags.Option8
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
        End Select
    End Sub

#Region "Code elements - specifics"

    ''' <summary>
    ''' Only Option2 has an end statement for a procedure; every other flag gives an empty string.
    ''' GetFunctionEnd, GetPropertyGetEnd and GetOperatorEnd follow the same pattern.
    ''' </summary>
    Friend Shared Function GetProcedureEnd(lang As ExecutionFlags) As String
        GetProcedureEnd = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetProcedureEnd = "End Sub"
            Case ExecutionFlags.Option4
                GetProcedureEnd = ""
            Case ExecutionFlags.Option8
                GetProcedureEnd = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetProcedureEnd = ""
        End Select
    End Function

    ''' <summary>
    ''' Same pattern as GetProcedureEnd, with the function end statement for Option2.
    ''' </summary>
    Friend Shared Function GetFunctionEnd(lang As ExecutionFlags) As String
        GetFunctionEnd = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetFunctionEnd = "End Function"
            Case ExecutionFlags.Option4
                GetFunctionEnd = ""
            Case ExecutionFlags.Option8
                GetFunctionEnd = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetFunctionEnd = ""
        End Select
    End Function

    ''' <summary>
    ''' Same pattern as GetProcedureEnd, with the property getter end statement for Option2.
    ''' </summary>
    Friend Shared Function GetPropertyGetEnd(lang As ExecutionFlags) As String
        GetPropertyGetEnd = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetPropertyGetEnd = "End Get"
            Case ExecutionFlags.Option4
                GetPropertyGetEnd = ""
            Case ExecutionFlags.Option8
                GetPropertyGetEnd = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetPropertyGetEnd = ""
        End Select
    End Function

    ''' <summary>
    ''' Same pattern as GetProcedureEnd, with the operator end statement for Option2.
    ''' </summary>
    Friend Shared Function GetOperatorEnd(lang As ExecutionFlags) As String
        GetOperatorEnd = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetOperatorEnd = "End Operator"
            Case ExecutionFlags.Option4
                GetOperatorEnd = ""
            Case ExecutionFlags.Option8
                GetOperatorEnd = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetOperatorEnd = ""
        End Select
    End Function


    ''' <summary>
    ''' Returns the keyword for the current instance: "Me" for Option2 and "this" for the other
    ''' handled flags.
    ''' </summary>
    Friend Shared Function GetSelfKeyword(lang As ExecutionFlags) As String
        GetSelfKeyword = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetSelfKeyword = "Me"
            Case ExecutionFlags.Option4
                GetSelfKeyword = "this"
            Case ExecutionFlags.Option8
                GetSelfKeyword = "this"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetSelfKeyword = "this"
        End Select
    End Function

    ''' <summary>
    ''' The handled flags differ only in the casing of the keyword; unhandled flags give an empty
    ''' string.
    ''' </summary>
    Friend Shared Function GetCatchKeyword(lang As ExecutionFlags) As String
        GetCatchKeyword = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetCatchKeyword = "Catch"
            Case ExecutionFlags.Option4
                GetCatchKeyword = "catch"
            Case ExecutionFlags.Option8
                GetCatchKeyword = "catch"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetCatchKeyword = "catch"
        End Select
    End Function

    ''' <summary>
    ''' Only Option2 has a value; every other flag gives an empty string.
    ''' </summary>
    Friend Shared Function GetMyClassKeyword(lang As ExecutionFlags) As String
        GetMyClassKeyword = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetMyClassKeyword = "MyClass"
            Case ExecutionFlags.Option4
                GetMyClassKeyword = ""
            Case ExecutionFlags.Option8
                GetMyClassKeyword = ""
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetMyClassKeyword = ""
        End Select
    End Function

    ''' <summary>
    ''' Returns only the opening of a base constructor call, up to and including the open
    ''' parenthesis. The caller appends the arguments and the closing parenthesis. Only Option2 is
    ''' handled.
    ''' </summary>
    Friend Shared Function GetBaseConstructorCall(lang As ExecutionFlags) As String
        GetBaseConstructorCall = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetBaseConstructorCall = "MyBase.New("
        End Select
    End Function

    ''' <summary>
    ''' Option32 and Option16 return an empty string, just as unhandled flags do, so an empty result
    ''' does not tell those cases apart.
    ''' </summary>
    Friend Shared Function GetNamespaceKeyword(lang As ExecutionFlags) As String
        GetNamespaceKeyword = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetNamespaceKeyword = "Namespace"
            Case ExecutionFlags.Option4
                GetNamespaceKeyword = "namespace"
            Case ExecutionFlags.Option8
                GetNamespaceKeyword = "namespace"
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetNamespaceKeyword = "" ' No namespace in the old C++
        End Select
    End Function


    ''' <summary>
    ''' Uses the BaseKeyword and SuperKeyword constants for Option4 and Option8. Option32, Option16
    ''' and unhandled flags give an empty string.
    ''' </summary>
    Friend Shared Function GetBaseKeyword(lang As ExecutionFlags) As String
        GetBaseKeyword = ""
        Select Case lang
            Case ExecutionFlags.Option2
                GetBaseKeyword = "MyBase"
            Case ExecutionFlags.Option4
                GetBaseKeyword = BaseKeyword
            Case ExecutionFlags.Option8
                GetBaseKeyword = SuperKeyword
            Case ExecutionFlags.Option32, ExecutionFlags.Option16
                GetBaseKeyword = ""
        End Select
    End Function

    ''' <summary>
    ''' Switches on the member role rather than the flag, calls the keyword function for that role
    ''' and passes lang through. Roles other than the five listed give an empty string.
    ''' </summary>
    Friend Shared Function GetKindKeyword(lang As ExecutionFlags, member As AddInSupport.MemberRole) As String
        GetKindKeyword = ""
        Select Case member
            Case AddInSupport.MemberRole.PropertyGet
                GetKindKeyword = GetKeyword(lang)
            Case AddInSupport.MemberRole.PropertySet
                GetKindKeyword = SetKeyword(lang)
            Case AddInSupport.MemberRole.EventAdd
                GetKindKeyword = AddHandlerKeyword(lang)
            Case AddInSupport.MemberRole.EventRemove
                GetKindKeyword = RemoveHandlerKeyword(lang)
            Case AddInSupport.MemberRole.EventRaise
                GetKindKeyword = RaiseEventKeyword(lang)
        End Select
    End Function

    ''' <summary>
    ''' Maps a fully qualified type name such as "System.Int32" to the built-in keyword for the
    ''' flag. The match is exact and case-sensitive. An empty name, an unlisted type, or a flag
    ''' other than Option2, Option4 and Option8 gives an empty string. Example: "System.Boolean"
    ''' with Option8 gives "boolean".
    ''' </summary>
    Friend Shared Function GetTypeKeyword(dataTypeString As String, lang As ExecutionFlags) As String
        GetTypeKeyword = ""
        If dataTypeString = "" Then
            Exit Function
        End If
        Select Case dataTypeString
            Case "System.String"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "String"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "string"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "String"
                End Select
            Case "System.Int32"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Integer"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "int"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "int"
                End Select
            Case "System.Boolean"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Boolean"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "bool"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "boolean"
                End Select
            Case "System.DateTime"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Date"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "DateTime"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "Date"
                End Select
            Case "System.Byte"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Byte"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "byte"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "byte"
                End Select
            Case "System.Char"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Char"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "char"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "char"
                End Select
            Case "System.Decimal"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Decimal"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "decimal"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "decimal"
                End Select
            Case "System.Double"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Double"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "double"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "double"
                End Select
            Case "System.Single"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Single"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "float"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "float"
                End Select

            Case "System.Int64"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Long"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "long"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "long"
                End Select
            Case "System.Int16"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Short"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "short"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = "short"
                End Select
            Case "System.UInt16"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "UShort"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "ushort"
                    Case ExecutionFlags.Option8
                        ' Option8 has no keyword for the unsigned types, for SByte or for Object.
                        ' Its empty result cannot be told apart from that of an unlisted type.
                        GetTypeKeyword = ""
                End Select

            Case "System.UInt32"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "UInteger"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "uint"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = ""
                End Select
            Case "System.UInt64"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "ULong"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "ulong"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = ""
                End Select
            Case "System.SByte"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "SByte"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "sbyte"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = ""
                End Select
            Case "System.Object"
                Select Case lang
                    Case ExecutionFlags.Option2
                        GetTypeKeyword = "Object"
                    Case ExecutionFlags.Option4
                        GetTypeKeyword = "object"
                    Case ExecutionFlags.Option8
                        GetTypeKeyword = ""
                End Select
        End Select
    End Function

#End Region


    ''' <summary>
    ''' Matches the project kind string exactly, including the braces and letter case. Any other
    ''' string gives ExecutionFlags.None.
    ''' </summary>
    Friend Shared Function GetLanguageFromGuid(projectKind As String) As ExecutionFlags
        GetLanguageFromGuid = ExecutionFlags.None
        Select Case projectKind
            Case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}"   ' VB.NET
                GetLanguageFromGuid = ExecutionFlags.Option2
            Case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}"   ' C#
                GetLanguageFromGuid = ExecutionFlags.Option4
            Case "{E6FDF8BF-F3D1-11D4-8576-0002A516ECE8}"   ' J#
                GetLanguageFromGuid = ExecutionFlags.Option8
            Case "{B5E9BD32-6D3E-4B5D-925E-8A43B79820B4}"  ' VC++
                GetLanguageFromGuid = ExecutionFlags.Option16
            Case "{B5E9BD36-6D3E-4B5D-925E-8A43B79820B4}"
                GetLanguageFromGuid = ExecutionFlags.Option32
            Case "{B5E9BD35-6D3E-4B5D-925E-8A43B79820B4}"
                GetLanguageFromGuid = ExecutionFlags.Option64
        End Select
    End Function

    ''' <summary>
    ''' Finds the glyph through the overload that takes the element's language, kind, access level
    ''' and member kind. If that gives Unknown, or element is Nothing, the failure goes to
    ''' ShowException with the element's full name, which is empty when element is Nothing, and
    ''' Unknown is still returned.
    ''' </summary>
    Friend Shared Function GetImageIndex(applicationObject As AddInHost, element As CodeModelItem) As AddInSupport.GlyphKind
        GetImageIndex = AddInSupport.GlyphKind.Unknown
        If Not element Is Nothing Then
            GetImageIndex = GetImageIndex(applicationObject, element.GetLanguage(), element.GetKind(), element.GetAccessLevel(), element.GetMemberKind())
        End If
        If GetImageIndex = AddInSupport.GlyphKind.Unknown Then
            Dim elementName As String = ""
            If Not element Is Nothing Then elementName = element.FullName()
            ' The exception is handed to ShowException rather than thrown.
            applicationObject.ShowException(New ApplicationException("ImageIndex not returned for code element " & elementName), "")
        End If
    End Function

    Private Const CloseBracketAlt As String = "]"

End Class
