Imports System.Windows.Forms

''' <summary>
''' Base class for a control used for designer assistant commands.
''' </summary>
Friend MustInherit Class AssistantUserControlBase
    Implements IAssistantHost

    ''' <summary>
    ''' Assigning this field moves every Handles m_Host handler below to the new instance, and
    ''' Quit's assignment of Nothing detaches them all.
    ''' </summary>
    Private WithEvents m_Host As AddInHost

    ''' <summary>
    ''' Tracks whether Application_Idle is attached to Application.Idle, so HookIdle adds it at most
    ''' once and removes it only when attached.
    ''' </summary>
    Private m_IdleEnabled As Boolean = False
    ''' <summary>
    ''' Holds the IsReadOnlyFile result from the last FollowWindow that reached a designer document;
    ''' other FollowWindow paths leave it unchanged.
    ''' </summary>
    Private m_IsReadOnly As Boolean
    Private m_DesignerContext As DesignerContext
    Private m_DesignerWindow As WindowWrapper
    Private m_ProjectItem As ProjectItemWrapper
    Private m_WarningText As String = ""
    ''' <summary>
    ''' True between DebuggingStarted and DebuggingEnded; RefreshRows does nothing meanwhile.
    ''' </summary>
    Private m_IsDebugging As Boolean = False
    Private m_ToolWindow As WindowWrapper
    ''' <summary>
    ''' While True, SelectComponent, SelectComponents, RefreshRows and the SelectionChanged handler
    ''' do nothing, so a selection made from here is not echoed back into the rows.
    ''' </summary>
    Private m_Busy As Boolean = False
    ''' <summary>
    ''' Starts True so FollowWindow does nothing until StartSession clears it; RefreshSuspended
    ''' sets it again until RefreshResumed.
    ''' </summary>
    Private m_Initializing As Boolean = True
    ''' <summary>
    ''' Must be set through SetAssistantControl before BeginPlugIn, because ShowWarning
    ''' dereferences it.
    ''' </summary>
    Private m_ControlToDisable As Control
    Private m_HelpKeyword As String

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Virtual methods"
    Protected MustOverride Sub OnDisplayed()
    Protected MustOverride Sub FocusFirstField()
    Protected MustOverride Sub ApplyCaptions()
    Protected MustOverride Sub LoadOptions()
    Protected MustOverride Sub PopulateRows()
    ''' <summary>
    ''' Receives the names of the components selected in the designer; the list is empty, never
    ''' Nothing, when there is no selection or no designer.
    ''' </summary>
    Protected MustOverride Sub SelectRow(ByVal aLst As System.Collections.Generic.List(Of String))
#End Region

    ''' <summary>
    ''' Set the control to disable when there is something wrong.
    ''' </summary>
    ''' <param name="ctrl">Control to disable</param>
    ''' <param name="helpKeyword">Help topic keyword from the help file</param>
    Protected Sub SetAssistantControl(ByVal ctrl As Control, ByVal helpKeyword As String)
        m_ControlToDisable = ctrl
        m_HelpKeyword = helpKeyword
    End Sub

    Protected Overridable Sub RefreshImages()
    End Sub
    Protected Overridable Sub OnDeactivate()
    End Sub
    Protected Overridable Sub OnSessionStarted()
    End Sub
    Protected Overridable Sub OnSessionRefreshed()
    End Sub
    Protected Overridable Sub OnBusyEnded()
    End Sub

    Protected ReadOnly Property IsDocumentReadOnly() As Boolean
        Get
            Return Me.m_IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Select the given components in the designer.
    ''' </summary>
    Protected Sub SelectComponents(ByVal aList As NamedItemList, ByVal ctrl As Control)
        ' Skipped while busy. SetBusy(False) runs OnBusyEnded once the selection is made, or
        ' after the designer has thrown.
        If Not m_Busy Then
            Me.SetBusy(True)
            Try
                If m_DesignerContext IsNot Nothing Then
                    m_DesignerContext.SelectComponents(aList)
                    If ctrl IsNot Nothing Then
                        Try
                            ' A focus failure is ignored unless fatal; the designer selection is
                            ' already made.
                            ctrl.Focus()
                        Catch ex As System.Exception
                            If FilterHelper.IsFatalException(ex) Then Throw
                        End Try
                    End If
                End If
            Finally
                Me.SetBusy(False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Select the given component in the designer, or clear the selection.
    ''' </summary>
    Protected Sub SelectComponent(ByVal aComponent As ControlWrapper, ByVal ctrl As Control)
        If Not m_Busy Then
            Me.SetBusy(True)
            Try
                If m_DesignerContext IsNot Nothing Then
                    ' Nothing clears the selection and does not move the focus.
                    If aComponent Is Nothing Then
                        m_DesignerContext.ClearSelection()
                    Else
                        m_DesignerContext.SelectComponent(aComponent)
                        If ctrl IsNot Nothing Then
                            Try
                                ctrl.Focus()
                            Catch ex As System.Exception
                                If FilterHelper.IsFatalException(ex) Then Throw
                            End Try
                        End If
                    End If
                End If
            Finally
                Me.SetBusy(False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Overriden procedure to process commands keys.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim result As Boolean = False

        ' KeyRouter gets the key first; the base class sees it only when KeyRouter does not
        ' handle it.
        result = KeyRouter.ProcessCommandKey(m_Host, Me, msg, keyData, Me.m_ToolWindow, Definitions.FocusContext.PopupWindow, Me.m_HelpKeyword)
        If Not result Then result = MyBase.ProcessCmdKey(msg, keyData)

        Return result
    End Function

    Protected ReadOnly Property Session() As DesignerContext
        Get
            Return Me.m_DesignerContext
        End Get
    End Property

    Protected ReadOnly Property ProjectItem() As ProjectItemWrapper
        Get
            Return Me.m_ProjectItem
        End Get
    End Property

    Protected ReadOnly Property DocumentWindowProperty() As WindowWrapper
        Get
            Return Me.m_DesignerWindow
        End Get
    End Property

    Protected ReadOnly Property HasActiveDocument() As Boolean
        Get
            Dim result As Boolean = False
            If Me.m_ToolWindow IsNot Nothing Then
                ' True only when this add-in's own window is the host's active window.
                If Me.m_ToolWindow.IsSameWindow(Me.m_Host.GetActiveWindow()) Then
                    result = True
                End If
            End If

            Return result
        End Get
    End Property

    Friend ReadOnly Property HostProperty() As AddInHost
        Get
            Return Me.m_Host
        End Get
    End Property

    Friend Sub ReleaseDocument()
        If m_ToolWindow IsNot Nothing Then
            m_ToolWindow.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Hiding the window makes FollowWindow and RefreshRows skip all work until StartSession
    ''' shows it again.
    ''' </summary>
    Friend Sub StopSession()
        If m_ToolWindow IsNot Nothing Then
            m_ToolWindow.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Every time that the underlying designer window changes, this method must be called.
    ''' </summary>
    ''' <param name="aModule">New window that must be used with this control.</param>
    Friend Sub StartSession(ByVal aModule As WindowWrapper)
        Try
            Me.FocusFirstField()
            ' Visible and m_Initializing must be set before FollowWindow, which does nothing
            ' while either blocks it.
            If Me.m_ToolWindow IsNot Nothing Then
                Me.m_ToolWindow.Visible = True
                Me.m_Initializing = False

                Me.FollowWindow(aModule)

                'Show the control
                Me.OnDisplayed()
            End If
        Catch ex As System.Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    Friend Sub SetBusy(ByVal Value As Boolean)
        Me.m_Busy = Value
        ' OnBusyEnded runs on every SetBusy(False), even if the control was not busy.
        If Not Value Then
            Me.OnBusyEnded()
        End If
    End Sub

    Protected ReadOnly Property IsIdleHooked() As Boolean
        Get
            Return Me.m_IdleEnabled
        End Get
    End Property

    Protected Sub HookIdle(ByVal Value As Boolean)
        ' Hooks only when a designer context exists, so component events with no designer
        ' schedule nothing.
        If Value And Not m_IdleEnabled And Not (m_DesignerContext Is Nothing) Then
            m_IdleEnabled = True
            AddHandler System.Windows.Forms.Application.Idle, AddressOf Application_Idle
        ElseIf Not Value And m_IdleEnabled Then
            m_IdleEnabled = False
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Application_Idle
        End If
    End Sub

    Private Sub Application_Idle(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsIdleHooked Then
            ' Runs on the first idle after a component is added, removed or renamed, so a
            ' burst of such changes rebuilds the rows once.
            DirtyAndBuildList()

            HookIdle(False)
        End If
    End Sub

    ''' <summary>
    ''' Acquire the host instance.
    ''' </summary>
    ''' <param name="host">Host instance</param>
    ''' <param name="aModule">Window of the control</param>
    Private Sub BeginPlugIn(ByVal host As AddInHost, ByVal aModule As WindowWrapper) Implements IAssistantHost.Initialize
        ' The window is stored before m_Host is assigned because the event handlers attached by
        ' that assignment read m_ToolWindow.
        Me.m_ToolWindow = aModule

        Me.m_Host = host

        ' The warning shows until FollowWindow finds a supported designer.
        ShowWarning(True)

        LoadOptions()

        host.UpdateUI()
    End Sub

    Private Sub Display() Implements IAssistantHost.Activate
        ' Styles are applied before the rows are built so new rows get them.
        Me.m_Host.ThemeManager.ThemeUserControl(Me)

        DirtyAndBuildList()

        RefreshImages()
    End Sub

    Private Sub Quit() Implements IAssistantHost.UnInitialize
        ' After m_Host is cleared no host events arrive; DirtyAndBuildList and error display need
        ' a new BeginPlugIn.
        Me.OnDeactivate()
        Me.m_Host = Nothing
    End Sub

    Private Sub RefreshCaptions() Implements IAssistantHost.RefreshCaptions
        Me.ApplyCaptions()
        Me.SetWarning()
    End Sub

    ''' <summary>
    ''' Fill the rows and select those of the selected components.
    ''' </summary>
    Friend Sub RefreshRows()
        ' Requires BeginPlugIn to have set m_ToolWindow.
        If Me.m_ToolWindow.Visible AndAlso Not Me.m_Busy AndAlso Not Me.m_IsDebugging Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' Names are read before PopulateRows so SelectRow can restore the designer
                ' selection on the new rows.
                Dim aLst As System.Collections.Generic.List(Of String) = GetSelectedComponentNames()

                Me.PopulateRows()
                Me.SelectRow(aLst)
                ' The rows are fresh, so a pending idle rebuild is dropped.
                HookIdle(False)
            Catch ex As System.Exception
                m_Host.ShowException(ex, "")
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub m_VBESessionStarted() Handles m_Host.SessionStarted
        Me.OnSessionStarted()
    End Sub

    Private Sub Host_DebuggingStarted() Handles m_Host.DebuggingStarted
        Me.m_IsDebugging = True
    End Sub

    Private Sub Host_DebuggingEnded() Handles m_Host.DebuggingEnded
        Me.m_IsDebugging = False

        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' Use the given window if the active document is a supported designer
    ''' (Windows Forms, Smart Device Forms).
    ''' </summary> 
    ''' <param name="window">Window that will be used with this instance</param>
    Private Sub FollowWindow(ByVal window As WindowWrapper)
        ' Every event that may change the designer funnels here; window may be Nothing.
        Dim document As DocumentWrapper

        Try
            If Not Me.m_Initializing Then
                ' Cleared first so an unsupported or missing document leaves no stale context
                ' for SelectComponent or GetSelectedComponentNames.
                Me.m_DesignerContext = Nothing
                Me.m_DesignerWindow = Nothing
                Me.m_ProjectItem = Nothing

                'Only when the add-in's window is visible
                If Me.m_ToolWindow.Visible Then
                    ' Stays as the no-document message unless the window is a designer; an
                    ' empty text only when DesignerKind is WindowsForms.
                    m_WarningText = m_Host.GetString("MsgNoActiveDocumentWindow")

                    'Test the kind of the active window
                    If window IsNot Nothing AndAlso window.Kind = Definitions.WindowKind.Designer Then
                        'Current document is not supported by the active control
                        m_WarningText = m_Host.GetString("MsgDocumentKindNotSupportedForAssistant")
                        m_WarningText &= vbCrLf & vbCrLf
                        m_WarningText &= "Windows Forms" & vbCrLf
                        m_WarningText &= "Smart Device Forms" & vbCrLf

                        If window.SupportsView(Definitions.DocumentFlag.Designer) Then
                            document = window.Document
                            If document IsNot Nothing Then
                                m_IsReadOnly = document.IsReadOnlyFile(m_Host, Definitions.LookupOption.[Custom])

                                'Save the referenced window
                                Me.m_DesignerWindow = window
                                Me.m_ProjectItem = window.ProjectItem

                                Me.m_DesignerContext = window.Context
                                If Me.m_DesignerContext IsNot Nothing Then
                                    'Kind of the current designer
                                    Dim t As Definitions.DesignerKind = Me.m_DesignerContext.DesignerKind
                                    If t = Definitions.DesignerKind.WindowsForms Then m_WarningText = ""
                                End If
                            End If
                        End If
                    End If

                    'Show the warning or the control
                    If m_WarningText <> "" Then
                        Me.ShowWarning(True)
                    Else
                        Me.ShowWarning(False)
                    End If

                    ' ShowWarning blanks the label, so the text is set after it.
                    Me.SetWarning()
                    ' Repaints before RefreshRows, which may run long.
                    Me.Refresh()

                    'Fill the rows
                    Me.RefreshRows()
                End If
            End If
        Catch ex As System.Exception
            m_Host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Show the warning label instead of the control, or the opposite.
    ''' </summary>
    Private Sub ShowWarning(ByVal visible As Boolean)
        ' Blanks the label text; callers set it afterwards through SetWarning.
        Me.m_ControlToDisable.Visible = Not visible

        Me.WarningLabel.Visible = visible
        Me.WarningLabel.Text = ""
    End Sub

    Friend ReadOnly Property AssistantControl() As Control
        Get
            Return m_ControlToDisable
        End Get
    End Property

    ''' <summary>
    ''' Set the text of the warning message
    ''' </summary>
    Private Sub SetWarning()
        WarningLabel.Text = m_WarningText
    End Sub

    Private Sub m_VBEWindowActivated() Handles m_Host.WindowActivated
        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' The new window arrives with the event; the other handlers look up the active window
    ''' themselves.
    ''' </summary>
    Private Sub Host_ActiveWindowChanged(ByVal window As WindowWrapper) Handles m_Host.ActiveWindowChanged
        FollowWindow(window)
    End Sub

    Private Sub m_VBEProjectRemoved() Handles m_Host.ProjectRemoved
        DirtyAndBuildList()
    End Sub

    Private Sub m_VBESolutionClosed() Handles m_Host.SolutionClosed
        DirtyAndBuildList()
    End Sub

    Private Sub m_VBESolutionOpened() Handles m_Host.SolutionOpened
        DirtyAndBuildList()
    End Sub

    Private Sub Host_RefreshSuspended() Handles m_Host.RefreshSuspended
        Me.m_Initializing = True
    End Sub

    Private Sub Host_RefreshResumed() Handles m_Host.RefreshResumed
        ' Refresh requests during the suspension were ignored, so one rebuild is done here.
        Me.m_Initializing = False

        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' Use the active window of the host.
    ''' </summary>
    Private Sub DirtyAndBuildList()
        ' May return Nothing; FollowWindow then shows the no-document warning.
        Dim aModule As WindowWrapper = DocumentFactory.GetWindow(m_Host, Definitions.ElementSource.Active, ExecutionFlags.Option1, Definitions.ErrorPolicy.Silent)
        FollowWindow(aModule)
    End Sub

    ''' <summary>
    ''' Never returns Nothing; empty when there is no designer context or no selection.
    ''' </summary>
    Private Function GetSelectedComponentNames() As System.Collections.Generic.List(Of String)
        Dim selectedComponents As NamedItemList
        Dim aLst As New System.Collections.Generic.List(Of String)
        Dim aItem As ControlWrapper
        Dim aName As String

        If m_DesignerContext IsNot Nothing Then
            selectedComponents = m_DesignerContext.GetSelectedComponents()
            If selectedComponents IsNot Nothing Then
                For Each aItem In selectedComponents
                    aName = aItem.Name
                    aLst.Add(aName)
                Next
            End If
        End If

        'Return the list of items
        Return aLst
    End Function

    ''' <summary>
    ''' Select the rows of the components selected in the designer.
    ''' </summary>
    Private Sub m_VBESelectionChanged() Handles m_Host.SelectionChanged
        If Me.m_ToolWindow.Visible AndAlso Not m_Busy AndAlso m_DesignerContext IsNot Nothing Then
            Try
                ' Any SelectComponent triggered while SelectRow changes the rows is skipped, so the
                ' selection is not pushed back to the designer.
                Me.SetBusy(True)

                Dim aLst As System.Collections.Generic.List(Of String) = GetSelectedComponentNames()
                Me.SelectRow(aLst)

            Catch ex As System.Exception
                If FilterHelper.IsFatalException(ex) Then m_Host.ShowException(ex, "")
            Finally
                Me.SetBusy(False)
            End Try
        End If
    End Sub

    Private Sub m_ComponentRenamed(ByVal aComponent As ControlWrapper) Handles m_Host.ComponentRenamed
        ' The rebuild waits for idle, so HookIdle must come after the designer change is
        ' complete.
        HookIdle(True)
    End Sub

    Private Sub m_ComponentRemoved(ByVal aComponent As ControlWrapper) Handles m_Host.ComponentRemoved
        HookIdle(True)
    End Sub

    Private Sub m_ComponentAdded(ByVal aComponent As ControlWrapper) Handles m_Host.ComponentAdded
        HookIdle(True)
    End Sub

    Private Sub Host_WindowSaved(ByVal aModule As WindowWrapper) Handles m_Host.WindowSaved
        ' Only a save of this add-in's window refreshes the session.
        If m_ToolWindow.IsSameWindow(aModule) Then
            Me.OnSessionRefreshed()
        End If
    End Sub

End Class
