' Builds a results control of a configured type on first use, hosts it in a hidden tool window,
' and runs commands against it, while Invoke wrappers forward to overridable hooks and log any
' exception the hook throws instead of passing it on. OnSettingsLoaded must run first, because the
' label, type and flags it stores are what EnsureInitialized needs to create anything. RunCommand
' then initializes, opens a results session and calls ExecuteCommand, and OnCleanup later disposes
' the control. GuardedTextCommand treats that control as a results tree, captures it during
' execution, and reports the command unavailable while the tree holds nodes.
Imports EnvDTE

''' <summary>
''' Base class for text commands.
''' </summary>
Partial Friend MustInherit Class TextCommandBase
    Inherits CodeOperationBase

    ''' <summary>
    ''' Created by EnsureInitialized, disposed and set to Nothing by OnCleanup; every use below
    ''' checks it for Nothing first.
    ''' </summary>
    Private _commandControl As ResultsControlBase
    ''' <summary>
    ''' Concrete control type to instantiate; it stays Nothing while the settings label is empty,
    ''' and EnsureInitialized then creates nothing.
    ''' </summary>
    Private _commandType As Type
    ''' <summary>
    ''' Passed unchanged to the control's Initialize when the control is created.
    ''' </summary>
    Private _flags As Definitions.FlagGroup
    ''' <summary>
    ''' Becomes True only after the tool window is created; OnCleanup does not reset it.
    ''' </summary>
    Private _initialized As Boolean = False
    ''' <summary>
    ''' Settings label, also used as the tool window name; an empty string makes UpdateResults do
    ''' nothing.
    ''' </summary>
    Private _commandName As String

    ''' <summary>
    ''' Cancels when no control can be created or none is held; otherwise opens results, shows the
    ''' wait cursor and runs ExecuteCommand, turning any exception into a logged cancel.
    ''' </summary>
    Protected Overrides Sub RunCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef cancel As Boolean)
        If Not EnsureInitialized() Then
            cancel = True
        ElseIf _commandControl Is Nothing Then
            cancel = True
        Else
            ' This cast sits outside the Try, so a command that is not CommandBase2 throws out of
            ' RunCommand instead of cancelling.
            Dim tc = DirectCast(command, CommandBase2)

            _commandControl.BeginResults(context, tc, reason)

            FilterHelper.PumpMessages()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                ' ExecuteCommand may also set cancel itself through the ByRef parameter, which
                ' leads to the same EndProgress call below.
                ExecuteCommand(context, command, reason, cancel)
            Catch ex As Exception
                cancel = True
                LogException(ex)
            End Try
            ' Only a cancelled run ends progress here; a run that finishes without cancel does not
            ' call EndProgress in this method.
            If cancel Then
                Me.EndProgress()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The label gates the rest: with label "" the type and flags keep their earlier values, so on
    ''' a first load the type stays Nothing and RunCommand cancels.
    ''' </summary>
    Protected Overrides Sub OnSettingsLoaded(ByVal settings As OperationSettings)
        _commandName = settings.Label
        If _commandName <> "" Then
            _commandType = settings.TargetType
            _flags = settings.Flags
        End If
    End Sub

    ''' <summary>
    ''' Passes shutdown on to the control but keeps it; disposal is left to OnCleanup.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        If _commandControl IsNot Nothing Then
            _commandControl.Shutdown()
        End If
    End Sub

    ''' <summary>
    ''' Disposes the current command control.
    ''' </summary>
    Protected Overrides Sub OnCleanup()
        ' The control is set to Nothing after disposal, so ResultsControl returns Nothing from
        ' then on.
        If _commandControl IsNot Nothing Then
            _commandControl.Dispose()
            _commandControl = Nothing
        End If
        ' Runs base cleanup only after this class has disposed its own control.
        MyBase.OnCleanup()
    End Sub

    ''' <summary>
    ''' The hooks here and below do nothing by default; subclasses override the ones they need, and
    ''' each is reached through its matching Invoke wrapper.
    ''' </summary>
    Protected Overridable Sub OnPreExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithText(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal text As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnPostExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal argument As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnQueryItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithItemArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnPostExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnPostExecuteWithItemArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnPreExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithItemTexts(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal firstText As String, ByVal secondText As String, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnItemQuery(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithTarget(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal reference As ReferenceInfo, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithSource(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal source As ProjectItemWrapper, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithCode(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal control As ControlWrapper, ByVal customIn As Object)
    End Sub

    Protected Overridable Sub OnExecuteWithKind(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal item As CodeModelItem, ByVal customIn As Object)
    End Sub

    ''' <summary>
    ''' Receives the document, its text, and the range as start and end line and column.
    ''' </summary>
    Protected Overridable Sub OnExecuteInDocument(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, ByVal document As TextDocument, _
                        ByVal text As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal customIn As Object)
    End Sub

    ''' <summary>
    ''' Gets the results control of the command.
    ''' </summary>
    Friend ReadOnly Property ResultsControl() As ResultsControlBase
        Get
            ' Nothing until the first successful initialization, and again after OnCleanup.
            Return _commandControl
        End Get
    End Property

    ''' <summary>
    ''' May create the control and tool window on first call; when the label is empty or creation
    ''' fails, the update is dropped without error.
    ''' </summary>
    Friend Sub UpdateResults(ByVal value As Definitions.aq)
        If _commandName <> "" AndAlso EnsureInitialized() AndAlso _commandControl IsNot Nothing Then
            _commandControl.UpdateResults(value)
        End If
    End Sub

    Friend ReadOnly Property GetCommandName() As String
        Get
            Return _commandName
        End Get
    End Property

    ''' <summary>
    ''' Each Invoke wrapper calls one hook and logs any exception, so the caller carries on;
    ''' whatever the hook did before throwing is not undone.
    ''' </summary>
    Friend Sub InvokePreExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal customIn As Object)
        Try
            OnPreExecute(context, command, controlId, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal customIn As Object)
        Try
            OnExecute(context, command, controlId, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithText(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal text As String, ByVal customIn As Object)
        Try
            OnExecuteWithText(context, command, controlId, text, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokePostExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal customIn As Object)
        Try
            OnPostExecute(context, command, controlId, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal argument As String, ByVal customIn As Object)
        Try
            OnExecuteWithArg(context, command, controlId, argument, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
        Try
            OnExecuteWithItem(context, command, controlId, project, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeQueryItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
        Try
            OnQueryItem(context, command, controlId, project, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithItemArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal customIn As Object)
        Try
            OnExecuteWithItemArg(context, command, controlId, project, argument, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokePostExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
        Try
            OnPostExecuteWithItem(context, command, controlId, project, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokePostExecuteWithItemArg(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal argument As String, ByVal customIn As Object)
        Try
            OnPostExecuteWithItemArg(context, command, controlId, project, argument, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokePreExecuteWithItem(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal customIn As Object)
        Try
            OnPreExecuteWithItem(context, command, controlId, project, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithItemTexts(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal project As ProjectInfo, ByVal firstText As String, ByVal secondText As String, ByVal customIn As Object)
        Try
            OnExecuteWithItemTexts(context, command, controlId, project, firstText, secondText, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other wrappers, this one takes controlId before command, yet it passes them to
    ''' OnItemQuery in the usual order.
    ''' </summary>
    Friend Sub InvokeItemQueryNamed(ByVal context As ContextualOperation, ByVal controlId As String, _
        ByVal command As CodeCommand, ByVal project As ProjectInfo, ByVal customIn As Object)
        Try
            OnItemQuery(context, command, controlId, project, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithTarget(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal reference As ReferenceInfo, ByVal customIn As Object)
        Try
            OnExecuteWithTarget(context, command, controlId, reference, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithSource(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal source As ProjectItemWrapper, ByVal customIn As Object)
        Try
            OnExecuteWithSource(context, command, controlId, source, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithKind(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal item As CodeModelItem, ByVal customIn As Object)
        Try
            OnExecuteWithKind(context, command, controlId, item, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Friend Sub InvokeExecuteWithCode(ByVal context As ContextualOperation, ByVal command As CodeCommand, _
        ByVal controlId As String, ByVal control As ControlWrapper, ByVal customIn As Object)
        Try
            OnExecuteWithCode(context, command, controlId, control, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the line and column range through unchanged; no bounds are checked here.
    ''' </summary>
    Friend Sub InvokeExecuteInDocument(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal controlId As String, _
                   ByVal document As TextDocument, ByVal text As String, ByVal startLine As Integer, _
                   ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal customIn As Object)
        Try
            OnExecuteInDocument(context, command, controlId, document, text, startLine, startColumn, endLine, endColumn, customIn)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True at once after a successful setup, and False when no type is configured or the
    ''' tool window cannot be created.
    ''' </summary>
    Private Function EnsureInitialized() As Boolean
        Dim result As Boolean = False

        If _initialized Then
            result = True
        ElseIf _commandType IsNot Nothing Then
            ' A control left from an attempt whose window creation failed is disposed before a new
            ' one is made, so a retry never holds two.
            If _commandControl IsNot Nothing Then
                _commandControl.Dispose()
            End If
            ' Activator needs a parameterless constructor, and the cast throws if the type does
            ' not derive from ResultsControlBase.
            _commandControl = DirectCast(Activator.CreateInstance(_commandType), ResultsControlBase)
            _commandControl.Initialize(Me, _flags)

            'create window (not visible)
            Dim argsString As String
            Dim captionString As String = Me.GetToolName()
            ' The tool name has its accelerator markers stripped before it is put into the host
            ' string used as the window argument.
            argsString = Me.Host.GetString("TextCommandShowWindow", New String() {StringHelpers.RemoveAccelerators(captionString)})
            ' The control must also be a UserControl here and an IDisplaySettings below, or the
            ' casts throw.
            If Me.Host.CreateToolWindow(DirectCast(_commandControl, System.Windows.Forms.UserControl), _commandName, argsString, Me.ImageId, Definitions.ToolWindowKind.b) Then
                SetProgressDisplay(DirectCast(_commandControl, IDisplaySettings))

                ' If CreateToolWindow returns False, this flag stays False and the next call
                ' retries; for example, a failed first call keeps control A, and the second call
                ' disposes A and builds B.
                _initialized = True
                result = True
            End If
        End If

        Return result
    End Function

End Class

''' <summary>
''' Base class for text commands that show their results in a tree.
''' </summary>
Friend MustInherit Class GuardedTextCommand
    Inherits TextCommandBase

    ''' <summary>
    ''' Captured on each execution; Nothing until the first one.
    ''' </summary>
    Private _window As ResultsTreeViewNoTabs

    ''' <summary>
    ''' Only captures the control as a tree; the cast throws if the configured control type is not
    ''' ResultsTreeViewNoTabs.
    ''' </summary>
    Protected Overrides Sub ExecuteCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef cancel As Boolean)
        _window = DirectCast(Me.ResultsControl, ResultsTreeViewNoTabs)
    End Sub

    ''' <summary>
    ''' The command is not available while its results tree has nodes.
    ''' </summary>
    Protected Overrides Function CanExecute(ByVal context As ContextualOperation, ByVal command As CodeCommand) As Boolean
        ' True when no tree has been captured yet or the tree is empty; for example, a tree with 3
        ' nodes sets shouldHide, and this returns False.
        Dim result As Boolean = True

        Dim shouldHide As Boolean = False
        If _window IsNot Nothing Then
            If _window.GetNodeCount() <> 0 Then
                shouldHide = True
            End If
        End If

        result = Not shouldHide
        Return result
    End Function

    ''' <summary>
    ''' Nothing until ExecuteCommand has run at least once.
    ''' </summary>
    Friend ReadOnly Property ResultsTree() As ResultsTreeViewNoTabs
        Get
            Return _window
        End Get
    End Property

End Class
