''' <summary>
''' Steps through the results of the active results pane: the pane that last received results
''' or the focus.
''' </summary>
Friend NotInheritable Class FindManager

    Private _activeResults As ResultsTreeViewNoTabs

    Friend Sub SetActiveResults(ByVal pane As ResultsTreeViewNoTabs)
        _activeResults = pane
    End Sub

    ''' <summary>
    ''' Selects the next or previous result of the active pane and goes to it in the code.
    ''' Nothing happens while no pane is active or its window is gone.
    ''' </summary>
    Friend Sub Find(ByVal direction As Definitions.NodeDirection)
        If _activeResults Is Nothing OrElse _activeResults.IsDisposed Then Return

        _activeResults.SelectNode(direction)
    End Sub

End Class
