''' <summary>
''' The command that moves to the next result.
''' </summary>
''' <remarks>Inherits from <see cref="CommandBase"/></remarks>
Friend Class NextResultCommand
    Inherits CommandBase

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal addIn As AddInHost)
        ' Shown only on the window menu with no context flag. It differs from
        ' PreviousResultCommand only in name, numbers, direction and caption.
        MyBase.New(addIn, "NextResult", 135, AddInSupport.CommandFlags2.MenuWindow, AddInSupport.CommandFlags2.None, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Is executed when the command is invoked, by menu or toolbar.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        ' Success means a find manager was present and Find was called. It doesn't mean a result
        ' was found.
        If Host.FindManager() IsNot Nothing Then
            Host.FindManager.Find(Definitions.NodeDirection.Forward)
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' The default text for the command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandNextResult")
        End Get

    End Property

End Class

''' <summary>
''' The command that moves to the previous result.
''' </summary>
''' <remarks>Inherits from <see cref="CommandBase"/></remarks>
Friend Class PreviousResultCommand
    Inherits CommandBase

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, "PreviousResult", 136, AddInSupport.CommandFlags2.MenuWindow, AddInSupport.CommandFlags2.None, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Is executed when the command is invoked, by menu or toolbar.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim success As Boolean = False

        ' Returns False when no find manager exists, the same as NextResultCommand.
        If Host.FindManager() IsNot Nothing Then
            Host.FindManager.Find(Definitions.NodeDirection.Backward)
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' The default text for the command.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandPreviousResult")
        End Get
    End Property

End Class
