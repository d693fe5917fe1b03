''' <summary>
''' A modal dialog that lets the user pick one item and hands back its text as a string. The item
''' can be a .NET or Visual Studio regular-expression token, a wildcard, a predefined placeholder
''' variable, or a user-defined variable. ShowInsertDialog stores its arguments in fields, hides the
''' variable-name controls unless the kind is UserDefinedVariable, and opens the form; the Load
''' handler then uses those fields to set captions, the help topic and the list contents. Activating
''' a row or pressing OK goes through SetExpression, which stores the text in _Result, sets
''' DialogResult to OK and closes; ShowInsertDialog copies _Result into its ByRef output only on OK.
''' In recording run mode, Load fills in or selects the entry given by the section argument and
''' clicks OK itself.
''' </summary>
Friend Class InsertExpressionForm

    ''' <summary>
    ''' Separator rows show this text in the description column and leave the value column empty, so
    ''' GetTextFromListItem returns "" for them and they are never inserted.
    ''' </summary>
    Private Const _Separator As String = "------------------------------------------"
    ''' <summary>
    ''' Column 0 holds the readable description; for user-defined variables it holds the bare
    ''' variable name, which SetWhatWeHaveToInsert copies into the name box.
    ''' </summary>
    Private Const _DescriptionColumnIndex As Integer = 0
    ''' <summary>
    ''' Column 1 holds the text the dialog returns; recording mode also matches _Section against
    ''' this column.
    ''' </summary>
    Private Const _ValueColumnIndex As Integer = 1

    ''' <summary>
    ''' Supplies localized strings, theming, help, placeholders and the open-form registry; it is
    ''' set only in ShowInsertDialog, so the form has to be opened through that method rather than
    ''' ShowDialog.
    ''' </summary>
    Private _Connect As AddInHost
    ''' <summary>
    ''' Declared WithEvents so that SetItemAt receives its ItemActivated event; it is created in
    ''' ShowInsertDialog and detached in the Closed handler.
    ''' </summary>
    Private WithEvents _PreviousUserDefinedVariablesManager As ListViewController

    ''' <summary>
    ''' Written only by SetExpression and read by ShowInsertDialog after the dialog returns OK.
    ''' </summary>
    Private _Result As String
    ''' <summary>
    ''' Help topic chosen by SetHlpFileName during Load; it stays Nothing for a kind that method
    ''' does not list.
    ''' </summary>
    Private _HelpFileName As String
    ''' <summary>
    ''' Decides the captions, list contents, help topic and how ButtonOK_Click builds the result.
    ''' </summary>
    Private _ExpressionType As Definitions.ExpressionKind
    ''' <summary>
    ''' Bit flags used only for Predefined_Variables; each set bit adds one group of placeholder
    ''' rows.
    ''' </summary>
    Private _VariableExpressionType As Definitions.ConditionFlags
    Private _PreviousUserDefinedVariables As List(Of String)
    ''' <summary>
    ''' In recording mode, this is either the name typed for a user-defined variable or the value to
    ''' preselect for the list kinds.
    ''' </summary>
    Private _Section As String

    ''' <summary>
    ''' Display the dialog.
    ''' </summary>
    ''' <param name="expressionType">If this parameter is not ExpressionKind.UserDefinedVariable, then the
    ''' textbox where the user enters the variable name is hidden.</param>
    Friend Function ShowInsertDialog(ByVal owner As System.Windows.Forms.IWin32Window, ByVal connect As AddInHost, _
                ByVal expressionType As Definitions.ExpressionKind, ByVal variableExpressionType As Definitions.ConditionFlags, _
                ByVal previousUserDefinedVariables As List(Of String), ByVal section As String, _
                ByRef result As String) As DialogResult

        _Section = section
        ' Clearing the output first means a cancelled dialog reports an empty string.
        result = ""

        ' The arguments are kept in fields because captions and rows are built later, in the Load
        ' handler, which runs inside ShowDialog.
        _Connect = connect
        _ExpressionType = expressionType
        _VariableExpressionType = variableExpressionType
        _PreviousUserDefinedVariables = previousUserDefinedVariables

        ' Only the user-defined kind takes a typed name; for the other kinds the name controls are
        ' hidden and the list expands into the freed space.
        If expressionType <> Definitions.ExpressionKind.UserDefinedVariable Then
            VariableLabel.Visible = False
            VariableNameBox.Visible = False
            PreviousVariablesLabel.Visible = False
            ' resize the listview to take the place in the form that was taken by the textbox
            ExpressionList.Top = ExplanationPanel.Bottom + 10
            ' The height runs from the list's new top to 10 pixels above OK. Example: a panel
            ' bottom of 80 gives a top of 90, and with OK at 400 the height is 400 - 10 - 90 =
            ' 300.
            ExpressionList.Height = OkButton.Top - 10 - ExpressionList.Top
        End If
        ' Wrapping ExpressionList here routes its ItemActivated event to SetItemAt for the life of
        ' the form.
        _PreviousUserDefinedVariablesManager = New ListViewController(_Connect, ExpressionList, Nothing)

        ' Sets the initial OK state before Load fills the list; the selection-change and
        ' text-change handlers update it afterwards.
        SetWhatWeHaveToInsert()

        ' Blocks until the form closes; Load, the list handlers and ButtonOK_Click all run inside
        ' this call.
        Dim r As DialogResult = MyBase.ShowDialog(owner)
        ' Only OK copies _Result out, so Cancel or closing the window leaves result as the empty
        ' string set above.
        If r = Windows.Forms.DialogResult.OK Then result = _Result

        Return r
    End Function

    Private Sub Form_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.HelpButtonClicked
        ' The title-bar help button and F1 (below) both open the topic chosen in SetHlpFileName,
        ' and the event args are passed on to HelpService.
        HelpService.HandleHelpCancel(_Connect, _HelpFileName, e)
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        HelpService.HandleHelpRequested(_Connect, _HelpFileName, hlpevent)
    End Sub

    ''' <summary>
    ''' Maps each of the five expression kinds to a help topic name; any other value leaves
    ''' _HelpFileName unchanged.
    ''' </summary>
    Private Sub SetHlpFileName(ByVal expressionType As Definitions.ExpressionKind)
        Select Case expressionType
            Case Definitions.ExpressionKind.Predefined_Variables
                _HelpFileName = "Predefined_Variables"
            Case Definitions.ExpressionKind.UserDefinedVariable
                _HelpFileName = "User_Defined_Variables"
            Case Definitions.ExpressionKind.RegularExpression_DotNet
                _HelpFileName = "Regular_Expressions_NET"
            Case Definitions.ExpressionKind.RegularExpression_VisualStudio
                _HelpFileName = "Regular_Expressions_Visual_Studio"
            Case Definitions.ExpressionKind.Wildcards
                _HelpFileName = "Wildcards"
        End Select
    End Sub

    Private Sub FormInsertExpression_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Reverses the dialog font applied by theming, both on the list and on the form itself.
        _Connect.ThemeManager.ResetDialogFont(ExpressionList)
        _Connect.ThemeManager.ResetDialogFont(Me)
    End Sub

    Private Sub FormInsertExpression_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The header layout and the theme are applied before any caption is set or any row is
            ' added.
            FormLayout.ApplyHeaderLayout(ExplanationPanel, FeaturePicture, ExplanationLabel)
            _Connect.ThemeManager.ThemeForm(Me)

            ' Prepare_ has to run before FillList: for Predefined_Variables it adds the third
            ' column, and AddLine writes a sample subitem only when that column exists.
            Prepare_(_ExpressionType)

            SetHlpFileName(_ExpressionType)

            ' The header picture comes from the theme's explanation-panel image list at a fixed
            ' index.
            FeaturePicture.Image = _Connect.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(37)

            FillList(_ExpressionType, _VariableExpressionType, _PreviousUserDefinedVariables)

            ' If the box held text, clearing it raises TextChanged, which for the user-defined
            ' kind disables OK.
            VariableNameBox.Text = ""

            ' Registered with the host while open; the Closed handler unregisters it.
            _Connect.RegisterOpenForm(Me)

            ' In recording mode the dialog answers itself from _Section and closes without user
            ' input.
            If _Connect.RunMode = Definitions.CommandDefinition.Recording Then
                Select Case _ExpressionType
                    Case Definitions.ExpressionKind.UserDefinedVariable
                        ' The recorded section is the bare name; ButtonOK_Click then wraps it as
                        ' $U[...].
                        VariableNameBox.Text = _Section
                        OkButton.PerformClick()
                    Case Definitions.ExpressionKind.RegularExpression_VisualStudio, Definitions.ExpressionKind.RegularExpression_DotNet, Definitions.ExpressionKind.Wildcards, Definitions.ExpressionKind.Predefined_Variables
                        Dim item As ListViewItem
                        For Each item In ExpressionList.Items
                            ' Matches the value column, not the localized description; if nothing
                            ' matches, the first row that FillList selected stays selected.
                            If item.SubItems(_ValueColumnIndex).Text = _Section Then
                                ListViewHelper.SelectAndFocus(item)
                                Exit For
                            End If
                        Next
                        OkButton.PerformClick()
                End Select
            End If
        Catch ex As Exception
            ' Any failure while preparing the form is reported through the host instead of
            ' escaping from ShowDialog.
            _Connect.ShowException(ex, "")
        End Try

    End Sub

    Private Sub FormInsertExpression_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Detaching the controller lets go of ExpressionList, and setting the WithEvents field to
        ' Nothing also unhooks SetItemAt.
        _PreviousUserDefinedVariablesManager.Detach()
        _PreviousUserDefinedVariablesManager = Nothing
        _Connect.UnregisterOpenForm(Me)
    End Sub

    ''' <summary>
    ''' Sets the window title, explanation, column headers and button captions from localized
    ''' strings, chosen by kind.
    ''' </summary>
    Private Sub Prepare_(ByVal expressionType As Definitions.ExpressionKind)

        Dim title As String = ""
        Dim explanation As String = ""

        Select Case expressionType
            Case Definitions.ExpressionKind.RegularExpression_DotNet
                ' One title resource takes the dialect name as an argument, and both
                ' regular-expression kinds share the same explanation.
                title = _Connect.GetString("TextInsertRegularExpression", ".NET")
                explanation = _Connect.GetString("TextInsertRegularExpressionExplanation")

            Case Definitions.ExpressionKind.RegularExpression_VisualStudio
                title = _Connect.GetString("TextInsertRegularExpression", "Visual Studio")
                explanation = _Connect.GetString("TextInsertRegularExpressionExplanation")

            Case Definitions.ExpressionKind.Wildcards
                title = _Connect.GetString("TextInsertWildCard")
                explanation = _Connect.GetString("TextInsertWildcardExplanation")

            Case Definitions.ExpressionKind.Predefined_Variables
                title = _Connect.GetString("TextInsertPredefinedVariable")
                explanation = _Connect.GetString("TextInsertPredefinedVariableExplanation")
                ' Only predefined variables get a third column, which carries each placeholder's
                ' sample.
                Me.ExpressionList.Columns.Add(_Connect.GetString("TextExample"))

            Case Definitions.ExpressionKind.UserDefinedVariable
                title = _Connect.GetString("TextInsertUserDefinedVariable")
                explanation = _Connect.GetString("TextInsertUserDefinedVariableExplanation")

                ' The name box starts 10 pixels right of its label and ends at the list's right
                ' edge. Example: label right 120 and list right 500 give left 130 and width 370,
                ' so a longer localized label shrinks the box.
                FormLayout.SetLocalizedCaption(_Connect, VariableLabel, "TextUserDefinedVariable2")
                VariableNameBox.Left = VariableLabel.Right + 10
                VariableNameBox.Width = Me.ExpressionList.Right - VariableNameBox.Left
                PreviousVariablesLabel.Text = _Connect.GetString("TextPreviousUserDefinedVariables")
        End Select

        Me.Text = title
        Me.ExplanationLabel.Text = explanation

        ' These headers label the first two columns, which must already exist; the sample column
        ' added above keeps its own caption.
        Me.ExpressionList.Columns(_DescriptionColumnIndex).Text = _Connect.GetString("TextDescription")
        Me.ExpressionList.Columns(_ValueColumnIndex).Text = _Connect.GetString("TextValue")
        Me.OkButton.Text = _Connect.GetString("TextOK")
        Me.CancelButton.Text = _Connect.GetString("TextCancel")
        FormLayout.InitializeForm(Me, Me)
    End Sub

    ''' <summary>
    ''' Fill the list of expressions.
    ''' </summary>
    Private Sub FillList(ByVal expressionType As Definitions.ExpressionKind, ByVal variableExpressionType As Definitions.ConditionFlags, _
                         ByVal previousUserDefinedVariables As List(Of String))
        ' The four list kinds select their first row so that OK starts enabled. The user-defined
        ' list is left with no selection, so OK depends on the name box until a row is picked.
        Select Case expressionType
            Case Definitions.ExpressionKind.RegularExpression_DotNet
                FillList_RegularExpression_DotNet()
                ListViewHelper.SelectFirstItem(ExpressionList)
            Case Definitions.ExpressionKind.RegularExpression_VisualStudio
                FillList_RegularExpression_VisualStudio()
                ListViewHelper.SelectFirstItem(ExpressionList)
            Case Definitions.ExpressionKind.Wildcards
                FillList_Wildcards()
                ListViewHelper.SelectFirstItem(ExpressionList)
            Case Definitions.ExpressionKind.Predefined_Variables
                FillList_PredefinedVariables(variableExpressionType)
                ListViewHelper.SelectFirstItem(ExpressionList)
            Case Definitions.ExpressionKind.UserDefinedVariable
                FillList_PreviousUserDefinedVariables(previousUserDefinedVariables)
            Case Else
                ' Reached only for an ExpressionKind not handled above; in a release build the
                ' assert does nothing and the list stays empty.
                Debug.Assert(False)
        End Select
        ' Runs once, after every row has been added.
        ListViewHelper.AutoSizeColumns(ExpressionList)
    End Sub

    ''' <summary>
    ''' Fill the list with previously defined user defined variables
    ''' </summary>
    Private Sub FillList_PreviousUserDefinedVariables(ByVal variables As List(Of String))
        ' A Nothing list simply leaves the list empty; FillList still autosizes the columns.
        If variables Is Nothing Then Exit Sub

        For Each variable As String In variables
            ' Example: a variable named Author shows Author as the description and $U[Author] as
            ' the value.
            Dim name As String = AddDollarUAndBrackets(variable)
            AddLine(variable, name, "")
        Next variable
    End Sub

    ''' <summary>
    ''' Fill the list with .NET regular expressions
    ''' </summary>
    Private Sub FillList_RegularExpression_DotNet()
        ' Values are literal pattern text, inserted as they are; only the descriptions are
        ' localized.
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyCharacterOneTime"), ".")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyCharacterZeroOrMoreTimes"), ".*")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyCharacterOneOrMoreTimes"), ".+")

        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnySingleCharacterInTheSet"), "[abc]")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnySingleCharacterNotInTheSet"), "[^abc]")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyCharacterInRange"), "[a-f]")

        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyWordCharacter"), "\w")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyDecimalDigit"), "\d")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchAnyWhitespaceCharacter"), "[\s^\r^\n]")

        ' Separators split the rows into three groups: character matches, then position anchors,
        ' then groups and backreferences.
        AddSeparatorLine()

        AddLine(_Connect.GetString("TextNetRegularExpressionMatchBeginningOrEndOfWord"), "\b")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchBeginningOfLine"), "^")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchLineBreak"), "\r?\n")
        AddLine(_Connect.GetString("TextNetRegularExpressionMatchEndOfLine"), "\r?$")

        AddSeparatorLine()

        ' The sample alternatives and group name are localized and used both as format arguments
        ' in the descriptions and inside the patterns, so the two always agree. Example: a name N
        ' gives (?<N>...) and \k<N>.
        Dim strVarApplesOrOranges As String = _Connect.GetString("TextNetRegularExpressionAppleOrOrange")
        Dim strVarFruit As String = _Connect.GetString("TextNetRegularExpressionFruit")

        AddLine(_Connect.GetString("TextNetRegularExpressionCaptureAndImplicitlyNumberSubexpression", strVarApplesOrOranges), _
                "(" & strVarApplesOrOranges & ")")
        ' \1 refers back to the implicitly numbered group inserted by the row above.
        AddLine(_Connect.GetString("TextNetRegularExpressionBackreferenceFirstCapturedSubexpression"), "\1")
        AddLine(_Connect.GetString("TextNetRegularExpressionCaptureSubexpressionWithName", strVarApplesOrOranges, strVarFruit), _
                "(?<" & strVarFruit & ">" & strVarApplesOrOranges & ")")
        AddLine(_Connect.GetString("TextNetRegularExpressionBackreferenceCapturedNamedSubexpression", strVarFruit), _
                "\k<" & strVarFruit & ">")
    End Sub

    ''' <summary>
    ''' Fill the list with regular expressions specific to Visual Studio.
    ''' </summary>
    Private Sub FillList_RegularExpression_VisualStudio()
        ' Tokens are inserted bare, such as * and + with nothing before them, and sets as empty []
        ' or [^] for the user to complete.
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionAnySingleCharacter"), ".")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionZeroOrMore"), "*")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionOneOrMore"), "+")

        AddSeparatorLine()

        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionBeginningOfLine"), "^")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionEndOfLine"), "$")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionBeginningOfWord"), "<")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionEndOfWord"), ">")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionLineBreak"), "\n")

        AddSeparatorLine()

        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionAnyOneCharacterInTheSet"), "[]")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionAnyOneCharacterNotInTheSet"), "[^]")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionOr"), "|")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionEscapeSpecialCharacter"), "\")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionTagExpression"), "{}")

        AddSeparatorLine()

        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionCCPlusPlusIdentifier"), ":i")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionQuotedString"), ":q")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionSpaceOrTab"), ":b")
        AddLine(_Connect.GetString("TextVisualStudioRegularExpressionInteger"), ":z")
    End Sub

    ''' <summary>
    ''' Fill the list with wildcards.
    ''' </summary>
    Private Sub FillList_Wildcards()
        ' These are the same characters Visual Basic's Like operator uses; [] and [!] are inserted
        ' empty.
        AddLine(_Connect.GetString("TextWildCardZeroOrMoreOfAnyCharacter"), "*")
        AddLine(_Connect.GetString("TextWildCardAnySingleCharacter"), "?")
        AddLine(_Connect.GetString("TextWildCardAnySingleDigit"), "#")
        AddLine(_Connect.GetString("TextWildCardAnyOneCharacterInTheSet"), "[]")
        AddLine(_Connect.GetString("TextWildCardAnyOneCharacterNotInTheSet"), "[!]")
    End Sub

    ''' <summary>
    ''' Adds one group of placeholder rows for each bit set in variableExpressionType, in this fixed
    ''' order, with a separator before every group except the first. A placeholder that belongs to
    ''' several set groups, such as TypeName, appears once per group. Example: ClassVariable Or Enum
    ''' gives ClassName, ClassCanonicalName, a separator, then TypeName, EnumItemName and
    ''' EnumItemValue. With no bits set, the list stays empty.
    ''' </summary>
    Private Sub FillList_PredefinedVariables(ByVal variableExpressionType As Definitions.ConditionFlags)
        ' Stays True until the first group is added, so that group gets no leading separator.
        Dim first As Boolean = True

        If (variableExpressionType And Definitions.ConditionFlags.ModuleVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)

            ' Each placeholder comes from the host's table, keyed by ExpressionItemId, and
            ' supplies a description, the inserted name and a sample.
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleFolder))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleFullPath))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleNameNoExtension))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.ProjectItemVariable) <> 0 Then

            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ProjectItemName))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.ClassVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ClassName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ClassCanonicalName))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.InterfaceVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)

            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidValue))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidDashedValue))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidNoDash))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidBraces))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.GuidRegistryFormat))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.CollectionOrEnumerator) <> 0 Then

            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CollectionClassName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CollectionMethodName))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.[Enum]) <> 0 Then

            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EnumItemName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EnumItemValue))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.FunctionParamter) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionReturnType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionParameterName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionParameterType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionParameterDataTypeValue))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionParameterDataTypeArgument))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.ProcedureVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ProcedureName))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.CalledSub) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CalledSub))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CalledArgumentName))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.CalledSubArguments) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CalledArgumentName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CalledArgumentDataType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.CalledArgumentDataTypeValue))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.ControlVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)

            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ControlName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ControlIndex))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ControlAsParameter))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.PropertyVariable) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyDataTypeValue))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.PropertyArgument) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyArgument))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyArgumentDataType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyArgumentDataTypeArgument))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyDataTypeArgument))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.Member) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            ' MemberName is listed only when Control is set along with Member; the rows below are
            ' added for Member alone.
            If (variableExpressionType And Definitions.ConditionFlags.Control) <> 0 Then AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberName))

            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberNameNoPrefix))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberNameNoPrefixWithCapitalLetter))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberDataTypeValue))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberDataTypeArgument))
        End If

        ' Nomenclature rules: the variables the review expands from the named item and its type.
        If (variableExpressionType And Definitions.ConditionFlags.Nomenclature) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ControlPrefix))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ControlTypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypePrefix))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.VariablePrefix))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypeNameCamelCase))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.BaseTypeName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.InterfaceName))
        End If

        ' Member and local names of the new method assistant, then the type tag both take.
        If (variableExpressionType And Definitions.ConditionFlags.MemberNames) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.PropertyNameLower))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.LocalNames) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FunctionName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberName))
        End If
        ' The two prefix rows are added once if MemberNames or LocalNames (or both) is set. They
        ' get no separator of their own, so they join the group added last.
        If (variableExpressionType And (Definitions.ConditionFlags.MemberNames Or Definitions.ConditionFlags.LocalNames)) <> 0 Then
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TypePrefix))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.VariablePrefix))
        End If

        If (variableExpressionType And Definitions.ConditionFlags.[Event]) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EventName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EventArgumentName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EventArgumentDataType))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EventArgumentDataTypeValue))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.EventParentName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.RaiseEventCode))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.HandlesEventCode))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.AddHandlerEventCode))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.WithEventsEventCode))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.RemoveHandlerEventCode))
        End If

        ' Find text's compose line: the found text and its line, the file and the code element.
        If (variableExpressionType And Definitions.ConditionFlags.FoundText) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FoundText))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.FoundLines))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TextBeforeFound))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.TextAfterFound))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.FileName) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            ' The same four module placeholders as ModuleVariable, in a different order.
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleNameNoExtension))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleFolder))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ModuleFullPath))
        End If
        If (variableExpressionType And Definitions.ConditionFlags.CodeElement) <> 0 Then
            AddVariablesSeparatorLineOnce(first)
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ClassName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.ClassCanonicalName))
            AddLine(_Connect.Placeholders(Definitions.ExpressionItemId.MemberName))
        End If

    End Sub

    ''' <summary>
    ''' Called at the start of each group: the first call only clears first, and later calls add a
    ''' separator row. ByRef lets the flag carry across the calls in FillList_PredefinedVariables.
    ''' </summary>
    Private Sub AddVariablesSeparatorLineOnce(ByRef first As Boolean)
        If Not first Then AddLine(_Separator, "", "")
        first = False
    End Sub

    Private Sub AddSeparatorLine()
        AddLine(_Separator, "", "")
    End Sub

    Private Sub AddLine(ByVal item As DocumentState)
        ' Description fills column 0, Name the value column (the text returned), and Sample the
        ' third column when present.
        AddLine(item.Description, item.Name, item.Sample)
    End Sub

    ''' <summary>
    ''' Add a line in the result list.
    ''' </summary>
    Private Sub AddLine(ByVal description As String, ByVal value As String, Optional ByVal sample As String = "")
        ' A row gets only as many subitems as the list has columns. The description is always
        ' added, the value when there are at least two columns, and the sample only when Prepare_
        ' added a third; otherwise a sample passed in is dropped.
        Dim item As ListViewItem

        item = ExpressionList.Items.Add(description)

        If ExpressionList.Columns.Count > 1 Then
            item.SubItems.Add(value)
        End If
        If ExpressionList.Columns.Count > 2 Then
            item.SubItems.Add(sample)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Each message goes first to KeyRouter.CalculateSizeOnResize along with MinimumSize; when
        ' that returns True, the base WndProc is skipped.
        If Not KeyRouter.CalculateSizeOnResize(m, MinimumSize) Then
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Returns the value column, or "" when item is Nothing; separator rows also give "", which
    ''' callers treat as nothing to insert.
    ''' </summary>
    Private Function GetTextFromListItem(ByVal item As ListViewItem) As String
        Dim text As String = ""
        If item IsNot Nothing Then
            text = item.SubItems(_ValueColumnIndex).Text
        End If
        Return text
    End Function

    ''' <summary>
    ''' Wraps a name in the user-defined variable syntax. Example: Author becomes $U[Author]. An
    ''' empty name gives $U[].
    ''' </summary>
    Private Function AddDollarUAndBrackets(ByVal text As String) As String
        Return "$U[" & text & "]"
    End Function

    Private Sub ExpressionList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpressionList.SelectedIndexChanged
        ' Any change in selection recomputes whether OK is enabled.
        SetWhatWeHaveToInsert()
    End Sub

    ''' <summary>
    ''' Activating a row inserts it at once, without pressing OK; separator rows give "" and are
    ''' ignored.
    ''' </summary>
    Private Sub SetItemAt(ByVal item As ListViewItem) Handles _PreviousUserDefinedVariablesManager.ItemActivated
        Dim code As String = GetTextFromListItem(item)
        If code <> "" Then SetExpression(code)
    End Sub

    ''' <summary>
    ''' A selected row with a value enables OK and, for the user-defined kind, copies the row's bare
    ''' name into the box. With no usable row, OK is enabled only if the name box holds text.
    ''' </summary>
    Private Sub SetWhatWeHaveToInsert()
        Dim selected As Boolean = False

        Dim item As ListViewItem = ListViewHelper.GetFirstSelectedItem(ExpressionList)
        If GetTextFromListItem(item) = "" Then

            ' No item in the list is selected
            If VariableNameBox.Text <> "" Then selected = True

        Else

            If _ExpressionType = Definitions.ExpressionKind.UserDefinedVariable Then
                ' Copying the bare name rather than $U[...] lets ButtonOK_Click wrap it exactly
                ' once; the change also raises TextChanged.
                VariableNameBox.Text = item.SubItems(_DescriptionColumnIndex).Text
            End If

            selected = True
        End If

        ' Goes through the theme manager rather than setting Enabled directly.
        _Connect.ThemeManager.SetControlEnabled(OkButton, selected)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim code As String

        Try

            ' For the user-defined kind the result comes from the name box, not the selected row;
            ' for the other kinds the selected row's value is returned unchanged.
            Select Case _ExpressionType
                Case Definitions.ExpressionKind.UserDefinedVariable
                    If VariableNameBox.Text <> "" Then
                        code = AddDollarUAndBrackets(VariableNameBox.Text)
                    End If
                Case Else
                    Dim item As ListViewItem = ListViewHelper.GetFirstSelectedItem(ExpressionList)
                    code = GetTextFromListItem(item)
            End Select

            ' An empty code leaves the dialog open.
            If code <> "" Then
                SetExpression(code)
            End If

        Catch ex As Exception
            _Connect.ShowException(ex, "")
        End Try
    End Sub

    Private Sub SetExpression(ByVal s As String)
        _Result = s
        ' Setting DialogResult to OK is what makes ShowInsertDialog copy _Result to its caller.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub TextBoxUserDefinedVariable_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VariableNameBox.TextChanged
        ' Only the user-defined kind ties OK to the name box; for the other kinds the selection
        ' alone decides it.
        If _ExpressionType = Definitions.ExpressionKind.UserDefinedVariable Then
            If VariableNameBox.Text <> "" Then
                _Connect.ThemeManager.SetControlEnabled(OkButton, True)
            Else
                _Connect.ThemeManager.SetControlEnabled(OkButton, False)
            End If
        End If
    End Sub

End Class
