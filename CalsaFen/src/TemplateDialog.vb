''' <summary>
''' Asks the values of the user variables ($U[name]) of a template before it is inserted.
''' </summary>
Friend Class TemplateDialog
    Inherits Form

    ''' <summary>
    ''' Topic that HelpService opens when the user asks for help on this dialog.
    ''' </summary>
    Private Const HelpTopic As String = HelpService.UserDefinedVariables

    Private _host As AddInHost
    ''' <summary>
    ''' One box per variable name, added in the order of the names, so AskUserVariables can read
    ''' them back in that order and values(i) answers names(i).
    ''' </summary>
    Private _valueBoxes As New List(Of TextBox)
    Private WithEvents _okButton As Button
    Private _cancelButton As Button

    ''' <summary>
    ''' Shows one box per variable name. On OK, values receives one answer per name, in the order
    ''' of names.
    ''' </summary>
    Friend Function AskUserVariables(ByVal host As AddInHost, ByVal templateName As String, ByVal text As String, ByVal language As ExecutionFlags, _
                                     ByVal names As List(Of String), ByVal values As List(Of String)) As DialogResult
        ' The host is stored before BuildControls, because every caption and button text there is
        ' read from it.
        _host = host
        BuildControls(templateName, text, names)

        ' The OK and Cancel buttons carry a DialogResult, so clicking either closes the form and
        ' ends ShowDialog with that result.
        Dim result As DialogResult = Me.ShowDialog()
        If result = DialogResult.OK Then
            ' The caller's list changes only on OK; on Cancel or when the form is closed, values
            ' keeps whatever it held.
            values.Clear()
            For Each box As TextBox In _valueBoxes
                values.Add(box.Text)
            Next
        End If
        Return result
    End Function

    Private Sub BuildControls(ByVal templateName As String, ByVal text As String, ByVal names As List(Of String))
        ' Title is the localized caption, plus " - " and the template name when one is given.
        Me.Text = _host.GetString("TextCodeTemplateUserVariableValues")
        If templateName <> "" Then
            Me.Text &= " - " & templateName
        End If
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' Provisional size only; the end of BuildControls sets the height once the rows are
        ' placed.
        Me.ClientSize = New Size(460, 100)

        Dim explanation As New Label()
        explanation.Text = _host.GetString("TextCodeTemplateUserVariableValuesDescription")
        explanation.SetBounds(12, 12, 436, 32)
        Me.Controls.Add(explanation)

        ' One row per variable: its name, then the box for its value.
        Dim top As Integer = explanation.Bottom + 8
        ' Rows are 28 pixels apart, with the label 3 pixels lower to line up with the box text.
        ' The explanation label ends at 44, so the first row is at 52. With two names, top ends at
        ' 108, the preview spans 112 to 222, the buttons sit at 234, and the client height is 234
        ' + 23 + 12 = 269.
        For Each name As String In names
            Dim nameLabel As New Label()
            nameLabel.Text = name
            nameLabel.AutoEllipsis = True
            nameLabel.SetBounds(12, top + 3, 150, 20)
            Me.Controls.Add(nameLabel)

            Dim box As New TextBox()
            box.SetBounds(170, top, 278, 20)
            Me.Controls.Add(box)
            _valueBoxes.Add(box)
            top += 28
        Next

        ' The template text, read-only, so the user sees where the values go.
        Dim preview As New TextBox()
        preview.Multiline = True
        preview.ReadOnly = True
        preview.ScrollBars = ScrollBars.Both
        preview.WordWrap = False
        preview.Font = New Font(FontFamily.GenericMonospace, 8.25!)
        ' Turning CR LF into LF first and then every LF into CR LF gives uniform CR LF line ends,
        ' even in mixed text, so the multiline box shows every line break.
        preview.Text = text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        preview.SetBounds(12, top + 4, 436, 110)
        ' With the preview out of the tab order, Tab moves only between the value boxes and the
        ' buttons.
        preview.TabStop = False
        Me.Controls.Add(preview)
        top = preview.Bottom + 12

        _okButton = New Button()
        _okButton.Text = _host.GetString("TextOK")
        _okButton.DialogResult = DialogResult.OK
        _okButton.SetBounds(292, top, 75, 23)
        Me.Controls.Add(_okButton)

        _cancelButton = New Button()
        _cancelButton.Text = _host.GetString("TextCancel")
        _cancelButton.DialogResult = DialogResult.Cancel
        _cancelButton.SetBounds(373, top, 75, 23)
        Me.Controls.Add(_cancelButton)

        ' Enter acts as OK and Esc as Cancel.
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
        Me.ClientSize = New Size(460, _okButton.Bottom + 12)
    End Sub

    Private Sub TemplateDialog_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The caret starts in the first value box; with no names, the form keeps its default
        ' focus.
        If _valueBoxes.Count > 0 Then
            _valueBoxes(0).Focus()
        End If
    End Sub

    Private Sub TemplateDialog_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' F1 on the dialog opens the user-defined variables topic through HelpService.
        HelpService.HandleHelpRequested(_host, HelpTopic, hlpevent)
    End Sub

End Class
