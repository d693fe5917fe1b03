Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Dialog of the refactoring commands. With a target field (NewMethodSettings._targetRange) it
''' converts the field to a property, renaming the field by the new method assistant options;
''' otherwise it is the new method assistant and adds a method or property to the type at the
''' caret. The code is written in the language of the document when the dialog is accepted.
''' </summary>
Friend Class RefactorDialog
    Inherits Form

    Private Const KindMethod As Integer = 0
    Private Const KindFunction As Integer = 1
    Private Const KindProperty As Integer = 2

    ''' <summary>
    ''' Access choices, in the order of the access combo.
    ''' </summary>
    Private Shared ReadOnly AccessNames() As String = {"Public", "Friend", "Protected", "ProtectedFriend", "Private"}
    Private Shared ReadOnly AccessKinds() As AddInSupport.AccessLevel = {AddInSupport.AccessLevel.PublicAccess, AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedAccess, _
                                                                         AddInSupport.AccessLevel.ProtectedFriendAccess, AddInSupport.AccessLevel.PrivateAccess}

    Private _host As AddInHost
    Private _settings As NewMethodSettings
    Private _editorSettings As TextEditorSettings
    Private _language As ExecutionFlags
    Private _options As NewMethodAssistantOptionsBase
    Private _convertField As Boolean
    Private _fieldType As String = ""
    ' The converted field's declaration lines as written, before and after its name.
    Private _declarationHead As String = ""
    Private _declarationTail As String = ""
    ' The resolvers of the projects, kept while the uses of a converted field are renamed.
    Private _resolvers As New Dictionary(Of String, SymbolResolver)

    Private WithEvents _nameBox As TextBox
    Private WithEvents _fieldNameBox As TextBox
    Private WithEvents _kindCombo As ComboBox
    Private WithEvents _accessCombo As ComboBox
    Private WithEvents _sharedCheck As CheckBox
    Private WithEvents _typeBox As TextBox
    Private WithEvents _parametersBox As TextBox
    Private _codeBox As TextBox
    Private WithEvents _okButton As Button
    Private _cancelButton As Button

    ''' <summary>
    ''' Shows the dialog; on OK the code is changed and name receives the name of the new member.
    ''' </summary>
    Friend Function Display(ByVal host As AddInHost, ByVal settings As NewMethodSettings, ByVal editorSettings As TextEditorSettings, ByVal caption As String, ByRef name As String) As DialogResult
        _host = host
        _settings = settings
        _editorSettings = editorSettings
        _language = settings._document.GetProjectKind()
        _options = FieldRefactorCommand.GetLanguageOptions(host, _language)
        _convertField = settings._targetRange IsNot Nothing

        BuildControls(caption)

        Dim suggested As String = settings._selectedText
        If suggested = "" Then suggested = name
        _nameBox.Text = suggested
        _sharedCheck.Checked = (settings._visibility And Definitions.AccessFlags.Shared) <> 0
        If _convertField Then
            ' _returnKind holds the access the new property gets; the type is the field's.
            _fieldType = settings._targetRange.GetTypeSignature()
            _typeBox.Text = _fieldType
            _typeBox.ReadOnly = _fieldType <> ""
            _kindCombo.SelectedIndex = KindProperty
            _kindCombo.Enabled = False
            _parametersBox.Enabled = False
            _accessCombo.SelectedIndex = AccessIndex(settings._returnKind, 0)
            _fieldNameBox.Text = ComposeFieldName(suggested)
            ' A module's members are shared without saying so.
            If settings._sourceRange.GetKind() = AddInSupport.DeclarationKind.Module Then _sharedCheck.Checked = False
            ' The declaration keeps what it says but for the name, the access, which becomes private,
            ' and ReadOnly, so that the property's setter can assign the field.
            Dim first As EnvDTE.EditPoint = settings._targetRange.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
            first.StartOfLine()
            Dim header As EnvDTE.EditPoint = settings._targetRange.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
            Dim nameEnd As EnvDTE.EditPoint = settings._targetRange.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Name)
            Dim last As EnvDTE.EditPoint = settings._targetRange.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
            last.EndOfLine()
            _declarationHead = first.GetText(header) & AccessKeyword("Private") & " " & _
                Regex.Replace(header.GetText(settings._targetRange.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Name)), "\b(Public|Friend|Protected|Private|Internal|Dim|ReadOnly)\s+", "", RegexOptions.IgnoreCase)
            _declarationTail = nameEnd.GetText(last)
        Else
            Select Case settings._scope
                Case AddInSupport.MemberRole.Property
                    _kindCombo.SelectedIndex = KindProperty
                Case AddInSupport.MemberRole.Function
                    _kindCombo.SelectedIndex = KindFunction
                Case Else
                    _kindCombo.SelectedIndex = KindMethod
            End Select
            _accessCombo.SelectedIndex = AccessIndex(settings._returnKind, AccessNames.Length - 1)
            _typeBox.Text = settings._prefix
            _parametersBox.Text = settings._suffix
        End If
        UpdateState()

        Dim result As DialogResult = Me.ShowDialog()
        If result = DialogResult.OK Then
            name = _nameBox.Text.Trim()
            settings._name = name
            If Not _convertField Then
                ' Remembered by the command for its next run.
                settings._scope = If(_kindCombo.SelectedIndex = KindProperty, AddInSupport.MemberRole.Property, _
                                     If(_kindCombo.SelectedIndex = KindFunction, AddInSupport.MemberRole.Function, AddInSupport.MemberRole.Method))
                settings._returnKind = AccessKinds(_accessCombo.SelectedIndex)
                settings._visibility = If(_sharedCheck.Checked, Definitions.AccessFlags.Shared, Definitions.AccessFlags.Default)
                settings._prefix = _typeBox.Text.Trim()
                settings._suffix = _parametersBox.Text.Trim()
            End If
        End If
        Return result
    End Function

    Private Sub BuildControls(ByVal caption As String)
        Me.Text = StringHelpers.RemoveAccelerators(caption)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(520, 430)

        Dim explanation As New Label()
        explanation.Text = _host.GetString("TextNewMethodAssistantExplanation")
        explanation.SetBounds(12, 10, 496, 30)
        Me.Controls.Add(explanation)

        AddLabel(_host.GetString("TextName"), 48)
        _nameBox = New TextBox()
        _nameBox.SetBounds(150, 45, 358, 20)
        Me.Controls.Add(_nameBox)

        AddLabel(_host.GetString("TextField"), 76)
        _fieldNameBox = New TextBox()
        _fieldNameBox.SetBounds(150, 73, 358, 20)
        Me.Controls.Add(_fieldNameBox)

        AddLabel(_host.GetString("TextCodeElement"), 104)
        _kindCombo = NewCombo(150, 101, 170)
        If IsCSharp Then
            _kindCombo.Items.AddRange(New Object() {"void", _host.GetString("TextCodeElementKindMethod"), _host.GetString("TextCodeElementKindProperty")})
        Else
            _kindCombo.Items.AddRange(New Object() {"Sub", "Function", "Property"})
        End If
        _accessCombo = NewCombo(328, 101, 180)
        For Each access As String In AccessNames
            _accessCombo.Items.Add(AccessKeyword(access))
        Next

        _sharedCheck = New CheckBox()
        _sharedCheck.Text = If(IsCSharp, "static", "Shared")
        _sharedCheck.SetBounds(150, 128, 170, 20)
        Me.Controls.Add(_sharedCheck)

        AddLabel(_host.GetString("TextTypeName"), 158)
        _typeBox = New TextBox()
        _typeBox.SetBounds(150, 155, 358, 20)
        Me.Controls.Add(_typeBox)

        AddLabel(_host.GetString("TextCodeElementKindParameters"), 186)
        _parametersBox = New TextBox()
        _parametersBox.SetBounds(150, 183, 358, 20)
        Me.Controls.Add(_parametersBox)

        _codeBox = New TextBox()
        _codeBox.Multiline = True
        _codeBox.ReadOnly = True
        _codeBox.WordWrap = False
        _codeBox.ScrollBars = ScrollBars.Both
        _codeBox.Font = New Font(FontFamily.GenericMonospace, 8.25!)
        _codeBox.SetBounds(12, 214, 496, 172)
        _codeBox.TabStop = False
        Me.Controls.Add(_codeBox)

        _okButton = New Button()
        _okButton.Text = _host.GetString("TextOK")
        _okButton.SetBounds(352, 396, 75, 23)
        Me.Controls.Add(_okButton)
        _cancelButton = New Button()
        _cancelButton.Text = _host.GetString("TextCancel")
        _cancelButton.DialogResult = DialogResult.Cancel
        _cancelButton.SetBounds(433, 396, 75, 23)
        Me.Controls.Add(_cancelButton)
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
    End Sub

    Private Sub AddLabel(ByVal text As String, ByVal y As Integer)
        Dim label As New Label()
        label.Text = text
        label.AutoEllipsis = True
        label.SetBounds(12, y, 134, 18)
        Me.Controls.Add(label)
    End Sub

    Private Function NewCombo(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer) As ComboBox
        Dim combo As New ComboBox()
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.SetBounds(x, y, width, 21)
        Me.Controls.Add(combo)
        Return combo
    End Function

    Private ReadOnly Property IsCSharp() As Boolean
        Get
            Return _language = ExecutionFlags.Option4
        End Get
    End Property

    Private ReadOnly Property IndentUnit() As String
        Get
            Return If(_editorSettings.InsertTabs, vbTab, New String(" "c, _editorSettings.IndentSize))
        End Get
    End Property

    ''' <summary>
    ''' Index in the access combo of an access level; defaultIndex for one without an access
    ''' (NotSet, Void).
    ''' </summary>
    Private Shared Function AccessIndex(ByVal access As AddInSupport.AccessLevel, ByVal defaultIndex As Integer) As Integer
        Dim result As Integer = Array.IndexOf(AccessKinds, access)
        If result < 0 Then result = defaultIndex
        Return result
    End Function

    Private Function AccessKeyword(ByVal access As String) As String
        If IsCSharp Then
            Select Case access
                Case "Friend"
                    Return "internal"
                Case "ProtectedFriend"
                    Return "protected internal"
                Case Else
                    Return access.ToLowerInvariant()
            End Select
        ElseIf access = "ProtectedFriend" Then
            Return "Protected Friend"
        End If
        Return access
    End Function

    ''' <summary>
    ''' The name of the field behind a property, from the field naming option (see
    ''' FieldRefactorCommand.BuildFieldName) and the type tag of the type.
    ''' </summary>
    Private Function ComposeFieldName(ByVal propertyName As String) As String
        Return FieldRefactorCommand.BuildFieldName(_host, _options.PropertyFieldPrefix, propertyName, TypeTag())
    End Function

    ''' <summary>
    ''' The type tag of the type in the type box, looked up by its full name as the options page does.
    ''' </summary>
    Private Function TypeTag() As String
        Dim typeName As String = _typeBox.Text.Trim()
        Dim fullName As String = ReflectionHelper.FindPrimitiveTypeFullName(typeName, _language)
        Return _host.OptionsManager.GetPage(Of TypeTagsEditor)().GetTypeTag(If(fullName <> "", fullName, typeName), _settings._placement, Nothing)
    End Function

    Private Sub Choice_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _nameBox.TextChanged, _fieldNameBox.TextChanged, _kindCombo.SelectedIndexChanged, _
            _accessCombo.SelectedIndexChanged, _sharedCheck.CheckedChanged, _typeBox.TextChanged, _parametersBox.TextChanged
        If _codeBox IsNot Nothing Then
            UpdateState()
        End If
    End Sub

    Private Sub NameBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _nameBox.TextChanged, _typeBox.TextChanged
        ' The field name follows the property name and type until the user edits the field name.
        If _fieldNameBox IsNot Nothing AndAlso Not _fieldNameBox.Focused AndAlso _kindCombo.SelectedIndex = KindProperty Then
            _fieldNameBox.Text = ComposeFieldName(_nameBox.Text.Trim())
        End If
    End Sub

    Private Sub UpdateState()
        Dim isProperty As Boolean = _kindCombo.SelectedIndex = KindProperty
        _fieldNameBox.Enabled = isProperty
        If isProperty AndAlso _fieldNameBox.Text = "" Then
            _fieldNameBox.Text = ComposeFieldName(_nameBox.Text.Trim())
        End If
        _typeBox.Enabled = _kindCombo.SelectedIndex <> KindMethod
        _parametersBox.Enabled = Not _convertField AndAlso Not isProperty
        _okButton.Enabled = IsIdentifier(_nameBox.Text.Trim()) AndAlso (Not isProperty OrElse IsIdentifier(_fieldNameBox.Text.Trim())) AndAlso _
                            (Not _typeBox.Enabled OrElse _typeBox.Text.Trim() <> "")
        _codeBox.Text = ComposeMember("")
    End Sub

    Private Shared Function IsIdentifier(ByVal text As String) As Boolean
        Return Regex.IsMatch(text, "^[A-Za-z_][A-Za-z0-9_]*$")
    End Function

    ''' <summary>
    ''' The declaration of the field behind a property, without indentation or line end; a
    ''' converted field's as written, under its new name.
    ''' </summary>
    Private Function ComposeFieldDeclaration(ByVal initializer As String) As String
        Dim fieldName As String = _fieldNameBox.Text.Trim()
        Dim typeName As String = _typeBox.Text.Trim()
        Dim result As String
        If _convertField Then
            result = (_declarationHead & fieldName & _declarationTail).TrimStart()
        ElseIf IsCSharp Then
            result = "private " & If(_sharedCheck.Checked, "static ", "") & typeName & " " & fieldName
            If initializer <> "" Then result &= " = " & initializer
            result &= ";"
        Else
            result = "Private " & If(_sharedCheck.Checked, "Shared ", "") & fieldName & " As " & typeName
            If initializer <> "" Then result &= " = " & initializer
        End If
        Return result
    End Function

    ''' <summary>
    ''' The new member (a property also with its field, placed as the options say), each line
    ''' starting with indent and ending with a line break.
    ''' </summary>
    Private Function ComposeMember(ByVal indent As String) As String
        Dim u As String = IndentUnit
        Dim name As String = _nameBox.Text.Trim()
        Dim typeName As String = _typeBox.Text.Trim()
        Dim access As String = AccessKeyword(AccessNames(Math.Max(_accessCombo.SelectedIndex, 0)))
        Dim isShared As Boolean = _sharedCheck.Checked
        Dim code As New StringBuilder()

        Select Case _kindCombo.SelectedIndex
            Case KindProperty
                Dim fieldName As String = _fieldNameBox.Text.Trim()
                Dim initializer As String = ""
                Dim field As String = indent & ComposeFieldDeclaration(initializer) & vbCrLf
                If _options.DeclareFieldAboveProperty Then code.Append(field & vbCrLf)
                If IsCSharp Then
                    code.Append(indent & access & If(isShared, " static ", " ") & typeName & " " & name & vbCrLf)
                    code.Append(indent & "{" & vbCrLf)
                    code.Append(indent & u & "get" & vbCrLf & indent & u & "{" & vbCrLf)
                    code.Append(indent & u & u & "return " & fieldName & ";" & vbCrLf)
                    code.Append(indent & u & "}" & vbCrLf)
                    code.Append(indent & u & "set" & vbCrLf & indent & u & "{" & vbCrLf)
                    code.Append(indent & u & u & fieldName & " = value;" & vbCrLf)
                    code.Append(indent & u & "}" & vbCrLf)
                    code.Append(indent & "}" & vbCrLf)
                Else
                    Dim valueName As String = _host.ApplyParameterNomenclature(_options.PropertyValueParameterName, name, TypeTag())
                    code.Append(indent & access & If(isShared, " Shared ", " ") & "Property " & name & "() As " & typeName & vbCrLf)
                    code.Append(indent & u & "Get" & vbCrLf)
                    code.Append(indent & u & u & "Return " & fieldName & vbCrLf)
                    code.Append(indent & u & "End Get" & vbCrLf)
                    code.Append(indent & u & "Set(ByVal " & valueName & " As " & typeName & ")" & vbCrLf)
                    code.Append(indent & u & u & fieldName & " = " & valueName & vbCrLf)
                    code.Append(indent & u & "End Set" & vbCrLf)
                    code.Append(indent & "End Property" & vbCrLf)
                End If
                If Not _options.DeclareFieldAboveProperty Then code.Append(vbCrLf & field)

            Case KindFunction
                Dim resultName As String = _host.ApplyLocalNomenclature(_options.ResultVariableName, name, TypeTag())
                If IsCSharp Then
                    code.Append(indent & access & If(isShared, " static ", " ") & typeName & " " & name & "(" & _parametersBox.Text.Trim() & ")" & vbCrLf)
                    code.Append(indent & "{" & vbCrLf)
                    code.Append(indent & u & typeName & " " & resultName & " = default(" & typeName & ");" & vbCrLf)
                    AppendBody(code, indent & u)
                    code.Append(indent & u & "return " & resultName & ";" & vbCrLf)
                    code.Append(indent & "}" & vbCrLf)
                Else
                    code.Append(indent & access & If(isShared, " Shared ", " ") & "Function " & name & "(" & _parametersBox.Text.Trim() & ") As " & typeName & vbCrLf)
                    code.Append(indent & u & "Dim " & resultName & " As " & typeName & " = Nothing" & vbCrLf)
                    AppendBody(code, indent & u)
                    code.Append(indent & u & "Return " & resultName & vbCrLf)
                    code.Append(indent & "End Function" & vbCrLf)
                End If

            Case Else
                If IsCSharp Then
                    code.Append(indent & access & If(isShared, " static ", " ") & "void " & name & "(" & _parametersBox.Text.Trim() & ")" & vbCrLf)
                    code.Append(indent & "{" & vbCrLf)
                    AppendBody(code, indent & u)
                    code.Append(indent & "}" & vbCrLf)
                Else
                    code.Append(indent & access & If(isShared, " Shared ", " ") & "Sub " & name & "(" & _parametersBox.Text.Trim() & ")" & vbCrLf)
                    AppendBody(code, indent & u)
                    code.Append(indent & "End Sub" & vbCrLf)
                End If
        End Select
        Return code.ToString()
    End Function

    ''' <summary>
    ''' The body template of the new method assistant, one empty line when there is none.
    ''' </summary>
    Private Sub AppendBody(ByVal code As StringBuilder, ByVal indent As String)
        Dim template As String = If(_settings._template, "")
        If template.Trim() = "" Then
            code.Append(vbCrLf)
        Else
            For Each line As String In template.Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
                code.Append(indent & line & vbCrLf)
            Next
        End If
    End Sub

    Private Shared Function LineIndent(ByVal point As EnvDTE.EditPoint) As String
        Dim text As String = point.GetLines(point.Line, point.Line + 1)
        Return Regex.Match(text, "^[ \t]*").Value
    End Function

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            If _convertField Then
                ConvertField()
            Else
                AddMember()
            End If
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the lines of the field declaration with the field, renamed, and its property.
    ''' The uses of a renamed field follow it (see RenameUses).
    ''' </summary>
    Private Sub ConvertField()
        Dim field As CodeModelItem = _settings._targetRange
        Dim oldName As String = field.Name(AddInSupport.AttributeNameKind.ShortName)
        Dim fieldName As String = _fieldNameBox.Text.Trim()
        Dim startPoint As EnvDTE.EditPoint = field.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        Dim endPoint As EnvDTE.EditPoint = field.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
        Dim indent As String = LineIndent(startPoint)

        Dim first As EnvDTE.EditPoint = startPoint.CreateEditPoint()
        first.StartOfLine()
        Dim last As EnvDTE.EditPoint = endPoint.CreateEditPoint()
        last.EndOfLine()
        Dim firstLine As Integer = first.Line

        If oldName <> fieldName AndAlso oldName <> _nameBox.Text.Trim() Then
            ' Before the new members are written: the uses in each part of the type take the
            ' field's new name; for a field that other types see, theirs in the solution take the
            ' property's.
            Dim items As List(Of ProjectItemWrapper) = field.GetContext().Project.GetProjectItemsFiltered(ExecutionFlags.Option1, ScopeFlags.Scope4, Definitions.AvailabilityKind.All, "", Definitions.FileOptions.None)
            For Each item As ProjectItemWrapper In items
                Dim part As CodeModelItem = item.FindCodeElement(_settings._sourceRange.FullName())
                If part IsNot Nothing Then RenameUses(part, oldName, fieldName)
            Next
            If field.GetAccessLevel() <> AddInSupport.AccessLevel.PrivateAccess Then
                For Each project As ProjectInfo In _host.SolutionManager.GetProjects(ExecutionFlags.Option1)
                    For Each element As CodeModelItem In project.ProjectCodeElements
                        RenameUses(element, oldName, _nameBox.Text.Trim())
                    Next
                Next
            End If
        End If
        first.ReplaceText(last, ComposeMember(indent).TrimEnd(ControlChars.Cr, ControlChars.Lf), 0)

        Dim selection As EnvDTE.TextSelection = _settings._document.GetTextSelection()
        If selection IsNot Nothing Then
            selection.MoveToLineAndOffset(firstLine, 1, False)
        End If
    End Sub

    ''' <summary>
    ''' Renames the whole-word uses of oldName in the code of element that name the field (see
    ''' NamesField), strings and comments left as they are.
    ''' </summary>
    Private Sub RenameUses(ByVal element As CodeModelItem, ByVal oldName As String, ByVal newName As String)
        Dim item As ProjectItemWrapper = element.GetContext()
        Dim findOptions As AddInSupport.FindOption = AddInSupport.FindOption.MatchWholeWord
        If item.Language = ExecutionFlags.Option4 Then findOptions = findOptions Or AddInSupport.FindOption.MatchCase
        Dim point As EnvDTE.EditPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        Dim limit As EnvDTE.EditPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
        Dim matchStart As EnvDTE.EditPoint = Nothing
        Dim ranges As EnvDTE.TextRanges = Nothing
        Dim found As Boolean
        Do While EditHelper.FindPatternInRange(_host, point, limit, oldName, findOptions, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, item.Language, matchStart, point, ranges, found) AndAlso found
            If NamesField(item, matchStart) Then matchStart.ReplaceText(point, newName, 0)
        Loop
    End Sub

    ''' <summary>
    ''' Whether the match at matchStart names the converted field: unqualified, within the field's
    ''' type or a type inheriting from it (anywhere, for a module's field); qualified, when the
    ''' qualifier, resolved as Method callers resolves a caller's qualifier (Me, this and MyClass
    ''' too), is of such a type.
    ''' </summary>
    Private Function NamesField(ByVal item As ProjectItemWrapper, ByVal matchStart As EnvDTE.EditPoint) As Boolean
        Dim typeElement As CodeModelItem = CodeModelItem.FindElementInDocument(_host, matchStart, Definitions.ErrorPolicy.Normal, Definitions.ElementKind.Whole, AddInSupport.SearchScope.All, _
            New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure, AddInSupport.DeclarationKind.Module})
        Dim qualifier As String = MethodCallersCommand.GetTextBefore(_host, matchStart)
        If qualifier.StartsWith(".") Then qualifier = LanguageSyntax.FindWithTarget(_host, item.Language, matchStart) & qualifier
        If qualifier = "" Then
            ' A type nested in the field's type sees the field too, and every type a module's.
            Do While typeElement IsNot Nothing AndAlso Not IsFieldType(typeElement)
                typeElement = typeElement.GetParent()
            Loop
            Return typeElement IsNot Nothing OrElse _settings._sourceRange.GetKind() = AddInSupport.DeclarationKind.Module
        End If
        Dim methodElement As CodeModelItem = CodeModelItem.FindElementInDocument(_host, matchStart, Definitions.ErrorPolicy.Normal, Definitions.ElementKind.Whole, AddInSupport.SearchScope.All, _
            New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Method})
        Dim symbol As ResolvedSymbol = SymbolResolver.GetOrCreateResolver(_host, _resolvers, item.Project).ResolveSymbol(qualifier.TrimEnd("."c), item, typeElement, methodElement, matchStart)
        Return symbol IsNot Nothing AndAlso IsFieldType(symbol.CodeItem)
    End Function

    ''' <summary>
    ''' Whether typeElement is the type of the converted field or inherits from it.
    ''' </summary>
    Private Function IsFieldType(ByVal typeElement As CodeModelItem) As Boolean
        Dim fieldType As String = _settings._sourceRange.FullName()
        Return typeElement IsNot Nothing AndAlso (typeElement.FullName() = fieldType OrElse typeElement.DerivesFrom(fieldType))
    End Function

    ''' <summary>
    ''' Adds the new member at the end of the type that holds the caret and puts the caret on it.
    ''' </summary>
    Private Sub AddMember()
        Dim typeEnd As EnvDTE.EditPoint = _settings._sourceRange.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
        Dim typeStart As EnvDTE.EditPoint = _settings._sourceRange.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        Dim indent As String = LineIndent(typeStart) & IndentUnit

        Dim insertPoint As EnvDTE.EditPoint = typeEnd.CreateEditPoint()
        Dim closing As String = ""
        If insertPoint.Line = _settings._sourceRange.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header).Line Then
            ' A type on one line (C#'s "class A { }"): the member goes before its closing brace.
            insertPoint.CharLeft(1)
            closing = LineIndent(typeStart)
        Else
            insertPoint.StartOfLine()
        End If
        Dim memberLine As Integer = insertPoint.Line + 1
        insertPoint.Insert(vbCrLf & ComposeMember(indent) & closing)

        Dim selection As EnvDTE.TextSelection = _settings._document.GetTextSelection()
        If selection IsNot Nothing Then
            selection.MoveToLineAndOffset(memberLine, indent.Length + 1, False)
        End If
    End Sub

    Private Sub RefactorDialog_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        HelpService.HandleHelpRequested(_host, HelpService.NewMethodPropertyAssistant, hlpevent)
    End Sub

End Class
