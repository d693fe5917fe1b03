Partial Class AddInHost

    Private _findManager As FindManager

    ''' <summary>
    ''' The manager of the active results, or Nothing while no results pane has been used.
    ''' </summary>
    Friend Function FindManager() As FindManager
        Return _findManager
    End Function

    ''' <summary>
    ''' Makes a results pane the one that NextResult and PreviousResult step through.
    ''' </summary>
    Friend Sub SetActiveResults(ByVal pane As ResultsTreeViewNoTabs)
        If _findManager Is Nothing Then _findManager = New FindManager()
        _findManager.SetActiveResults(pane)
    End Sub

    ''' <summary>
    ''' Raised when the replace panel of a text find results window is shown or hidden, so every
    ''' results window applies its theme to the panel again.
    ''' </summary>
    Friend Event OnSearchPanelVisibilityChanged()

    Friend Sub NotifySearchPanelVisibilityChanged()
        RaiseEvent OnSearchPanelVisibilityChanged()
    End Sub

End Class
