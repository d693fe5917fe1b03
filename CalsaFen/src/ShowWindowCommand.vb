''' <summary>
''' The command that activates a window from the window menu.
''' </summary>
Friend Class ShowWindowCommand
    Inherits CommandBase

    Private mWindow As TextCommandBase


    Friend Sub New(ByVal window As TextCommandBase, ByVal shortcut As AddInSupport.CommandFlags2)
        ' The command takes its name from the window. The constructor reads window.Host, so a
        ' Nothing window fails here.
        MyBase.New(window.Host, window.GetCommandName, -1, AddInSupport.CommandFlags2.WindowList, shortcut, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
        mWindow = window
    End Sub

    ''' <summary>
    ''' Execute the command, by showing the window.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        If Not mWindow Is Nothing Then
            mWindow.Show(Definitions.WindowActivation.Show)
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Returns the default text with the window name.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            ' Accelerator markers are stripped from the window title before it is formatted into
            ' the menu text.
            Return Host.GetString("TextCommandShowWindow", StringHelpers.RemoveAccelerators(mWindow.GetToolName()))
        End Get
    End Property

End Class
