Imports System.Text

''' <summary>
''' The MessageBox assistant: the user chooses the title, text, buttons, default button, icon
''' and options of a message box, sees it, and on OK the MessageBox.Show call is inserted at the
''' caret in the language of the document.
''' </summary>
Friend Class MessageBoxDialog
    Inherits Form

    ''' <summary>
    ''' Topic passed to the help service when the user asks for help on this dialog; see
    ''' MessageBoxDialog_HelpRequested at the end of the class.
    ''' </summary>
    Private Const HelpTopic As String = HelpService.MessageboxAssistant

    ''' <summary>
    ''' The host and document given to Initialize, kept for OkButton_Click, which edits the
    ''' document's selection after the dialog has been shown.
    ''' </summary>
    Private _host As AddInHost
    Private _document As DocumentWrapper
    ''' <summary>
    ''' Project kind of the document; it picks the syntax of the generated code through IsCSharp and
    ''' the editor settings used for indentation.
    ''' </summary>
    Private _language As ExecutionFlags
    Private _replaceMode As Definitions.MessageBoxSource
    Private _commentStart As String

    Private WithEvents _titleBox As TextBox
    Private WithEvents _textBox As TextBox
    Private WithEvents _buttonsCombo As ComboBox
    Private WithEvents _defaultButtonCombo As ComboBox
    Private WithEvents _iconCombo As ComboBox
    Private WithEvents _rightAlignCheck As CheckBox
    Private WithEvents _rtlReadingCheck As CheckBox
    Private WithEvents _defaultDesktopOnlyCheck As CheckBox
    Private WithEvents _serviceNotificationCheck As CheckBox
    Private WithEvents _commentCheck As CheckBox
    Private WithEvents _previewButton As Button
    Private _codeBox As TextBox
    Private WithEvents _okButton As Button
    Private _cancelButton As Button

    ''' <summary>
    ''' The order here is the order of the combo items, so a combo index and an array index are the
    ''' same; SelectedButtons and Initialize depend on that.
    ''' </summary>
    Private Shared ReadOnly ButtonChoices() As MessageBoxButtons = {MessageBoxButtons.OK, MessageBoxButtons.OKCancel, MessageBoxButtons.AbortRetryIgnore, _
                                                                    MessageBoxButtons.YesNoCancel, MessageBoxButtons.YesNo, MessageBoxButtons.RetryCancel}
    ''' <summary>
    ''' Same index-for-index pairing with the icon combo as ButtonChoices has with the buttons
    ''' combo.
    ''' </summary>
    Private Shared ReadOnly IconChoices() As MessageBoxIcon = {MessageBoxIcon.None, MessageBoxIcon.Information, MessageBoxIcon.Warning, _
                                                               MessageBoxIcon.Error, MessageBoxIcon.Question}

    ''' <summary>
    ''' Shows the dialog preset with the given choices. On OK the composed code replaces the
    ''' selection of the document.
    ''' </summary>
    Friend Function Initialize(ByVal host As AddInHost, ByVal document As DocumentWrapper, ByVal replaceMode As Definitions.MessageBoxSource, ByVal caption As String, _
                               ByVal insertComment As Boolean, ByVal commentStart As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, _
                               ByVal defaultButton As MessageBoxDefaultButton, ByVal options As MessageBoxOptions) As DialogResult
        _host = host
        _document = document
        ' Read once here; switching language while the dialog is open has no effect on the
        ' composed code.
        _language = document.GetProjectKind()
        _replaceMode = replaceMode
        _commentStart = commentStart

        ' Controls must exist before the presets below assign to them, and _codeBox must exist
        ' before UpdateCode runs.
        BuildControls()

        _titleBox.Text = caption
        ' A buttons value not in ButtonChoices gives IndexOf -1, which Math.Max turns into 0, the
        ' OK entry.
        _buttonsCombo.SelectedIndex = Math.Max(Array.IndexOf(ButtonChoices, buttons), 0)
        ' MessageBoxDefaultButton values step by &H100 (Button1 = 0, Button2 = &H100, Button3 =
        ' &H200), so dividing by &H100 gives the combo index, e.g. Button3 gives index 2.
        _defaultButtonCombo.SelectedIndex = CInt(defaultButton) \ &H100
        ' Setting SelectedIndex raises Choice_Changed while later combos still have index -1; the
        ' Math.Max in the Selected properties maps that -1 to the first entry.
        Dim iconIndex As Integer = Array.IndexOf(IconChoices, icon)
        _iconCombo.SelectedIndex = Math.Max(iconIndex, 0)
        ' Each flag present in options checks its box; SelectedOptions rebuilds the same flags
        ' from these boxes.
        _rightAlignCheck.Checked = (options And MessageBoxOptions.RightAlign) <> 0
        _rtlReadingCheck.Checked = (options And MessageBoxOptions.RtlReading) <> 0
        _defaultDesktopOnlyCheck.Checked = (options And MessageBoxOptions.DefaultDesktopOnly) <> 0
        _serviceNotificationCheck.Checked = (options And MessageBoxOptions.ServiceNotification) <> 0
        _commentCheck.Checked = insertComment
        ' Run once explicitly so the preview matches the final presets even when a preset raised
        ' no change event, such as an unchanged unchecked box.
        UpdateCode()

        ' ShowDialog returns only after OkButton_Click sets DialogResult.OK or the Cancel button
        ' closes the form.
        Return Me.ShowDialog()
    End Function

    Private Sub BuildControls()
        ' Uses the same resource string as the command text, with its accelerator marks removed,
        ' as the window title.
        Me.Text = StringHelpers.RemoveAccelerators(_host.GetString("TextCommandMessageBoxAssistant"))
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(520, 470)

        Dim explanation As New Label()
        explanation.Text = _host.GetString("TextMessageBoxAssistantExplanation")
        explanation.SetBounds(12, 10, 496, 30)
        Me.Controls.Add(explanation)

        AddLabel(_host.GetString("TextTitle"), 12, 48)
        _titleBox = New TextBox()
        _titleBox.SetBounds(120, 45, 388, 20)
        Me.Controls.Add(_titleBox)

        AddLabel(_host.GetString("TextText"), 12, 76)
        _textBox = New TextBox()
        _textBox.Multiline = True
        _textBox.AcceptsReturn = True
        _textBox.ScrollBars = ScrollBars.Vertical
        _textBox.SetBounds(120, 73, 388, 60)
        Me.Controls.Add(_textBox)

        ' The buttons combo and the default-button combo share this one label on the same row.
        AddLabel(_host.GetString("TextButtonsAndDefaultButton"), 12, 146)
        _buttonsCombo = NewCombo(120, 143, 230)
        For Each choice As MessageBoxButtons In ButtonChoices
            _buttonsCombo.Items.Add(choice.ToString())
        Next
        _defaultButtonCombo = NewCombo(358, 143, 150)
        ' Three entries, because a message box has at most three buttons; SelectedDefaultButton
        ' turns the index back into the enum value.
        _defaultButtonCombo.Items.AddRange(New Object() {"Button1", "Button2", "Button3"})

        AddLabel(_host.GetString("TextIcon"), 12, 174)
        _iconCombo = NewCombo(120, 171, 230)
        For Each choice As MessageBoxIcon In IconChoices
            _iconCombo.Items.Add(choice.ToString())
        Next

        AddLabel(_host.GetString("TextMessageBoxOptions"), 12, 202)
        _rightAlignCheck = NewCheck("RightAlign", 120, 200)
        _rtlReadingCheck = NewCheck("RtlReading", 300, 200)
        _defaultDesktopOnlyCheck = NewCheck("DefaultDesktopOnly", 120, 222)
        _serviceNotificationCheck = NewCheck("ServiceNotification", 300, 222)

        _commentCheck = NewCheck(_host.GetString("TextCommentPrefix"), 12, 250)
        _commentCheck.Width = 338

        _previewButton = New Button()
        _previewButton.Text = _host.GetString("TextPreview")
        _previewButton.SetBounds(418, 248, 90, 23)
        Me.Controls.Add(_previewButton)

        _codeBox = New TextBox()
        _codeBox.Multiline = True
        _codeBox.ReadOnly = True
        _codeBox.WordWrap = False
        _codeBox.ScrollBars = ScrollBars.Both
        ' A monospace font keeps the generated indentation readable in the preview.
        _codeBox.Font = New Font(FontFamily.GenericMonospace, 8.25!)
        _codeBox.SetBounds(12, 280, 496, 142)
        _codeBox.TabStop = False
        Me.Controls.Add(_codeBox)

        _okButton = New Button()
        _okButton.Text = _host.GetString("TextOK")
        ' The OK button has no DialogResult of its own, so the form stays open until
        ' OkButton_Click sets one; a failed insertion keeps the dialog up.
        _okButton.SetBounds(352, 434, 75, 23)
        Me.Controls.Add(_okButton)
        _cancelButton = New Button()
        _cancelButton.Text = _host.GetString("TextCancel")
        ' Cancel closes the dialog directly, and Initialize returns Cancel.
        _cancelButton.DialogResult = DialogResult.Cancel
        _cancelButton.SetBounds(433, 434, 75, 23)
        Me.Controls.Add(_cancelButton)
        ' Enter triggers OK except inside _textBox, whose AcceptsReturn makes Enter insert a line
        ' break there.
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
    End Sub

    Private Sub AddLabel(ByVal text As String, ByVal x As Integer, ByVal y As Integer)
        Dim label As New Label()
        label.Text = text
        label.AutoEllipsis = True
        ' Labels have a fixed width of 104 pixels, so a long localized label is cut off with an
        ' ellipsis.
        label.SetBounds(x, y, 104, 18)
        Me.Controls.Add(label)
    End Sub

    Private Function NewCombo(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer) As ComboBox
        Dim combo As New ComboBox()
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.SetBounds(x, y, width, 21)
        Me.Controls.Add(combo)
        Return combo
    End Function

    Private Function NewCheck(ByVal text As String, ByVal x As Integer, ByVal y As Integer) As CheckBox
        Dim check As New CheckBox()
        check.Text = text
        check.SetBounds(x, y, 178, 20)
        Me.Controls.Add(check)
        Return check
    End Function

    Private ReadOnly Property SelectedButtons() As MessageBoxButtons
        Get
            ' Math.Max guards against index -1, which the combo has until Initialize sets its
            ' selection.
            Return ButtonChoices(Math.Max(_buttonsCombo.SelectedIndex, 0))
        End Get
    End Property

    Private ReadOnly Property SelectedIcon() As MessageBoxIcon
        Get
            Return IconChoices(Math.Max(_iconCombo.SelectedIndex, 0))
        End Get
    End Property

    Private ReadOnly Property SelectedDefaultButton() As MessageBoxDefaultButton
        Get
            ' Index times &H100 gives the enum value, e.g. index 1 gives &H100, which is Button2.
            Return CType(Math.Max(_defaultButtonCombo.SelectedIndex, 0) * &H100, MessageBoxDefaultButton)
        End Get
    End Property

    Private ReadOnly Property SelectedOptions() As MessageBoxOptions
        Get
            ' Starts with no flags, and each checked box ORs in its flag, the reverse of the
            ' checks made in Initialize.
            Dim result As MessageBoxOptions = 0
            If _rightAlignCheck.Checked Then result = result Or MessageBoxOptions.RightAlign
            If _rtlReadingCheck.Checked Then result = result Or MessageBoxOptions.RtlReading
            If _defaultDesktopOnlyCheck.Checked Then result = result Or MessageBoxOptions.DefaultDesktopOnly
            If _serviceNotificationCheck.Checked Then result = result Or MessageBoxOptions.ServiceNotification
            Return result
        End Get
    End Property

    Private ReadOnly Property IsCSharp() As Boolean
        Get
            ' Only this one project kind counts as C#; every other kind gets VB syntax in
            ' ComposeCode and Quote.
            Return _language = ExecutionFlags.Option4
        End Get
    End Property

    Private Sub Choice_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _titleBox.TextChanged, _textBox.TextChanged, _
            _buttonsCombo.SelectedIndexChanged, _defaultButtonCombo.SelectedIndexChanged, _iconCombo.SelectedIndexChanged, _
            _rightAlignCheck.CheckedChanged, _rtlReadingCheck.CheckedChanged, _defaultDesktopOnlyCheck.CheckedChanged, _
            _serviceNotificationCheck.CheckedChanged, _commentCheck.CheckedChanged
        ' Some of these events can be raised before BuildControls has created _codeBox; this check
        ' skips the update until then.
        If _codeBox IsNot Nothing Then
            UpdateCode()
        End If
    End Sub

    Private Sub UpdateCode()
        ' The preview has no leading indent and uses four spaces per level; OkButton_Click passes
        ' the caret line's indent and the editor's indent unit instead.
        _codeBox.Text = ComposeCode("", "    ")
    End Sub

    ''' <summary>
    ''' The statement that shows the chosen message box. With more than one button the call is
    ''' wrapped in a Select Case (switch in C#) with a branch for each possible answer. Lines after
    ''' the first start with indent.
    ''' </summary>
    Friend Function ComposeCode(ByVal indent As String, ByVal indentUnit As String) As String
        Dim code As New StringBuilder()
        Dim showCall As String = ComposeCall()
        ' Only the single-call form needs a terminator; the switch and Select Case forms end with
        ' a closing brace or End Select.
        Dim eol As String = If(IsCSharp, ";", "")

        If _commentCheck.Checked Then
            Dim prefix As String = _commentStart
            ' An empty comment start falls back to the line comment prefix of the document's
            ' language.
            If prefix = "" Then prefix = LanguageSyntax.GetLineCommentPrefix(If(IsCSharp, ExecutionFlags.Option4, ExecutionFlags.Option2))
            ' Only the first line of the message text goes into the comment; CR is dropped, so
            ' CRLF and lone LF breaks split alike.
            Dim firstLine As String = _textBox.Text.Replace(vbCr, "").Split(ControlChars.Lf)(0)
            ' The line after the comment gets indent here, because the caller adds indent only
            ' before the first line of the whole block.
            code.Append(prefix & " " & firstLine & vbCrLf & indent)
        End If

        Dim answers() As String = GetAnswers(SelectedButtons)
        ' With OK only there is nothing to branch on, e.g. MessageBox.Show("Hi") followed by ";"
        ' in C#.
        If answers.Length = 1 Then
            code.Append(showCall & eol)
        ElseIf IsCSharp Then
            ' For YesNo in C# this gives switch (MessageBox.Show(...)) { case DialogResult.Yes:
            ' break; case DialogResult.No: break; }, each part on its own line.
            code.Append("switch (" & showCall & ")" & vbCrLf)
            code.Append(indent & "{" & vbCrLf)
            For Each answer As String In answers
                code.Append(indent & indentUnit & "case DialogResult." & answer & ":" & vbCrLf)
                code.Append(indent & indentUnit & indentUnit & "break;" & vbCrLf)
            Next
            code.Append(indent & "}")
        Else
            code.Append("Select Case " & showCall & vbCrLf)
            For Each answer As String In answers
                code.Append(indent & indentUnit & "Case DialogResult." & answer & vbCrLf)
                ' An empty line is left under each Case as the place for that answer's code.
                code.Append(vbCrLf)
            Next
            code.Append(indent & "End Select")
        End If
        Return code.ToString()
    End Function

    ''' <summary>
    ''' The MessageBox.Show call; arguments that keep their default value at the end are left out.
    ''' </summary>
    Private Function ComposeCall() As String
        Dim args As New List(Of String)
        args.Add(Quote(_textBox.Text))
        args.Add(Quote(_titleBox.Text))
        args.Add("MessageBoxButtons." & SelectedButtons.ToString())
        args.Add("MessageBoxIcon." & SelectedIcon.ToString())
        args.Add("MessageBoxDefaultButton." & SelectedDefaultButton.ToString())
        Dim optionNames As New List(Of String)
        ' This fixed order of the four flags sets the order of the names in the generated
        ' expression.
        For Each value As MessageBoxOptions In New MessageBoxOptions() {MessageBoxOptions.RightAlign, MessageBoxOptions.RtlReading, MessageBoxOptions.DefaultDesktopOnly, MessageBoxOptions.ServiceNotification}
            If (SelectedOptions And value) <> 0 Then optionNames.Add("MessageBoxOptions." & value.ToString())
        Next
        ' The options argument is added even when empty; the count below drops it in that case.
        args.Add(String.Join(If(IsCSharp, " | ", " Or "), optionNames.ToArray()))

        ' Each argument from the end is dropped while it holds its default, and the first
        ' non-default argument stops the dropping. E.g. text "Hi", title "", OK, Warning, Button1,
        ' no options gives count 4: "Hi", "", MessageBoxButtons.OK, MessageBoxIcon.Warning.
        Dim count As Integer = 6
        If optionNames.Count = 0 Then
            count = 5
            If SelectedDefaultButton = MessageBoxDefaultButton.Button1 Then
                count = 4
                If SelectedIcon = MessageBoxIcon.None Then
                    count = 3
                    If SelectedButtons = MessageBoxButtons.OK Then
                        count = 2
                        ' The title is dropped only when every later argument is dropped too;
                        ' otherwise an empty "" stays to keep the positions of the arguments.
                        If _titleBox.Text = "" Then count = 1
                    End If
                End If
            End If
        End If
        ' GetRange keeps the first count entries, so the dropped defaults are always at the end.
        Return "MessageBox.Show(" & String.Join(", ", args.GetRange(0, count).ToArray()) & ")"
    End Function

    ''' <summary>
    ''' A string literal of the document's language; line breaks become vbCrLf or \r\n, and in VB
    ''' typographic quotes, which VB reads as quote marks, ChrW calls.
    ''' </summary>
    Private Function Quote(ByVal text As String) As String
        ' Only CRLF and LF count as line breaks here; each piece becomes its own literal or
        ' segment.
        Dim lines() As String = text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
        If IsCSharp Then
            For i As Integer = 0 To lines.Length - 1
                ' Backslashes are doubled before quotes are escaped, so the added backslashes are
                ' not doubled again. E.g. a"b\ becomes "a\"b\\".
                lines(i) = lines(i).Replace("\", "\\").Replace("""", "\""")
            Next
            Return """" & String.Join("\r\n", lines) & """"
        Else
            For i As Integer = 0 To lines.Length - 1
                ' VB doubles quote marks, e.g. Say "hi" becomes "Say ""hi""", and a two-line text
                ' becomes "L1" & vbCrLf & "L2".
                lines(i) = """" & lines(i).Replace("""", """""").Replace(ChrW(&H201C), """ & ChrW(&H201C) & """).Replace(ChrW(&H201D), """ & ChrW(&H201D) & """) & """"
            Next
            Return String.Join(" & vbCrLf & ", lines)
        End If
    End Function

    ''' <summary>
    ''' Returns the DialogResult names a button set can produce, in button order. OK and any value
    ''' not listed give the single-answer form.
    ''' </summary>
    Private Shared Function GetAnswers(ByVal buttons As MessageBoxButtons) As String()
        Select Case buttons
            Case MessageBoxButtons.OKCancel
                Return New String() {"OK", "Cancel"}
            Case MessageBoxButtons.AbortRetryIgnore
                Return New String() {"Abort", "Retry", "Ignore"}
            Case MessageBoxButtons.YesNoCancel
                Return New String() {"Yes", "No", "Cancel"}
            Case MessageBoxButtons.YesNo
                Return New String() {"Yes", "No"}
            Case MessageBoxButtons.RetryCancel
                Return New String() {"Retry", "Cancel"}
            Case Else
                Return New String() {"OK"}
        End Select
    End Function

    Private Sub PreviewButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _previewButton.Click
        ' ServiceNotification and DefaultDesktopOnly cannot be shown with an owner window.
        Dim options As MessageBoxOptions = SelectedOptions And Not (MessageBoxOptions.ServiceNotification Or MessageBoxOptions.DefaultDesktopOnly)
        ' Passing Me as owner keeps the preview modal to this dialog.
        MessageBox.Show(Me, _textBox.Text, _titleBox.Text, SelectedButtons, SelectedIcon, SelectedDefaultButton, options)
    End Sub

    ''' <summary>
    ''' Replaces the selection with the composed code, indented like the line of the caret (on an
    ''' empty line, by the code around it), as a statement of its own: code before or after the caret
    ''' on that line goes to other lines.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            Dim selection As EnvDTE.TextSelection = _document.GetTextSelection()
            If selection IsNot Nothing Then
                ' TopPoint is taken before any deletion, so the indent comes from the first line
                ' of the selection.
                Dim caret As EnvDTE.EditPoint = selection.TopPoint.CreateEditPoint()
                ' GetLines with the range Line to Line + 1 returns just that line's text.
                Dim lineText As String = caret.GetLines(caret.Line, caret.Line + 1)
                Dim indent As String = System.Text.RegularExpressions.Regex.Match(lineText, "^[ \t]*").Value
                Dim settings As TextEditorSettings = TextEditorSettings.Create(_host, _language)
                ' Uses a tab or IndentSize spaces per level, following the editor settings for the
                ' document's language.
                Dim indentUnit As String = If(settings.InsertTabs, vbTab, New String(" "c, settings.IndentSize))

                ' In any other mode the selected text is kept, and the code goes on the line of
                ' the active point.
                If _replaceMode = Definitions.MessageBoxSource.FullReplace AndAlso Not selection.IsEmpty Then
                    selection.Delete()
                End If
                Dim first As EnvDTE.EditPoint = selection.ActivePoint.CreateEditPoint()
                Dim last As EnvDTE.EditPoint = first.CreateEditPoint()
                first.StartOfLine()
                last.EndOfLine()
                ' before is the text from the line start to the caret, and after is the text from
                ' the caret to the line end; the two edit points are then pulled in to the nearest
                ' non-blank text on each side.
                Dim before As String = first.GetText(selection.ActivePoint)
                Dim after As String = last.GetText(selection.ActivePoint)
                first.CharRight(before.TrimEnd().Length)
                last.CharLeft(after.TrimStart().Length)
                selection.MoveToPoint(first)
                ' The selection now covers only the blanks around the caret. E.g. for "    x = 1
                ' |y = 2" it is the single space before the caret, and the result is "    x = 1",
                ' then the indented code, then "    y = 2", each on its own line.
                selection.MoveToPoint(last, True)
                Dim code As String = If(before.Trim() = "", "", vbCrLf) & indent & ComposeCode(indent, indentUnit) & If(after.Trim() = "", "", vbCrLf & indent)
                If Not selection.IsEmpty Then selection.Delete()
                selection.Insert(code)
                ' On a line that was blank, the inserted text from first to the caret is
                ' reformatted by the editor.
                If lineText.Trim() = "" Then first.SmartFormat(selection.ActivePoint)
            End If
            ' Set even when there is no selection; the dialog closes and Initialize returns OK.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' Any failure is reported and the dialog stays open, with DialogResult left unset.
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub MessageBoxDialog_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        HelpService.HandleHelpRequested(_host, HelpTopic, hlpevent)
    End Sub

End Class
