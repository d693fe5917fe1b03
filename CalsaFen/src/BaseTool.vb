' Provides the shared engine that runs a code operation inside the IDE. A derived class supplies
' its settings through ConfigureOperation and overrides the hooks, and this base walks the chosen
' target and calls those hooks in a fixed order. Execute, RunCommandOnCurrent and
' RunCommandForItems all lead into ExecuteAction, which may show a parameter dialog and then calls
' Inspect. Inspect dispatches on the command kind to a code element, the active selection, the
' whole solution, a project list or an item list. Around each run, Inspect sets up and tears down
' the progress display, cancel polling, the resolver cache and any temporarily disconnected
' add-ins.
Imports System.ComponentModel.Design
Imports EnvDTE
Imports Definitions

''' <summary>Base class for code operations</summary>
Friend MustInherit Class CodeOperationBase

#Region " Fields "

    ' Progress
    Private _progress As IDisplaySettings
    ' IDE
    Private _host As AddInHost
    ' addin status
    Private _runningAddInNames As List(Of String)
    ''' <summary>
    ''' True only while Inspect is running; it is set inside its Try and cleared in its Finally, and
    ''' callers read it through IsExecuting.
    ''' </summary>
    Private _executing As Boolean = False
    ' Tool
    Private _toolName As String
    ''' <summary>
    ''' These fields are filled only by Initialize, from the OperationSettings that
    ''' ConfigureOperation populated. _scope and _actionFlags are bit sets that the code tests with
    ''' And.
    ''' </summary>
    Private _scope As ExecutionFlags
    Private _actionFlags As ScopeFlags
    Private _targetSetting As AvailabilityKind
    Private _operationName As String
    Private _imageId As Integer
    Private _requiredFlags As AddInSupport.CommandFlags2
    Private _targetFlags As AddInSupport.CommandFlags2
    Private _settings As SearchOptions
    ' Timing
    Private _maxExpectedMilliseconds As Double = Double.MaxValue
    ''' <summary>
    ''' In the Testing run mode, Execute uses this command instead of the one returned by
    ''' CreateCommand.
    ''' </summary>
    Private _pendingCommand As CodeCommand
    ''' <summary>
    ''' Execute passes this value to ExecuteAction. UndoBehavior.Discard makes Inspect take its
    ''' abort path even after a successful pass.
    ''' </summary>
    Private _undoMode As UndoBehavior = UndoBehavior.Normal
    ' Cache
    Private _elementCache As Dictionary(Of String, SymbolResolver)

#End Region

#Region " Overridable methods "

    ''' <summary>
    ''' Called once by Initialize on a fresh OperationSettings. If it throws, Initialize still
    ''' copies that object's values into the fields and returns False.
    ''' </summary>
    Protected MustOverride Sub ConfigureOperation(ByVal operationSettings As OperationSettings)

    ''' <summary>
    ''' Used only by RunCommandForItems. Returning Nothing there counts as success with nothing to
    ''' do.
    ''' </summary>
    Protected Overridable Function FindCommand(ByVal context As ContextualOperation) As CodeCommand
        Return Nothing
    End Function

    ''' <summary>
    ''' Used by Execute to build the command for a normal run. A Nothing result, or an exception
    ''' here, means Execute returns False.
    ''' </summary>
    Protected Overridable Function CreateCommand(ByVal context As ContextualOperation) As CodeCommand
        Return New CodeCommand(Me, ResultCode.Succeeded, OptionFlags.None, DisplayMode.Full)
    End Function

    Protected Overridable Function ResolveElement() As ContextualOperation
        Return Nothing
    End Function

    ''' <summary>
    ''' Called by Terminate before the host reference is dropped. An exception from it is logged
    ''' rather than raised.
    ''' </summary>
    Protected Overridable Sub OnCleanup()
    End Sub

    ''' <summary>
    ''' Runs on Inspect's abort path, which includes the UndoBehavior.Discard case. The base version
    ''' empties the resolver cache.
    ''' </summary>
    Protected Overridable Sub CompleteCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand)
        DeleteCachedResults()
    End Sub

    ''' <summary>
    ''' Runs on Inspect's success path, before the progress display is ended.
    ''' </summary>
    Protected Overridable Sub PrepareCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand)
    End Sub

    ''' <summary>
    ''' Runs once, only for a Solution command, after every project has been walked without abort.
    ''' </summary>
    Protected Overridable Sub ProcessCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Checked by RunCommandForItems only after ExecuteAction succeeds. A False here turns the
    ''' overall result to False.
    ''' </summary>
    Protected Overridable Function CanExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs the ExecuteCommand hook and then, unless it aborted, starts a status-bar progress
    ''' display for kinds that walk many items. An exception from the hook is logged and becomes an
    ''' abort.
    ''' </summary>
    Protected Overridable Sub RunCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As ActivationReason, ByRef abort As Boolean)
        Dim progress As StatusBarProgress
        Try
            ExecuteCommand(context, command, reason, abort)
        Catch ex As System.Exception
            abort = True
            LogException(ex)
        End Try
        If Not abort Then
            ' Single-target kinds (Selection, CodeElement, Member) get no progress window. Every
            ' other kind replaces _progress with a new StatusBarProgress, overriding any display
            ' set through SetProgressDisplay.
            Select Case command.Kind
                Case CommandKind.Selection, CommandKind.CodeElement, CommandKind.Member
                    ' No progress window
                Case Else
                    progress = New StatusBarProgress()
                    progress.Start(_host, _host.GetString("MsgOperationInProgress"))
                    _progress = progress
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Called at the end of Initialize, after the fields have been copied. It runs even if
    ''' ConfigureOperation failed.
    ''' </summary>
    Protected Overridable Sub OnSettingsLoaded(ByVal operationSettings As OperationSettings)
    End Sub

    ''' <summary>
    ''' Called near the end of a non-cancelled Inspect, after the cache is released and before other
    ''' add-ins are reconnected.
    ''' </summary>
    Protected Overridable Sub OnShutdown()
    End Sub

    ''' <summary>
    ''' Called first in each run, through StartCommand and RunCommand. Setting abort here skips the
    ''' whole walk and shows the cancelled message.
    ''' </summary>
    Protected Overridable Sub ExecuteCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As ActivationReason, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Called once with the full project list of a Solution command, before any project is
    ''' inspected.
    ''' </summary>
    Protected Overridable Sub ExecuteItems(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal projects As List(Of ProjectInfo), ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Called once per editable item with the document's start and end edit points and the designer
    ''' host. Any of these may be Nothing when that view was not requested or was not found.
    ''' </summary>
    Protected Overridable Sub ExecuteOnRange(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Used for items that ProcessProjectElements treats as non-code files; they are not opened in
    ''' windows.
    ''' </summary>
    Protected Overridable Sub ExecuteOnElement(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Used for the CodeElement, Member and Selection kinds. Setting abort makes InspectRange show
    ''' the cancelled-or-error message for the item.
    ''' </summary>
    Protected Overridable Sub ExecuteOnSelection(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Called for each enabled project that is not solution items or misc files, before its
    ''' elements and child projects are processed.
    ''' </summary>
    Protected Overridable Sub ExecuteOnItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Called after a project's elements and child projects are done, so it sees them in
    ''' post-order. It is skipped for solution items and misc files.
    ''' </summary>
    Protected Overridable Sub ProcessItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef abort As Boolean)
    End Sub

    ''' <summary>
    ''' Called instead of ExecuteOnItem when a project is solution items or misc files. Such
    ''' projects then skip element processing and ProcessItem.
    ''' </summary>
    Protected Overridable Sub ExecuteChildItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef abort As Boolean)
    End Sub

#End Region

#Region " Private methods "

    ''' <summary>Disable any other addin invoked by the user</summary>
    Private Sub DisableRunningAddins()
        ' Starts False for every add-in and is set again before each decision below.
        Dim isDevExpressUsed As Boolean

        ' The list is rebuilt on each call. It holds only add-ins that this call actually
        ' disconnected, so EnableRunningAddins reconnects those and no others.
        _runningAddInNames = New List(Of String)

        ' Only the names in this array are looked at. Each one that is found and connected is
        ' disconnected, unless the version test below exempts it.
        Dim addinNames() As String = {"DevExpress Tools"}
        For Each addinName As String In addinNames
            Dim addin As EnvDTE.AddIn = FindAddIn(addinName)
            If addin IsNot Nothing Then
                Try
                    If addin.Connected Then
                        isDevExpressUsed = True
                        If addin.Name = "DevExpress Tools" Then
                            Dim obj As Object = addin.Object
                            Dim version As Version = obj.GetType().Assembly.GetName.Version
                            ' The add-in is disconnected only when its assembly version is 1.1
                            ' with a build of 56 or less. Any other version clears the flag, and
                            ' the add-in stays connected.
                            If version.Major = 1 And version.Minor = 1 And version.Build <= 56 Then
                                isDevExpressUsed = True
                            Else
                                ' Don't disable DX Tools
                                isDevExpressUsed = False
                            End If
                        End If
                        If isDevExpressUsed Then
                            addin.Connected = False
                            ' Reading Connected again confirms the disconnect took effect. Only
                            ' confirmed names are recorded.
                            If Not addin.Connected Then
                                ' Successfully unloaded
                                _runningAddInNames.Add(addinName)
                            End If
                        End If
                    End If
                Catch ex As System.Exception
                    ' A failure with one add-in is shown and the loop goes on to the next name.
                    _host.ShowException(ex, addinName)
                End Try
            End If
        Next
    End Sub

    ''' <summary>Reenable any other addin invoked by the user</summary>
    Private Sub EnableRunningAddins()
        ' The list is Nothing when DisableRunningAddins never ran or the add-ins were already
        ' reconnected. Clearing it to Nothing below makes a repeat call do nothing.
        If _runningAddInNames IsNot Nothing Then
            For Each addinName As String In _runningAddInNames
                Dim addin As EnvDTE.AddIn = FindAddIn(addinName)
                If addin IsNot Nothing Then
                    Try
                        ' Errors are reported per add-in, so one failed reconnect does not stop
                        ' the others.
                        addin.Connected = True
                    Catch ex As System.Exception
                        _host.ShowException(ex, addinName)
                    End Try
                End If
            Next
            _runningAddInNames.Clear()
            _runningAddInNames = Nothing
        End If
    End Sub

    Private Function FindAddIn(ByVal addinName As String) As EnvDTE.AddIn
        Dim addin As AddIn = Nothing
        Try
            ' Returns the first add-in in the IDE collection whose Name equals the given name. It
            ' returns Nothing when none matches or when enumerating the collection throws; that
            ' error is shown first.
            For Each addInTemp As AddIn In _host.Ide.AddIns
                If addInTemp.Name = addinName Then
                    addin = addInTemp
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            _host.ShowException(ex, "")
        End Try
        Return addin
    End Function

    Private Sub DeleteCachedResults()
        ' The cache may never have been created, because the ElementCache property creates it
        ' lazily.
        If _elementCache IsNot Nothing Then
            _elementCache.Clear()
        End If
    End Sub

    Private Sub SetProgressTotal(ByVal count As Integer)
        ' Without a progress display, setting the total is a no-op.
        If _progress IsNot Nothing Then
            _progress.Total = count
        End If
    End Sub

    Private Sub ShowProgressOrAbort(ByRef abort As Boolean)
        If _progress IsNot Nothing Then
            With _progress
                ' Advances the bar to one past the finished count before events are pumped, so the
                ' position refers to the item just handled.
                .Position = .Done + 1
            End With
        End If
        ' Pumps UI events and reads the cancel request. This happens even without a progress
        ' display, although abort is then left unchanged.
        WaitAndUpdate(abort)
    End Sub

    Private Sub InspectItems(ByVal projects As List(Of ProjectInfo), ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        If projects IsNot Nothing Then
            ' CountItems recurses into ChildProjects as InspectProjects does, so items of nested
            ' projects are included in the progress total.
            Dim count As Integer = CountItems(projects, _scope, _actionFlags, _targetSetting, command.Filter)
            SetProgressTotal(count)
            InspectProjects(projects, context, command, abort)
        End If
    End Sub

    Private Sub InspectProjects(ByVal projects As List(Of ProjectInfo), ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        If projects IsNot Nothing Then
            For Each project As ProjectInfo In projects
                Dim isWeb As Boolean
                ' Projects not enabled for _scope are skipped entirely, and so are their child
                ' projects.
                If project.IsEnabledFor(_scope) Then
                    isWeb = False
                    ' The flag is True for solution items or misc files. Such projects get
                    ' ExecuteChildItem and skip element processing and ProcessItem.
                    isWeb = project.IsSolutionItemsOrMiscFiles
                    Try
                        If isWeb Then
                            ExecuteChildItem(context, command, project, abort)
                        Else
                            ExecuteOnItem(context, command, project, abort)
                        End If
                    Catch ex As System.Exception
                        abort = True
                        LogException(ex)
                    End Try

                    ' Per project, the order is: the item hook, then its elements, then its child
                    ' projects recursively, then ProcessItem.
                    If Not abort Then
                        If Not isWeb Then
                            ProcessProjectElements(context, command, project, abort)
                        End If
                        If Not abort Then
                            ' Recursively process child projects
                            InspectProjects(project.ChildProjects, context, command, abort)
                        End If
                        ' An abort from the elements or from any nested project ends this whole
                        ' level at once. ProcessItem is not called for the current project, and
                        ' later sibling projects are not visited.
                        If abort Then
                            Return
                        End If
                        If Not isWeb Then
                            Try
                                ProcessItem(context, command, project, abort)
                            Catch ex As System.Exception
                                abort = True
                                LogException(ex)
                            End Try
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub ProcessSolution(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        Dim projects As List(Of ProjectInfo)
        Dim solution As SolutionManager = _host.SolutionManager
        If solution IsNot Nothing Then
            ' Only projects matching _scope are fetched. A Nothing or empty result ends the run
            ' with no hooks called and no abort.
            projects = solution.GetAllProjects(_scope)
            If projects IsNot Nothing AndAlso projects.Count > 0 Then
                Try
                    ' ExecuteItems sees the whole list once, before any project is walked;
                    ' ProcessCommand runs after the walk. Each later step runs only if no earlier
                    ' one aborted.
                    ExecuteItems(context, command, projects, abort)
                Catch ex As System.Exception
                    abort = True
                    LogException(ex)
                End Try
                If Not abort Then
                    InspectItems(projects, context, command, abort)
                    If Not abort Then
                        Try
                            ProcessCommand(context, command, abort)
                        Catch ex As System.Exception
                            abort = True
                            LogException(ex)
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ProcessProjectElements(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef abort As Boolean)
        Dim items As List(Of ProjectItemWrapper)
        Dim item As ProjectItemWrapper
        If project IsNot Nothing Then
            ' Non-code files go to ExecuteOnElement without opening windows. Every other item goes
            ' through InspectElementInWindows, which opens and closes the editors it needs.
            items = project.ChildItems
            If items IsNot Nothing Then
                For Each item In items
                    If item.IsNonCodeFile Then
                        InspectElement(context, command, item, abort)
                    Else
                        InspectElementInWindows(context, command, item, abort)
                    End If
                    If abort Then
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub ProcessCodeElement(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        ' Abort starts True and is cleared only once a code element is found. A missing item or
        ' element therefore reports failure to Inspect.
        abort = True
        Dim element As CodeModelItem
        Dim endPoint As EditPoint = Nothing
        Dim endTextPoint As TextPoint
        Dim item As ProjectItemWrapper = Nothing
        Dim startPoint As EditPoint = Nothing
        Dim startTextPoint As TextPoint
        Try
            ' An empty or Nothing item list throws here. Non-fatal errors are swallowed, which
            ' leaves item Nothing and abort True.
            item = command.Items(0)
        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        If item IsNot Nothing Then
            ' In VB a Nothing string also equals "". A missing declaration therefore looks the
            ' element up by full name alone; otherwise name and declaration are both used.
            If command.Declaration = "" Then
                element = item.FindCodeElement(command.FullName)
                If element Is Nothing Then
                    _host.ShowMessage(_host.GetString("MsgCodeElementWithFullNameNotFound", New String() {command.FullName}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                element = item.FindCodeElement(command.FullName, command.Declaration)
                If element Is Nothing Then
                    _host.ShowMessage(_host.GetString("MsgCodeElementWithFullNameAndDeclarationNotFound", New String() {command.FullName, command.Declaration}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
            If element IsNot Nothing Then
                abort = False
                ' Either edit point stays Nothing when the element reports no text point for that
                ' edge. InspectRange still receives it as is.
                startTextPoint = element.GetEditPoint(BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
                If startTextPoint IsNot Nothing Then
                    startPoint = EditHelper.CreateEditPoint(_host, startTextPoint)
                End If
                endTextPoint = element.GetEditPoint(BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
                If endTextPoint IsNot Nothing Then
                    endPoint = EditHelper.CreateEditPoint(_host, endTextPoint)
                End If
                InspectRange(context, command, item, startPoint, endPoint, abort)
            End If
        End If
    End Sub

    Private Sub ProcessActiveSelection(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        ' Abort stays True unless an active document, its text selection and its project item are
        ' all found. DocumentFactory reports a missing document itself under
        ' ErrorPolicy.ShowMessage.
        abort = True
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(_host, ElementSource.ActiveDocument, _scope, ErrorPolicy.ShowMessage)
        Dim endPoint As EditPoint = Nothing, startPoint As EditPoint = Nothing
        If document IsNot Nothing Then
            Dim item As ProjectItemWrapper
            Dim selection As TextSelection = document.GetTextSelection
            If selection IsNot Nothing Then
                item = document.GetProjectItem
                If item IsNot Nothing Then
                    abort = False
                    ' If the selection edges cannot be read, abort stays False and nothing runs.
                    ' The run then counts as a success that did no work.
                    If EditHelper.GetSelectionEdges(_host, selection, startPoint, endPoint) Then
                        InspectRange(context, command, item, startPoint, endPoint, abort)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>Show the standard "Operation cancelled" message</summary>
    Private Sub ShowCancelledMessage()
        ' Tool names may contain accelerator markers, which are removed before they appear in the
        ' message.
        _host.ShowMessage(_host.GetString("MsgOperationCancelled", New String() {StringHelpers.RemoveAccelerators(_toolName)}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub ShowCancelledToolMessage(ByVal item As ProjectItemWrapper)
        Dim showMessage As Boolean = True
        ' The message is suppressed in the Testing run mode when command-line parameters are
        ' present, so no dialog blocks the run.
        If _host.RunMode = CommandDefinition.Testing AndAlso _host.CommandLineParameters IsNot Nothing Then
            showMessage = False
        End If
        If showMessage Then
            Dim member As String = Nothing
            If item IsNot Nothing Then
                ' Without an item, the message gets Nothing in place of the item path.
                member = item.GetPath(NameKind.Full)
            End If
            Dim s As String = _host.GetString("MsgOperationCancelledOrUnexpectedError", New String() {StringHelpers.RemoveAccelerators(_toolName), member})
            _host.ShowMessage(s, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>Process the command provided</summary>
    ''' <returns>True if operation executed well; false if errors found</returns>
    Private Function Inspect(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As ActivationReason, ByVal undoMode As UndoBehavior) As Boolean
        ' If the solution is not ready, or the host is undoing, nothing runs and the function
        ' returns True.
        Dim abort As Boolean = False
        If IsSolutionReady() AndAlso Not _host.IsUndoing Then
            Try
                ' Refresh suspension and the operation name are always undone in the Finally block
                ' below, whichever path is taken.
                _executing = True
                _host.SetRefreshSuspended(True)
                _host.SetOperationName(StringHelpers.RemoveAccelerators(_toolName))
                Cursor.Current = Cursors.WaitCursor
                ' StartCommand empties the cache and then calls RunCommand, which may create the
                ' status-bar progress display used by the dispatch below.
                StartCommand(context, command, reason, abort)
                If abort Then
                    EndProgress()
                    ShowCancelledMessage()
                Else
                    Try
                        ShowProgressText(_host.GetString("MsgWaitPlease"))
                        ' Listed add-ins are disconnected only for the dispatch. They are
                        ' reconnected further down, but only on this non-cancelled branch.
                        DisableRunningAddins()
                        If command IsNot Nothing Then
                            ' Kinds not listed here, including WithParameters, do nothing at this
                            ' step.
                            Select Case command.Kind
                                Case CommandKind.CodeElement, CommandKind.Member
                                    ProcessCodeElement(context, command, abort)

                                Case CommandKind.Selection
                                    ProcessActiveSelection(context, command, abort)

                                Case CommandKind.Solution
                                    ProcessSolution(context, command, abort)

                                Case CommandKind.Projects
                                    Dim projects As List(Of ProjectInfo) = command.Projects
                                    If projects IsNot Nothing Then
                                        InspectItems(projects, context, command, abort)
                                    End If

                                Case CommandKind.ProjectItems
                                    InspectElements(context, command, abort)

                            End Select
                        End If
                    Catch ex As System.Exception
                        abort = True
                        ' In the Testing run mode, errors are rethrown after the progress display
                        ' is ended, so a test harness sees them.
                        If _host.RunMode = CommandDefinition.Testing Then
                            EndProgress()
                            Throw
                        End If
                        _host.ShowException(ex, "")
                    End Try
                    ' Discard forces the abort path even after a clean pass, so CompleteCommand
                    ' runs instead of PrepareCommand.
                    If undoMode = UndoBehavior.Discard Then
                        abort = True
                    End If
                    ' The two branches end progress at different points: on abort it ends before
                    ' CompleteCommand, and on success it ends after PrepareCommand. Errors from
                    ' either hook are only logged.
                    If abort Then
                        EndProgress()
                        Try
                            CompleteCommand(context, command)
                        Catch ex As System.Exception
                            LogException(ex)
                        End Try
                    Else
                        Try
                            PrepareCommand(context, command)
                        Catch ex As System.Exception
                            LogException(ex)
                        End Try
                        EndProgress()
                    End If
                    ' The cache is emptied and released. The next ElementCache access starts a new
                    ' dictionary for the next run.
                    DeleteCachedResults()
                    _elementCache = Nothing
                    OnShutdown()
                    ' Resume any other addin invoked by the user
                    EnableRunningAddins()
                End If
            Catch ex As System.Exception
                abort = True
                ' Errors from the setup or teardown steps are rethrown in the Testing run mode;
                ' otherwise they are logged and turned into a False result.
                If _host.RunMode = CommandDefinition.Testing Then
                    Throw
                End If
                LogException(ex)
            Finally
                _executing = False
                Cursor.Current = Cursors.Default
                ' Terminate may already have cleared _host, so it is checked before the host
                ' settings are restored.
                If _host IsNot Nothing Then
                    _host.SetOperationName("")
                    _host.SetRefreshSuspended(False)
                End If
            End Try
        End If
        Return Not abort
    End Function

    Private Sub InspectRange(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef abort As Boolean)
        Try
            ' An abort set by the hook, or an exception from it, both leave abort True. The
            ' exception is logged instead of showing the cancel message.
            ExecuteOnSelection(context, command, item, startPoint, endPoint, abort)
            If abort Then
                ShowCancelledToolMessage(item)
            End If
        Catch ex As System.Exception
            abort = True
            LogException(ex)
        End Try
    End Sub

    Private Sub InspectElements(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByRef abort As Boolean)
        Dim items As List(Of ProjectItemWrapper) = command.Items
        Dim item As ProjectItemWrapper
        ' Each item counts as one step of progress. The loop stops at the first item that aborts.
        If items IsNot Nothing AndAlso items.Count <> 0 Then
            SetProgressTotal(items.Count)
            For Each item In items
                InspectElementInWindows(context, command, item, abort)
                If abort Then
                    Return
                End If
            Next
        End If
    End Sub

    Private Sub InspectElement(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByRef abort As Boolean)
        Try
            ' The caption is shown before the hook runs; the bar advances and the cancel request
            ' is polled after it runs.
            ShowElementProgress(item)
            ExecuteOnElement(context, command, item, abort)
            ShowProgressOrAbort(abort)
        Catch ex As System.Exception
            abort = True
            LogException(ex)
        End Try
    End Sub

    Private Sub InspectElementInWindows(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByRef abort As Boolean)
        Dim startTime As DateTime
        Dim document As DocumentWrapper = Nothing
        Dim endPoint As EditPoint = Nothing
        Dim designerHost As IDesignerHost = Nothing
        Dim startPoint As EditPoint = Nothing
        Dim codeWindow As WindowWrapper = Nothing, designerWindow As WindowWrapper = Nothing, markupWindow As WindowWrapper = Nothing
        If item IsNot Nothing Then
            ' An item not included as editable sets abort. That stops the calling loop over items,
            ' not just this item.
            If Not item.IsIncluded(FileOptions.Editable) Then
                abort = True
            Else
                ShowElementProgress(item)
                Dim codeWasOpen, designerWasOpen, markupWasOpen As Boolean
                Dim failed As Boolean = False
                codeWasOpen = False
                markupWasOpen = False
                designerWasOpen = False
                ' The code view is tried first. The markup view is tried only if no code window
                ' was obtained, so document comes from at most one of them.
                If (_actionFlags And ScopeFlags.Scope4) = ScopeFlags.Scope4 AndAlso item.HasCode Then
                    failed = Not TryGetDocumentWindow(item, ScopeFlags.Scope4, codeWasOpen, codeWindow, document)
                End If
                If codeWindow Is Nothing AndAlso (_actionFlags And ScopeFlags.Scope8) = ScopeFlags.Scope8 AndAlso item.HasMarkup Then
                    failed = Not TryGetDocumentWindow(item, ScopeFlags.Scope8, markupWasOpen, markupWindow, document)
                End If
                If Not abort Then
                    If (_actionFlags And ScopeFlags.Scope2) = ScopeFlags.Scope2 AndAlso item.HasDesigner Then
                        ' The designer lookup overwrites failed from the document lookups above.
                        failed = Not TryGetDesignerWindow(item, ScopeFlags.Scope2, designerWasOpen, designerWindow, designerHost)
                    End If
                    If Not abort AndAlso Not failed Then
                        If _progress IsNot Nothing Then
                            ' A cancel request is read just before the hook runs, so the operation
                            ' can stop before any change to this item.
                            abort = _progress.CancelRequested
                        End If
                        If Not abort Then
                            Dim endTime As DateTime
                            Dim elapsed As Double
                            Try
                                If document IsNot Nothing Then
                                    startPoint = document.GetStartEditPoint
                                    endPoint = document.GetEndEditPoint
                                End If
                                ' Timing is taken only in the Testing run mode. For example, with
                                ' MaxExpectedMilliseconds set to 500 and an elapsed time of 720,
                                ' the exception below is raised, caught, turned into an abort and
                                ' rethrown.
                                If _host.RunMode = CommandDefinition.Testing Then
                                    startTime = DateTime.Now
                                End If
                                ExecuteOnRange(context, command, item, startPoint, endPoint, designerHost, abort)
                                If abort Then
                                    ShowCancelledToolMessage(item)
                                ElseIf _host.RunMode = CommandDefinition.Testing Then
                                    endTime = DateTime.Now
                                    elapsed = endTime.Subtract(startTime).TotalMilliseconds
                                    If elapsed > _maxExpectedMilliseconds Then
                                        Throw New ApplicationException(_toolName & " execution time " & elapsed.ToString() & " milliseconds exceeded maximum expected time " & _maxExpectedMilliseconds.ToString() & " milliseconds on file " & item.FileName)
                                    End If
                                End If
                            Catch ex As System.Exception
                                abort = True
                                If _host.RunMode = CommandDefinition.Testing Then
                                    Throw
                                End If
                                LogException(ex)
                            End Try
                        End If
                    End If
                    ' Windows are closed only on the non-aborted path, in the order code,
                    ' designer, markup. A failed close aborts and skips the remaining closes and
                    ' the progress step.
                    If Not abort Then
                        abort = Not CloseWindowIfOpened(codeWasOpen, item, codeWindow, command)
                        If Not abort Then
                            abort = Not CloseWindowIfOpened(designerWasOpen, item, designerWindow, command)
                        End If
                        If Not abort Then
                            abort = Not CloseWindowIfOpened(markupWasOpen, item, markupWindow, command)
                        End If
                        If Not abort Then
                            ShowProgressOrAbort(abort)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Function TryGetDocumentWindow(ByVal item As ProjectItemWrapper, ByVal flags As ScopeFlags, ByRef wasOpen As Boolean, ByRef itemWindow As WindowWrapper, ByRef document As DocumentWrapper) As Boolean
        Dim success As Boolean = False
        ' The open state is read before the window is fetched. CloseWindowIfOpened can then tell
        ' windows that were already open from those obtained here.
        wasOpen = item.IsOpen(flags)
        itemWindow = item.GetWindow(flags, ErrorPolicy.Silent, LookupMode.Open)
        If itemWindow IsNot Nothing Then
            document = itemWindow.Document
            success = True
        End If
        Return success
    End Function

    Private Function TryGetDesignerWindow(ByVal item As ProjectItemWrapper, ByVal flags As ScopeFlags, ByRef wasOpen As Boolean, ByRef itemWindow As WindowWrapper, ByRef designerHost As IDesignerHost) As Boolean
        Dim success As Boolean = False
        wasOpen = item.IsOpen(flags)
        itemWindow = item.GetWindow(flags, ErrorPolicy.Silent, LookupMode.Open)
        ' Finding the window counts as success even when it has no designer context; designerHost
        ' then stays Nothing.
        If itemWindow IsNot Nothing Then
            Try
                Dim designer As DesignerContext = itemWindow.Context
                If designer IsNot Nothing Then
                    designerHost = designer.DesignerHost
                End If
                success = True
            Catch ex As System.Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return success
    End Function

    Private Function CloseWindowIfOpened(ByVal wasOpen As Boolean, ByVal item As ProjectItemWrapper, ByVal itemWindow As WindowWrapper, ByVal command As CodeCommand) As Boolean
        Dim success As Boolean = True
        ' Windows that were already open, or that were never obtained, are left alone and count as
        ' success. Otherwise the result of HandleClose, given the command's
        ' ModifiedDocumentAction, decides success.
        If Not wasOpen AndAlso itemWindow IsNot Nothing Then
            success = itemWindow.HandleClose(item, wasOpen, command.ModifiedDocumentAction)
        End If
        Return success
    End Function

    ''' <summary>Show a progress message containing also cancel operation hint</summary>
    Private Sub ShowElementProgress(ByVal item As ProjectItemWrapper)
        Dim text As String = Nothing
        If _progress IsNot Nothing Then
            ' The cancel hint is added only once the position has passed the first item.
            If _progress.Position > 1 Then
                text = " (" & _host.GetString("MsgPressEscToCancel") & ")"
            End If
            ' The caption is the optional hint, then the item message built from the next item
            ' number and the current position. Without a progress display, text stays Nothing and
            ' nothing is shown.
            text = text & " " & StringHelpers.BuildMessageItem(_host, item, _progress.Done + 1, _progress.Position)
        End If
        ShowProgressText(text)
    End Sub

    ''' <summary>
    ''' Sums the count of each project and, recursively, of its children. For example, projects with
    ''' 3 and 2 matching items, where the first has a child with 4, give 3 + 4 + 2 = 9.
    ''' </summary>
    Private Function CountItems(ByVal projects As List(Of ProjectInfo), ByVal executionScope As ExecutionFlags, ByVal flags As ScopeFlags, ByVal availability As AvailabilityKind, ByVal filter As String) As Integer
        Dim count As Integer = 0
        Dim project As ProjectInfo
        If projects IsNot Nothing Then
            For Each project In projects
                count += project.CountItems(executionScope, flags, availability, filter)
                count += CountItems(project.ChildProjects, executionScope, flags, availability, filter)
            Next
        End If
        Return count
    End Function

    Private Sub StartCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As ActivationReason, ByRef abort As Boolean)
        ' Each run starts with an empty cache before ExecuteCommand is called.
        DeleteCachedResults()
        RunCommand(context, command, reason, abort)
    End Sub

    Private Function LoadContext() As ContextualOperation
        ' The context is looked up by the operation name from Initialize. It is loaded only if
        ' found; Nothing is returned as is.
        Dim context As ContextualOperation = _host.OperationContexts.GetByName(_operationName)
        If context IsNot Nothing Then
            context.EnsureLoaded()
        End If
        Return context
    End Function

    Private Function IsSolutionReady() As Boolean
        Dim ready As Boolean = False
        Dim solution As SolutionManager = _host.SolutionManager
        If solution IsNot Nothing Then
            ' With ErrorPolicy.ShowMessage, the solution manager reports a closed solution to the
            ' user. A missing manager simply returns False.
            ready = solution.EnsureSolutionOpen(ErrorPolicy.ShowMessage)
        End If
        Return ready
    End Function

#End Region

#Region " Friend members "

    Friend ReadOnly Property ActiveDocumentKind As PageKindRequest
        Get
            Return _host.Ide.ActiveDocumentKind
        End Get
    End Property

    Friend ReadOnly Property Dte As EnvDTE.DTE
        Get
            Return _host.Ide.Dte
        End Get
    End Property

    Friend Property MaxExpectedMilliseconds As Double
        Get
            Return _maxExpectedMilliseconds
        End Get
        Set(ByVal value As Double)
            _maxExpectedMilliseconds = value
        End Set
    End Property

    Friend Property PendingCommand As CodeCommand
        Get
            Return _pendingCommand
        End Get
        Set(ByVal value As CodeCommand)
            _pendingCommand = value
        End Set
    End Property

    Friend Property UndoMode As UndoBehavior
        Get
            Return _undoMode
        End Get
        Set(ByVal value As UndoBehavior)
            _undoMode = value
        End Set
    End Property

    Friend Sub SetProgressDisplay(ByVal display As IDisplaySettings)
        ' Lets a caller supply its own display. RunCommand replaces it with a status-bar display
        ' for kinds that walk many items.
        _progress = display
    End Sub

    ''' <summary>Show an error message occurred running the tool</summary>
    Friend Sub LogException(ByVal ex As System.Exception)
        ' Errors are shown with this object's runtime type, so the derived tool is named rather
        ' than this base.
        _host.ShowException(ex, Me.GetType())
    End Sub

    ''' <summary>Process current pending UI events and return True in abort to stop the operation</summary>
    Friend Sub WaitAndUpdate(ByRef abort As Boolean)
        ' Pumping events lets a cancel request reach the display. The wait cursor is then set
        ' again.
        System.Windows.Forms.Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        If _progress IsNot Nothing Then
            ' Abort is only ever overwritten from the display. Without a display, the caller's
            ' value is kept.
            abort = _progress.CancelRequested
        End If
    End Sub

    ''' <summary>Initialize the tool and return True if success or False otherwise</summary>
    Friend Function Initialize(ByVal host As AddInHost) As Boolean
        Dim success As Boolean = True
        _host = host
        Dim operationSettings As OperationSettings = New OperationSettings()
        Try
            ConfigureOperation(operationSettings)
        Catch ex As System.Exception
            success = False
            LogException(ex)
        End Try

        ' The OperationSettings members map onto differently named fields: Replacement becomes the
        ' tool name, Pattern the operation name, Kinds the action flags, Mode the target setting,
        ' Includes and Excludes the two flag sets, and MatchMode the settings.
        _toolName = operationSettings.Replacement
        _scope = operationSettings.Scope
        _actionFlags = operationSettings.Kinds
        _targetSetting = operationSettings.Mode
        _operationName = operationSettings.Pattern
        _imageId = operationSettings.Index
        _requiredFlags = operationSettings.Includes
        _targetFlags = operationSettings.Excludes
        _settings = operationSettings.MatchMode
        OnSettingsLoaded(operationSettings)
        Return success
    End Function

    Friend Function RunCommandForItems(ByVal kind As CommandKind, ByVal projects As List(Of ProjectInfo)) As Boolean
        Dim command As CodeCommand = Nothing
        Dim found, success As Boolean
        Dim context As ContextualOperation = LoadContext()
        Dim project As ProjectInfo
        Try
            command = FindCommand(context)
        Catch ex As System.Exception
            LogException(ex)
        End Try
        ' When no command is found, or FindCommand throws, the batch is treated as a success with
        ' nothing to run.
        If command Is Nothing Then
            success = True
        Else
            ' The command is retargeted to the given kind and projects, with an empty name and no
            ' items, before the scope match below.
            command.SetTarget(kind, "", projects, Nothing, Nothing)
            found = False
            If projects IsNot Nothing Then
                For Each project In projects
                    ' A project matches when all its Language bits are in the scope. For
                    ' example, scope 5 matches Language 4 (5 And 4 = 4) but not 2 (5 And 2
                    ' = 0). A Language of 0 always matches.
                    If (_scope And project.Language) = project.Language Then
                        found = True
                        Exit For
                    End If
                Next
            End If
            ' A list where no project matches the scope, or a Nothing list, also counts as a
            ' success without running.
            If Not found Then
                success = True
            Else
                ' A batch run always uses Normal undo behaviour, whatever UndoMode is set to.
                success = ExecuteAction(ActivationReason.Batch, context, command, UndoBehavior.Normal)
                If success Then
                    success = CanExecute(context, command)
                End If
            End If
        End If
        Return success
    End Function

    Friend Function ResolveElementSafely() As ContextualOperation
        Dim context As ContextualOperation = Nothing
        Try
            context = ResolveElement()
        Catch ex As System.Exception
            LogException(ex)
        End Try
        Return context
    End Function

    Friend Sub Terminate()
        Try
            OnCleanup()
        Catch ex As System.Exception
            LogException(ex)
        End Try
        ' After this, members that use _host cannot run. Inspect's Finally block guards against
        ' that case.
        _host = Nothing
    End Sub

    Friend Sub RunCommandOnCurrent(ByVal command As CodeCommand)
        ' An interactive run on the given command, with Normal undo behaviour. The result is
        ' ignored.
        Dim context As ContextualOperation = LoadContext()
        ExecuteAction(ActivationReason.Interactive, context, command, UndoBehavior.Normal)
    End Sub

    Friend Sub SetStatusText(ByVal text As String)
        If _progress IsNot Nothing Then
            _progress.Caption(text)
        End If
    End Sub

    Friend Sub ShowCodeElementStatus(ByVal element As CodeModelItem)
        If _progress IsNot Nothing Then
            Dim text As String
            ' A Nothing element clears the caption. Without a progress display, nothing happens at
            ' all.
            If element IsNot Nothing Then
                text = _host.GetString("TextCodeElement") & ": " & element.FullName
            Else
                text = ""
            End If
            SetStatusText(text)
        End If
    End Sub

    Friend Sub ShowProgressText(ByVal text As String)
        If _progress IsNot Nothing Then
            _progress.Title(text)
        End If
    End Sub

    Friend Sub EndProgress()
        If _progress IsNot Nothing Then
            ' Every display is ended, but only a StatusBarProgress is also disposed. _progress
            ' keeps its reference afterwards.
            _progress.EndProgress()
            If TypeOf _progress Is StatusBarProgress Then
                Dim statusProgress As StatusBarProgress = CType(_progress, StatusBarProgress)
                statusProgress.Dispose()
            End If
        End If
    End Sub

    Friend Function Execute(ByVal reason As ActivationReason) As Boolean
        Dim success As Boolean = False
        Dim context As ContextualOperation = LoadContext()
        Dim command As CodeCommand = Nothing
        Try
            command = CreateCommand(context)
        Catch ex As System.Exception
            LogException(ex)
        End Try
        ' In the Testing run mode, a pending command takes precedence even over a successfully
        ' created one.
        If _host.RunMode = CommandDefinition.Testing AndAlso _pendingCommand IsNot Nothing Then
            command = _pendingCommand
        End If
        If command IsNot Nothing Then
            ' Pending messages are pumped before the action starts.
            FilterHelper.PumpMessages()
            success = ExecuteAction(reason, context, command, _undoMode)
        End If
        Return success
    End Function

    Friend Function ExecuteAction(ByVal reason As ActivationReason, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal undoMode As UndoBehavior) As Boolean
        Dim parametersControl As UserControl = Nothing
        Dim parameters As String = Nothing
        Dim showParameters As Boolean
        Dim abort As Boolean = False
        ' A solution that is not ready means failure. A Nothing command, or a host already cleared
        ' by Terminate, means success with nothing done.
        If Not IsSolutionReady() Then
            abort = True
        ElseIf command IsNot Nothing Then
            FilterHelper.PumpMessages()
            If _host IsNot Nothing Then
                Dim dialog As ParameterDialog
                Try
                    ' If reading Parameters or ParametersControl throws, abort is set. The dialog
                    ' may still be shown, but Inspect is skipped.
                    parameters = command.Parameters
                    parametersControl = command.ParametersControl
                Catch ex As System.Exception
                    abort = True
                    LogException(ex)
                End Try
                showParameters = False
                Dim kind As CommandKind = command.Kind
                ' The dialog is shown for the WithParameters kind, or whenever the parameters
                ' string is non-empty. A Nothing string counts as empty in VB.
                If kind = CommandKind.WithParameters Then
                    showParameters = True
                ElseIf parameters <> "" Then
                    showParameters = True
                End If
                If showParameters Then
                    dialog = New ParameterDialog()
                    Using dialog
                        ' The context is passed to the dialog as an options page. After OK, the
                        ' context is fetched again by name, so Inspect uses the one the host now
                        ' holds; cancelling the dialog aborts.
                        If dialog.ShowParameters(_host, Me, CType(context, OptionsPageBase), command, parameters, parametersControl) = DialogResult.OK Then
                            context = _host.OperationContexts.GetByName(_operationName)
                        Else
                            abort = True
                        End If
                    End Using
                    FilterHelper.PumpMessages()
                End If
                ' Inspect's own result becomes this result.
                If Not abort AndAlso Not Inspect(context, command, reason, undoMode) Then
                    abort = True
                End If
            End If
        End If
        Return Not abort
    End Function

    Friend ReadOnly Property IsExecuting As Boolean
        Get
            Return _executing
        End Get
    End Property

    Friend ReadOnly Property ActionFlags As ScopeFlags
        Get
            Return _actionFlags
        End Get
    End Property

    Friend Property TargetSetting As AvailabilityKind
        Get
            Return _targetSetting
        End Get
        Set(ByVal value As AvailabilityKind)
            _targetSetting = value
        End Set
    End Property

    Friend ReadOnly Property OperationName As String
        Get
            Return _operationName
        End Get
    End Property

    Friend ReadOnly Property Settings As SearchOptions
        Get
            Return _settings
        End Get
    End Property

    Friend ReadOnly Property ImageId As Integer
        Get
            Return _imageId
        End Get
    End Property

    Friend ReadOnly Property RequiredFlags As AddInSupport.CommandFlags2
        Get
            Return _requiredFlags
        End Get
    End Property

    Friend ReadOnly Property TargetFlags As AddInSupport.CommandFlags2
        Get
            Return _targetFlags
        End Get
    End Property

    Friend Function GetToolName() As String
        Return _toolName
    End Function

    Friend ReadOnly Property Host As AddInHost
        Get
            Return _host
        End Get
    End Property

    Friend ReadOnly Property Scope As ExecutionFlags
        Get
            Return _scope
        End Get
    End Property

    Friend ReadOnly Property ElementCache As Dictionary(Of String, SymbolResolver)
        Get
            ' The dictionary is created on first access, after Inspect has released it at the end
            ' of a run, so each run gets a fresh one.
            If _elementCache Is Nothing Then
                _elementCache = New Dictionary(Of String, SymbolResolver)
            End If
            Return _elementCache
        End Get
    End Property

    Friend Function GetResultFor(ByVal project As ProjectInfo) As SymbolResolver
        ' Resolvers are looked up in, or added to, the shared cache. Repeated calls within one run
        ' can therefore reuse a project's resolver.
        Return SymbolResolver.GetOrCreateResolver(_host, ElementCache, project)
    End Function

#End Region

End Class
