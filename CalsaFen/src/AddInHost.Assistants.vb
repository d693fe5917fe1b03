Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' Events that the designer assistant windows follow. The host's own event handlers call the
''' On... members below; the designer events come from the designer of the active window.
''' </summary>
Partial Class AddInHost

    Friend Event SessionStarted()
    Friend Event DebuggingStarted()
    Friend Event DebuggingEnded()
    Friend Event WindowActivated()
    Friend Event ActiveWindowChanged(ByVal window As WindowWrapper)
    Friend Event ProjectRemoved()
    Friend Event RefreshSuspended()
    Friend Event RefreshResumed()
    Friend Event SelectionChanged()
    Friend Event ComponentAdded(ByVal component As ControlWrapper)
    Friend Event ComponentRemoved(ByVal component As ControlWrapper)
    Friend Event ComponentRenamed(ByVal component As ControlWrapper)
    Friend Event WindowSaved(ByVal window As WindowWrapper)

    ''' <summary>
    ''' The designer whose selection and component changes are relayed, and its context.
    ''' </summary>
    Private m_followedDesigner As IDesignerHost
    Private m_followedContext As DesignerContext

    ''' <summary>
    ''' A window became active: follow its designer, if any, and tell the assistants.
    ''' </summary>
    Friend Sub OnWindowActivated(ByVal window As EnvDTE.Window)
        ' A tool window (an assistant itself) taking the focus leaves the followed document as it is.
        If window IsNot Nothing AndAlso window.Type = EnvDTE.vsWindowType.vsWindowTypeToolWindow Then Return
        Dim wrapper As WindowWrapper = Nothing
        If window IsNot Nothing Then
            wrapper = New WindowWrapper(Me, window)
        End If
        FollowDesigner(wrapper)
        RaiseEvent WindowActivated()
        RaiseEvent ActiveWindowChanged(wrapper)
    End Sub

    ''' <summary>
    ''' A document was saved; window is one of its windows.
    ''' </summary>
    Friend Sub OnWindowSaved(ByVal window As EnvDTE.Window)
        If window IsNot Nothing Then
            RaiseEvent WindowSaved(New WindowWrapper(Me, window))
        End If
    End Sub

    Friend Sub OnSessionStarted()
        RaiseEvent SessionStarted()
    End Sub

    Friend Sub OnProjectRemoved()
        RaiseEvent ProjectRemoved()
    End Sub

    Friend Sub OnDebuggingChanged(ByVal debugging As Boolean)
        If debugging Then
            RaiseEvent DebuggingStarted()
        Else
            RaiseEvent DebuggingEnded()
        End If
    End Sub

    ''' <summary>
    ''' Suspends the assistants' refreshing during a long operation, and resumes it.
    ''' </summary>
    Friend Sub SetRefreshSuspended(ByVal suspended As Boolean)
        If suspended Then
            RaiseEvent RefreshSuspended()
        Else
            RaiseEvent RefreshResumed()
        End If
    End Sub

    ''' <summary>
    ''' The registry key, under the current user, that keeps the state of one area of the add-in
    ''' (a window's column order, a workspace's panels), e.g. per IDE version or workspace name.
    ''' </summary>
    Friend Function GetRegistryPath(ByVal area As Definitions.RegistryArea, ByVal name As String) As String
        Dim result As String = AppConstants.SettingsRegistryPath & "\" & area.ToString()
        If name <> "" Then
            result &= "\" & name
        End If
        Return result
    End Function

    ''' <summary>
    ''' A yes/no choice made in an assistant window, kept between sessions under the add-in's
    ''' registry key; defaultValue when it was never made.
    ''' </summary>
    Friend Function GetUserChoice(ByVal choice As Definitions.UserChoice, ByVal defaultValue As Boolean) As Boolean
        Return RegistryHelper.ReadBooleanValue(Me, Microsoft.Win32.RegistryHive.CurrentUser, AppConstants.SettingsRegistryPath, choice.ToString(), defaultValue)
    End Function

    Friend Sub SetUserChoice(ByVal choice As Definitions.UserChoice, ByVal value As Boolean)
        RegistryHelper.WriteBooleanValue(Me, Microsoft.Win32.RegistryHive.CurrentUser, AppConstants.SettingsRegistryPath, choice.ToString(), value)
    End Sub

    ''' <summary>
    ''' Moves the designer event handlers to the designer of the given window (none for Nothing or
    ''' a window without a designer).
    ''' </summary>
    Private Sub FollowDesigner(ByVal window As WindowWrapper)
        Dim context As DesignerContext = Nothing
        If window IsNot Nothing Then
            context = window.Context()
        End If
        Dim designer As IDesignerHost = Nothing
        If context IsNot Nothing Then
            designer = context.DesignerHost
        End If
        If designer Is m_followedDesigner Then
            m_followedContext = If(context, m_followedContext)
            Return
        End If

        If m_followedDesigner IsNot Nothing Then
            Dim oldSelection As ISelectionService = DirectCast(m_followedDesigner.GetService(GetType(ISelectionService)), ISelectionService)
            If oldSelection IsNot Nothing Then
                RemoveHandler oldSelection.SelectionChanged, AddressOf Designer_SelectionChanged
            End If
            Dim oldChanges As IComponentChangeService = DirectCast(m_followedDesigner.GetService(GetType(IComponentChangeService)), IComponentChangeService)
            If oldChanges IsNot Nothing Then
                RemoveHandler oldChanges.ComponentAdded, AddressOf Designer_ComponentAdded
                RemoveHandler oldChanges.ComponentRemoved, AddressOf Designer_ComponentRemoved
                RemoveHandler oldChanges.ComponentRename, AddressOf Designer_ComponentRename
            End If
        End If

        m_followedDesigner = designer
        m_followedContext = context

        If designer IsNot Nothing Then
            Dim selection As ISelectionService = DirectCast(designer.GetService(GetType(ISelectionService)), ISelectionService)
            If selection IsNot Nothing Then
                AddHandler selection.SelectionChanged, AddressOf Designer_SelectionChanged
            End If
            Dim changes As IComponentChangeService = DirectCast(designer.GetService(GetType(IComponentChangeService)), IComponentChangeService)
            If changes IsNot Nothing Then
                AddHandler changes.ComponentAdded, AddressOf Designer_ComponentAdded
                AddHandler changes.ComponentRemoved, AddressOf Designer_ComponentRemoved
                AddHandler changes.ComponentRename, AddressOf Designer_ComponentRename
            End If
        End If
    End Sub

    Private Sub Designer_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent SelectionChanged()
    End Sub

    Private Sub Designer_ComponentAdded(ByVal sender As Object, ByVal e As ComponentEventArgs)
        RaiseEvent ComponentAdded(New ControlWrapper(Me, e.Component, m_followedContext))
    End Sub

    Private Sub Designer_ComponentRemoved(ByVal sender As Object, ByVal e As ComponentEventArgs)
        RaiseEvent ComponentRemoved(New ControlWrapper(Me, e.Component, m_followedContext))
    End Sub

    Private Sub Designer_ComponentRename(ByVal sender As Object, ByVal e As ComponentRenameEventArgs)
        RaiseEvent ComponentRenamed(New ControlWrapper(Me, e.Component, m_followedContext))
    End Sub

End Class
