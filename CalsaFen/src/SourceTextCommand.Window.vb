Partial Friend MustInherit Class TextCommandBase

    ''' <summary>
    ''' Shows the command's results window, creating it first when it does not exist yet.
    ''' </summary>
    Friend Sub Show(ByVal activation As Definitions.WindowActivation)
        If EnsureInitialized() Then
            Me.Host.ShowToolWindow(Me.ResultsControl)
        End If
    End Sub

    ''' <summary>
    ''' Detailed shows the progress of the run in the command's results window (creating it when
    ''' needed) rather than on the status bar.
    ''' </summary>
    Protected Sub SetProgressStyle(ByVal style As Definitions.ProgressStyle)
        If style = Definitions.ProgressStyle.Detailed AndAlso EnsureInitialized() Then
            SetProgressDisplay(DirectCast(Me.ResultsControl, IDisplaySettings))
        End If
    End Sub

End Class
