''' <summary>
''' The command that shows the TabIndex Assistant window.
''' </summary>
Friend Class TabIndexAssistantCommand
    Inherits CommandBase

    Private mMyUserControl As TabIndexAssistantView

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "TabIndexAssistant", 120, AddInSupport.CommandFlags2.ToolBar Or AddInSupport.CommandFlags2.MenuWindow, AddInSupport.CommandFlags2.DesignerContext, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Executes the command: display the window.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        Cursor.Current = Cursors.WaitCursor

        Dim vs As WindowWrapper = DocumentFactory.GetWindow(Host, Definitions.ElementSource.ActiveWindow, ExecutionFlags.Option1, Definitions.ErrorPolicy.Silent)

        ' One view is created and docked on the right the first time. Later runs reuse it and only
        ' restart its session.
        If mMyUserControl Is Nothing Then
            mMyUserControl = New TabIndexAssistantView()

            Host.CreateToolWindow(mMyUserControl, Name, Host.GetString("TextCommandTabIndexAssistant"), ImageId, Definitions.ToolWindowKind.Dockable)
        End If

        If Not mMyUserControl Is Nothing Then
            ' A new session starts on every run, so the window follows whichever designer window
            ' is active now.
            mMyUserControl.StartSession(vs)
            success = True
        End If

        Cursor.Current = Cursors.Default

        Return success
    End Function

    ''' <summary>
    ''' Contains the window as UserControl
    ''' </summary>
    Friend ReadOnly Property TabIndexAssistant() As TabIndexAssistantView
        Get
            Return mMyUserControl
        End Get
    End Property

    ''' <summary>
    ''' Returns the translated text of the command
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandTabIndexAssistant")
        End Get

    End Property

End Class
