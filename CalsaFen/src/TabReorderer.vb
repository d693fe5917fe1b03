Imports System.Windows.Forms

''' <summary>
''' Moves between the tabs of a tab control, and gives the position of a tab page or of a tool
''' strip container's panel in the order the user goes through them.
''' </summary>
Friend NotInheritable Class TabReorderer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Selects the next tab, going round from the last to the first.
    ''' </summary>
    Friend Shared Sub SelectNextTab(ByVal tabs As TabControl)
        If tabs.TabPages.Count > 0 Then
            tabs.SelectedIndex = (tabs.SelectedIndex + 1) Mod tabs.TabPages.Count
        End If
    End Sub

    ''' <summary>
    ''' Selects the previous tab, going round from the first to the last.
    ''' </summary>
    Friend Shared Sub SelectPreviousTab(ByVal tabs As TabControl)
        If tabs.TabPages.Count > 0 Then
            tabs.SelectedIndex = (tabs.SelectedIndex - 1 + tabs.TabPages.Count) Mod tabs.TabPages.Count
        End If
    End Sub

    ''' <summary>
    ''' The index of the tab page with the given name, or -1.
    ''' </summary>
    Friend Shared Function GetTabPageIndex(ByVal tabs As TabControl, ByVal name As String) As Integer
        For i As Integer = 0 To tabs.TabPages.Count - 1
            If tabs.TabPages(i).Name = name Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The position of one of a tool strip container's panels in reading order: top, left,
    ''' content, right, bottom; -1 for any other component.
    ''' </summary>
    Friend Shared Function GetPanelIndex(ByVal container As ToolStripContainer, ByVal component As Object) As Integer
        Dim panels As Object() = New Object() {container.TopToolStripPanel, container.LeftToolStripPanel, container.ContentPanel, container.RightToolStripPanel, container.BottomToolStripPanel}
        Return Array.IndexOf(panels, component)
    End Function

End Class
