Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Base of the result panes. The pane owns a toolbar and a context menu (its results window), a
''' status strip with one message per group and a progress panel shown while its command runs.
''' The command's progress reaches the pane through IDisplaySettings.
''' </summary>
Friend MustInherit Class ResultsControlBase
    Inherits UserControl
    Implements IDisplaySettings

    ''' <summary>
    ''' The owning command, Nothing until Initialize. Host() and FindHandler read it, and
    ''' OnVisibleChanged activates nothing while it is Nothing.
    ''' </summary>
    Private _operation As TextCommandBase
    ''' <summary>
    ''' ProcessCmdKey tests the AllowCancel bit of these flags before Esc may cancel a run.
    ''' </summary>
    Private _flags As Definitions.FlagGroup
    ''' <summary>
    ''' Created in the constructor and kept for the pane's life. OnResize tests it because
    ''' ResizeControls reads the toolbar through it.
    ''' </summary>
    Private _window As ResultsToolWindow
    ''' <summary>
    ''' True from BeginResults until EndResults. While it is set, UpdateCommandStates disables every
    ''' command and Run ignores clicks.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Set by Esc or Shutdown and cleared only by BeginResults, so CanAddResults stays False after
    ''' a cancelled run until the next one starts.
    ''' </summary>
    Private _cancelRequested As Boolean
    ''' <summary>
    ''' Holds the position exactly as the command set it. The progress bar gets a clamped copy, so
    ''' Position and Done may read beyond the bar's range.
    ''' </summary>
    Private _progressValue As Integer
    ''' <summary>
    ''' One status label per group, created on first use and never removed. ClearMessages only
    ''' empties and hides them.
    ''' </summary>
    Private _messageLabels As New Dictionary(Of Definitions.FlagGroup, ToolStripStatusLabel)
    ''' <summary>
    ''' Display name of the current run's command, or an empty string when there is none. It is
    ''' shown when the run begins and ends.
    ''' </summary>
    Private _runText As String = ""

    Friend PanelStatusBar As Panel
    Friend ProgressBar1 As ProgressBar
    Friend StatusStripFindResult As StatusStrip

    ''' <summary>
    ''' Both bars dock to the bottom, and the order they are added decides which sits lowest. The
    ''' progress panel stays hidden until a run begins.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        StatusStripFindResult = New StatusStrip()
        StatusStripFindResult.Dock = DockStyle.Bottom
        StatusStripFindResult.SizingGrip = False

        PanelStatusBar = New Panel()
        PanelStatusBar.Dock = DockStyle.Bottom
        PanelStatusBar.Height = 24
        PanelStatusBar.Visible = False

        ProgressBar1 = New ProgressBar()
        ProgressBar1.Left = 4
        ProgressBar1.Top = 4
        ProgressBar1.Height = 16
        ProgressBar1.Minimum = 0

        PanelStatusBar.Controls.Add(ProgressBar1)
        Me.Controls.Add(PanelStatusBar)
        Me.Controls.Add(StatusStripFindResult)

        ' The window is created last and its toolbar is not added here; Initialize attaches it.
        _window = New ResultsToolWindow(Me)
    End Sub

#Region "Entry points of the owning command"

    ''' <summary>
    ''' Binds the pane to its command and builds its toolbar, menu and messages.
    ''' </summary>
    Friend Sub Initialize(ByVal operation As TextCommandBase, ByVal flags As Definitions.FlagGroup)
        ' Order matters here. _operation is set first because Host(), which RegisterCommands and
        ' Place rely on, reads it. Attach puts the toolbar in the pane before the commands fill it
        ' and before ResizeControls asks for its bottom. UpdateCommandStates runs last, so the
        ' states come from the pane's own QueryCommandState.
        _operation = operation
        _flags = flags
        _window.Attach()
        RegisterCommands()
        ConfigureListView()
        ApplyImageList()
        UpdateStatus()
        ResizeControls()
        OnTreeReady()
        _window.UpdateCommandStates()
    End Sub

    ''' <summary>
    ''' A run starts: the pane loads the run's context and command and shows the progress panel.
    ''' </summary>
    Friend Sub BeginResults(ByVal context As ContextualOperation, ByVal command As CommandBase2, ByVal reason As Definitions.ActivationReason)
        ' The bar's Value is reset before Maximum goes to 1, so the value stays in range. The
        ' command then sets its real total through the Total property.
        _busy = True
        _cancelRequested = False
        _progressValue = 0
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = 1
        ' The panel is made visible before ResizeControls, so the display control ends at the
        ' panel's top.
        PanelStatusBar.Visible = True
        If command IsNot Nothing Then
            _runText = command.DisplayName
        Else
            _runText = ""
        End If
        ResizeControls()
        MakeActiveResults()
        ' The window of the results is brought up as the run starts.
        If Host() IsNot Nothing Then Host().ShowToolWindow(Me)
        ' OnCommandBegin clears the old messages before LoadTreeData, so the pane loads its data
        ' under a fresh status strip.
        OnCommandBegin(_runText)
        LoadTreeData(context, command, reason)
        ' With _busy now True, this disables every command for the length of the run.
        _window.UpdateCommandStates()
    End Sub

    ''' <summary>
    ''' The owning command shuts down: a run still going is stopped and the pane deactivated.
    ''' </summary>
    Friend Sub Shutdown()
        ' Cancel is raised first, so a command still polling CancelRequested stops. EndResults
        ' runs only if a run is in progress.
        _cancelRequested = True
        If _busy Then
            EndResults()
        End If
        OnDeactivating()
    End Sub

    ''' <summary>
    ''' Refreshes the pane after a change of the host (language, theme): texts, images, layout
    ''' and command states.
    ''' </summary>
    Friend Sub UpdateResults(ByVal value As Definitions.aq)
        ' The image list is released before it is applied again. RefreshControl gets True for any
        ' value other than None.
        UpdateStatus()
        ReleaseImageList()
        ApplyImageList()
        DetachAllResults()
        RefreshControl(value <> Definitions.aq.None)
        ResizeControls()
        _window.UpdateCommandStates()
    End Sub

#End Region

#Region "Accessors"

    ''' <summary>
    ''' Returns Nothing before Initialize, which is why callers across the pane test it first.
    ''' </summary>
    Friend Function Host() As AddInHost
        If _operation Is Nothing Then Return Nothing
        Return _operation.Host
    End Function

    Friend Function CurrentOperation() As TextCommandBase
        Return _operation
    End Function

    Friend Function ResultsWindow() As ResultsToolWindow
        Return _window
    End Function

    ''' <summary>
    ''' The handler of the pane's find command: the owning command.
    ''' </summary>
    Friend ReadOnly Property FindHandler() As Object
        Get
            Return _operation
        End Get
    End Property

    ''' <summary>
    ''' True while the owning command runs.
    ''' </summary>
    Friend Function IsBusy() As Boolean
        ' Set by BeginResults and cleared by EndResults.
        Return _busy
    End Function

    ''' <summary>
    ''' Results are taken while the run has not been cancelled.
    ''' </summary>
    Friend Function CanAddResults() As Boolean
        ' True again at each BeginResults, and False after Esc or Shutdown.
        Return Not _cancelRequested
    End Function

#End Region

#Region "Overridable slots"

    ''' <summary>
    ''' Defaults to the host control, and the base GetHostControl returns Nothing, so the base
    ''' ResizeControls lays out nothing until a pane overrides one of them.
    ''' </summary>
    Protected Overridable Function GetDisplayControl() As Control
        Return GetHostControl()
    End Function

    Protected Overridable Function GetHostControl() As Control
        Return Nothing
    End Function

    Protected Overridable Sub OnActivated()
    End Sub

    Protected Overridable Sub OnDeactivating()
    End Sub

    Protected Overridable Sub LoadTreeData(ByVal context As ContextualOperation, ByVal command As CommandBase2, ByVal reason As Definitions.ActivationReason)
    End Sub

    ''' <summary>
    ''' The base version only clears the status messages; OnCloseAll calls it.
    ''' </summary>
    Protected Overridable Sub ClearResults()
        ClearMessages()
    End Sub

    Protected Overridable Sub RegisterCommands()
    End Sub

    ''' <summary>
    ''' UpdateCommandStates passes enabled as False, so a pane that does not override this keeps all
    ''' its commands disabled.
    ''' </summary>
    Protected Overridable Sub QueryCommandState(ByVal commandName As String, ByRef enabled As Boolean)
    End Sub

    Protected Overridable Sub ExecuteCommand(ByVal commandName As String)
    End Sub

    Protected Overridable Sub ShowSelectedItem()
    End Sub

    Protected Overridable Sub RefreshSelection()
    End Sub

    Protected Overridable Sub UpdateStatus()
    End Sub

    Protected Overridable Sub OnTreeReady()
    End Sub

    Protected Overridable Sub ConfigureListView()
    End Sub

    Protected Overridable Sub ApplyImageList()
    End Sub

    Protected Overridable Sub ReleaseImageList()
    End Sub

    Protected Overridable Sub DetachAllResults()
    End Sub

    Protected Overridable Sub OnCloseAll()
        ClearResults()
    End Sub

    Protected Overridable Sub RefreshControl(ByVal refreshTheme As Boolean)
    End Sub

    Protected Overridable Sub OnCommandBegin(ByVal text As String)
        ClearMessages()
        SetMessageText(Definitions.FlagGroup.Operation, text)
    End Sub

    ''' <summary>
    ''' Only the Operation message is replaced. The Details and Scope texts set during the run stay
    ''' shown.
    ''' </summary>
    Protected Overridable Sub OnCommandEnd(ByVal text As String)
        SetMessageText(Definitions.FlagGroup.Operation, text)
    End Sub

    ''' <summary>
    ''' Lays out the display control between the toolbar and the visible bottom bar.
    ''' </summary>
    Protected Overridable Sub ResizeControls()
        ' For example, with the toolbar bottom at 25 and the visible progress panel at top 300,
        ' the display control gets top 25 and height 275. Without either bar it reaches the client
        ' height.
        Dim display As Control = GetDisplayControl()
        If display Is Nothing Then Return

        Dim top As Integer = _window.ToolbarBottom()
        Dim bottom As Integer
        If PanelStatusBar.Visible Then
            bottom = PanelStatusBar.Top
        ElseIf StatusStripFindResult.Visible Then
            bottom = StatusStripFindResult.Top
        Else
            bottom = Me.ClientSize.Height
        End If
        ' Leaves the progress bar's left margin on both sides: a panel 200 wide with Left 4 gives
        ' a bar 192 wide.
        ProgressBar1.Width = Math.Max(0, PanelStatusBar.ClientSize.Width - 2 * ProgressBar1.Left)

        display.Top = top
        display.Left = 0
        display.Width = Me.ClientSize.Width
        display.Height = Math.Max(0, bottom - top)
    End Sub

#End Region

#Region "Helpers for the panes"

    ''' <summary>
    ''' An empty text hides the label but keeps it. Labels sit in the strip in the order their
    ''' groups were first used.
    ''' </summary>
    Protected Sub SetMessageText(ByVal group As Definitions.FlagGroup, ByVal text As String)
        Dim label As ToolStripStatusLabel = Nothing
        If Not _messageLabels.TryGetValue(group, label) Then
            label = New ToolStripStatusLabel()
            label.TextAlign = ContentAlignment.MiddleLeft
            label.BorderSides = ToolStripStatusLabelBorderSides.Right
            _messageLabels.Add(group, label)
            StatusStripFindResult.Items.Add(label)
        End If
        label.Visible = text <> ""
        label.Text = text
    End Sub

    Protected Sub ClearMessages()
        For Each label As ToolStripStatusLabel In _messageLabels.Values
            label.Text = ""
            label.Visible = False
        Next
    End Sub

    Protected Function TextToDisplayInTooltip() As String
        Return _runText
    End Function

    ''' <summary>
    ''' Brings the selected node of the tree in view again.
    ''' </summary>
    Protected Sub ExpandItem()
        ' Acts only when the host control is a TreeView with a selected node.
        Dim tree As TreeView = TryCast(GetHostControl(), TreeView)
        If tree IsNot Nothing AndAlso tree.SelectedNode IsNot Nothing Then
            tree.SelectedNode.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Clears only the status messages and leaves the control's own selection as it is.
    ''' </summary>
    Protected Sub ClearSelection()
        ClearMessages()
    End Sub

    ''' <summary>
    ''' Copies the selected results as text: a tree node with its children indented by a tab per
    ''' level, or the selected list rows with their columns separated by tabs.
    ''' </summary>
    Protected Sub CopyResults()
        ' A node "A" with a child "B" copies as "A", then a tab and "B", each on its own line. The
        ' clipboard is left untouched when nothing is selected.
        Dim text As New System.Text.StringBuilder()
        Dim host As Control = GetHostControl()

        If TypeOf host Is TreeView Then
            Dim node As TreeNode = DirectCast(host, TreeView).SelectedNode
            If node IsNot Nothing Then AppendNodeText(text, node, 0)
        ElseIf TypeOf host Is ListView Then
            For Each item As ListViewItem In DirectCast(host, ListView).SelectedItems
                Dim cells As New List(Of String)
                ' Only the shown columns: a pane may keep more sub-items (the statistics' sort key).
                For i As Integer = 0 To Math.Min(item.SubItems.Count, DirectCast(host, ListView).Columns.Count) - 1
                    cells.Add(item.SubItems(i).Text)
                Next
                text.AppendLine(String.Join(ControlChars.Tab, cells.ToArray()))
            Next
        End If

        If text.Length > 0 Then
            Clipboard.SetText(text.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Recurses once per level, so the indent of a node equals its depth below the copied node.
    ''' </summary>
    Private Sub AppendNodeText(ByVal text As System.Text.StringBuilder, ByVal node As TreeNode, ByVal level As Integer)
        text.Append(New String(ControlChars.Tab, level)).AppendLine(node.Text)
        For Each child As TreeNode In node.Nodes
            AppendNodeText(text, child, level + 1)
        Next
    End Sub

    ''' <summary>
    ''' _busy is cleared before UpdateCommandStates, so the commands can be enabled again.
    ''' </summary>
    Private Sub EndResults()
        _busy = False
        PanelStatusBar.Visible = False
        ResizeControls()
        OnCommandEnd(_runText)
        RefreshSelection()
        _window.UpdateCommandStates()
        ' The panes enable again what they disabled while busy (the text find replace panel).
        If Host() IsNot Nothing Then Host().NotifySearchPanelVisibilityChanged()
    End Sub

#End Region

#Region "Control events"

    ''' <summary>
    ''' The pane is activated when its window shows it, and deactivated when it hides it.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        ' No activation or deactivation happens before Initialize has set the command.
        MyBase.OnVisibleChanged(e)
        If _operation IsNot Nothing Then
            If Me.Visible Then
                OnActivated()
            Else
                OnDeactivating()
            End If
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        MakeActiveResults()
    End Sub

    Private Sub MakeActiveResults()
        ' Only a ResultsTreeViewNoTabs pane registers itself with the host as the active results.
        If TypeOf Me Is ResultsTreeViewNoTabs AndAlso Host() IsNot Nothing Then
            Host().SetActiveResults(DirectCast(Me, ResultsTreeViewNoTabs))
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If _window IsNot Nothing Then ResizeControls()
    End Sub

    ''' <summary>
    ''' Esc cancels a run in progress, when the command allows it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Esc is consumed only when a run is busy and the flags allow a cancel. Otherwise the key
        ' goes to the base handling. The run itself ends later, through EndProgress.
        If keyData = Keys.Escape AndAlso _busy AndAlso (_flags And Definitions.FlagGroup.AllowCancel) <> 0 Then
            _cancelRequested = True
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The context menus are disposed through the window. The toolbar, being one of the pane's
        ' controls, goes with the base disposal.
        If disposing Then
            ReleaseImageList()
            _window.Detach()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "IDisplaySettings: the progress of the owning command"

    ''' <summary>
    ''' True once the user asked to cancel the run.
    ''' </summary>
    Private ReadOnly Property CancelRequested As Boolean Implements IDisplaySettings.CancelRequested
        Get
            Return _cancelRequested
        End Get
    End Property

    ''' <summary>
    ''' The position reached.
    ''' </summary>
    Private Property ProgressPosition As Integer Implements IDisplaySettings.Position
        Get
            Return _progressValue
        End Get
        Set(ByVal value As Integer)
            ' For example, with Maximum 10, setting 15 shows a full bar, while Position still
            ' reads 15.
            _progressValue = value
            ProgressBar1.Value = Math.Max(ProgressBar1.Minimum, Math.Min(ProgressBar1.Maximum, value))
        End Set
    End Property

    ''' <summary>
    ''' The number of steps of the run.
    ''' </summary>
    Private WriteOnly Property ProgressTotal As Integer Implements IDisplaySettings.Total
        Set(ByVal value As Integer)
            ' A total of 0 or less becomes 1, so the bar always has a range.
            ProgressBar1.Maximum = Math.Max(1, value)
        End Set
    End Property

    ''' <summary>
    ''' The steps done so far.
    ''' </summary>
    Private ReadOnly Property ProgressDone As Integer Implements IDisplaySettings.Done
        Get
            Return _progressValue
        End Get
    End Property

    Private Sub ShowProgressTitle(ByVal text As String) Implements IDisplaySettings.Title
        ' The command's title goes to the Details label and its caption to the Scope label.
        SetMessageText(Definitions.FlagGroup.Details, text)
    End Sub

    Private Sub ShowProgressCaption(ByVal text As String) Implements IDisplaySettings.Caption
        SetMessageText(Definitions.FlagGroup.Scope, text)
    End Sub

    ''' <summary>
    ''' The run ended.
    ''' </summary>
    Private Sub EndProgress() Implements IDisplaySettings.EndProgress
        ' Has effect only while busy, so a second call, or one after Shutdown, does nothing.
        If _busy Then EndResults()
    End Sub

#End Region

#Region "Results window: toolbar, context menus and command table"

    ''' <summary>
    ''' The window side of the pane: the toolbar and menus that show the registered commands.
    ''' </summary>
    Friend NotInheritable Class ResultsToolWindow
        Private ReadOnly _owner As ResultsControlBase
        Private ReadOnly _toolbar As ToolStrip
        Private ReadOnly _menu As ContextMenuStrip
        ''' <summary>
        ''' Menu commands get an item in both menus, because one ToolStripItem can belong to only
        ''' one collection.
        ''' </summary>
        Private ReadOnly _itemMenu As ContextMenuStrip
        Private ReadOnly _commands As ResultCommandTable

        Friend Sub New(ByVal owner As ResultsControlBase)
            _owner = owner
            _toolbar = New ToolStrip()
            _toolbar.Dock = DockStyle.Top
            _toolbar.GripStyle = ToolStripGripStyle.Hidden
            ' The toolbar stays hidden until Place puts a first command on it, so ToolbarBottom is
            ' 0 for a pane without toolbar commands.
            _toolbar.Visible = False
            _menu = New ContextMenuStrip()
            _itemMenu = New ContextMenuStrip()
            _commands = New ResultCommandTable(Me)
            AddHandler _menu.Opening, AddressOf HandleMenuOpening
            AddHandler _itemMenu.Opening, AddressOf HandleMenuOpening
        End Sub

        Friend ReadOnly Property Commands() As ResultCommandTable
            Get
                Return _commands
            End Get
        End Property

        Friend Sub Attach()
            ' The check keeps a repeated Initialize from adding the toolbar twice.
            If Not _owner.Controls.Contains(_toolbar) Then
                _owner.Controls.Add(_toolbar)
            End If
        End Sub

        Friend Sub Detach()
            _menu.Dispose()
            _itemMenu.Dispose()
        End Sub

        Friend Function ToolbarBottom() As Integer
            If _toolbar.Visible AndAlso _owner.Controls.Contains(_toolbar) Then
                Return _toolbar.Bottom
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Asks the pane which commands apply now and enables them accordingly.
        ''' </summary>
        Friend Sub UpdateCommandStates()
            ' Commands are visited in registration order. A failing query disables only that
            ' command, while fatal exceptions still propagate.
            For Each command As ResultCommand In _commands.All()
                Dim enabled As Boolean = False
                Try
                    If Not _owner._busy Then _owner.QueryCommandState(command.Id, enabled)
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    enabled = False
                End Try
                command.Enabled = enabled
            Next
        End Sub

        Friend Sub ShowContextMenu(ByVal screenPoint As Point)
            UpdateCommandStates()
            ' An empty menu is not shown.
            If _menu.Items.Count > 0 Then _menu.Show(screenPoint)
        End Sub

        Friend Sub ShowItemContextMenu(ByVal screenPoint As Point)
            UpdateCommandStates()
            If _itemMenu.Items.Count > 0 Then _itemMenu.Show(screenPoint)
        End Sub

        ''' <summary>
        ''' Gives the focus back to the pane's main control and leaves the tool window.
        ''' </summary>
        Friend Sub Deactivate()
            Dim parentForm As Form = _owner.FindForm()
            If parentForm IsNot Nothing AndAlso parentForm.Owner IsNot Nothing Then
                ' When the pane's form has an owner form, that form is activated. Otherwise the
                ' focus moves to the next control after the pane.
                parentForm.Owner.Activate()
            ElseIf _owner.Parent IsNot Nothing Then
                _owner.Parent.SelectNextControl(_owner, True, True, True, True)
            End If
        End Sub

        ''' <summary>
        ''' Puts the focus on the pane's list of results.
        ''' </summary>
        Friend Sub SetFocusOnMemberList()
            Dim host As Control = _owner.GetHostControl()
            If host IsNot Nothing AndAlso host.CanFocus Then host.Focus()
        End Sub

        Private Sub HandleMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            ' Refreshes the states each time either menu opens, so they follow the current
            ' selection.
            UpdateCommandStates()
        End Sub

        ''' <summary>
        ''' Places a new command on the toolbar and in the menus its group and flags ask for.
        ''' </summary>
        Friend Sub Place(ByVal command As ResultCommand)
            ' For example, a Standard command with no ContextMenu flag goes on the toolbar only. A
            ' ButtonAndMenu command goes in both places, and a command of another group with no
            ' flags goes in the menus only.
            Dim onToolbar As Boolean = (command.Flags And Definitions.CommandFlags.Toolbar) <> 0 _
                OrElse command.Group = Definitions.CommandGroup.Toolbar _
                OrElse command.Group = Definitions.CommandGroup.ButtonAndMenu _
                OrElse command.Group = Definitions.CommandGroup.Split _
                OrElse command.Group = Definitions.CommandGroup.Standard
            Dim inMenu As Boolean = (command.Flags And Definitions.CommandFlags.ContextMenu) <> 0 _
                OrElse Not onToolbar _
                OrElse command.Group = Definitions.CommandGroup.ButtonAndMenu

            If onToolbar Then
                Dim button As ToolStripItem = command.CreateToolbarItem(_owner.Host())
                InsertItem(_toolbar.Items, button, command.Group)
                ' The toolbar becomes visible with its first button and is never hidden again
                ' here.
                _toolbar.Visible = True
            End If
            If inMenu Then
                InsertItem(_itemMenu.Items, command.CreateMenuItem(_owner.Host()), command.Group)
                InsertItem(_menu.Items, command.CreateMenuItem(_owner.Host()), command.Group)
            End If
        End Sub

        Private Sub InsertItem(ByVal items As ToolStripItemCollection, ByVal item As ToolStripItem, ByVal group As Definitions.CommandGroup)
            ' Each later First command goes in front of the earlier ones; all other groups keep
            ' registration order at the end.
            If group = Definitions.CommandGroup.First Then
                items.Insert(0, item)
            Else
                items.Add(item)
            End If
        End Sub

        Friend Sub Run(ByVal command As ResultCommand)
            Try
                ' Clicks during a run do nothing. The states are refreshed afterwards even when
                ' the command threw.
                If Not _owner._busy Then
                    _owner.ExecuteCommand(command.Id)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                If _owner.Host() IsNot Nothing Then _owner.Host().ShowException(ex, "")
            End Try
            UpdateCommandStates()
        End Sub
    End Class

    ''' <summary>
    ''' The commands registered by a pane, by id.
    ''' </summary>
    Friend NotInheritable Class ResultCommandTable
        Private ReadOnly _window As ResultsToolWindow
        Private ReadOnly _byId As New Dictionary(Of String, ResultCommand)
        ''' <summary>
        ''' Keeps registration order, which UpdateCommandStates follows and All returns as the live
        ''' list.
        ''' </summary>
        Private ReadOnly _ordered As New List(Of ResultCommand)

        Friend Sub New(ByVal window As ResultsToolWindow)
            _window = window
        End Sub

        Friend Sub AddCommand(ByVal id As String, ByVal captionKey As String, ByVal imageIndex As Integer, _
                              ByVal state As Definitions.CheckState3, ByVal group As Definitions.CommandGroup, _
                              ByVal flags As Definitions.CommandFlags, ByVal category As AddInSupport.CommandCategory)
            ' A pane registering the same id again keeps its first command.
            If _byId.ContainsKey(id) Then Return
            Dim command As New ResultCommand(_window, id, captionKey, imageIndex, state, group, flags, category)
            _byId.Add(id, command)
            _ordered.Add(command)
            _window.Place(command)
        End Sub

        Default Friend ReadOnly Property Item(ByVal id As String) As ResultCommand
            Get
                ' The dictionary indexer throws KeyNotFoundException for an id that was never
                ' registered.
                Return _byId(id)
            End Get
        End Property

        Friend Function All() As List(Of ResultCommand)
            Return _ordered
        End Function
    End Class

    ''' <summary>
    ''' One command of a pane, shown by a toolbar button and menu items that share its state.
    ''' </summary>
    Friend NotInheritable Class ResultCommand
        Private ReadOnly _window As ResultsToolWindow
        Private ReadOnly _items As New List(Of ToolStripItem)
        Private _checked As Boolean
        ''' <summary>
        ''' True until the first UpdateCommandStates, which Initialize runs right after
        ''' registration.
        ''' </summary>
        Private _enabled As Boolean = True

        Friend ReadOnly Id As String
        Friend ReadOnly CaptionKey As String
        Friend ReadOnly ImageIndex As Integer
        Friend ReadOnly Group As Definitions.CommandGroup
        Friend ReadOnly Flags As Definitions.CommandFlags
        Friend ReadOnly Category As AddInSupport.CommandCategory

        Friend Sub New(ByVal window As ResultsToolWindow, ByVal id As String, ByVal captionKey As String, ByVal imageIndex As Integer, _
                       ByVal state As Definitions.CheckState3, ByVal group As Definitions.CommandGroup, _
                       ByVal flags As Definitions.CommandFlags, ByVal category As AddInSupport.CommandCategory)
            _window = window
            Me.Id = id
            Me.CaptionKey = captionKey
            Me.ImageIndex = imageIndex
            Me.Group = group
            Me.Flags = flags
            Me.Category = category
            ' Only the Checked state starts checked; any other CheckState3 value starts unchecked.
            _checked = (state = Definitions.CheckState3.Checked)
        End Sub

        Private ReadOnly Property IsToggle() As Boolean
            Get
                ' A command counts as a toggle when either the Toggle or the Behavior bit is set.
                Return (Flags And (Definitions.CommandFlags.Toggle Or Definitions.CommandFlags.Behavior)) <> 0
            End Get
        End Property

        Friend Property Checked() As Boolean
            Get
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                ' The new state is pushed to every button and menu item made for this command, so
                ' they stay in step.
                _checked = value
                For Each item As ToolStripItem In _items
                    If TypeOf item Is ToolStripButton Then DirectCast(item, ToolStripButton).Checked = value
                    If TypeOf item Is ToolStripMenuItem Then DirectCast(item, ToolStripMenuItem).Checked = value
                Next
            End Set
        End Property

        Friend Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                _enabled = value
                For Each item As ToolStripItem In _items
                    item.Enabled = value
                Next
            End Set
        End Property

        Private Function Caption(ByVal host As AddInHost) As String
            ' Without a host, the caption key itself is shown.
            If host Is Nothing Then Return CaptionKey
            Return host.GetString(CaptionKey)
        End Function

        Private Function Picture(ByVal host As AddInHost) As Image
            ' A negative index, a missing image list or an index past its end gives no picture
            ' instead of an exception.
            If host Is Nothing OrElse ImageIndex < 0 Then Return Nothing
            Dim images As ImageList = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList
            If images Is Nothing OrElse ImageIndex >= images.Images.Count Then Return Nothing
            Return images.Images(ImageIndex)
        End Function

        Friend Function CreateToolbarItem(ByVal host As AddInHost) As ToolStripItem
            Dim button As New ToolStripButton()
            Dim text As String = StringHelpers.RemoveAccelerators(Caption(host))
            button.Image = Picture(host)
            button.ToolTipText = text
            ' Text is shown beside the image when there is no image or the Caption flag is set;
            ' otherwise the button shows its image alone, with the text as its tooltip.
            If button.Image Is Nothing OrElse (Flags And Definitions.CommandFlags.Caption) <> 0 Then
                button.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                button.Text = text
            Else
                button.DisplayStyle = ToolStripItemDisplayStyle.Image
            End If
            button.Checked = _checked
            AddHandler button.Click, AddressOf HandleClick
            _items.Add(button)
            Return button
        End Function

        Friend Function CreateMenuItem(ByVal host As AddInHost) As ToolStripItem
            Dim item As New ToolStripMenuItem(Caption(host), Picture(host))
            item.Checked = _checked
            AddHandler item.Click, AddressOf HandleClick
            _items.Add(item)
            Return item
        End Function

        Private Sub HandleClick(ByVal sender As Object, ByVal e As EventArgs)
            ' A toggle flips its check before the pane runs it, so the pane reads the new state.
            If IsToggle Then Checked = Not _checked
            ' Run executes the command through the pane and then refreshes the states of all
            ' commands.
            _window.Run(Me)
        End Sub
    End Class

#End Region

End Class
