''' <summary>
''' Binds an Insert button to a text box: the button offers the variables (and user-defined
''' variables) the text may contain and inserts the chosen one at the caret. Before each use
''' the owner chooses what is offered through the Populating event.
''' </summary>
Friend Class DocumentationBinder
    Implements IDisposable

    ''' <summary>
    ''' What the Insert button offers: the kinds of predefined variables and the kinds of
    ''' editing.
    ''' </summary>
    Friend Class DocumentationBuilder

        Private _conditions As Definitions.ConditionFlags
        Private _edits As Definitions.EditFlags
        Friend ReadOnly Skipped As New List(Of Definitions.ExpressionItemId)

        Friend Sub Add(ByVal flags As Definitions.ConditionFlags)
            _conditions = _conditions Or flags
        End Sub

        Friend Sub Add(ByVal flags As Definitions.EditFlags)
            _edits = _edits Or flags
        End Sub

        ''' <summary>
        ''' Leaves out rows of the groups added: variables the owner's text never fills.
        ''' </summary>
        Friend Sub Skip(ByVal ParamArray ids() As Definitions.ExpressionItemId)
            Skipped.AddRange(ids)
        End Sub

        Friend ReadOnly Property Conditions() As Definitions.ConditionFlags
            Get
                Return _conditions
            End Get
        End Property

        Friend ReadOnly Property Edits() As Definitions.EditFlags
            Get
                Return _edits
            End Get
        End Property

    End Class

    Friend Event Populating(ByVal builder As DocumentationBuilder)

    Private _owner As Control
    Private _host As AddInHost
    Private _section As String
    Private WithEvents _textBox As TextBoxBase
    Private WithEvents _button As Button
    Private WithEvents _menu As ContextMenuStrip
    Private WithEvents _predefinedItem As ToolStripMenuItem
    Private WithEvents _userDefinedItem As ToolStripMenuItem
    Private _previousVariables As New List(Of String)

    ''' <summary>
    ''' section names the place the previous user-defined variables are remembered under.
    ''' </summary>
    Friend Sub New(ByVal owner As Control, ByVal host As AddInHost, ByVal section As String, ByVal textBox As TextBoxBase, ByVal button As Button)
        _owner = owner
        _host = host
        _section = section
        _textBox = textBox
        _button = button
        _menu = New ContextMenuStrip()
        _predefinedItem = New ToolStripMenuItem()
        _userDefinedItem = New ToolStripMenuItem()
        _menu.Items.Add(_predefinedItem)
        _menu.Items.Add(_userDefinedItem)
        Me.UpdateTexts()
        Me.RefreshState()
    End Sub

    ''' <summary>
    ''' Puts text in the text box of the binder (which may be Nothing) and brings its button up
    ''' to date.
    ''' </summary>
    Friend Shared Sub SetText(ByVal host As AddInHost, ByVal textBox As TextBoxBase, ByVal text As String, ByVal binder As DocumentationBinder)
        textBox.Text = If(text, "")
        If binder IsNot Nothing Then
            binder.RefreshState()
        End If
    End Sub

    Friend Sub UpdateTexts()
        _predefinedItem.Text = _host.GetString("TextInsertPredefinedVariable")
        _userDefinedItem.Text = _host.GetString("TextInsertUserDefinedVariable")
    End Sub

    ''' <summary>
    ''' The button is usable while its text box can be edited.
    ''' </summary>
    Friend Sub RefreshState()
        _button.Enabled = _textBox.Enabled AndAlso Not _textBox.ReadOnly
    End Sub

    Friend Sub Reset()
        _textBox.Text = ""
        _previousVariables.Clear()
        Me.RefreshState()
    End Sub

    Private Function Populate() As DocumentationBuilder
        Dim builder As New DocumentationBuilder()
        RaiseEvent Populating(builder)
        Return builder
    End Function

    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _button.Click
        Dim builder As DocumentationBuilder = Me.Populate()
        ' Available, not Visible: the items of a menu not shown are never Visible.
        _predefinedItem.Available = builder.Conditions <> Definitions.ConditionFlags.None
        _userDefinedItem.Available = (builder.Edits And Definitions.EditFlags.Text) <> 0
        If _predefinedItem.Available AndAlso _userDefinedItem.Available Then
            _menu.Show(_button, New Point(0, _button.Height))
        ElseIf _userDefinedItem.Available Then
            Me.Insert(Definitions.ExpressionKind.UserDefinedVariable, builder)
        Else
            Me.Insert(Definitions.ExpressionKind.Predefined_Variables, builder)
        End If
    End Sub

    Private Sub PredefinedItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _predefinedItem.Click
        Me.Insert(Definitions.ExpressionKind.Predefined_Variables, Me.Populate())
    End Sub

    Private Sub UserDefinedItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _userDefinedItem.Click
        Me.Insert(Definitions.ExpressionKind.UserDefinedVariable, Me.Populate())
    End Sub

    Private Sub Insert(ByVal kind As Definitions.ExpressionKind, ByVal builder As DocumentationBuilder)
        Dim result As String = ""
        Using form As New InsertExpressionForm()
            ' After the form's own Load has filled its list.
            AddHandler form.Load, Sub()
                                      For Each row As ListViewItem In form.ExpressionList.Items.Cast(Of ListViewItem)().ToList()
                                          If row.SubItems.Count > 1 AndAlso builder.Skipped.Exists(Function(id) _host.Placeholders(id).Name = row.SubItems(1).Text) Then row.Remove()
                                      Next
                                  End Sub
            If form.ShowInsertDialog(_owner, _host, kind, builder.Conditions, _previousVariables, _section, result) = DialogResult.OK AndAlso result <> "" Then
                If kind = Definitions.ExpressionKind.UserDefinedVariable AndAlso Not _previousVariables.Contains(result) Then
                    _previousVariables.Add(result)
                End If
                _textBox.SelectedText = result
                _textBox.Focus()
            End If
        End Using
    End Sub

    Private Sub TextBox_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _textBox.EnabledChanged, _textBox.ReadOnlyChanged
        Me.RefreshState()
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        _textBox = Nothing
        _button = Nothing
        If _menu IsNot Nothing Then
            _menu.Dispose()
            _menu = Nothing
        End If
    End Sub

End Class
