Imports System.Windows.Forms

''' <summary>
''' Base class for a control used for designer assistant commands.
''' </summary>
Friend MustInherit Class AssistantUserControlBase
    Implements IAssistantHost

    ''' <summary>
    ''' Assigning this field moves every Handles VBE handler below to the new instance, and
    ''' Quit's assignment of Nothing detaches them all.
    ''' </summary>
    Private WithEvents VBE As AddInHost

    ''' <summary>
    ''' Tracks whether DisableIdle is attached to Application.Idle, so HookIdle adds it at most
    ''' once and removes it only when attached.
    ''' </summary>
    Private m_IdleEnabled As Boolean = False
    ''' <summary>
    ''' Holds the ImportFile result from the last SetFactory that reached a designer document;
    ''' other SetFactory paths leave it unchanged.
    ''' </summary>
    Private m_ID As Boolean
    Private m_Behavior As DesignerContext
    Private m_aActiveSourceModule As WindowWrapper
    Private m_Project As ProjectItemWrapper
    Private m_WarningText As String = ""
    ''' <summary>
    ''' True between DebuggingStarted and DebuggingEnded; UpdateWarning does nothing meanwhile.
    ''' </summary>
    Private m_TBehaviorInactive As Boolean = False
    Private m_TCodeModule As WindowWrapper
    ''' <summary>
    ''' While True, RunCommand, RunCommandList, UpdateWarning and the SelectionChanged handler
    ''' do nothing, so a selection made from here is not echoed back into the rows.
    ''' </summary>
    Private m_Busy As Boolean = False
    ''' <summary>
    ''' Starts True so SetFactory does nothing until StartSession clears it; RefreshSuspended
    ''' sets it again until RefreshResumed.
    ''' </summary>
    Private m_Initializing As Boolean = True
    ''' <summary>
    ''' Must be set through SetAssistantControl before BeginPlugIn, because SetWarningOnCombo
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

    Protected ReadOnly Property IsWindowActive() As Boolean
        Get
            Return Me.m_ID
        End Get
    End Property

    ''' <summary>
    ''' Select the given components in the designer.
    ''' </summary>
    Protected Sub RunCommandList(ByVal aList As NamedItemList, ByVal ctrl As Control)
        ' Skipped while busy. SetBusy(False) runs OnBusyEnded once the selection is made.
        If Not m_Busy Then
            Me.SetBusy(True)
            If m_Behavior IsNot Nothing Then
                m_Behavior.SelectComponents(aList)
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
            Me.SetBusy(False)
        End If
    End Sub

    ''' <summary>
    ''' Select the given component in the designer, or clear the selection.
    ''' </summary>
    Protected Sub RunCommand(ByVal aComponent As ControlWrapper, ByVal ctrl As Control)
        If Not m_Busy Then
            Me.SetBusy(True)
            If m_Behavior IsNot Nothing Then
                ' Nothing clears the selection and does not move the focus.
                If aComponent Is Nothing Then
                    m_Behavior.ClearSelection()
                Else
                    m_Behavior.SelectComponent(aComponent)
                    If ctrl IsNot Nothing Then
                        Try
                            ctrl.Focus()
                        Catch ex As System.Exception
                            If FilterHelper.IsFatalException(ex) Then Throw
                        End Try
                    End If
                End If
            End If
            Me.SetBusy(False)
        End If
    End Sub

    ''' <summary>
    ''' Overriden procedure to process commands keys.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim result As Boolean = False

        ' KeyRouter gets the key first; the base class sees it only when KeyRouter does not
        ' handle it.
        result = KeyRouter.ProcessCommandKey(VBE, Me, msg, keyData, Me.m_TCodeModule, Definitions.FocusContext.PopupWindow, Me.m_HelpKeyword)
        If Not result Then result = MyBase.ProcessCmdKey(msg, keyData)

        Return result
    End Function

    Protected ReadOnly Property Session() As DesignerContext
        Get
            Return Me.m_Behavior
        End Get
    End Property

    Protected ReadOnly Property ViewHandler() As ProjectItemWrapper
        Get
            Return Me.m_Project
        End Get
    End Property

    Protected ReadOnly Property DocumentWindowProperty() As WindowWrapper
        Get
            Return Me.m_aActiveSourceModule
        End Get
    End Property

    Protected ReadOnly Property HasActiveDocument() As Boolean
        Get
            Dim result As Boolean = False
            If Me.m_TCodeModule IsNot Nothing Then
                ' True only when this add-in's own window is the host's active window.
                If Me.m_TCodeModule.IsSameWindow(Me.VBE.GetActiveWindow()) Then
                    result = True
                End If
            End If

            Return result
        End Get
    End Property

    Friend ReadOnly Property HostProperty() As AddInHost
        Get
            Return Me.VBE
        End Get
    End Property

    Friend Sub ReleaseDocument()
        If m_TCodeModule IsNot Nothing Then
            m_TCodeModule.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Hiding the window makes SetFactory and UpdateWarning skip all work until StartSession
    ''' shows it again.
    ''' </summary>
    Friend Sub StopSession()
        If m_TCodeModule IsNot Nothing Then
            m_TCodeModule.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Every time that the underlying designer window changes, this method must be called.
    ''' </summary>
    ''' <param name="aModule">New window that must be used with this control.</param>
    Friend Sub StartSession(ByVal aModule As WindowWrapper)
        Try
            Me.FocusFirstField()
            ' Visible and m_Initializing must be set before SetFactory, which does nothing
            ' while either blocks it.
            If Me.m_TCodeModule IsNot Nothing Then
                Me.m_TCodeModule.Visible = True
                Me.m_Initializing = False

                Me.SetFactory(aModule)

                'Show the control
                Me.OnDisplayed()
            End If
        Catch ex As System.Exception
            VBE.ShowException(ex, "")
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
        If Value And Not m_IdleEnabled And Not (m_Behavior Is Nothing) Then
            m_IdleEnabled = True
            AddHandler System.Windows.Forms.Application.Idle, AddressOf DisableIdle
        ElseIf Not Value And m_IdleEnabled Then
            m_IdleEnabled = False
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf DisableIdle
        End If
    End Sub

    Private Sub DisableIdle(ByVal sender As Object, ByVal e As System.EventArgs)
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
    ''' <param name="aVBE">Host instance</param>
    ''' <param name="aModule">Window of the control</param>
    Private Sub BeginPlugIn(ByVal aVBE As AddInHost, ByVal aModule As WindowWrapper) Implements IAssistantHost.Initialize
        ' The window is stored before VBE is assigned because the event handlers attached by
        ' that assignment read m_TCodeModule.
        Me.m_TCodeModule = aModule

        Me.VBE = aVBE

        ' The warning shows until SetFactory finds a supported designer.
        SetWarningOnCombo(True)

        LoadOptions()

        aVBE.UpdateUI()
    End Sub

    Private Sub Display() Implements IAssistantHost.Activate
        ' Styles are applied before the rows are built so new rows get them.
        Me.VBE.ThemeManager.ThemeUserControl(Me)

        DirtyAndBuildList()

        RefreshImages()
    End Sub

    Private Sub Quit() Implements IAssistantHost.UnInitialize
        ' After VBE is cleared no host events arrive; DirtyAndBuildList and error display need
        ' a new BeginPlugIn.
        Me.OnDeactivate()
        Me.VBE = Nothing
    End Sub

    Private Sub RefreshCaptions() Implements IAssistantHost.RefreshCaptions
        Me.ApplyCaptions()
        Me.SetWarning()
    End Sub

    ''' <summary>
    ''' Fill the rows and select those of the selected components.
    ''' </summary>
    Friend Sub UpdateWarning()
        ' Requires BeginPlugIn to have set m_TCodeModule.
        If Me.m_TCodeModule.Visible AndAlso Not Me.m_Busy AndAlso Not Me.m_TBehaviorInactive Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' Names are read before PopulateRows so SelectRow can restore the designer
                ' selection on the new rows.
                Dim aLst As System.Collections.Generic.List(Of String) = GetListFromCombo()

                Me.PopulateRows()
                Me.SelectRow(aLst)
                ' The rows are fresh, so a pending idle rebuild is dropped.
                HookIdle(False)
            Catch ex As System.Exception
                VBE.ShowException(ex, "")
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub m_VBESessionStarted() Handles VBE.SessionStarted
        Me.OnSessionStarted()
    End Sub

    Private Sub m_DeactivateBehavior() Handles VBE.DebuggingStarted
        Me.m_TBehaviorInactive = True
    End Sub

    Private Sub m_ActivateBehavior() Handles VBE.DebuggingEnded
        Me.m_TBehaviorInactive = False

        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' Use the given window if the active document is a supported designer
    ''' (Windows Forms, Smart Device Forms).
    ''' </summary> 
    ''' <param name="aTCodeModule">Window that will be used with this instance</param>
    Private Sub SetFactory(ByVal aTCodeModule As WindowWrapper)
        ' Every event that may change the designer funnels here; aTCodeModule may be Nothing.
        Dim aProjectsFactory As DocumentWrapper

        Try
            If Not Me.m_Initializing Then
                ' Cleared first so an unsupported or missing document leaves no stale context
                ' for RunCommand or GetListFromCombo.
                Me.m_Behavior = Nothing
                Me.m_aActiveSourceModule = Nothing
                Me.m_Project = Nothing

                'Only when the add-in's window is visible
                If Me.m_TCodeModule.Visible Then
                    ' Stays as the no-document message unless the window is a designer; an
                    ' empty text only when ComponentScope is WindowsForms.
                    m_WarningText = VBE.GetString("MsgNoActiveDocumentWindow")

                    'Test the kind of the active window
                    If aTCodeModule IsNot Nothing AndAlso aTCodeModule.Kind = Definitions.WindowKind.Designer Then
                        'Current document is not supported by the active control
                        m_WarningText = VBE.GetString("MsgDocumentKindNotSupportedForAssistant")
                        m_WarningText &= vbCrLf & vbCrLf
                        m_WarningText &= "Windows Forms" & vbCrLf
                        m_WarningText &= "Smart Device Forms" & vbCrLf

                        If aTCodeModule.SupportsView(Definitions.DocumentFlag.Designer) Then
                            aProjectsFactory = aTCodeModule.Document
                            If aProjectsFactory IsNot Nothing Then
                                m_ID = aProjectsFactory.ImportFile(VBE, Definitions.LookupOption.[Custom])

                                'Save the referenced window
                                Me.m_aActiveSourceModule = aTCodeModule
                                Me.m_Project = aTCodeModule.ProjectItem

                                Me.m_Behavior = aTCodeModule.Context
                                If Me.m_Behavior IsNot Nothing Then
                                    'Kind of the current designer
                                    Dim t As Definitions.DesignerKind = Me.m_Behavior.ComponentScope
                                    If t = Definitions.DesignerKind.WindowsForms Then m_WarningText = ""
                                End If
                            End If
                        End If
                    End If

                    'Show the warning or the control
                    If m_WarningText <> "" Then
                        Me.SetWarningOnCombo(True)
                    Else
                        Me.SetWarningOnCombo(False)
                    End If

                    ' SetWarningOnCombo blanks the label, so the text is set after it.
                    Me.SetWarning()
                    ' Repaints before UpdateWarning, which may run long.
                    Me.Refresh()

                    'Fill the rows
                    Me.UpdateWarning()
                End If
            End If
        Catch ex As System.Exception
            VBE.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Show the warning label instead of the control, or the opposite.
    ''' </summary>
    Private Sub SetWarningOnCombo(ByVal Visible As Boolean)
        ' Blanks the label text; callers set it afterwards through SetWarning.
        Me.m_ControlToDisable.Visible = Not Visible

        Me.WarningLabel.Visible = Visible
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

    Private Sub m_VBEWindowActivated() Handles VBE.WindowActivated
        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' The new window arrives with the event; the other handlers look up the active window
    ''' themselves.
    ''' </summary>
    Private Sub m_SetFactoryHandler(ByVal aTCodeModule As WindowWrapper) Handles VBE.ActiveWindowChanged
        SetFactory(aTCodeModule)
    End Sub

    Private Sub m_VBEProjectRemoved() Handles VBE.ProjectRemoved
        DirtyAndBuildList()
    End Sub

    Private Sub m_VBESolutionClosed() Handles VBE.SolutionClosed
        DirtyAndBuildList()
    End Sub

    Private Sub m_VBESolutionOpened() Handles VBE.SolutionOpened
        DirtyAndBuildList()
    End Sub

    Private Sub m_DirtyAndDisableIdleHandler() Handles VBE.RefreshSuspended
        Me.m_Initializing = True
    End Sub

    Private Sub m_DirtyAndEnableIdleHandler() Handles VBE.RefreshResumed
        ' Refresh requests during the suspension were ignored, so one rebuild is done here.
        Me.m_Initializing = False

        DirtyAndBuildList()
    End Sub

    ''' <summary>
    ''' Use the active window of the host.
    ''' </summary>
    Private Sub DirtyAndBuildList()
        ' May return Nothing; SetFactory then shows the no-document warning.
        Dim aModule As WindowWrapper = DocumentFactory.GetWindow(VBE, Definitions.ElementSource.Active, ExecutionFlags.Option1, Definitions.ErrorPolicy.Silent)
        SetFactory(aModule)
    End Sub

    ''' <summary>
    ''' Never returns Nothing; empty when there is no designer context or no selection.
    ''' </summary>
    Private Function GetListFromCombo() As System.Collections.Generic.List(Of String)
        Dim aProjectsFactory As NamedItemList
        Dim aLst As New System.Collections.Generic.List(Of String)
        Dim aItem As ControlWrapper
        Dim aName As String

        If m_Behavior IsNot Nothing Then
            aProjectsFactory = m_Behavior.GetSelectedComponents()
            If aProjectsFactory IsNot Nothing Then
                For Each aItem In aProjectsFactory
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
    Private Sub m_VBESelectionChanged() Handles VBE.SelectionChanged
        If Me.m_TCodeModule.Visible AndAlso Not m_Busy AndAlso m_Behavior IsNot Nothing Then
            Try
                ' Any RunCommand triggered while SelectRow changes the rows is skipped, so the
                ' selection is not pushed back to the designer.
                Me.SetBusy(True)

                Dim aLst As System.Collections.Generic.List(Of String) = GetListFromCombo()
                Me.SelectRow(aLst)

            Catch ex As System.Exception
                If FilterHelper.IsFatalException(ex) Then VBE.ShowException(ex, "")
            Finally
                Me.SetBusy(False)
            End Try
        End If
    End Sub

    Private Sub m_ComponentRenamed(ByVal aComponent As ControlWrapper) Handles VBE.ComponentRenamed
        ' The rebuild waits for idle, so HookIdle must come after the designer change is
        ' complete.
        HookIdle(True)
    End Sub

    Private Sub m_ComponentRemoved(ByVal aComponent As ControlWrapper) Handles VBE.ComponentRemoved
        HookIdle(True)
    End Sub

    Private Sub m_ComponentAdded(ByVal aComponent As ControlWrapper) Handles VBE.ComponentAdded
        HookIdle(True)
    End Sub

    Private Sub ActivateSourceModule(ByVal aModule As WindowWrapper) Handles VBE.WindowSaved
        ' Only a save of this add-in's window refreshes the session.
        If m_TCodeModule.IsSameWindow(aModule) Then
            Me.OnSessionRefreshed()
        End If
    End Sub

End Class
