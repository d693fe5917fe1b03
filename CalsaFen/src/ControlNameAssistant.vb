' Builds a designer tool window that lists each component of the active document as a row with two
' text boxes, one for the component's text and one for its name, and writes edits back to the
' designer. The command creates the form once and starts a session on each run. PopulateRows then
' clears the panels, asks the session for its components, and has _DrawControl build one
' ControlNameRow per component, linked to its neighbours. Each row owns two NavigationTextBox
' editors, whose arrow, Tab and Enter keys become events that the row uses to move focus across
' the grid and to commit renames or text changes. Row handlers are detached before the boxes are
' disposed and attached again after each rebuild, while CatalogRegistry and CatalogGroup only hold
' a keyed set of entry lists.
Imports System.Windows.Forms

''' <summary>
''' Tool window form that owns the list of rows and their text boxes. Panel1 of ContentSplitter
''' holds the text editors and Panel2 holds the name editors, stacked at the same Top so that each
''' pair lines up as one row.
''' </summary>
Friend NotInheritable Class ControlNameAssistantForm


#Region "Fields"

    ''' <summary>
    ''' One-shot timer: the Tick handler turns it off before doing anything, so each enabling
    ''' produces a single refocus.
    ''' </summary>
    Private WithEvents _timer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

#End Region

#Region "Constructor"

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.SetAssistantControl(Me.AssistantPanel, "Control_Name_Assistant")

        ' Control references
        Me._controlsX = New List(Of ControlNameRow)
    End Sub

#End Region

#Region "Private methods"

    ' Timer to move the focus
    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
        ' Disabling first keeps the tick from repeating while focus is being moved.
        Me._timer.Enabled = False
        Try
            If Me.ActiveControl IsNot Nothing Then
                Me.ActiveControl.Focus()
            End If

        Catch ex As Exception
            ' Only fatal exceptions are rethrown; any other failure to refocus is dropped so that
            ' a timer tick cannot break the window.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
    End Sub

#Region "Draw_controls"

    Private Sub _Centerlabel()
        Try
            ' Keeps the name column heading aligned with the left edge of Panel2. It is called
            ' again whenever the splitter moves.
            Me.NameLabel.Left = Me.ContentSplitter.Panel2.Left

        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Every change of the checkbox is stored under UserChoice.a, and LoadOptions reads it back with True
    ''' as the default.
    ''' </summary>
    Private Sub GenerateNameCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GenerateNameCheckBox.CheckedChanged
        ' Writes are skipped while no host is attached, so a CheckedChanged raised before that
        ' point has no effect.
        If Me.HostProperty IsNot Nothing Then
            Me.HostProperty.SetUserChoice(Definitions.UserChoice.a, Me.GenerateNameCheckBox.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Builds one row for a component and advances positionY by the height of that row. The caller
    ''' passes the same variable for every component, so rows stack downward. For example, with
    ''' boxes 20 pixels high, rows land at Top 0, 20 and 40, and positionY ends at 60.
    ''' </summary>
    Private Sub _DrawControl(ByVal item As ControlWrapper, ByRef positionY As Integer)
        Dim previous As ControlNameRow = Nothing

        ' Components without a name get no row and do not advance positionY.
        If item Is Nothing Then Exit Sub

        Dim aModelName As String = item.Name
        If aModelName = "" Then
            Exit Sub
        End If

        Dim moduleType As Definitions.AccessKind
        ' The designer root and ordinary components are passed different access kinds when their
        ' default names are generated.
        If item.IsDesignerRoot() Then
            moduleType = Definitions.AccessKind.b
        Else
            moduleType = Definitions.AccessKind.a
        End If

        ' Generated name
        Dim aName As String = item.GetNameOrDefault(Me.Session.Language, moduleType, Me.HostProperty.OptionsManager.GetPage(Of ComponentTagsEditor)())

        ' Draw control text
        Dim textbox1 As NavigationTextBox = Me._DrawTextBox(Me.ContentSplitter.Panel1, positionY)
        If Not item.IsTextEditable() Then textbox1.ReadOnly = True
        If textbox1 Is Nothing Then Exit Sub

        ' Draw control name
        Dim textbox2 As NavigationTextBox = _DrawTextBox(Me.ContentSplitter.Panel2, positionY)
        If Not item.IsNameWritable() Then textbox2.ReadOnly = True

        positionY = positionY + textbox1.Height

        ' Control reference
        Dim newItem As New ControlNameRow(Me, Me.Session, item, aModelName, aName, Me.GenerateNameCheckBox, textbox1, textbox2)
        ' Links the new row to the last one added, so the rows form a doubly linked chain in list
        ' order that the key handlers follow for Up, Down, Left and Right.
        If _controlsX.Count > 0 Then
            previous = _controlsX.Item(_controlsX.Count - 1)
            previous.NextRow = newItem
        End If
        newItem.PreviousRow = previous
        _controlsX.Add(newItem)

    End Sub

    ''' <summary>
    ''' Creates a text box as wide as its panel. The box is anchored left, right and top, so it
    ''' stretches when the splitter or window resizes. Non-fatal failures are swallowed, and
    ''' whatever box was built so far is returned.
    ''' </summary>
    Private Function _DrawTextBox(ByVal container As SplitterPanel, ByVal positionY As Integer) As NavigationTextBox
        Dim box As NavigationTextBox = Nothing
        Try
            box = New NavigationTextBox

            box.Left = 0
            box.Width = container.Width - box.Left
            box.Top = positionY
            box.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            ' TabStop is off so that default Tab navigation skips the boxes; moving between boxes
            ' is done by the row key handlers and the form's ProcessCmdKey.
            box.TabStop = False
            If Me.IsDocumentReadOnly() Then
                box.ReadOnly = True
            End If

            ' The theme manager is the one that places the box inside the container.
            Me.HostProperty.ThemeManager.AddThemedControl(container, box)

        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return box
    End Function

    ''' <summary>
    ''' Empties both panels and the row list without building anything new. Handlers are detached
    ''' while the rows still reference their boxes, before the boxes are disposed and the list
    ''' cleared.
    ''' </summary>
    Private Sub _DrawControls()
        Me.ContentSplitter.Visible = False
        Me.ContentSplitter.Refresh()

        ' Clear
        Me._DetachEvents()
        Me._UnloadControls(Me.ContentSplitter.Panel1)
        Me._UnloadControls(Me.ContentSplitter.Panel2)

        If Me._controlsX IsNot Nothing Then
            Me._controlsX.Clear()
        End If

        Me.ContentSplitter.Visible = True
        Me.ContentSplitter.Refresh()
    End Sub

    Private Function _EnoughControls() As Boolean
        ' The function name is the return value; it starts False and becomes True only when a
        ' document is active and at least one row exists.
        _EnoughControls = False

        ' With And, both sides are evaluated even when no document is active.
        If Me.HasActiveDocument() And _controlsX.Count > 0 Then
            _EnoughControls = True
        End If
    End Function

    Private Sub _UnloadControls(ByVal container As Panel)
        Try

            With container.Controls
                Dim i As Integer
                ' Walks backward because RemoveAt shifts every later child down one index; a
                ' forward loop would skip every other control.
                For i = .Count - 1 To 0 Step -1
                    Dim child As Control = .Item(i)
                    .RemoveAt(i)
                    ' Each child is disposed once it is out of the collection, since removal alone
                    ' does not release the text box.
                    child.Dispose()
                Next
            End With
        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        End Try
        container.Visible = True
        container.Refresh()
    End Sub

    Private Sub _AttachEvents()
        If Me._controlsX Is Nothing Then Exit Sub

        For Each _object As ControlNameRow In Me._controlsX
            _object.AttachEvents()
        Next
    End Sub

    Private Sub _DetachEvents()

        If Me._controlsX Is Nothing Then Exit Sub

        For Each _object As ControlNameRow In Me._controlsX
            _object.DetachEvents()
        Next

    End Sub

    Private Function _GetControl(ByVal controlName As String) As ControlNameRow
        ' With no list, Exit Function returns Nothing, which is also the result when no row
        ' matches.
        If Me._controlsX Is Nothing Then Exit Function

        For Each _object As ControlNameRow In Me._controlsX
            ' Matches on the row's last committed name, not on whatever is typed in its name box
            ' right now.
            If _object.CurrentName = controlName Then
                Return _object
            End If
        Next
    End Function

    Private Sub ContentSplitter_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles ContentSplitter.SplitterMoved
        Me._Centerlabel()
    End Sub

#End Region

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' Load the options
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub LoadOptions()
        ' The height starts at zero and is set again by PopulateRows from the stacked row heights.
        Me.ContentSplitter.Height = 0
        Me._Centerlabel()
        ' Setting Checked raises CheckedChanged, which writes the same value back under
        ' UserChoice.a.
        Me.GenerateNameCheckBox.Checked = Me.HostProperty.GetUserChoice(Definitions.UserChoice.a, True)
    End Sub

    ''' <summary>
    ''' Refresh localized strings 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyCaptions()
        FormLayout.SetLocalizedCaption(Me.HostProperty, Me.GenerateNameCheckBox, "TextGenerateControlNameFromControlText")
        Me.TextLabel.Text = Me.HostProperty.GetString("TextControlText")
        Me.NameLabel.Text = Me.HostProperty.GetString("TextControlName")
    End Sub

    ''' <summary>
    ''' Bind controls with control values
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub PopulateRows()
        ' Returns without rebuilding when a document is active and rows already exist, so an
        ' existing grid is kept as it is.
        If Me._EnoughControls() Then Return
        Try
            ' Clears old rows first, then suspends layout on every container so that adding many
            ' boxes does not relayout after each one.
            Me._DrawControls()

            Me.SuspendLayout()
            Me.ContentSplitter.SuspendLayout()
            Me.ScrollablePanel.SuspendLayout()
            Me.ContentSplitter.Panel1.SuspendLayout()
            Me.ContentSplitter.Panel2.SuspendLayout()
            Me.ContentSplitter.Height = 0

            Dim theControl As DesignerContext = Me.Session

            If theControl IsNot Nothing Then
                Me.HostProperty.ThemeManager.SetControlEnabled(Me.GenerateNameCheckBox, True)

                Dim culture As System.Globalization.CultureInfo = theControl.GetCulture()

                ' When the session reports a culture with a non-empty name, name generation is
                ' switched off and the checkbox is disabled, overriding the saved choice for this
                ' population.
                If culture IsNot Nothing AndAlso culture.Name <> "" Then
                    GenerateNameCheckBox.Checked = False
                    Me.HostProperty.ThemeManager.SetControlEnabled(Me.GenerateNameCheckBox, False)
                End If

                ' The returned components are drawn in the order of this list, and that order also
                ' sets the row chain and the Tab order.
                Dim controlList As NamedItemList = theControl.CollectComponents(Definitions.ChildScope.a, CType(3, Definitions.SelectionSource), Definitions.ArrangeFlags.a, Definitions.SortMode.c)

                If controlList IsNot Nothing Then
                    Dim positionY As Integer = 0
                    Dim aControl As ControlWrapper
                    For Each aControl In controlList
                        Me._DrawControl(aControl, positionY)
                    Next
                    ' The splitter is made exactly as tall as all rows, so the scrollable panel
                    ' around it can scroll through them.
                    Me.ContentSplitter.Height = positionY
                End If
            End If

            Me.ContentSplitter.ResumeLayout()
            Me.ScrollablePanel.ResumeLayout()
            Me.ContentSplitter.Panel1.ResumeLayout()
            Me.ContentSplitter.Panel2.ResumeLayout()
            Me.ResumeLayout()
            Me.ContentSplitter.Visible = True
            Me.ContentSplitter.Refresh()

        Catch ex As Exception
            Me.HostProperty.ShowException(ex, "")
        Finally
            ' Handlers are attached even when drawing failed part way, so every row built before
            ' the exception can still be navigated.
            Me._AttachEvents()
        End Try
    End Sub

    Protected Overrides Sub OnSessionRefreshed()
    End Sub

    ''' <summary>
    ''' Refresh selection given a list of names
    ''' </summary>
    ''' <param name="selectionList">list of control names</param>
    ''' <remarks></remarks>
    Protected Overrides Sub SelectRow(ByVal selectionList As List(Of String))
        ' Exits when a document is active and rows exist; otherwise every row's highlight is reset
        ' and the first requested name is focused.
        If Me._EnoughControls Then Exit Sub

        Me.RefreshRows()

        ' Only the first name in the list is used; an empty list just leaves the highlights reset.
        If selectionList.Count > 0 Then
            Dim selectedItem As String
            selectedItem = selectionList(0)
            Dim itemX As ControlNameRow = Me._GetControl(selectedItem)
            If itemX IsNot Nothing Then
                itemX.FocusBox(Definitions.RowBox.a)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Connects the checkbox to the grid. With the checkbox focused, Tab goes to the first row's
    ''' text box and Shift+Tab to the last row's name box. Together with the row handlers this
    ''' closes a focus cycle: checkbox, row 0 text, row 0 name, row 1 text, and so on, then back to
    ''' the checkbox.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim _ProcessCmdKey As Boolean = False
        If Me._controlsX IsNot Nothing AndAlso Me._controlsX.Count > 0 Then
            If Me.ActiveControl Is Me.GenerateNameCheckBox Then
                Dim item As ControlNameRow
                Select Case keyData
                    Case Keys.Shift Or Keys.Tab
                        item = Me._controlsX.Item(Me._controlsX.Count - 1)
                        item.FocusBox(Definitions.RowBox.b)
                        _ProcessCmdKey = True

                    Case Keys.Tab
                        item = Me._controlsX.Item(0)
                        item.FocusBox(Definitions.RowBox.a)
                        _ProcessCmdKey = True

                End Select
            End If
        End If

        If Not _ProcessCmdKey Then
            ' Any key not handled here goes to the base form as usual.
            _ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
        End If

        Return _ProcessCmdKey
    End Function

    Protected Overrides Sub FocusFirstField()
        Me.GenerateNameCheckBox.Focus()
        ' After focusing the checkbox the grid is emptied, so no rows remain until PopulateRows
        ' runs again.
        Me._DrawControls()
    End Sub

    Protected Overrides Sub OnDisplayed()

    End Sub

#End Region

#Region "Private methods"

    Private _controlsX As List(Of ControlNameRow)

    ''' <summary>
    ''' Returns the live list, not a copy, so callers see and change the same rows the form uses.
    ''' </summary>
    Friend ReadOnly Property Rows() As List(Of ControlNameRow)
        Get
            Return Me._controlsX
        End Get
    End Property

    Friend Sub RefreshRows()
        If Not Me._controlsX Is Nothing Then
            For Each ctrl As ControlNameRow In Me._controlsX
                ' ActivateRow applies the normal highlight, so this puts every row back to its
                ' unselected colors.
                ctrl.ActivateRow()
            Next
        End If
    End Sub

    Friend Sub AddItem(ByVal item As ControlWrapper)
        ' Selects the row's component in the designer, passing the control that currently has
        ' focus.
        Me.SelectComponent(item, Me.ActiveControl)
    End Sub

#End Region

End Class

''' <summary>
''' Menu command that opens the assistant. It keeps one form for the life of the command and starts
''' a new session on it for the active designer window each time it runs.
''' </summary>
Friend Class ControlNameAssistantCommand
    Inherits CommandBase

#Region "Fields"
    Private _controlNameAssistant As ControlNameAssistantForm
#End Region

#Region "Constructor"
    Friend Sub New(ByVal addin As AddInHost)
        MyBase.New(addin, "ControlNameAssistant", 132, AddInSupport.CommandFlags2.b Or AddInSupport.CommandFlags2.d, AddInSupport.CommandFlags2.a, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub
#End Region

#Region "Overrides"

    Protected Overrides Function Execute() As Boolean
        Dim result As Boolean = False

        ' The wait cursor stays on while the form is created and the session starts.
        Cursor.Current = Cursors.WaitCursor

        Dim activeWindow As WindowWrapper = DocumentFactory.GetWindow(Me.Host, Definitions.ElementSource.ActiveDesigner, ExecutionFlags.Option1, Definitions.ErrorPolicy.Silent)

        ' Initialise the control the first time we call it only
        If _controlNameAssistant Is Nothing Then
            ' Created only on the first run. Later runs reuse the same form and tool window, so
            ' the rows and settings belong to that single instance.
            _controlNameAssistant = New ControlNameAssistantForm
            Dim sCommand As String = Me.Host.GetString("TextCommandControlNameAssistant")
            Me.Host.CreateToolWindow(_controlNameAssistant, Me.Name, sCommand, Me.ImageId, Definitions.ToolWindowKind.b)
        End If

        If _controlNameAssistant IsNot Nothing Then
            _controlNameAssistant.StartSession(activeWindow)
            ' The result is True whenever a form exists, whatever the outcome of StartSession.
            result = True
        End If

        Cursor.Current = Cursors.Default
        Return result
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Display name
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host.GetString("TextCommandControlNameAssistant")
        End Get
    End Property

    ''' <summary>
    ''' The ControlNameAssistant user control
    ''' </summary>
    Friend ReadOnly Property CurrentForm() As ControlNameAssistantForm
        Get
            Return Me._controlNameAssistant
        End Get
    End Property


#End Region

End Class

' A customised textbox. I do this because:
'   * I want to know when enter, arrow keys or tab is pressed
'   * I don't want the sound to be played when an invalid key is pressed
Friend Class NavigationTextBox
    Inherits TextBox

    ''' <summary>
    ''' Handler signature for navigation keys. It receives the full key data, including modifiers
    ''' such as Shift or Control.
    ''' </summary>
    Friend Delegate Sub NavigationKeyHandler(ByVal keyData As Keys)

    Friend Event NavigationKeyPressed As NavigationKeyHandler

    ' Disable sound when arrows are pressed at left/right end of the textbox
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Keys routed to NavigationKeyPressed return True, so the base class never sees them. That
        ' blocks the default Tab move and the beep at the ends of the text.
        Dim _ProcessCmdKey As Boolean = False
        Select Case keyData
            ' Enter/tab
            Case Keys.Enter, Keys.Tab, Keys.Shift Or Keys.Tab, Keys.Up, Keys.Control Or Keys.Up, Keys.Down, Keys.Control Or Keys.Down
                ' Enter, Tab, Up and Down, with the listed modifiers, are always raised as
                ' navigation keys, whatever the caret position.
                RaiseEvent NavigationKeyPressed(keyData)
                _ProcessCmdKey = True
                ' Left
            Case Keys.Left, Keys.Control Or Keys.Left
                ' Left is raised only when the caret is at position 0 with nothing selected;
                ' otherwise it moves the caret inside the box as usual.
                If Me.SelectionStart = 0 And Me.SelectionLength = 0 Then
                    RaiseEvent NavigationKeyPressed(keyData)
                    _ProcessCmdKey = True
                End If
                ' Right
            Case Keys.Right, Keys.Control Or Keys.Right
                ' Right is raised only at the end of the text. For example, with Text "abc" and
                ' the caret at 3 and no selection, the row gets the key; at 2 the caret just
                ' moves.
                If Me.SelectionStart = Me.Text.Length And Me.SelectionLength = 0 Then
                    RaiseEvent NavigationKeyPressed(keyData)
                    _ProcessCmdKey = True
                End If
        End Select

        If Not _ProcessCmdKey Then
            _ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
        End If

        Return _ProcessCmdKey
    End Function

End Class

''' <summary>
''' One row of the grid: it wraps a designer component and its two editors, commits edits back to
''' the component, and moves focus to itself or to its neighbours through _previous and _next.
''' </summary>
Friend Class ControlNameRow

#Region "Fields"
    ''' <summary>
    ''' The last committed name. It starts as the component name, is updated only after a successful
    ''' rename, and is compared against the name box to decide whether a rename is needed.
    ''' </summary>
    Private _originalText As String
    ''' <summary>
    ''' Generated name prefix; the constructor ensures it is never Nothing.
    ''' </summary>
    Private _textAdd As String
    Private _control As ControlWrapper
    Private _textbox As NavigationTextBox
    Private _textbox2 As NavigationTextBox
    Private _previous As ControlNameRow
    Private _next As ControlNameRow
    Private _parent As ControlNameAssistantForm
    Private _checkBox As CheckBox
    Private _context As DesignerContext

#End Region

#Region "private methods"
    Private Sub _Select(ByVal selectionMade As Definitions.ThemeChangeKind)
        ' Both editors of the row are recolored together, so the whole row shows as selected or
        ' not.
        Me._parent.HostProperty.ThemeManager.ApplyTextBoxColors(selectionMade, _textbox, _textbox2)
    End Sub

    Private Sub _SetControlText()
        ' AndAlso short-circuits. No context means nothing is written. The text is committed
        ' first, and the name is committed only if that succeeded and the generate checkbox is
        ' checked.
        If Me._context IsNot Nothing AndAlso _IsControlTextValid(_control) AndAlso Me._checkBox.Checked Then
            _IsControlNameValid(_control)
        End If
    End Sub

    Private Sub _SynchroniseText()
        If Me._context IsNot Nothing Then
            _IsControlNameValid(_control)
        End If
    End Sub

    ''' <summary>
    ''' Renames the component when the name box differs from the last committed name. On failure the
    ''' rows are reset, the name box gets focus back, the document is released, and False is
    ''' returned. Returns True when nothing changed.
    ''' </summary>
    Private Function _IsControlNameValid(ByVal wrapper As ControlWrapper) As Boolean
        _IsControlNameValid = True


        If _textbox.Text <> Me._originalText Then
            If wrapper.RenameControl(_textbox.Text, Definitions.UpdateMode.b) Then
                Me._originalText = _textbox.Text
            Else
                Me._parent.RefreshRows()
                Me.FocusBox(Definitions.RowBox.b)
                Me._parent.ReleaseDocument()
                _IsControlNameValid = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the text box to the component only when the box is editable and differs from the
    ''' component's current text. On failure the rows are reset and the text box is refocused.
    ''' Returns True when nothing needed writing.
    ''' </summary>
    Private Function _IsControlTextValid(ByVal wrapper As ControlWrapper) As Boolean

        _IsControlTextValid = True

        If Not _textbox2.ReadOnly Then
            If wrapper.GetTextValue() <> _textbox2.Text Then
                _IsControlTextValid = wrapper.SetTextValue(_textbox2.Text, Definitions.UpdateMode.b)
                If Not _IsControlTextValid Then
                    Me._parent.RefreshRows()
                    Me.FocusBox(Definitions.RowBox.a)
                End If
            End If
        End If

    End Function

#End Region

#Region "Friend methods"

    ''' <summary>
    ''' RowBox.b gives the name editor and RowBox.a the text editor; any other value returns
    ''' Nothing, which FocusBox checks for.
    ''' </summary>
    Friend Function GetBox(ByVal cell As Definitions.RowBox) As TextBox
        Select Case cell
            Case Definitions.RowBox.b
                GetBox = Me._textbox
            Case Definitions.RowBox.a
                GetBox = Me._textbox2
        End Select
    End Function

    Friend Sub New(ByVal parentControl As ControlNameAssistantForm, ByVal context As DesignerContext, ByVal wrapper As ControlWrapper, ByVal sName As String, ByVal stringToAdd As String, ByVal generateCheckBox As CheckBox, ByVal textEditor As NavigationTextBox, ByVal nameEditor As NavigationTextBox)
        Me._parent = parentControl
        Me._context = context
        Me._control = wrapper
        Me._originalText = sName

        ' In Visual Basic, Nothing compares equal to "", so a Nothing prefix also takes the Else
        ' branch. That keeps StartsWith and Length in FocusBox from receiving Nothing.
        If stringToAdd <> "" Then
            Me._textAdd = stringToAdd
        Else
            Me._textAdd = ""
        End If
        Me._textbox2 = textEditor
        ' The arguments cross over here: _textbox is the name editor and _textbox2 the text
        ' editor. This matches GetBox, where RowBox.b returns _textbox and RowBox.a returns _textbox2.
        Me._textbox = nameEditor
        Me._textbox2.Text = wrapper.GetTextValue()
        Me._textbox.Text = sName
        Me._checkBox = generateCheckBox
    End Sub

    ''' <summary>
    ''' Highlights the row, focuses the chosen box and scrolls it into view. The text box is fully
    ''' selected. In the name box, only the part after the generated prefix is selected: prefix
    ''' "btn" and text "btnSave" give SelectionStart 3 and SelectionLength 4, selecting "Save". An
    ''' empty prefix also matches StartsWith, so the whole name is selected.
    ''' </summary>
    Friend Sub FocusBox(ByVal selectionMade As Definitions.RowBox)
        Me._Select(Definitions.ThemeChangeKind.b)
        Dim box As TextBox = GetBox(selectionMade)

        If Not box Is Nothing Then
            box.Select()
            Select Case selectionMade
                Case Definitions.RowBox.a
                    box.SelectAll()
                Case Definitions.RowBox.b
                    If box.Text.StartsWith(Me._textAdd) Then
                        box.SelectionStart = Me._textAdd.Length
                        box.SelectionLength = box.Text.Length - Me._textAdd.Length
                    Else
                        box.SelectAll()
                    End If
            End Select
            Me._parent.ScrollablePanel.ScrollControlIntoView(box)
        End If
    End Sub

    Friend Sub ActivateRow()
        Me._Select(Definitions.ThemeChangeKind.a)
    End Sub

    ' Register events
    Friend Sub AttachEvents()
        AddHandler _textbox.NavigationKeyPressed, AddressOf _TextBoxControlName_KeyDown
        AddHandler _textbox2.NavigationKeyPressed, AddressOf _TextBoxControlText_KeyDown
        AddHandler _textbox.Enter, AddressOf _TextBox_Enter
        AddHandler _textbox2.Enter, AddressOf _TextBox_Enter
        AddHandler _textbox.Leave, AddressOf _TextBoxControlName_LeaveControl
        AddHandler _textbox2.Leave, AddressOf _TextBoxControlText_LeaveControl
        AddHandler _textbox2.TextChanged, AddressOf _TextBoxControlText_TextChanged
    End Sub

    ' Unregister events
    Friend Sub DetachEvents()
        RemoveHandler _textbox.NavigationKeyPressed, AddressOf _TextBoxControlName_KeyDown
        RemoveHandler _textbox2.NavigationKeyPressed, AddressOf _TextBoxControlText_KeyDown
        RemoveHandler _textbox.Enter, AddressOf _TextBox_Enter
        RemoveHandler _textbox2.Enter, AddressOf _TextBox_Enter
        RemoveHandler _textbox.Leave, AddressOf _TextBoxControlName_LeaveControl
        RemoveHandler _textbox2.Leave, AddressOf _TextBoxControlText_LeaveControl
        RemoveHandler _textbox2.TextChanged, AddressOf _TextBoxControlText_TextChanged

    End Sub

    Friend ReadOnly Property CurrentName() As String
        Get
            Return Me._originalText
        End Get

    End Property

    ''' <summary>
    ''' Write-only links set by the form while drawing; the first row keeps _previous as Nothing and
    ''' the last keeps _next as Nothing.
    ''' </summary>
    Friend WriteOnly Property PreviousRow() As ControlNameRow
        Set(ByVal Value As ControlNameRow)
            Me._previous = Value
        End Set
    End Property

    Friend WriteOnly Property NextRow() As ControlNameRow
        Set(ByVal Value As ControlNameRow)
            Me._next = Value
        End Set
    End Property
#End Region

#Region "Controls handling"

    ''' <summary>
    ''' Keys from the text editor: Enter commits, Tab and Right go to this row's name box, Shift+Tab
    ''' and Left go back to the previous row's name box, and Up or Down go to the text box of the
    ''' row above or below. Shift+Tab on the first row returns to the checkbox.
    ''' </summary>
    Private Sub _TextBoxControlText_KeyDown(ByVal KeyData As Keys)
        Select Case KeyData

            Case Keys.Enter
                Me._SetControlText()

            Case Keys.Tab
                ' Tab
                Me.FocusBox(Definitions.RowBox.b)

            Case Keys.Shift Or Keys.Tab
                ' Shift + Tab
                If Me._previous IsNot Nothing Then
                    Me._previous.FocusBox(Definitions.RowBox.b)
                Else
                    Me._checkBox.Focus()
                End If

            Case Keys.Up, Keys.Control Or Keys.Up
                If Me._previous IsNot Nothing Then
                    Me._previous.FocusBox(Definitions.RowBox.a)
                End If

            Case Keys.Down, Keys.Control Or Keys.Down
                If Me._next IsNot Nothing Then
                    Me._next.FocusBox(Definitions.RowBox.a)
                End If

            Case Keys.Left, Keys.Control Or Keys.Left
                If Me._previous IsNot Nothing Then
                    Me._previous.FocusBox(Definitions.RowBox.b)
                End If

            Case Keys.Right, Keys.Control Or Keys.Right
                Me.FocusBox(Definitions.RowBox.b)
        End Select

    End Sub

    ''' <summary>
    ''' Keys from the name editor: Enter commits the rename, Shift+Tab and Left go to this row's
    ''' text box, Tab and Right go to the next row's text box, and Up or Down stay in the name
    ''' column. Tab on the last row returns to the checkbox.
    ''' </summary>
    Private Sub _TextBoxControlName_KeyDown(ByVal KeyData As Keys)

        Select Case KeyData
            Case Keys.Enter
                ' Enter
                Me._SynchroniseText()
            Case Keys.Tab
                ' Tab
                If Me._next IsNot Nothing Then
                    Me._next.FocusBox(Definitions.RowBox.a)
                Else
                    Me._checkBox.Focus()
                End If
            Case Keys.Shift Or Keys.Tab
                ' Shift + tab
                Me.FocusBox(Definitions.RowBox.a)
            Case Keys.Up, Keys.Control Or Keys.Up
                If Me._previous IsNot Nothing Then
                    Me._previous.FocusBox(Definitions.RowBox.b)
                End If
            Case Keys.Down, Keys.Control Or Keys.Down
                If Me._next IsNot Nothing Then
                    Me._next.FocusBox(Definitions.RowBox.b)
                End If
            Case Keys.Left, Keys.Control Or Keys.Left
                Me.FocusBox(Definitions.RowBox.a)
            Case Keys.Right, Keys.Control Or Keys.Right
                If Me._next IsNot Nothing Then
                    Me._next.FocusBox(Definitions.RowBox.a)
                End If
        End Select

    End Sub

    Private Sub _TextBoxControlText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' On every edit of the text box, this hands the checkbox, the text editor, the name
        ' editor, the generated prefix and the PrefixAfterName option to
        ' FormLayout.CopyCheckedMnemonic.
        Dim settings As ComponentTagsEditor = Me._parent.HostProperty.OptionsManager.GetPage(Of ComponentTagsEditor)()

        Dim autoNumeric As Boolean = settings.PrefixAfterName
        FormLayout.CopyCheckedMnemonic(Me._checkBox, Me._textbox2, Me._textbox, Me._textAdd, autoNumeric)
    End Sub


    Private Sub _TextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Entering either box highlights the row and selects its component in the designer through
        ' the form.
        Me._Select(Definitions.ThemeChangeKind.b)
        Me._parent.AddItem(Me._control)
    End Sub

    Private Sub _TextBoxControlName_LeaveControl(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Once the wrapped component has no site, leaving the box commits nothing and leaves the
        ' highlight as it is.
        If Me._control.Site Is Nothing Then Exit Sub

        Me.ActivateRow()
        ' Leaving the name box resets the highlight and commits only the rename.
        Me._SynchroniseText()
    End Sub

    Private Sub _TextBoxControlText_LeaveControl(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._control.Site Is Nothing Then Exit Sub

        Me.ActivateRow()
        ' Leaving the text box commits the text and, when the checkbox is checked, the name as
        ' well.
        Me._SetControlText()
    End Sub


#End Region

End Class

''' <summary>
''' Holds a language setting, which starts at ExecutionFlags.None, and a dictionary of groups keyed
''' by string. Groups returns the live dictionary, so callers add and remove groups directly.
''' </summary>
Friend Class CatalogRegistry

#Region "Members"
    Private _activeLanguage As ExecutionFlags
    Private _dictionary As Dictionary(Of String, CatalogGroup)
#End Region

#Region "Constructor"
    Friend Sub New()
        Me._activeLanguage = ExecutionFlags.None
        Me._dictionary = New Dictionary(Of String, CatalogGroup)
    End Sub
#End Region

#Region "Properties"
    Friend Property ActiveLanguage() As ExecutionFlags
        Get
            Return _activeLanguage
        End Get
        Set(ByVal Value As ExecutionFlags)
            _activeLanguage = Value
        End Set
    End Property

    Friend ReadOnly Property Groups() As Dictionary(Of String, CatalogGroup)
        Get
            Return _dictionary
        End Get

    End Property
#End Region

End Class

''' <summary>
''' A named list of catalog entries. The private parameterless constructor means a group can only be
''' created with a key.
''' </summary>
Friend Class CatalogGroup

#Region "Members"
    Private _sKey As String
    Private _items As List(Of CatalogEntry)
#End Region

#Region "Constructor"
    Private Sub New()

    End Sub

    Friend Sub New(ByVal sKey As String)
        Me._sKey = sKey
        Me._items = New List(Of CatalogEntry)
    End Sub
#End Region

#Region "Properties"
    Friend ReadOnly Property Name() As String
        Get
            Return _sKey
        End Get

    End Property

    ''' <summary>
    ''' Returns the live list, so entries are added by changing it directly.
    ''' </summary>
    Friend ReadOnly Property Items() As List(Of CatalogEntry)
        Get
            Return Me._items
        End Get
    End Property
#End Region

End Class
