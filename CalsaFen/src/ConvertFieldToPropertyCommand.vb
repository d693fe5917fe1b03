' Turns the field declarations covered by the editor selection into properties, with one dialog
' per field. Execute settles the body style. ConvertFieldsToProperties then builds one settings
' object through CreateContext and collects the fields line by line with GetFields. For each field
' it refills that same object through InitializeSettings before PromptName shows the dialog.
' InitializeSettings draws on GetTypeInfo for the declared type, on GetPropertyName to strip the
' field naming pattern, and on GetAccessFlags for shared and shadows modifiers.
Imports EnvDTE
Imports System.Windows.Forms

''' <summary>
''' Convert field declaration to a property
''' </summary>
Friend Class ConvertFieldToPropertyCommand
    Inherits FieldRefactorCommand

    ''' <summary>
    ''' Body style for the generated property; SetTargetScope sets it, and Execute replaces it with
    ''' Default when the host run mode is Always.
    ''' </summary>
    Private _accessTypeArg As Definitions.BodyStyle

    Friend Sub New(ByVal app As AddInHost)
        MyBase.New(app, "ConvertFieldToProperty", 123, AddInSupport.CommandFlags2.None, "TextCommandConvertFieldToProperty")
    End Sub

    ''' <summary>
    ''' Initialize the command with parameters
    ''' </summary>
    Friend Sub SetTargetScope(ByVal accessType As Definitions.BodyStyle)
        _accessTypeArg = accessType
    End Sub

    ''' <summary>
    ''' Execute the command
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        ' Conversion type
        If Host.RunMode = Definitions.CommandDefinition.Always Then
            _accessTypeArg = Definitions.BodyStyle.Default
        End If

        Return ConvertFieldsToProperties()
    End Function

    ''' <summary>
    ''' Convert the selected fields to properties
    ''' </summary>
    ''' <returns>True if at least one field has been converted</returns>
    Private Function ConvertFieldsToProperties() As Boolean
        Dim res As Boolean = False

        ' Nothing here means there is no document, no selection start, or no enclosing class,
        ' module or structure, and the command returns False.
        Dim prework As NewMethodSettings = CreateContext(ExecutionFlags.Option2 Or ExecutionFlags.Option4)
        If Not prework Is Nothing Then
            prework._modifier = _accessTypeArg

            Dim listOfFields As List(Of CodeModelItem) = GetFields(prework._document)
            ' The list is empty when the first selected line has no field-like declaration or
            ' holds a constant; the user is told, and the start point is shown again.
            If listOfFields.Count = 0 Then
                Host.ShowMessage(Host.GetString("MsgFieldAsTypePatternNotFound"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                EditHelper.ShowPoint(prework._startPoint, Definitions.FieldState.Restore)
            Else
                ' First, set the initial selection back to the start of the field declaration
                EditHelper.SelectToPoint(Host, prework._document, prework._startPoint)

                Dim ix As Integer = 1
                ' Every field reuses the same settings object, so each pass overwrites what
                ' InitializeSettings sets. Cancelling a dialog ends the loop, and the remaining
                ' fields get no prompt. res stays True if an earlier dialog was accepted.
                For Each field As CodeModelItem In listOfFields

                    ' Initialize parameters
                    InitializeSettings(prework, field, _accessTypeArg, "")

                    ' Initialize user modifiable parameters
                    Dim text As String = Host.GetString("TextCommandConvertFieldToProperty")
                    ' With three fields the second dialog gets " (2/3)" appended to its caption; a
                    ' single field gets no counter.
                    If listOfFields.Count > 1 Then text = text & " (" & ix.ToString & "/" & listOfFields.Count.ToString & ")"

                    ' Show the form
                    If PromptName(prework, text, "") <> DialogResult.Cancel Then res = True Else Exit For

                    If Not res Then Exit For
                    ix += 1
                Next
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Get the field declarations in the selection
    ''' </summary>
    Private Function GetFields(ByVal document As DocumentWrapper) As List(Of CodeModelItem)
        Dim res As New List(Of CodeModelItem)
        Dim field As CodeModelItem
        Dim point As EditPoint
        Dim endPoint As EditPoint = Nothing
        Dim startPoint As EditPoint = Nothing

        ' Both points start as Nothing and are used only if the call filled both of them.
        EditHelper.GetSelectionBounds(Host, document, startPoint, endPoint)
        If startPoint IsNot Nothing AndAlso endPoint IsNot Nothing Then
            point = EditHelper.CreateEditPoint(Host, startPoint)
            If point IsNot Nothing Then
                ' The scan goes one line at a time from the selection start. It stops at a line
                ' with no matching declaration, at a constant, when the move to the next line
                ' start fails, or once the point reaches endPoint. Fields past such a stop are not
                ' collected.
                Do
                    ' Starting at the line's first non-blank lets the lookup find the declaration
                    ' on the line, wherever the selection began.
                    EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.StartOfLine)
                    EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.FirstNonBlank)
                    field = CodeModelItem.FindElementInDocument(Host, point, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Any, AddInSupport.SearchScope.Containing, _
                        New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Field, AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.Event, _
                                                        AddInSupport.DeclarationKind.ModuleConstant, AddInSupport.DeclarationKind.ModuleField, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.StructField})
                    If field Is Nothing Then
                        Exit Do
                    End If
                    ' Constants pass the search kinds above, so this check alone keeps them out;
                    ' meeting one ends the scan instead of skipping it.
                    If field.IsConstantVariable() Then
                        Exit Do
                    End If
                    res.Add(field)
                    If Not EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.NextLineStart) Then
                        Exit Do
                    End If
                Loop While EditHelper.ComparePoints(point, endPoint) < 0
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Initialize the settings of a field as property action
    ''' </summary>
    Private Sub InitializeSettings(ByVal prework As NewMethodSettings, ByVal field As CodeModelItem, ByVal accessTypeArg As Definitions.BodyStyle, ByVal template As String)
        Dim access As AddInSupport.AccessLevel
        Dim arrayKind As Definitions.ArrayKind = Nothing
        Dim flags As Definitions.AccessFlags
        Dim language As ExecutionFlags = prework._document.GetProjectKind()
        Dim nameSource As Definitions.NameSource = Nothing
        Dim options As NewMethodAssistantOptionsBase
        Dim tags As TypeTagsEditor = Host.OptionsManager.GetPage(Of TypeTagsEditor)()

        options = GetLanguageOptions(Host, language)
        Dim initializer As String
        Dim property_name As String
        Dim prefix As String = options.PropertyFieldPrefix()
        Dim typeName As String = Nothing
        Dim declaredType As String = Nothing

        ' GetTypeInfo must run first because GetPropertyName needs its nameSource and typeName to
        ' expand a type prefix in the pattern.
        GetTypeInfo(field, prefix, nameSource, declaredType, typeName, arrayKind)
        property_name = GetPropertyName(field, prefix, language, tags, nameSource, typeName)

        Dim fieldAccess As AddInSupport.AccessLevel = field.GetAccessLevel()
        ' Friend, Protected and Protected Friend fields keep their level on the property; a
        ' Private field, and any other level, gives a Public property.
        If fieldAccess = AddInSupport.AccessLevel.FriendAccess Then
            access = AddInSupport.AccessLevel.FriendAccess
        ElseIf fieldAccess = AddInSupport.AccessLevel.ProtectedAccess Then
            access = AddInSupport.AccessLevel.ProtectedAccess
        ElseIf fieldAccess = AddInSupport.AccessLevel.PrivateAccess Then
            access = AddInSupport.AccessLevel.PublicAccess
        ElseIf fieldAccess = AddInSupport.AccessLevel.ProtectedFriendAccess Then
            access = AddInSupport.AccessLevel.ProtectedFriendAccess
        Else
            access = AddInSupport.AccessLevel.PublicAccess
        End If

        flags = GetAccessFlags(field)
        initializer = field.GetInitializerText()

        ' The settings fields carry this command's data under other names: _prefix holds the
        ' declared type, _suffix the initializer text, _region the array kind, _visibility the
        ' shared and shadows flags, and _returnKind the property's access level.
        prework._targetRange = field
        prework._selectedText = property_name
        prework._scope = AddInSupport.MemberRole.Property
        prework._placement = nameSource
        prework._prefix = declaredType
        prework._suffix = initializer
        prework._region = arrayKind
        prework._visibility = flags
        prework._access = AddInSupport.ConversionMode.None
        prework._modifier = accessTypeArg
        prework._returnKind = access
        prework._template = template
    End Sub

    ''' <summary>
    ''' Guess the property name from the field name
    ''' </summary>
    Private Function GetPropertyName(ByVal field As CodeModelItem, ByVal prefix As String, ByVal language As ExecutionFlags, ByVal tags As TypeTagsEditor, _
                                     ByVal nameSource As Definitions.NameSource, ByVal typeName As String) As String
        Dim res As String = field.Name(AddInSupport.AttributeNameKind.ShortName)
        Dim marker As String
        Dim fieldPrefix As String = Nothing

        ' Only private fields are renamed; any other field keeps its short name as the property
        ' name.
        If field.GetAccessLevel() = AddInSupport.AccessLevel.PrivateAccess Then
            marker = Host.Placeholders()(Definitions.ExpressionItemId.PropertyName).Name
            ' The prefix to strip is the pattern text before the PropertyName marker, or else
            ' before the PropertyNameLower marker. With neither marker, fieldPrefix stays Nothing
            ' and the name is left unchanged.
            If prefix.Contains(marker) Then
                fieldPrefix = StringHelpers.TextBeforeFirst(prefix, marker, Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
            Else
                marker = Host.Placeholders()(Definitions.ExpressionItemId.PropertyNameLower).Name
                If prefix.Contains(marker) Then
                    fieldPrefix = StringHelpers.TextBeforeFirst(prefix, marker, Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                End If
            End If

            ' Example: if the text before the marker is "m", a field named mCount becomes Count.
            ' If the name does not start with the expanded prefix, a leading "_" or "m_" is
            ' stripped instead, so _count also gives Count. A pattern that begins with the marker
            ' gives an empty fieldPrefix and leaves the name as it is.
            If fieldPrefix <> "" Then
                marker = Host.Placeholders()(Definitions.ExpressionItemId.TypePrefix).Name
                If fieldPrefix.Contains(marker) Then
                    Dim tag As String = tags.GetTypeTag(typeName, nameSource, Nothing)
                    ' The type tag replaces the TypePrefix placeholder so the prefix can match the
                    ' real field name; if the result is empty, only the "_" and "m_" fallbacks
                    ' apply.
                    fieldPrefix = Host.ReplacePlaceholder(fieldPrefix, Definitions.ExpressionItemId.TypePrefix, tag, Definitions.ExpansionMode.None)
                End If

                If fieldPrefix <> "" AndAlso res.StartsWith(fieldPrefix) Then
                    res = res.Substring(fieldPrefix.Length)
                ElseIf res.StartsWith("_") Then
                    res = res.Substring(1)
                ElseIf res.StartsWith("m_") Then
                    res = res.Substring(2)
                End If

                res = StringHelpers.ChangeFirstLetterCase(res, AddInSupport.CaseMode.Upper)
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Get the type information of the field
    ''' </summary>
    Private Sub GetTypeInfo(ByVal field As CodeModelItem, ByVal prefix As String, ByRef nameSource As Definitions.NameSource, ByRef declaredType As String, _
                            ByRef typeName As String, ByRef arrayKind As Definitions.ArrayKind)
        ' nameSource stays Unknown and typeName stays empty unless the type is primitive or is
        ' resolved for a type prefix.
        nameSource = Definitions.NameSource.Unknown
        declaredType = field.GetTypeSignature()

        Dim symbol As ResolvedSymbol
        ' The signature is cut at the language's opening bracket so that array bounds drop out. If
        ' that bracket is "(", "Integer()" becomes "Integer"; a signature with no bracket is kept
        ' whole.
        Dim bracket As String = LanguageSyntax.GetOpenBracket(field.GetLanguage())
        If bracket <> "" Then
            declaredType = StringHelpers.TextBeforeFirst(declaredType, bracket, Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
        End If

        typeName = ""
        arrayKind = field.GetArrayKind()

        ' Primitive types are looked up first. The symbol is resolved only when the type is not
        ' primitive and the naming pattern uses a TypePrefix placeholder, because typeName serves
        ' only to pick a type tag.
        Dim fullName As String = ReflectionHelper.FindPrimitiveTypeFullName(declaredType, field.GetLanguage())
        If fullName <> "" Then
            nameSource = Definitions.NameSource.Primitive
            typeName = fullName
        Else
            Dim marker As String = Host.Placeholders()(Definitions.ExpressionItemId.TypePrefix).Name
            If prefix.Contains(marker) Then
                symbol = field.ResolveTypeSymbol(ResolverCache(), Definitions.DeclarationRole.Type)
                If symbol IsNot Nothing Then
                    nameSource = symbol.Kind
                    typeName = symbol.FullName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get the access flags of the field
    ''' </summary>
    Private Function GetAccessFlags(ByVal field As CodeModelItem) As Definitions.AccessFlags
        ' The result starts with no flags; Shared and Shadows each add their own bit.
        Dim res As Definitions.AccessFlags

        If field.IsSharedMember() Then
            res = res Or Definitions.AccessFlags.Shared
        End If
        If field.IsShadows() Then
            res = res Or Definitions.AccessFlags.WithAttribute
        End If

        Return res
    End Function

End Class
