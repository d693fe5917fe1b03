' Provides a find-results pane for text searches with a replace panel that rewrites each found
' match in its source document. The toolbar buttons and the two change buttons enter the flow:
' ButtonReplaceInListNode confirms the action, then the recursive ReplaceInNode walks the result
' tree. File nodes open their document once and share it with their line children. Each line node
' locates its match again, fills in wildcards and edits the text, then closes the document if it
' opened it. Panel visibility is stored per solution in the registry, and m_Host must be set in
' OnActivated before any theme call.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports EnvDTE

Friend Class TextFindResultPane

#Region "Public constants"
    ''' <summary>
    ''' Toolbar command id for running the text find again; ExecuteCommand and QueryCommandState
    ''' match on it.
    ''' </summary>
    Friend Const FindTextCommandId As String = "ID_FIND_TEXT"
    ''' <summary>
    ''' Toolbar command id for the replace-panel toggle; its checked state mirrors
    ''' ReplacePanel.Visible and the stored registry value.
    ''' </summary>
    Friend Const ShowReplacePanelCommandId As String = "ID_SHOW_REPLACE_PANEL"
#End Region

#Region "Private fields"
    ''' <summary>
    ''' Template used in new-line mode; it is passed to the compose dialog and read by ReplaceInNode
    ''' and UsesCodeElementVariables.
    ''' </summary>
    Private m_NewText As String
    ''' <summary>
    ''' Per-solution registry path computed in OnActivated; TogglePanel writes the panel visibility
    ''' under it.
    ''' </summary>
    Private m_WorkspaceSubKey As String
    ''' <summary>
    ''' Starting text offered to the compose dialog, set from outside through SetDefaultNewLineText.
    ''' </summary>
    Private m_DefaultNewLineText As String
    ''' <summary>
    ''' Declared WithEvents so the host's search-panel visibility event reaches
    ''' m_Host_OnSearchPanelVisibilityChanged while this field is set.
    ''' </summary>
    Private WithEvents m_Host As AddInHost
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Public methods"
    Friend Sub SetDefaultNewLineText(ByVal value As String)
        m_DefaultNewLineText = value
    End Sub
#End Region

#Region "Overridden methods"
    ' Arrange the replace panel and the tabs
    Protected Overrides Sub ResizeControls()
        ' Layout failures are swallowed unless FilterHelper classes them as fatal, so a resize
        ' never breaks the pane.
        Try
            ' resize progress bar
            ProgressBar1.Width = PanelStatusBar.ClientSize.Width - 2 * ProgressBar1.Left

            ' When visible, the replace panel sits directly above whichever bottom bar is showing
            ' and the tabs shrink to end above it.
            If ReplacePanel.Visible Then
                If PanelStatusBar.Visible Then
                    ReplacePanel.Top = PanelStatusBar.Top - ReplacePanel.Height
                Else
                    ReplacePanel.Top = StatusStripFindResult.Top - ReplacePanel.Height
                End If
                ' The gap below the tabs equals their left offset, e.g. panel top 300, tabs top 30
                ' and left 4 give a height of 266.
                ResultTabs.Height = ReplacePanel.Top - ResultTabs.Top - ResultTabs.Left
            Else
                ' With the panel hidden, the base layout is used unchanged.
                MyBase.ResizeControls()
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    ' Define the commands of the toolbar
    Protected Overrides Sub RegisterCommands()
        MyBase.RegisterCommands()

        ' Adds the find command as a split drop-down with caption, unchecked, in the find-results
        ' category.
        Me.ResultsWindow().Commands.AddCommand(FindTextCommandId, "TextCommandFindText", 8, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Split, Definitions.CommandFlags.Caption Or Definitions.CommandFlags.DropDown, AddInSupport.CommandCategory.FindResults)
        ' Adds the replace-panel toggle as a standard captioned command; OnActivated resets its
        ' checked state from the registry.
        Me.ResultsWindow().Commands.AddCommand(ShowReplacePanelCommandId, "TextShowReplacePanel", 9, Definitions.CheckState3.Checked, Definitions.CommandGroup.Standard, Definitions.CommandFlags.Caption, AddInSupport.CommandCategory.FindResults)
    End Sub

    ' Called when theme has changed
    Protected Overrides Sub RefreshControl(ByVal refreshTheme As Boolean)
        ' Passes the current host theme so SetupTheme can decide whether the replace controls are
        ' enabled.
        SetupTheme(refreshTheme, Host.Theme)
    End Sub

    ' Called when the control is activated
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' m_Host is assigned here because OnDeactivating clears it; the visibility handler calls
        ' SetupTheme, which dereferences m_Host.
        m_Host = Host
        ' The registry key depends on the solution name, so each solution remembers its own panel
        ' visibility.
        m_WorkspaceSubKey = Host.GetRegistryPath(Definitions.RegistryArea.Workspace, Host.SolutionManager.GetSolutionName())

        ' Defaults to hidden when no value is stored, and keeps the toggle's check mark and the
        ' panel in step.
        If RegistryHelper.ReadBooleanValue(Host, RegistryHive.CurrentUser, m_WorkspaceSubKey, "ReplacePanelVisible", False) Then
            Me.ResultsWindow().Commands.Item(ShowReplacePanelCommandId).Checked = True
            ReplacePanel.Visible = True
        Else
            Me.ResultsWindow().Commands.Item(ShowReplacePanelCommandId).Checked = False
            ReplacePanel.Visible = False
        End If

        ' Raised only after m_Host and the panel state are set, so the handler sees the restored
        ' visibility.
        m_Host.NotifySearchPanelVisibilityChanged()
    End Sub

    ' Called to query the state of a command of the toolbar
    Protected Overrides Sub QueryCommandState(ByVal ID As String, ByRef handled As Boolean)
        Select Case ID
            ' Both pane commands are marked handled here; all others fall through to the base
            ' pane.
            Case FindTextCommandId, ShowReplacePanelCommandId
                handled = True
            Case Else
                MyBase.QueryCommandState(ID, handled)
        End Select
    End Sub

    ' Called when a command of the toolbar has been clicked
    Protected Overrides Sub ExecuteCommand(ByVal ID As String)
        Dim operation As TextFindOperation
        Dim handler As TextFindHandler
        Select Case ID
            Case FindTextCommandId
                ' The cast assumes the pane's find handler is a TextFindHandler; any other type
                ' throws an InvalidCastException.
                handler = CType(Me.FindHandler, TextFindHandler)
                operation = handler.GetOperation()
                operation.Find()
            Case ShowReplacePanelCommandId
                ' Toggling is ignored while the pane is busy, see TogglePanel.
                TogglePanel()
            Case Else
                MyBase.ExecuteCommand(ID)
        End Select
    End Sub

    ' Translate and lay out the controls
    Protected Overrides Sub UpdateStatus()
        ' Captions are set before positions are computed, because the layout below reads the Right
        ' edges of the captioned controls.
        MyBase.UpdateStatus()
        FormLayout.SetLocalizedCaption(Host, NewTextRadio, "TextReplaceWithNewText")
        FormLayout.SetLocalizedCaption(Host, NewLineRadio, "TextReplaceWithNewLine")

        Dim lng As Integer
        ' The replace combo and compose button start 10 pixels right of the wider radio button, so
        ' they line up past both labels.
        If NewTextRadio.Width > NewLineRadio.Width Then
            lng = NewTextRadio.Right + 10
        Else
            lng = NewLineRadio.Right + 10
        End If

        ReplaceWithCombo.Left = lng
        Try
            ' The combo takes the rest of the panel width; a non-fatal failure here leaves the old
            ' width and the layout continues.
            ReplaceWithCombo.Width = ReplacePanel.ClientSize.Width - lng
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        ComposeButton.Left = lng
        FormLayout.SetLocalizedCaption(Host, ComposeButton, "TextComposeNewLine")
        FormLayout.SetLocalizedCaption(Host, ChangeSelectedButton, "TextChangeSelectedNode")
        FormLayout.SetLocalizedCaption(Host, ChangeAllButton, "TextChangeAllNodes")

        ' The change buttons and the keep-open check box are chained left to right with 10-pixel
        ' gaps, each placed after the previous caption is set.
        ChangeAllButton.Left = ChangeSelectedButton.Right + 10

        FormLayout.SetLocalizedCaption(Host, KeepOpenCheckBox, "TextKeepModifiedDocumentOpen")
        KeepOpenCheckBox.Left = ChangeAllButton.Right + 10
    End Sub

    ' Detach the host before state is saved
    Protected Overrides Sub OnDeactivating()
        ' Clearing the WithEvents field unhooks its events. SetupTheme needs m_Host and must
        ' not run until OnActivated sets it again.
        m_Host = Nothing
    End Sub
#End Region

#Region "Private methods"
    ' Setup theme of controls
    Private Sub SetupTheme(ByVal refreshTheme As Boolean, ByVal theme As Definitions.ThemeMode)
        ' Controls are enabled only in the automatic theme and when no refresh or busy state is
        ' signalled; any fixed theme disables them.
        Dim enable As Boolean
        If theme <> Definitions.ThemeMode.Automatic Then
            enable = False
        Else
            enable = Not refreshTheme
        End If
        m_Host.ThemeManager.SetControlsEnabled(ReplacePanel.Controls, enable)
    End Sub

    ' Replace wild cards in a text
    Private Function ReplaceWildCards(ByVal text As String, ByVal foundText As String, ByVal foundLines As String, ByVal textBefore As String, ByVal textAfter As String, ByVal projectItem As ProjectItemWrapper, ByVal codeElement As CodeModelItem) As String
        Try
            ' The input is assigned first, so after a non-fatal error the caller gets the text as
            ' substituted so far.
            ReplaceWildCards = text
            If ReplaceWildCards <> "" Then
                ' Each placeholder name from the host is replaced in turn by the found text, found
                ' lines, and the text before and after the match.
                ReplaceWildCards = ReplaceWildCards.Replace(Host.Placeholders(Definitions.ExpressionItemId.FoundText).Name, foundText)
                ReplaceWildCards = ReplaceWildCards.Replace(Host.Placeholders(Definitions.ExpressionItemId.FoundLines).Name, foundLines)
                ReplaceWildCards = ReplaceWildCards.Replace(Host.Placeholders(Definitions.ExpressionItemId.TextBeforeFound).Name, textBefore)
                ReplaceWildCards = ReplaceWildCards.Replace(Host.Placeholders(Definitions.ExpressionItemId.TextAfterFound).Name, textAfter)
                ' Template expansion runs last, so variables such as file, project or code element
                ' are resolved after the found-text placeholders are filled.
                ReplaceWildCards = EditHelper.ExpandTemplate(Host, Definitions.TemplateSource.Default, "", ReplaceWildCards, projectItem, codeElement)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ' Non-fatal errors are reported to the user instead of being rethrown.
            Host.ShowException(ex, "")
        End Try
    End Function

    ' Return the project item of a node
    Private Sub GetProjectItem(ByVal node As SymbolTreeNode, ByRef projectItem As ProjectItemWrapper, ByRef scopeKind As ScopeFlags)
        ' Defaults are set first, so a null node or a node without an owner yields Nothing and
        ' Scope1.
        projectItem = Nothing
        scopeKind = ScopeFlags.Scope1
        If Not node Is Nothing Then
            Dim owner As INodeBuilder = node.GetOwner()
            If Not owner Is Nothing Then
                ' The owner is assumed to be a ScopedOperationBase; any other type throws, and the
                ' callers' handlers report it.
                Dim operation As ScopedOperationBase = CType(owner, ScopedOperationBase)
                ' Resolves the item with the Load option, which the later window lookup relies on.
                projectItem = operation.ResolveSymbol(Definitions.FileOptions.Load, AddInSupport.ScopeSelector.Default)
                scopeKind = operation.Kind
            End If
        End If
    End Sub

    ' Return window and document of a project item
    Private Function GetWindowAndDocument(ByVal projectItem As ProjectItemWrapper, ByVal scopeKind As ScopeFlags, ByRef keepOpen As Boolean, ByRef window As WindowWrapper, ByRef iDocument As TextDocument) As Boolean
        ' Stays False unless a text document is found, so a missing window or document reports
        ' failure.
        Dim canEdit As Boolean = False

        window = Nothing
        iDocument = Nothing
        If Not projectItem Is Nothing Then
            ' Must be read before GetWindow, which opens the document. HandleClose later uses
            ' keepOpen to tell an already open document from one opened just for the replacement.
            keepOpen = projectItem.IsOpen(scopeKind)
            window = projectItem.GetWindow(scopeKind, Definitions.ErrorPolicy.Silent, Definitions.LookupMode.Default)
            If Not window Is Nothing Then
                ' Only the active text document of the window is used for edits.
                iDocument = window.ActiveTextDocument
                If Not iDocument Is Nothing Then
                    ' For items that support this lookup option, editability is decided by
                    ' test-writing the document; others are assumed editable.
                    If projectItem.Supports(Definitions.LookupOption.Default) Then
                        canEdit = RewriteDocumentText(iDocument)
                    Else
                        canEdit = True
                    End If
                End If
            End If
        End If

        Return canEdit
    End Function

    ' Rewrite the whole text of a document
    Private Function RewriteDocumentText(ByVal iDocument As TextDocument) As Boolean
        ' Returns True only when the full-text rewrite succeeds; non-fatal exceptions give False.
        Dim rc As Boolean = False
        If Not iDocument Is Nothing Then
            Dim iEPStart As EditPoint = EditHelper.CreateStartEditPoint(Host, iDocument)
            If Not iEPStart Is Nothing Then
                ' A second edit point is created at the start and moved to the end, so the two
                ' span the whole document.
                Dim iEPEnd As EditPoint = EditHelper.CreateStartEditPoint(Host, iDocument)
                If Not iEPEnd Is Nothing AndAlso EditHelper.MoveCursor(Host, iEPEnd, AddInSupport.EditAction.EndOfDocument) Then
                    Try
                        Dim s As String = EditHelper.GetTextRange(Host, iEPStart, iEPEnd)
                        ' Writes the document's own text back over itself while keeping markers,
                        ' so success shows the document accepts edits.
                        iEPStart.ReplaceText(iEPEnd, s, CInt(vsEPReplaceTextOptions.vsEPReplaceTextKeepMarkers))

                        rc = True
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then Throw
                    End Try
                End If
            End If
        End If

        Return rc
    End Function

    ' Action to open and close the panel
    Private Sub TogglePanel()
        If Not Me.IsBusy() Then
            Try
                ' The new visibility is saved to the registry and reflected in the toolbar check
                ' mark before layout runs again.
                ReplacePanel.Visible = Not ReplacePanel.Visible
                RegistryHelper.WriteBooleanValue(Host, RegistryHive.CurrentUser, m_WorkspaceSubKey, "ReplacePanelVisible", ReplacePanel.Visible)
                Me.ResultsWindow().Commands.Item(ShowReplacePanelCommandId).Checked = ReplacePanel.Visible
                ResizeControls()
                ' Focus moves to the combo only in plain-text mode; focusing it would otherwise
                ' switch the radio back to plain text.
                If ReplacePanel.Visible AndAlso NewTextRadio.Checked AndAlso ReplaceWithCombo.CanFocus Then
                    ReplaceWithCombo.Focus()
                End If
            Catch ex As Exception
                Host.ShowException(ex, "")
            End Try
        End If
    End Sub

    ' "Compose new line..." button click
    Private Sub ComposeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComposeButton.Click
        Try
            If Not Me.IsBusy() Then
                ' The editor's tab size is handed to the compose dialog.
                Dim tabSize As Integer = TextEditorSettings.GetTabSize(Host)
                Using frm As New ComposeLineForm
                    ' The dialog allows found-text, line, file, project, solution and code-element
                    ' variables, and starts from m_DefaultNewLineText and m_NewText.
                    If frm.Execute(Host, Host.GetString("TextFormComposeNewLine"), Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(10), Host.GetString("TextNewLine"), Definitions.ConditionFlags.FoundText Or Definitions.ConditionFlags.FoundLines Or Definitions.ConditionFlags.TextBefore Or Definitions.ConditionFlags.TextAfter Or Definitions.ConditionFlags.FileName Or Definitions.ConditionFlags.ProjectName Or Definitions.ConditionFlags.SolutionName Or Definitions.ConditionFlags.CodeElement, Definitions.EditFlags.Declaration, tabSize, m_DefaultNewLineText, m_NewText) = System.Windows.Forms.DialogResult.OK Then
                        ' Accepting the dialog switches to new-line mode, so the next replacement
                        ' uses the composed template.
                        NewLineRadio.Checked = True
                    End If
                End Using
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ' "Replace with" control got focus
    Private Sub ReplaceWithCombo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplaceWithCombo.GotFocus
        ' Any focus on the combo selects plain-text mode, so typing a value implies replacing with
        ' it.
        NewTextRadio.Checked = True
    End Sub

    ' Replace in the selected node or in all nodes
    Private Sub ButtonReplaceInListNode(ByVal mode As ReplaceScope)
        Try
            If Not Me.IsBusy() Then
                Dim needsCodeElement As Boolean

                ' list
                Dim list As ResultTreeView = Me.GetTreeView()
                If Not list Is Nothing Then

                    If AskForReplacement(list, mode) Then

                        ' The wait cursor is reset below whether or not the user confirmed.
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Dim closeMode As DisplayMode
                        Dim i As Integer
                        Dim node As SymbolTreeNode

                        ' The combo text is the replacement in plain-text mode; in new-line mode
                        ' ReplaceInNode uses m_NewText instead.
                        Dim s As String = Me.ReplaceWithCombo.Text
                        RememberComposedText(s)
                        ' Code elements are located per match only when the template uses
                        ' code-element variables.
                        needsCodeElement = EditHelper.UsesCodeElementVariables(Host, m_NewText)
                        ' Keep-open maps to the Default close mode and otherwise to Compact;
                        ' HandleClose gets this mode for each document it opened.
                        If KeepOpenCheckBox.Checked Then
                            closeMode = DisplayMode.Default
                        Else
                            closeMode = DisplayMode.Compact
                        End If

                        ' choose...
                        Select Case mode
                            Case ReplaceScope.AllNodes ' all
                                ' Top-level nodes are processed from last to first, and the first
                                ' failure stops the loop, leaving the remaining nodes untouched.
                                For i = list.Nodes.Count - 1 To 0 Step -1
                                    node = CType(list.Nodes(i), SymbolTreeNode)
                                    If Not ReplaceInNode(list, node, s, Me.NewLineRadio.Checked, NodeTraversal.Self, needsCodeElement, closeMode) Then
                                        Exit For
                                    End If
                                Next i
                            ' Only the selected node and its subtree are processed; a failure
                            ' there is already reported inside.
                            Case ReplaceScope.SelectedNode ' only selected
                                If Not list.SelectedNode Is Nothing Then
                                    node = CType(list.SelectedNode, SymbolTreeNode)
                                    ReplaceInNode(list, node, s, Me.NewLineRadio.Checked, NodeTraversal.Self, needsCodeElement, closeMode)
                                End If
                        End Select

                    End If

                    System.Windows.Forms.Cursor.Current = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Host.ShowException(ex, "")
        End Try
    End Sub

    ' Ask user if replacement
    ' should be made for all nodes
    Private Function AskForReplacement(ByVal list As ResultTreeView, ByVal mode As ReplaceScope) As Boolean
        AskForReplacement = False

        ' Confirmation is needed only for all nodes; an empty list returns False, so nothing runs.
        Select Case mode
            Case ReplaceScope.AllNodes ' all
                If list.Nodes.Count > 0 Then
                    ' In background run mode no dialog is shown and replacement always proceeds.
                    If Host.RunMode = Definitions.CommandDefinition.Background Then
                        AskForReplacement = True
                    ElseIf Host.ShowMessage(Host.GetString("MsgConfirmReplacement"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        AskForReplacement = True
                    End If
                End If
            ' A selected node is enough; no confirmation is asked.
            Case ReplaceScope.SelectedNode ' only selected
                If Not list.SelectedNode Is Nothing Then
                    AskForReplacement = True
                End If
        End Select
    End Function

    ' Store text that has been composed
    Private Sub RememberComposedText(ByVal s As String)
        ' Empty text is not stored; other text is added at the top of the combo list.
        If s <> "" Then
            ' store text that user has put manually
            Dim add As Boolean = True
            ' Only the first item is compared, so the same text further down the list can be added
            ' again at the top.
            If ComboBoxItemsHasFirst(s) Then
                add = False
            End If
            If add Then
                ReplaceWithCombo.Items.Insert(0, s)
            End If
        End If
    End Sub

    ' Whether the first item of the list is the given text
    Private Function ComboBoxItemsHasFirst(ByVal s As String) As Boolean
        ' False on an empty list; otherwise compares the first item's string form exactly.
        Return ReplaceWithCombo.Items.Count > 0 AndAlso ReplaceWithCombo.Items(0).ToString() = s
    End Function

    ' Replace the found text of a node in its document
    Private Function ReplaceInNode(ByVal node As SymbolTreeNode, ByVal projectItem As ProjectItemWrapper, ByVal window As WindowWrapper, ByVal iDocument As TextDocument, ByVal text As String, ByVal isNewLine As Boolean, ByVal needsCodeElement As Boolean) As Boolean
        Dim endLine, endCol, startLine, startCol As Integer
        Dim codeElement As CodeModelItem = Nothing
        Dim iEPEnd As EditPoint
        Dim operation As TextRangeOperation
        Dim owner As INodeBuilder
        Dim iEPStart As EditPoint
        Dim line1, foundText, line2, foundLines As String
        Dim textBefore As String = Nothing
        Dim textAfter As String = Nothing
        Dim startLineFound As String = Nothing

        Try
            ' Any missing project item, window, owner or document leaves the result False, and the
            ' caller stops its loop.
            ReplaceInNode = False

            If Not projectItem Is Nothing AndAlso Not window Is Nothing Then
                owner = node.GetOwner()
                ' Only nodes whose owner is a TextRangeOperation can be replaced; others report
                ' failure.
                If Not owner Is Nothing AndAlso TypeOf owner Is TextRangeOperation Then
                    operation = CType(owner, TextRangeOperation)

                    If Not iDocument Is Nothing Then

                        ' start and end of document
                        iEPStart = EditHelper.CreateStartEditPoint(Host, iDocument)
                        If Not iEPStart Is Nothing Then
                            iEPEnd = EditHelper.CreateStartEditPoint(Host, iDocument)
                            If Not iEPEnd Is Nothing Then

                                ' The match is located again in the current document with exact
                                ' comparison, because earlier edits may have moved it.
                                operation.FindTextLocationIn(projectItem, window, Definitions.ComparisonMode.Exact, startLine, startCol, endLine, endCol, startLineFound)

                                ' A start line of 0 means the match was not found; the user sees
                                ' the node and a warning with the trimmed line, and the result
                                ' stays False.
                                If startLine = 0 Then
                                    window.Activate()
                                    SelectAndShowNode(node)

                                    ' notify user
                                    Host.ShowMessage(Host.GetString("MsgLineWithTextNotFound", New String() {startLineFound.Trim()}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                ElseIf EditHelper.TryMoveTo(iEPStart, startLine, startCol) AndAlso EditHelper.TryMoveTo(iEPEnd, endLine, endCol) Then

                                    foundText = EditHelper.GetTextRange(Host, iEPStart, iEPEnd)
                                    foundLines = EditHelper.GetLines(iEPStart, iEPEnd.Line - iEPStart.Line + 1).Trim()

                                    ' text before the found text
                                    line1 = EditHelper.GetLines(iEPStart, 1)
                                    ' LineCharOffset is 1-based, so for "abc foo def" with the
                                    ' match at offset 5 the text before is "abc "; an empty line
                                    ' leaves it Nothing.
                                    If line1 <> "" Then textBefore = line1.Substring(0, iEPStart.LineCharOffset - 1)
                                    line1 = line1.Trim()
                                    ' text after the found text
                                    line2 = EditHelper.GetLines(iEPEnd, 1)
                                    ' With the match ending at offset 8 in the same line,
                                    ' Substring(7) gives " def" as the text after.
                                    If line2 <> "" Then textAfter = line2.Substring(iEPEnd.LineCharOffset - 1)
                                    line2 = line2.Trim()

                                    If isNewLine Then
                                        If needsCodeElement Then
                                            ' Finds the code element that contains the match
                                            ' start, only when the template needs it.
                                            codeElement = CodeModelItem.FindElementAtPoint(Host, iEPStart, Definitions.ElementKind.Any, AddInSupport.SearchScope.Containing)
                                        End If
                                        ' New-line mode ignores the incoming text and starts from
                                        ' the composed template.
                                        text = m_NewText
                                        ' replace wild cards of the found ranges
                                        text = ReplaceWildCards(text, operation.Ranges)
                                        ' replace wild cards
                                        text = ReplaceWildCards(text, foundText, foundLines, textBefore, textAfter, projectItem, codeElement)

                                        ' replace whole lines
                                        If EditHelper.MoveCursor(Host, iEPStart, AddInSupport.EditAction.StartOfLine) Then
                                            If EditHelper.MoveCursor(Host, iEPEnd, AddInSupport.EditAction.EndOfLine) Then
                                                ReplaceInNode = EditHelper.ReplaceTextBetween(Host, iEPStart, iEPEnd, text, Definitions.ReplaceFlags.PreserveEmptyLines)
                                            End If
                                        End If
                                    Else

                                        ' Plain mode replaces only the matched range, using range
                                        ' wildcards but no placeholders, and preserves everything
                                        ' else.
                                        text = ReplaceWildCards(text, operation.Ranges)

                                        ' replace text
                                        ReplaceInNode = EditHelper.ReplaceTextBetween(Host, iEPStart, iEPEnd, text, Definitions.ReplaceFlags.PreserveAll)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ReplaceInNode = False
            ' Fatal exceptions are rethrown; the rest are shown and count as a failed replacement.
            If FilterHelper.IsFatalException(ex) Then Throw
            Host.ShowException(ex, "")
        End Try
    End Function

    ' Replace \1, \2... by the found ranges
    Private Function ReplaceWildCards(ByVal s As String, ByVal ranges As List(Of String)) As String
        Dim i As Integer
        Dim s1 As String

        ' Returns the input with \1, \2 and so on replaced by the ranges in order, e.g. "x\2\1"
        ' with ranges foo and bar gives "xbarfoo".
        If s <> "" Then
            ReplaceWildCards = s
            If Not ranges Is Nothing Then
                ' Range i maps to list index i - 1, so \1 is the first captured range.
                For i = 1 To ranges.Count
                    s1 = ranges.Item(i - 1)
                    ReplaceWildCards = ReplaceWildCards.Replace("\" & i.ToString(), s1)
                Next
            End If
        End If
    End Function

    Private Function ReplaceInNode(ByVal list As ResultTreeView, ByVal node As SymbolTreeNode, ByVal text As String, ByVal isNewLine As Boolean, ByVal traversal As NodeTraversal, ByVal needsCodeElement As Boolean, ByVal closeMode As DisplayMode) As Boolean
        ' Entry point for a tree node: no document is open yet, so each file or line node opens
        ' its own.
        ReplaceInNode = ReplaceInNode(list, node, text, isNewLine, traversal, needsCodeElement, closeMode, Nothing, Nothing, Nothing)
    End Function

    Private Function ReplaceInNode(ByVal list As ResultTreeView, ByVal node As SymbolTreeNode, ByVal text As String, ByVal isNewLine As Boolean, ByVal traversal As NodeTraversal, ByVal needsCodeElement As Boolean, ByVal closeMode As DisplayMode, ByVal projectItem As ProjectItemWrapper, ByVal window As WindowWrapper, ByVal iDocument As TextDocument) As Boolean
        Dim keepOpen As Boolean = False
        Dim scopeKind As ScopeFlags
        Dim ownsDocument As Boolean
        Dim found As Boolean = False
        Dim i As Integer
        Dim child As SymbolTreeNode

        Try
            Dim kind As Definitions.NodeKind = node.GetKind()
            ' A line node either opens its own document or reuses the one its parent file node
            ' passed in.
            If kind = Definitions.NodeKind.Line Then
                If projectItem Is Nothing Then
                    ' open the document of the node
                    ownsDocument = True
                    ' Opening here makes this node the owner, so it also closes the document after
                    ' a successful replacement.
                    GetProjectItem(node, projectItem, scopeKind)
                    If Not projectItem Is Nothing Then
                        found = GetWindowAndDocument(projectItem, scopeKind, keepOpen, window, iDocument)
                    End If
                Else
                    ' the document was opened by the parent node
                    ownsDocument = False
                    ' A parent file node opened the document and closes it after all its children.
                    found = True
                End If
                If found Then
                    found = ReplaceInNode(node, projectItem, window, iDocument, text, isNewLine, needsCodeElement)
                End If
                If found Then
                    If ownsDocument Then
                        ' Closing uses the open state read before opening, so documents that were
                        ' already open stay open in keep-open mode.
                        found = window.HandleClose(projectItem, keepOpen, closeMode)
                        If found Then
                            projectItem = Nothing
                            window = Nothing
                            iDocument = Nothing
                        End If
                    End If
                End If
            Else
                ' Non-line nodes succeed by default; only file nodes open a document, other
                ' grouping nodes pass the inherited one down.
                found = True
                If node.GetKind() = Definitions.NodeKind.File Then
                    GetProjectItem(node, projectItem, scopeKind)
                    If Not projectItem Is Nothing Then
                        ' Only code files get a window and document; for other files the children
                        ' get no window and their replacement reports failure.
                        If projectItem.IsCodeFile() Then
                            found = GetWindowAndDocument(projectItem, scopeKind, keepOpen, window, iDocument)
                        End If
                    End If
                End If
                If found Then
                    ' Children run last to first, so removing a processed child does not shift the
                    ' indices still to come; the first failure stops the loop.
                    For i = node.Nodes.Count - 1 To 0 Step -1
                        child = CType(node.Nodes(i), SymbolTreeNode)
                        found = ReplaceInNode(list, child, text, isNewLine, NodeTraversal.Children, needsCodeElement, closeMode, projectItem, window, iDocument)
                        If Not found Then
                            Exit For
                        End If
                    Next i
                End If
                If node.GetKind() = Definitions.NodeKind.File Then
                    If found AndAlso Not window Is Nothing Then
                        ' The file's document is closed only when all children succeeded and a
                        ' window was opened.
                        found = window.HandleClose(projectItem, keepOpen, closeMode)
                    End If
                    If found Then
                        projectItem = Nothing
                        window = Nothing
                        iDocument = Nothing
                    End If
                End If
            End If

            ' remove node from view
            If found Then
                ' Children are removed from the tree once replaced; a top-level node stays and the
                ' selection moves on to the next node.
                Select Case traversal
                    Case NodeTraversal.Children ' remove node
                        If node.GetKind() = Definitions.NodeKind.Line Then
                            ' Each removed line node lowers list.ResultCount by one before the
                            ' results message is refreshed.
                            list.ResultCount = list.ResultCount - 1
                            UpdateResultsMessage(list)
                        End If
                        node.Remove()
                    Case NodeTraversal.Self ' move to the next node
                        NavigateToNextNode(list, node)
                End Select
            End If

        Catch ex As Exception
            ' Any non-fatal error counts as a failure, which stops the enclosing loops.
            found = False
            If FilterHelper.IsFatalException(ex) Then Throw
            Host.ShowException(ex, "")
        End Try
        Return found
    End Function

    Private Sub ChangeSelectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeSelectedButton.Click
        ' Replaces only in the selected node's subtree, with no confirmation.
        ButtonReplaceInListNode(ReplaceScope.SelectedNode)
    End Sub

    Private Sub ChangeAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeAllButton.Click
        ' Replaces in every result after the user confirms, unless the host runs in background
        ' mode.
        ButtonReplaceInListNode(ReplaceScope.AllNodes)
    End Sub

    Private Sub m_Host_OnSearchPanelVisibilityChanged() Handles m_Host.OnSearchPanelVisibilityChanged
        ' Passing the busy state disables the replace controls during a search in the automatic
        ' theme.
        SetupTheme(Me.IsBusy(), Host.Theme)
    End Sub

    ''' <summary>
    ''' Chooses between all top-level nodes and only the selected node in ButtonReplaceInListNode
    ''' and AskForReplacement.
    ''' </summary>
    Private Enum ReplaceScope As Integer
        AllNodes = 1
        SelectedNode = 2
    End Enum

    ''' <summary>
    ''' Self marks a node the user picked, which moves the selection on; Children marks a
    ''' descendant, which is removed after success.
    ''' </summary>
    Private Enum NodeTraversal As Integer
        Children = 1
        Self = 2
    End Enum
#End Region

End Class
