' Shows each set of results in its own numbered tab, with one result tree per tab, and lets the
' user switch, close and close-other tabs by menu command, keyboard or right-click. Two references
' drive it: CurrentResult is the tree of the selected tab, and LoadedResult is the tree that
' LoadTreeData last filled. When both are set and differ, ExistsNotSameTree reports it, and the
' base command start, end and first-node hooks are skipped so that loading one tree does not
' disturb the one on screen. Closing a tab renumbers the remaining tabs so their captions stay 1,
' 2, 3 and so on.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Partial Friend Class MultiTreeResultPane
    Inherits ResultsTreeViewNoTabs

    ''' <summary>
    ''' Command ids shared by RegisterCommands, QueryCommandState and ExecuteCommand; they must
    ''' match in all three for a command to show and to run.
    ''' </summary>
    Friend Const CloseTabCommandId As String = "ID_CLOSE_TAB"
    Friend Const CloseOtherTabsCommandId As String = "ID_CLOSE_OTHER_TABS"

    ''' <summary>
    ''' The tree that received the most recent load. It can differ from the visible tree when the
    ''' user switches tabs during a load.
    ''' </summary>
    Private mLoadedResult As ResultTreeView

    ''' <summary>
    ''' The tree inside the selected tab, or Nothing when no tab holds a tree or the user has just
    ''' closed the current tab.
    ''' </summary>
    Private mCurrentResult As ResultTreeView

#Region "Constructor for Windows Form Designer"

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' The tab control, not a single tree, is the control the base class displays.
    ''' </summary>
    Protected NotOverridable Overrides Function GetDisplayControl() As Control
        Return Me.ResultTabs
    End Function

    ''' <summary>
    ''' Messages from trees in background tabs are dropped, so the message area always describes the
    ''' visible tab.
    ''' </summary>
    Protected NotOverridable Overrides Sub UpdateResultsMessage(ByVal treeView As ResultTreeView)
        If Not treeView Is Nothing AndAlso treeView Is Me.CurrentResult Then
            MyBase.UpdateResultsMessage(treeView)
        End If
    End Sub

    ''' <summary>
    ''' The base class works on the visible tree for selection and display, but on LoadedResult for
    ''' loading.
    ''' </summary>
    Protected NotOverridable Overrides Function GetTreeView() As ResultTreeView
        Return Me.CurrentResult
    End Function

    Protected NotOverridable Overrides Function GetMainTree() As ResultTreeView
        Return LoadedResult
    End Function

    Protected Overrides Sub RegisterCommands()
        MyBase.RegisterCommands()

        ' Close Other Tabs goes in the first command group and Close Tab in the last. Their
        ' captions come from the given text keys.
        ResultsWindow().Commands.AddCommand( _
                                            CloseOtherTabsCommandId, _
                                            "TextCloseOtherTabs", _
                                            6, _
                                            Definitions.CheckState3.Unchecked, _
                                            Definitions.CommandGroup.First, _
                                            Definitions.CommandFlags.CaptionInMenus Or Definitions.CommandFlags.FaceOrCaption, _
                                            AddInSupport.CommandCategory.General)
        ResultsWindow().Commands.AddCommand( _
                                            CloseTabCommandId, _
                                            "TextCloseTab", _
                                            5, _
                                            Definitions.CheckState3.Unchecked, _
                                            Definitions.CommandGroup.Last, _
                                            Definitions.CommandFlags.CaptionInMenus Or Definitions.CommandFlags.FaceOrCaption, _
                                            AddInSupport.CommandCategory.General)
    End Sub

#End Region

#Region "Overrides.Tree"

    Protected Overrides Sub OnCommandBegin(ByVal text As String)
        ' The base begin and end handling runs only when the loaded tree is the one on screen, or
        ' when either reference is Nothing.
        If Not ExistsNotSameTree() Then
            MyBase.OnCommandBegin(text)
        End If
    End Sub

    Protected Overrides Sub OnCommandEnd(ByVal text As String)
        If Not ExistsNotSameTree() Then
            MyBase.OnCommandEnd(text)
        End If
    End Sub

    Protected Overrides Sub SelectFirstNode()
        If Not ExistsNotSameTree() Then
            MyBase.SelectFirstNode()
        End If
    End Sub

    Protected Overrides Sub LoadTreeData(ByVal operation As ContextualOperation, ByVal command As CommandBase2, ByVal reason As Definitions.ActivationReason)
        Dim tree As ResultTreeView
        Dim tab As TabPage
        Dim state As AddInSupport.ActivationState

        ' Picks where the results go. If there is no current tree, a new tab is always made. A
        ' filtered-list reactivation always reuses the current tab. Otherwise the command decides
        ' through DocumentInfo.
        tree = Me.CurrentResult
        If tree Is Nothing Then
            state = AddInSupport.ActivationState.NewTab
        ElseIf reason = Definitions.ActivationReason.UseFilteredTreeList Then
            state = AddInSupport.ActivationState.ReplaceCurrentResults
        Else
            state = command.DocumentInfo()
        End If
        If state = AddInSupport.ActivationState.NewTab Then
            ' Create a new tab and a new tree
            tree = CreateTreeView()
            If Not tree Is Nothing Then
                ' Create the tab
                tab = New TabPage()

                ' Add the new tab to the tab control
                Host().ThemeManager.AddThemedControl(ResultTabs, tab)

                ' Add the tree to the tab
                Host().ThemeManager.AddThemedControl(tab, tree)

                ' Display the tab
                ResultTabs.SelectedTab = tab

                ' The caption is the tab's 1-based position. The third tab added is captioned "3",
                ' because Count already includes the new tab.
                SetTabText(tab, ResultTabs.TabPages.Count)

                ' Do this after the tree is added to a container else it has no width
                With tree
                    .Top = 2
                    .Left = 0

                    ' Set width and height after .Top and .Left else the tree will be too wide
                    ' or too high
                    .Width = tab.Width
                    ' The tree sits 2 pixels below the tab's top edge, so its height is reduced by
                    ' the same amount. For example, a 300-pixel tab gives a 298-pixel tree.
                    .Height = tab.Height - .Top
                End With
            End If
        Else
            ' Reuse the same tab
            tree.ClearResults()
        End If

        ' Both references point at the same tree after a load, so ExistsNotSameTree is False until
        ' the user selects another tab.
        Me.CurrentResult = tree

        LoadedResult = tree

        tree.SetContext(operation)
        tree.SetCommand(command)

        ' The tooltip is set after the context and command, since its text is taken from the tree.
        SetTabToolTipText(ResultTabs.SelectedTab)
    End Sub

#End Region

#Region "Overrides.Events"

    Protected Overrides Sub OnCloseAll()
        If ResultTabs.TabPages.Count > 0 Then
            DeleteAllTabs()
        End If
    End Sub

    Protected Overrides Sub QueryCommandState(ByVal name As String, ByRef show As Boolean)
        Select Case name
            Case CloseTabCommandId
                ' The flag is only ever raised, never cleared. Close Tab needs at least one tab,
                ' and Close Other Tabs needs at least two. With exactly one tab, only Close Tab
                ' stays as the caller left it or becomes shown.
                If ResultTabs.TabPages.Count <> 0 Then
                    show = True
                End If

            Case CloseOtherTabsCommandId
                If ResultTabs.TabPages.Count > 1 Then
                    show = True
                End If

            ' Ids this pane does not own are passed to the base class unchanged.
            Case Else
                MyBase.QueryCommandState(name, show)
        End Select
    End Sub

    Protected Overrides Sub ExecuteCommand(ByVal name As String)
        Select Case name
            Case CloseTabCommandId
                btnCloseTab_Click()

            Case CloseOtherTabsCommandId
                btnCloseOtherTabs_Click()

            Case Else
                MyBase.ExecuteCommand(name)
        End Select
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    Protected Overrides Sub DetachAllResults()
        Dim treeViewControl As ResultTreeView
        Dim tabPage As TabPage

        ' Every tab's tree gets the image list, not only the visible one.
        For Each tabPage In ResultTabs.TabPages
            treeViewControl = FindResultForTab(tabPage)
            If Not treeViewControl Is Nothing Then
                ApplyImageList(treeViewControl)
            End If
        Next
    End Sub

    Protected Overrides Sub UpdateStatus()
        Dim tabPage As TabPage
        Dim i As Integer

        MyBase.UpdateStatus()

        ' Tooltips of all tabs are refreshed after the base status update, since their text may
        ' depend on that status.
        For i = 0 To ResultTabs.TabPages.Count - 1
            tabPage = ResultTabs.TabPages.Item(i)
            SetTabToolTipText(tabPage)
        Next
    End Sub

    Protected Overrides Sub ClearResults()
        Dim treeViewControl As ResultTreeView
        Dim tabPage As TabPage

        ' Empties every tree but keeps all tabs and their numbering.
        For Each tabPage In ResultTabs.TabPages
            treeViewControl = FindResultForTab(tabPage)
            If Not treeViewControl Is Nothing Then
                treeViewControl.ClearResults()
            End If
        Next
    End Sub

#End Region

#Region "manage keys combo"

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim result As Boolean

        result = False

        ' Alt plus a digit, on either the top row or the number pad, selects the tab at that digit
        ' minus one. For example, Alt+3 selects index 2, whose caption is "3".
        Select Case keyData
            Case Keys.Alt Or Keys.D1, Keys.Alt Or Keys.NumPad1
                ResultTabs.SelectedIndex = 0
                result = True
            Case Keys.Alt Or Keys.D2, Keys.Alt Or Keys.NumPad2
                ResultTabs.SelectedIndex = 1
                result = True
            Case Keys.Alt Or Keys.D3, Keys.Alt Or Keys.NumPad3
                ResultTabs.SelectedIndex = 2
                result = True
            Case Keys.Alt Or Keys.D4, Keys.Alt Or Keys.NumPad4
                ResultTabs.SelectedIndex = 3
                result = True
            Case Keys.Alt Or Keys.D5, Keys.Alt Or Keys.NumPad5
                ResultTabs.SelectedIndex = 4
                result = True
            Case Keys.Alt Or Keys.D6, Keys.Alt Or Keys.NumPad6
                ResultTabs.SelectedIndex = 5
                result = True
            Case Keys.Alt Or Keys.D7, Keys.Alt Or Keys.NumPad7
                ResultTabs.SelectedIndex = 6
                result = True
            Case Keys.Alt Or Keys.D8, Keys.Alt Or Keys.NumPad8
                ResultTabs.SelectedIndex = 7
                result = True
            Case Keys.Alt Or Keys.D9, Keys.Alt Or Keys.NumPad9
                ResultTabs.SelectedIndex = 8
                result = True

            ' Ctrl+Tab and Ctrl+Shift+Tab cycle through the tabs, as in a document window.
            Case Keys.Control Or Keys.Tab
                TabReorderer.SelectNextTab(ResultTabs)
                result = True
            Case Keys.Shift Or Keys.Control Or Keys.Tab
                TabReorderer.SelectPreviousTab(ResultTabs)
                result = True
            ' Delete closes the selected tab only when the tab strip itself has focus. Otherwise
            ' the key falls through to the base class, so Delete keeps working inside the tree.
            Case Keys.Delete
                If ResultTabs.Focused Then
                    btnCloseTab_Click()
                    result = True
                End If
        End Select

        ' Keys not handled here go to the base class, which keeps normal form key processing.
        If Not result Then
            result = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return result
    End Function

#End Region

#Region "Properties Methods"

    Friend Property CurrentResult() As ResultTreeView
        Get
            Return mCurrentResult
        End Get
        Set(ByVal value As ResultTreeView)
            mCurrentResult = value
        End Set
    End Property

    ' Find the tree in the specified tab control
    Friend Function FindResultForTab(ByVal tabPage As TabPage) As ResultTreeView
        Dim control As Control

        Try
            If Not tabPage Is Nothing Then
                For Each control In tabPage.Controls
                    If TypeOf control Is TreeView Then
                        ' The first TreeView child is taken as the tab's tree. If it is not a
                        ' ResultTreeView, the cast throws, the error is displayed and the result is
                        ' Nothing. The result is also Nothing when there is no tab or no tree.
                        Return CType(control, ResultTreeView)
                    End If
                Next
            End If
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Function

    Private Property LoadedResult() As ResultTreeView
        Get
            Return mLoadedResult
        End Get
        Set(ByVal value As ResultTreeView)
            mLoadedResult = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True only when both a loaded tree and a current tree exist and they are different
    ''' objects. In every other case the function ends without a Return and yields the default
    ''' False.
    ''' </summary>
    Private Function ExistsNotSameTree() As Boolean
        Dim current As ResultTreeView
        Dim target As ResultTreeView

        current = LoadedResult
        target = Me.CurrentResult

        If Not current Is Nothing AndAlso Not target Is Nothing AndAlso Not current Is target Then
            Return True
        End If
    End Function

    ' Delete the specified tab page and its tree
    Private Sub DeleteTab(ByVal tabPage As TabPage)
        ' Tears down in order: the tree's events are unsubscribed, the tree is removed and
        ' disposed, then the tab is removed and disposed. Finally the remaining tabs are
        ' renumbered from 1 and their tooltips refreshed. Renumbering runs even when tabPage is
        ' Nothing.
        Dim tree As ResultTreeView
        Dim i As Integer

        Try
            If Not tabPage Is Nothing Then
                tree = FindResultForTab(tabPage)
                If Not tree Is Nothing Then
                    ' Events are unsubscribed before the tree is disposed, so the disposed tree no
                    ' longer calls back into the pane.
                    UnsubscribeTreeEvents(tree)

                    ' Remove the tree from the UI
                    tabPage.Controls.Remove(tree)

                    ' Free its resources
                    tree.Dispose()
                End If

                ' Remove the tab
                ResultTabs.TabPages.Remove(tabPage)
                tabPage.Dispose()
            End If

            ' Rename the tabs
            For i = 0 To ResultTabs.TabPages.Count - 1
                tabPage = ResultTabs.TabPages.Item(i)
                ' For example, after closing tab "2" of three tabs, the old "3" is at index 1 and
                ' becomes "2".
                SetTabText(tabPage, i + 1)
                SetTabToolTipText(tabPage)
            Next
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Sub

    ' Set the tab page text with a string
    Private Sub SetTabText(ByVal tabPage As TabPage, ByVal index As Integer)
        Try
            If Not tabPage Is Nothing Then
                tabPage.Text = CStr(index)
            End If
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Sub

#Region "Context Menu"

    Private Sub btnCloseOtherTabs_Click()
        Dim selectedTab As TabPage
        Dim tabPage As TabPage

        ' Nothing is closed while IsBusy is True. Otherwise focus returns to the member
        ' list afterwards.
        If Not IsBusy() Then
            ' Every tab except the one selected on entry is deleted. Each deletion also renumbers
            ' the survivors, so the kept tab ends up captioned "1".
            If ResultTabs.TabPages.Count > 0 Then
                selectedTab = ResultTabs.SelectedTab

                For Each tabPage In ResultTabs.TabPages
                    If Not tabPage Is selectedTab Then
                        DeleteTab(tabPage)
                    End If
                Next
            End If

            ' Focus moves to the member list whenever the pane is not busy, even when there were
            ' no tabs.
            ResultsWindow().SetFocusOnMemberList()
        End If
    End Sub

    Private Sub btnCloseTab_Click()
        Dim tabPage As TabPage

        ' Closing tabs is skipped while IsBusy is True. The current tree is cleared even
        ' when no tab is selected.
        If Not IsBusy() Then
            ' Tell the tab class there is no current tree
            Me.CurrentResult = Nothing

            ' Delete the current opened tab
            tabPage = ResultTabs.SelectedTab
            If Not tabPage Is Nothing Then
                DeleteTab(tabPage)
            End If
        End If
    End Sub

#End Region

    Private Sub DeleteAllTabs()
        Dim tabPage As TabPage

        For Each tabPage In ResultTabs.TabPages
            ' Each tab goes through DeleteTab, so every tree is unsubscribed and disposed along
            ' with its tab.
            DeleteTab(tabPage)
        Next
    End Sub

    ' Set the tooltip to display information to the user
    Private Sub SetTabToolTipText(ByVal tabPage As TabPage)
        Dim tree As ResultTreeView

        tree = FindResultForTab(tabPage)
        ' Tabs without a tree keep their previous tooltip.
        If Not tree Is Nothing Then
            tabPage.ToolTipText = tree.TextForToolTip(TextToDisplayInTooltip())
        End If
    End Sub

    ' Draw the header of the control
    Private Sub ResultTabs_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ResultTabs.DrawItem
        ' Tab headers are drawn by the theme manager, so they follow the host's theme.
        Host().ThemeManager.DrawTabItem(ResultTabs, e)
    End Sub

    Private Sub ResultTabs_MouseUp(ByVal sender As Object, ByVal ev As System.Windows.Forms.MouseEventArgs) Handles ResultTabs.MouseUp
        Dim pointClicked As Point
        Dim index As Int32

        Try
            ' A right-click when the pane is not busy first selects the tab under the pointer. The
            ' menu's commands then act on that tab, because Close Tab and Close Other Tabs both
            ' use SelectedTab.
            If Not IsBusy() AndAlso ev.Button = Windows.Forms.MouseButtons.Right Then
                pointClicked = New Point(ev.X, ev.Y)
                ' The hit-test uses client coordinates. The same point is converted with
                ' PointToScreen so the menu opens where the user clicked.
                index = KeyRouter.HitTest(ResultTabs, ev.X, ev.Y)

                ' select the tab where the contextual menu is clicked (if it is different than the current tab)
                If index <> ResultTabs.SelectedIndex Then
                    ResultTabs.SelectedIndex = index
                End If

                ' Display the contextual menu
                ResultsWindow().ShowContextMenu(ResultTabs.PointToScreen(pointClicked))
            End If
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Sub

    Private Sub ResultTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultTabs.SelectedIndexChanged
        Dim newTree As ResultTreeView, currentTree As ResultTreeView
        Dim selectedTab As TabPage = Nothing

        Try
            If ResultTabs.TabPages.Count > 0 Then
                selectedTab = ResultTabs.SelectedTab
            End If

            ' With no selected tab, all trees are cleared and there is no current tree. That state
            ' makes LoadTreeData open a new tab.
            If selectedTab Is Nothing Then
                ' Reset everything
                ClearResults()
                Me.CurrentResult = Nothing
            Else
                ' Find the tree in the selected tabPage
                newTree = FindResultForTab(selectedTab)

                ' CurrentResult follows the selection, while LoadedResult stays on the tree being
                ' loaded. Here the two can start to differ.
                Me.CurrentResult = newTree

                currentTree = LoadedResult
                If Not newTree Is Nothing Then
                    ' Restore the proper current node
                    If Not IsBusy() Then
                        ShowSelectedNodeInfo(newTree)

                    ElseIf newTree Is currentTree Then
                        ExpandItem()
                    Else
                        ClearSelection()
                        ShowSelectedNodeInfo(newTree)
                    End If
                End If
            End If

            ' Focus goes back to the member list after any tab switch, including when the last tab
            ' was closed.
            ResultsWindow().SetFocusOnMemberList()
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Sub

    Private Sub ResultTabs_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResultTabs.MouseWheel
        Try
            Dim tree As ResultTreeView

            ' Give the focus to the tree of the current tab
            tree = Me.CurrentResult
            If Not tree Is Nothing Then
                tree.Focus()
            End If
        Catch ex As Exception
            Host().ShowException(ex, "")
        End Try
    End Sub

End Class
