Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The predefined variables of the template language ($P[Name]) and their expansion.
''' </summary>
Partial Class AddInHost

    ''' <summary>
    ''' Cache of the predefined variables; it stays Nothing until Placeholders is first read, and it
    ''' is then reused by every expansion.
    ''' </summary>
    Private _placeholders As Dictionary(Of Definitions.ExpressionItemId, DocumentState)

    ''' <summary>
    ''' Every predefined variable, by id.
    ''' </summary>
    Friend ReadOnly Property Placeholders() As Dictionary(Of Definitions.ExpressionItemId, DocumentState)
        Get
            ' The table is built on the first read only, so every later Placeholders(id) lookup
            ' returns the same DocumentState objects.
            If _placeholders Is Nothing Then
                Dim table As New Dictionary(Of Definitions.ExpressionItemId, DocumentState)
                ' The table gets one entry per ExpressionItemId member, so a lookup by any defined
                ' id finds an entry.
                For Each id As Definitions.ExpressionItemId In [Enum].GetValues(GetType(Definitions.ExpressionItemId))
                    ' v is the caret position after insertion.
                    Dim name As String = If(id = Definitions.ExpressionItemId.v, "Cursor", id.ToString())
                    ' "ClassCanonicalName" is described as "Class canonical name".
                    Dim description As String = Regex.Replace(name, "(?<=[a-z])(?=[A-Z])", " ")
                    ' Example: "ClassCanonicalName" becomes "Class Canonical Name" after the
                    ' regex, and then "Class canonical name"; "Cursor" stays "Cursor". The first
                    ' letter keeps its case and all the others are lowered.
                    description = description.Substring(0, 1) & description.Substring(1).ToLowerInvariant()
                    ' The variable's Name is the marker-wrapped text, for instance PStartMarker &
                    ' "ClassName" & PEndMarker. The replace methods below search for exactly this
                    ' string.
                    table.Add(id, New DocumentState(id, AppConstants.PStartMarker & name & AppConstants.PEndMarker, description, "", GetPlaceholderLevel(id)))
                Next
                ' The field is assigned only after the loop completes, so an exception inside the
                ' loop leaves the cache Nothing and the next read builds the table again.
                _placeholders = table
            End If
            Return _placeholders
        End Get
    End Property

    ''' <summary>
    ''' The ids fall into three listed groups returning e, f and g, with Ide for the rest. The table
    ''' stores the result as each variable's level.
    ''' </summary>
    Private Shared Function GetPlaceholderLevel(ByVal id As Definitions.ExpressionItemId) As Definitions.DeclarationKind2
        Select Case id
            Case Definitions.ExpressionItemId.ClassName, Definitions.ExpressionItemId.ClassCanonicalName, Definitions.ExpressionItemId.CollectionClassName, _
                 Definitions.ExpressionItemId.EnumItemName, Definitions.ExpressionItemId.EnumItemValue
                Return Definitions.DeclarationKind2.e
            Case Definitions.ExpressionItemId.FunctionName, Definitions.ExpressionItemId.ProcedureName, Definitions.ExpressionItemId.MemberName, _
                 Definitions.ExpressionItemId.MemberNameNoPrefix, Definitions.ExpressionItemId.MemberNameNoPrefixWithCapitalLetter, Definitions.ExpressionItemId.MemberType, _
                 Definitions.ExpressionItemId.FunctionReturnType, Definitions.ExpressionItemId.PropertyName, Definitions.ExpressionItemId.PropertyNameLower, _
                 Definitions.ExpressionItemId.PropertyType, Definitions.ExpressionItemId.DefaultReturnValue, Definitions.ExpressionItemId.CollectionMethodName, _
                 Definitions.ExpressionItemId.EventName, Definitions.ExpressionItemId.EventParentName, Definitions.ExpressionItemId.CalledSub, _
                 Definitions.ExpressionItemId.MethodBody
                Return Definitions.DeclarationKind2.f
            Case Definitions.ExpressionItemId.FunctionParameterName, Definitions.ExpressionItemId.FunctionParameterType, Definitions.ExpressionItemId.FunctionParameterDataTypeArgument, _
                 Definitions.ExpressionItemId.FunctionParameterDataTypeValue, Definitions.ExpressionItemId.PropertyArgument, Definitions.ExpressionItemId.PropertyArgumentDataType, _
                 Definitions.ExpressionItemId.PropertyArgumentDataTypeArgument, Definitions.ExpressionItemId.PropertyDataTypeArgument, Definitions.ExpressionItemId.PropertyDataTypeValue, _
                 Definitions.ExpressionItemId.EventArgumentName, Definitions.ExpressionItemId.EventArgumentDataType, Definitions.ExpressionItemId.EventArgumentDataTypeValue, _
                 Definitions.ExpressionItemId.CalledArgumentName, Definitions.ExpressionItemId.CalledArgumentDataType, Definitions.ExpressionItemId.CalledArgumentDataTypeValue, _
                 Definitions.ExpressionItemId.MemberDataTypeArgument, Definitions.ExpressionItemId.MemberDataTypeValue, Definitions.ExpressionItemId.ControlAsParameter, _
                 Definitions.ExpressionItemId.ControlIndex, Definitions.ExpressionItemId.HandlesEventCode, Definitions.ExpressionItemId.AddHandlerEventCode, _
                 Definitions.ExpressionItemId.RemoveHandlerEventCode, Definitions.ExpressionItemId.RaiseEventCode, Definitions.ExpressionItemId.WithEventsEventCode
                Return Definitions.DeclarationKind2.g
            Case Else
                ' Every id not listed above lands here, including the GUID, file, initials and
                ' cursor ids.
                Return Definitions.DeclarationKind2.Ide
        End Select
    End Function

    ''' <summary>
    ''' Replaces one variable in text; in Regex mode the value is escaped for a pattern.
    ''' </summary>
    Friend Function ReplacePlaceholder(ByVal text As String, ByVal id As Definitions.ExpressionItemId, ByVal value As String, ByVal mode As Definitions.ExpansionMode) As String
        ' Nothing text is returned as it is. A Nothing value counts as "", so the variable is
        ' simply removed.
        If text Is Nothing Then Return text
        If value Is Nothing Then value = ""
        If mode = Definitions.ExpansionMode.Regex Then
            ' Example: in Regex mode the value "a.b" is inserted as "a\.b", so it matches the
            ' literal dot when the text is later used as a pattern.
            value = Regex.Escape(value)
        End If
        ' String.Replace compares ordinally and replaces every occurrence of the variable, not
        ' only the first.
        Return text.Replace(Placeholders(id).Name, value)
    End Function

    ''' <summary>
    ''' Expands the variables of text from a project item and the code element at hand (either may
    ''' be Nothing). Variables without a value there stay as written.
    ''' </summary>
    Friend Function ExpandVariables(ByVal text As String, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal mode As Definitions.ExpansionMode) As String
        ' Expansion runs in two passes: first the SOLUTION_ variables, then the marker-wrapped
        ' predefined variables.
        Dim result As String = text
        ' The solution's variables of a documentation folder location, as its options page's example writes them.
        If result IsNot Nothing AndAlso result.Contains("SOLUTION_") AndAlso SolutionManager IsNot Nothing Then
            ' The solution path is looked up only when the text mentions "SOLUTION_". An empty
            ' path leaves these variables as written.
            Dim solutionPath As String = SolutionManager.GetSolutionPath(Definitions.NameKind.b, Definitions.FileOptions.a)
            If solutionPath <> "" Then
                ' Example: for the solution C:\Work\App.sln, SOLUTION_NAME gives "App" and the
                ' literal "$P(SOLUTION_FOLDER)" gives "C:\Work".
                result = result.Replace(AppConstants.PStartMarker & "SOLUTION_NAME" & AppConstants.PEndMarker, Path.GetFileNameWithoutExtension(solutionPath)).Replace("$P(SOLUTION_FOLDER)", Path.GetDirectoryName(solutionPath))
            End If
        End If
        ' Without any start marker in the text there is nothing left to expand, and the loop is
        ' skipped.
        If result IsNot Nothing AndAlso result.IndexOf(AppConstants.PStartMarker, StringComparison.Ordinal) >= 0 Then
            ' One GUID per expansion, so all the GUID variables of a template agree.
            Dim newGuid As Guid = Guid.NewGuid()
            ' Each variable is first sought by ordinal search, so a value is computed only for
            ' variables that actually appear in the text.
            For Each placeholder As DocumentState In Placeholders.Values
                If result.IndexOf(placeholder.Name, StringComparison.Ordinal) >= 0 Then
                    ' GetPlaceholderValue returns Nothing when the item or element cannot supply
                    ' the value. The variable is then left in the text unchanged.
                    Dim value As String = GetPlaceholderValue(placeholder, item, element, newGuid)
                    If value IsNot Nothing Then
                        result = ReplacePlaceholder(result, placeholder.Type, value, mode)
                    End If
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Expands the variables of a naming rule from the names of the reviewed item: ControlName the
    ''' control name, ControlTypeName its type name, Prefix the tags, TypeName the type name, BaseTypeName the base type
    ''' name, ClassName the name of the parent.
    ''' </summary>
    Friend Function ExpandVariables(ByVal text As String, ByVal record As ParsedRecord, ByVal escape As AddInSupport.EscapeMode) As String
        ' A Nothing text or record returns the text unexpanded.
        Dim result As String = text
        If result Is Nothing OrElse record Is Nothing Then Return result
        ' Several ids share one source: the three prefix ids all take record.Prefix, and
        ' BaseTypeName and InterfaceName both take record.BaseTypeName.
        Dim values As New Dictionary(Of Definitions.ExpressionItemId, String)
        values.Add(Definitions.ExpressionItemId.ControlName, record.ControlName)
        values.Add(Definitions.ExpressionItemId.ControlTypeName, record.ControlTypeName)
        values.Add(Definitions.ExpressionItemId.ControlPrefix, record.Prefix)
        values.Add(Definitions.ExpressionItemId.TypePrefix, record.Prefix)
        values.Add(Definitions.ExpressionItemId.VariablePrefix, record.Prefix)
        values.Add(Definitions.ExpressionItemId.TypeName, record.TypeName)
        ' Example: the TypeName "Customer" gives "customer" for the camel-case variable.
        values.Add(Definitions.ExpressionItemId.TypeNameCamelCase, LowerFirst(record.TypeName))
        values.Add(Definitions.ExpressionItemId.BaseTypeName, record.BaseTypeName)
        values.Add(Definitions.ExpressionItemId.InterfaceName, record.BaseTypeName)
        values.Add(Definitions.ExpressionItemId.ClassName, record.ClassName)
        For Each pair As KeyValuePair(Of Definitions.ExpressionItemId, String) In values
            ' A Nothing field of the record becomes "", which removes its variable from the text.
            Dim value As String = If(pair.Value, "")
            ' Escape and Regex both escape the value. Unescape turns "\." back into "." and throws
            ' ArgumentException for a malformed escape such as a trailing backslash. Any other
            ' mode inserts the value unchanged.
            Select Case escape
                Case AddInSupport.EscapeMode.Escape, AddInSupport.EscapeMode.Regex
                    value = Regex.Escape(value)
                Case AddInSupport.EscapeMode.Unescape
                    value = Regex.Unescape(value)
            End Select
            result = result.Replace(Placeholders(pair.Key).Name, value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Puts the text that was selected where the template has its method body variable.
    ''' </summary>
    Friend Function ExpandSelection(ByVal code As String, ByVal selectedText As String, ByVal language As ExecutionFlags) As String
        ' Nothing code is returned as Nothing.
        Dim result As String = code
        If result IsNot Nothing Then
            ' Only trailing line breaks are trimmed. Example: a selection "x = 1" followed by CR
            ' LF goes in as "x = 1", so the template's own line break follows it rather than an
            ' extra one.
            Dim body As String = If(selectedText, "").TrimEnd(ControlChars.Cr, ControlChars.Lf)
            result = result.Replace(Placeholders(Definitions.ExpressionItemId.MethodBody).Name, body)
            ' The not-implemented variable is filled here as well, in the syntax of the given
            ' language.
            result = result.Replace(Placeholders(Definitions.ExpressionItemId.NotImplementedStatement).Name, NotImplementedStatement(language))
        End If
        Return result
    End Function

    ''' <summary>
    ''' True when the text has more than one line.
    ''' </summary>
    Friend Function IsMultiLine(ByVal text As String) As Boolean
        ' A single CR or LF anywhere counts, so one line that ends with a line break also returns
        ' True. Nothing returns False.
        Return text IsNot Nothing AndAlso text.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) >= 0
    End Function

    Private Shared Function NotImplementedStatement(ByVal language As ExecutionFlags) As String
        ' Only Option4 gets the C# statement; every other value, including None, gets the Visual
        ' Basic form.
        If language = ExecutionFlags.Option4 Then
            Return "throw new NotImplementedException();"
        End If
        Return "Throw New NotImplementedException()"
    End Function

    Private Shared Function LowerFirst(ByVal text As String) As String
        ' Nothing and "" both give "", so the indexing below never sees an empty string.
        If text Is Nothing OrElse text = "" Then Return ""
        ' Example: "Customer" gives "customer"; only the first character changes.
        Return Char.ToLowerInvariant(text(0)) & text.Substring(1)
    End Function

    ''' <summary>
    ''' These five kinds count as types; every other kind is treated as a member when an element is
    ''' split into its type and member.
    ''' </summary>
    Private Shared Function IsTypeKind(ByVal kind As AddInSupport.DeclarationKind) As Boolean
        Select Case kind
            Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Structure, _
                 AddInSupport.DeclarationKind.Interface, AddInSupport.DeclarationKind.Enum
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The value of one variable, or Nothing when the context does not give it.
    ''' </summary>
    Private Function GetPlaceholderValue(ByVal placeholder As DocumentState, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal newGuid As Guid) As String
        ' The walk goes up the parents until it reaches a type. A method inside class Order gives
        ' Order, a type element gives itself, and an element with no type above it gives Nothing.
        Dim typeElement As CodeModelItem = element
        Do While typeElement IsNot Nothing AndAlso Not IsTypeKind(typeElement.GetKind())
            typeElement = typeElement.GetParent()
        Loop
        Dim member As CodeModelItem = Nothing
        ' member stays Nothing when the element is itself a type, so a class element supplies no
        ' member values.
        If element IsNot Nothing AndAlso Not IsTypeKind(element.GetKind()) Then member = element
        Dim language As ExecutionFlags = ExecutionFlags.None
        ' Without a project item the language stays None, which selects the Visual Basic forms
        ' below.
        If item IsNot Nothing Then language = item.Language

        Select Case placeholder.Type
            Case Definitions.ExpressionItemId.Initials
                ' Initials come from the placeholder's own stored value, not from the item or the
                ' element.
                Return placeholder.GetValue()
            Case Definitions.ExpressionItemId.GuidValue, Definitions.ExpressionItemId.GuidDashedValue
                ' All GUID forms use the caller's newGuid and are uppercased. "D" writes 32 hex
                ' digits with four dashes, "N" writes them without dashes, and "B" writes the
                ' dashed form in braces.
                Return newGuid.ToString("D").ToUpperInvariant()
            Case Definitions.ExpressionItemId.GuidNoDash
                Return newGuid.ToString("N").ToUpperInvariant()
            Case Definitions.ExpressionItemId.GuidBraces, Definitions.ExpressionItemId.GuidRegistryFormat
                Return newGuid.ToString("B").ToUpperInvariant()
            Case Definitions.ExpressionItemId.NotImplementedStatement
                Return NotImplementedStatement(language)
            Case Definitions.ExpressionItemId.ProjectItemName
                ' When the If fails, control leaves the Select and reaches Return Nothing, so the
                ' variable is left as written. The same holds for every guarded case below.
                If item IsNot Nothing Then Return item.Name
            Case Definitions.ExpressionItemId.ModuleFullPath
                If item IsNot Nothing Then Return item.GetPath(Definitions.NameKind.FullPath)
            Case Definitions.ExpressionItemId.ModuleFolder
                If item IsNot Nothing Then Return Path.GetDirectoryName(item.GetPath(Definitions.NameKind.FullPath))
            Case Definitions.ExpressionItemId.ModuleName
                If item IsNot Nothing Then Return item.GetPath(Definitions.NameKind.FileName)
            Case Definitions.ExpressionItemId.ModuleNameNoExtension
                If item IsNot Nothing Then Return item.GetPath(Definitions.NameKind.CleanFileName)
            Case Definitions.ExpressionItemId.ClassName, Definitions.ExpressionItemId.InterfaceName
                ' ClassName and InterfaceName both give the enclosing type's short name.
                If typeElement IsNot Nothing Then Return typeElement.Name()
            Case Definitions.ExpressionItemId.ClassCanonicalName
                If typeElement IsNot Nothing Then Return typeElement.FullName()
            Case Definitions.ExpressionItemId.FunctionName, Definitions.ExpressionItemId.ProcedureName, Definitions.ExpressionItemId.MemberName, _
                 Definitions.ExpressionItemId.PropertyName, Definitions.ExpressionItemId.EventName
                If member IsNot Nothing Then Return member.Name()
            Case Definitions.ExpressionItemId.PropertyNameLower
                If member IsNot Nothing Then Return LowerFirst(member.Name())
            Case Definitions.ExpressionItemId.MemberNameNoPrefix, Definitions.ExpressionItemId.MemberNameNoPrefixWithCapitalLetter
                If member IsNot Nothing Then
                    Dim name As String = member.Name()
                    ' Only one prefix is stripped, with "m_" tested first. Example: "m_count" and
                    ' "_count" both give "count", and the capital-letter id turns that into
                    ' "Count".
                    If name.StartsWith("m_") Then
                        name = name.Substring(2)
                    ElseIf name.StartsWith("_") Then
                        name = name.Substring(1)
                    End If
                    ' A name that was exactly "m_" or "_" is now "", and capitalizing it is
                    ' skipped.
                    If placeholder.Type = Definitions.ExpressionItemId.MemberNameNoPrefixWithCapitalLetter AndAlso name <> "" Then
                        name = Char.ToUpperInvariant(name(0)) & name.Substring(1)
                    End If
                    Return name
                End If
            Case Definitions.ExpressionItemId.FunctionReturnType, Definitions.ExpressionItemId.PropertyType, Definitions.ExpressionItemId.MemberType
                If member IsNot Nothing Then Return member.GetTypeSignature()
            Case Definitions.ExpressionItemId.FunctionParameterName, Definitions.ExpressionItemId.PropertyArgument, Definitions.ExpressionItemId.EventArgumentName, Definitions.ExpressionItemId.CalledArgumentName
                ' Parameter names are joined with ", ", so (a, b) gives "a, b". A member whose
                ' Parameters is Nothing gives "" instead of Nothing.
                If member IsNot Nothing Then Return String.Join(", ", If(member.Parameters(), New List(Of CodeModelItem)).Select(Function(parameter) parameter.Name()))
            Case Definitions.ExpressionItemId.FunctionParameterType, Definitions.ExpressionItemId.PropertyArgumentDataType, Definitions.ExpressionItemId.EventArgumentDataType, Definitions.ExpressionItemId.CalledArgumentDataType
                If member IsNot Nothing Then Return String.Join(", ", If(member.Parameters(), New List(Of CodeModelItem)).Select(Function(parameter) parameter.GetTypeSignature()))
            Case Definitions.ExpressionItemId.DefaultReturnValue
                If member IsNot Nothing Then
                    ' A "void" signature in any case gives "". C# gives "default(T)" using the
                    ' member's type signature, and every other language gets "Nothing".
                    If String.Equals(member.GetTypeSignature(), "void", StringComparison.OrdinalIgnoreCase) Then Return ""
                    If language = ExecutionFlags.Option4 Then Return "default(" & member.GetTypeSignature() & ")"
                    Return "Nothing"
                End If
        End Select
        ' This is reached by ids not handled above and by handled ids whose context is missing.
        ' Nothing tells ExpandVariables to leave the variable unexpanded.
        Return Nothing
    End Function

End Class
