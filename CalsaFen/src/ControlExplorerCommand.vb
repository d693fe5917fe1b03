''' <summary>
''' The command that shows the Control Explorer window, like the other designer assistants: the
''' window is created once, docked, and every run starts a new session on the active window.
''' </summary>
Friend Class ControlExplorerCommand
    Inherits CommandBase

    Private _panel As ControlExplorerPanel

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, AppConstants.ControlExplorerOption, 119, AddInSupport.CommandFlags2.ToolBar Or AddInSupport.CommandFlags2.MenuWindow, AddInSupport.CommandFlags2.DesignerContext, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        Cursor.Current = Cursors.WaitCursor

        Dim activeWindow As WindowWrapper = DocumentFactory.GetWindow(Host, Definitions.ElementSource.ActiveWindow, ExecutionFlags.Option1, Definitions.ErrorPolicy.Silent)

        If _panel Is Nothing Then
            _panel = New ControlExplorerPanel()
            Host.CreateToolWindow(_panel, Name, Host.GetString("TextCommandControlExplorer"), ImageId, Definitions.ToolWindowKind.Dockable)
        End If

        If _panel IsNot Nothing Then
            _panel.StartSession(activeWindow)
            success = True
        End If

        Cursor.Current = Cursors.Default
        Return success
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandControlExplorer")
        End Get
    End Property

End Class
