''' <summary>
''' Dialog that adds or edits one item of a collection editor. The editing control is of the type
''' the collection names; a RuleEditor edits rules, other editors implement IItemEditor.
''' </summary>
Friend Class ItemDialog
    Inherits Form

    Private _host As AddInHost
    Private _helpKeyword As String = ""
    Private _editor As UserControl
    Private _result As IExportable
    ''' <summary>The options page whose collection editor opened the dialog (Nothing outside options).</summary>
    Friend OptionsPage As IOptionsPage

    ''' <summary>
    ''' Shows model (Nothing for a new item) in an editor of editorType. Returns the item when the
    ''' user confirms valid values, else Nothing. In ViewOnly mode nothing can be changed and
    ''' Nothing is returned.
    ''' </summary>
    Friend Function ShowItemDialog(ByVal host As AddInHost, ByVal owner As IWin32Window, ByVal optionsPage As IOptionsPage, ByVal contextName As String, ByVal title As String, ByVal explanation As String, ByVal category As Definitions.ConditionTypes, ByVal editorType As Type, ByVal argument As Object, ByVal model As IExportable, Optional ByVal mode As Definitions.EditMode = Definitions.EditMode.Editable) As IExportable
        Dim isReadOnly As Boolean = (mode = Definitions.EditMode.ViewOnly)
        _host = host
        Me.OptionsPage = optionsPage
        If optionsPage IsNot Nothing Then
            _helpKeyword = optionsPage.HelpKeyword
        End If

        _editor = DirectCast(Activator.CreateInstance(editorType), UserControl)
        _editor.Dock = DockStyle.Fill

        Me.Name = contextName
        Me.Text = title
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.HelpButton = True
        Me.ClientSize = New Size(Math.Max(_editor.Width, 360), _editor.Height + 80)

        Dim explanationLabel As New Label()
        explanationLabel.Text = explanation
        explanationLabel.Dock = DockStyle.Top
        explanationLabel.Height = 36

        Dim buttons As New FlowLayoutPanel()
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 36
        Dim cancelButton As New Button()
        cancelButton.Text = host.GetString("TextCancel")
        cancelButton.DialogResult = DialogResult.Cancel
        buttons.Controls.Add(cancelButton)
        Me.CancelButton = cancelButton
        If Not isReadOnly Then
            Dim okButton As New Button()
            okButton.Text = host.GetString("TextOK")
            AddHandler okButton.Click, AddressOf OkButton_Click
            buttons.Controls.Add(okButton)
            Me.AcceptButton = okButton
        End If

        Me.Controls.Add(_editor)
        Me.Controls.Add(explanationLabel)
        Me.Controls.Add(buttons)

        If TypeOf _editor Is IItemEditor Then
            DirectCast(_editor, IItemEditor).LoadItem(host, model, argument, isReadOnly)
        ElseIf TypeOf _editor Is RuleEditor Then
            DirectCast(_editor, RuleEditor).LoadRule(host, TryCast(model, RuleNode), isReadOnly)
        End If

        If Me.ShowDialog(owner) = DialogResult.OK Then
            Return _result
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the dialog open while the editor refuses its values.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim errorMessage As String = ""
        If TypeOf _editor Is IItemEditor Then
            _result = DirectCast(_editor, IItemEditor).SaveItem(errorMessage)
        ElseIf TypeOf _editor Is RuleEditor Then
            _result = DirectCast(_editor, RuleEditor).SaveRule()
        End If
        If _result Is Nothing Then
            If errorMessage <> "" Then
                _host.ShowMessage(errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        HelpService.HandleHelpRequested(_host, _helpKeyword, hevent)
    End Sub

End Class

''' <summary>
''' An editor control that ItemDialog can show an item in.
''' </summary>
Friend Interface IItemEditor

    ''' <summary>
    ''' Shows item, or empty fields for a new item when item is Nothing. argument comes from the
    ''' collection editor's ItemAction handlers.
    ''' </summary>
    Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean)

    ''' <summary>
    ''' The item with the values shown (a new one for a new item), or Nothing with errorMessage set
    ''' when the values are not valid.
    ''' </summary>
    Function SaveItem(ByRef errorMessage As String) As IExportable

End Interface
