' Shows the root designer component's enabled, visible controls as a list in TabIndex order,
' indented by nesting level, and lets the user change that order. Moving a row through the
' ItemMover renumbers the rows, and AssignNewTabIndex writes each new value back to its control.
' The Automatic button runs AnchorLayout.ReapplyChildAnchors inside one designer transaction and
' then rebuilds the list. With the check box on, MarkControls compares the TabIndex list with a
' position-sorted list and flags rows that differ. The shared flag _selectionRunsCommand stops
' designer selection while the code itself changes the list selection.
Imports System.ComponentModel.Design

Partial Friend NotInheritable Class TabIndexAssistantView
    Inherits AssistantUserControlBase

    ''' <summary>
    ''' Spaces added per nesting level in a row's text, so a control with Index 2 gets 6 leading
    ''' spaces before its name.
    ''' </summary>
    Private Const HorizontalSpace As Integer = 3
    Private Const VerticalSpace As Integer = 2
    ''' <summary>
    ''' Declared WithEvents so that its BeforeMove, AfterMove, ItemFilter and ItemRenumbered events
    ''' reach the handlers below; it stays Nothing until LoadOptions runs.
    ''' </summary>
    Private WithEvents _itemMover As ItemMover
    ''' <summary>
    ''' While False, ItemSelection ignores SelectedIndexChanged, so selection changes made by code
    ''' or during a move do not select components in the designer.
    ''' </summary>
    Private _selectionRunsCommand As Boolean = True

    Public Sub New()
        InitializeComponent()

        SetAssistantControl(ContentPanel, "TabIndex_Assistant")
    End Sub

    ''' <summary>
    ''' List row that keeps its ControlWrapper, so event handlers can cast a ListViewItem back and
    ''' reach the control.
    ''' </summary>
    Private Class TabIndexListItem
        Inherits ListViewItem

        Private _item As ControlWrapper
        Private _canWriteTabIndex As Boolean

        ''' <summary>
        ''' The writable flag is read once here, so a later change on the control shows only after
        ''' RefreshList rebuilds the rows.
        ''' </summary>
        Friend Sub New(ByVal item As ControlWrapper)
            _item = item
            ' _canWriteTabIndex takes CanWriteTabIndex as is. FilterItem and AssignNewTabIndex act only on
            ' rows where this is True.
            _canWriteTabIndex = item.CanWriteTabIndex
        End Sub

        Friend ReadOnly Property GetControl() As ControlWrapper
            Get
                Return _item
            End Get
        End Property

        Friend ReadOnly Property CanWriteTabIndex() As Boolean
            Get
                Return _canWriteTabIndex
            End Get
        End Property
    End Class

#Region "Initialize"

    Protected Overrides Sub ApplyCaptions()
        AutomaticButton.Text = HostProperty.GetString("TextAutomatic")
        FormLayout.SetLocalizedCaption(HostProperty, MarkCheckBox, "TextMarkControlsWithWrongTabIndex")

        ControlColumn.Text = HostProperty.GetString("TextControl")
        TextColumn.Text = "Text"
        TabIndexColumn.Text = "TabIndex"

        ' This needs _itemMover, which LoadOptions creates. If captions are applied first, this
        ' line throws.
        _itemMover.UpdateToolTips()
    End Sub

    Protected Overrides Sub LoadOptions()
        _itemMover = New ItemMover(HostProperty)
        _itemMover.Initialize(TabIndexList, Me.ToolTip, MoveUpButton, MoveDownButton, HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.MoveableItemsListView).ImageList, AddInSupport.ItemLevelMode.Indentation)
        ' SetWrongTabIndexMark sets image indexes 0 and 1, which point into this list.
        TabIndexList.SmallImageList = HostProperty.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
    End Sub

#End Region

#Region "Show"

    ''' <summary>
    ''' The list is rebuilt only when CanChangeTabIndex is False, that is, with no active document
    ''' or no rows; a list that is already filled is kept.
    ''' </summary>
    Protected Overrides Sub PopulateRows()
        If Not CanChangeTabIndex() Then
            RefreshList()
        End If
    End Sub

    ''' <summary>
    ''' Emptying the rows makes CanChangeTabIndex False, so a later PopulateRows rebuilds the list
    ''' from the session.
    ''' </summary>
    Protected Overrides Sub FocusFirstField()
        TabIndexList.Items.Clear()
    End Sub

    Protected Overrides Sub OnDisplayed()
        TabIndexList.Focus()
    End Sub

    ''' <summary>
    ''' Only the first name is looked up and selected. The Finally restores the flag even if the
    ''' lookup throws.
    ''' </summary>
    Protected Overrides Sub SelectRow(ByVal names As List(Of String))
        Try
            _selectionRunsCommand = False
            TabIndexList.SelectedItems.Clear()
            ListViewHelper.ClearUnselectedFocus(TabIndexList)
            If names.Count > 0 Then
                Dim item As ListViewItem
                Dim firstName As String = names(0)
                If TabIndexList.Items.Count > 0 Then
                    item = ListViewHelper.FindItemByText(TabIndexList, firstName)
                    If item IsNot Nothing Then
                        ListViewHelper.SelectAndFocus(item)
                    End If
                End If
            End If
        Finally
            _selectionRunsCommand = True
        End Try
    End Sub

    ''' <summary>
    ''' _itemMover is checked because it is Nothing if LoadOptions never ran.
    ''' </summary>
    Protected Overrides Sub OnDeactivate()
        HostProperty.ThemeManager.ReleaseListView(TabIndexList)
        If _itemMover IsNot Nothing Then
            _itemMover.Detach()
        End If
    End Sub

#End Region

#Region "Fill"

    ''' <summary>
    ''' The inner Finally commits only when ReapplyChildAnchors returned normally, and cancels
    ''' otherwise. In both cases it rebuilds the list and focuses the first row. The outer Catch
    ''' shows any other exception, including a fatal one rethrown by the inner handler.
    ''' </summary>
    Private Sub FillList(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutomaticButton.Click
        Dim transaction As DesignerTransaction = Nothing
        Dim commit As Boolean = False

        Try
            ' This runs only with a session, a non-empty list and IsDocumentReadOnly False.
            ' EnableButtons keeps the button enabled under the same conditions.
            If Not Session Is Nothing AndAlso Not IsDocumentReadOnly AndAlso TabIndexList.Items.Count > 0 Then
                Dim rootControl As ControlWrapper = Session.RootComponent
                If Not rootControl Is Nothing Then
                    Try
                        Cursor.Current = Cursors.WaitCursor
                        transaction = Session.CreateTransaction(HostProperty.GetString("TextCommandTabIndexAssistant"))
                        AnchorLayout.ReapplyChildAnchors(rootControl, Definitions.RecurseMode.Recursive, Definitions.UpdateMode.Immediate)
                        commit = True
                    Catch ex As Exception
                        ' Fatal exceptions are rethrown after Finally runs. All others are shown
                        ' here, and the cancelled transaction discards the partial changes.
                        If FilterHelper.IsFatalException(ex) Then Throw
                        HostProperty.ShowException(ex, "")
                    Finally
                        If Not transaction Is Nothing Then
                            If commit Then
                                transaction.Commit()
                            Else
                                transaction.Cancel()
                            End If
                        End If
                        RefreshList()
                        If TabIndexList.Items.Count > 0 Then
                            ListViewHelper.SelectAndFocus(TabIndexList.Items.Item(0))
                        End If
                        Cursor.Current = Cursors.Default
                    End Try
                    TabIndexList.Focus()
                End If
            End If
        Catch ex As Exception
            HostProperty.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turning the box on recomputes every mark. Turning it off resets all rows to image 0.
    ''' </summary>
    Private Sub MarkControlsWithWrongTabIndex(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MarkCheckBox.CheckedChanged
        If Session Is Nothing Then Exit Sub

        Try
            Cursor.Current = Cursors.WaitCursor

            If MarkCheckBox.Checked Then
                MarkControls()
            Else
                For Each lvi As ListViewItem In TabIndexList.Items
                    SetWrongTabIndexMark(lvi, False)
                Next
            End If

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            HostProperty.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' RefreshList and MarkControls both build their lists here with the same filter and differ
    ''' only in sort mode, which keeps their counts comparable. Returns Nothing when there is no
    ''' session.
    ''' </summary>
    Private Function GetControlsWithRightTabIndex(ByVal sortMode As Definitions.SortMode) As NamedItemList
        Dim context As DesignerContext = Session

        If Not context Is Nothing Then
            Return context.CollectComponents(Definitions.ChildScope.All, Definitions.SelectionSource.Root, Definitions.ArrangeFlags.Enabled Or Definitions.ArrangeFlags.Visible, sortMode)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds every row from the session. After that it refreshes marks, column widths, the
    ''' Automatic button and the mover buttons, in that order. BeginUpdate is paired with EndUpdate
    ''' in the Finally, so drawing resumes even if a step throws.
    ''' </summary>
    Private Sub RefreshList()

        Try
            TabIndexList.BeginUpdate()
            TabIndexList.Items.Clear()

            Dim controls As NamedItemList = GetControlsWithRightTabIndex(Definitions.SortMode.ByTabIndex)
            If controls IsNot Nothing Then
                Dim lvi As TabIndexListItem
                For Each control As ControlWrapper In controls
                    Dim controlName As String = control.Name
                    Dim itemText As String = control.GetTextValue
                    lvi = New TabIndexListItem(control)
                    ' For example, Index 1 and name "OkButton" give "   OkButton". MarkControls
                    ' trims this text to match names.
                    lvi.Text = New String(" "c, control.Index * HorizontalSpace) & controlName
                    Dim tmpLvi As ListViewItem = TabIndexList.Items.Add(lvi)
                    With tmpLvi
                        .Selected = False
                        .SubItems.Add(itemText)
                        ' The third column, under the TabIndex header, shows the control's Note. A
                        ' localized read-only suffix is added when the control's TabIndex cannot
                        ' be written.
                        Dim value As String = control.Note
                        If Not control.CanWriteTabIndex Then value &= " (" & HostProperty.GetString("TextReadOnly") & ")"
                        .SubItems.Add(value)
                    End With
                Next
            End If

            MarkControls()

            ListViewHelper.AutoSizeColumns(TabIndexList)

            EnableButtons()

            _itemMover.RefreshButtons()
        Catch ex As Exception
            HostProperty.ShowException(ex, "")
        Finally
            TabIndexList.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' The Automatic button is enabled only for a non-empty list in a writable document.
    ''' </summary>
    Private Sub EnableButtons()
        Dim isReadOnly As Boolean = IsDocumentReadOnly

        ' Automatic button
        If TabIndexList.Items.Count > 0 Then
            HostProperty.ThemeManager.SetControlEnabled(AutomaticButton, Not isReadOnly)
        Else
            HostProperty.ThemeManager.SetControlEnabled(AutomaticButton, False)
        End If

        If Not _itemMover Is Nothing Then
            ' The mover is suspended whenever the Automatic button could be disabled by
            ' IsDocumentReadOnly.
            _itemMover.IsSuspended = isReadOnly
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected row is used. It is passed to SelectComponent so the designer selects
    ''' the same control.
    ''' </summary>
    Private Sub ItemSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabIndexList.SelectedIndexChanged
        If Not _selectionRunsCommand Then Exit Sub

        ListViewHelper.ClearUnselectedFocus(TabIndexList)

        Dim selectedItems As ListView.SelectedListViewItemCollection = TabIndexList.SelectedItems
        If selectedItems.Count = 0 Then
            Exit Sub
        Else
            ' The cast holds because RefreshList adds only TabIndexListItem rows.
            Dim selectedLvi As TabIndexListItem = CType(selectedItems.Item(0), TabIndexListItem), ce As ControlWrapper = selectedLvi.GetControl

            SelectComponent(ce, TabIndexList)
        End If
    End Sub

#End Region

#Region "Automatic"

    ''' <summary>
    ''' Needs the check box on and a session. A count mismatch between the two lists throws, and
    ''' callers such as RefreshList show the exception. Each row is matched by trimmed name, and the
    ''' first control with that name wins. The row is marked wrong when SortKey differs from
    ''' Position: SortKey 2 with Position 3 gives image 1. A row with no matching name keeps its
    ''' previous image.
    ''' </summary>
    Private Sub MarkControls()
        If Not MarkCheckBox.Checked OrElse Session Is Nothing Then Exit Sub

        Dim controls As NamedItemList = Me.GetControlsWithRightTabIndex(Definitions.SortMode.ByPosition)

        If controls.Count <> TabIndexList.Items.Count Then
            Throw New ApplicationException("The algorithm that calculates the correct TabIndex has returned a number of controls (" & controls.Count.ToString & ") different to the number of controls in the TabIndex Assistant list (" & TabIndexList.Items.Count.ToString & ")")
        End If

        For Each lvi As ListViewItem In TabIndexList.Items
            Dim itemName As String = lvi.Text.Trim
            For Each control As ControlWrapper In controls
                Dim elName As String = control.Name
                If elName = itemName Then
                    If control.SortKey <> control.Position Then
                        SetWrongTabIndexMark(lvi, True)
                    Else
                        SetWrongTabIndexMark(lvi, False)
                    End If
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Image index 1 flags a wrong TabIndex and index 0 is the normal image.
    ''' </summary>
    Private Sub SetWrongTabIndexMark(ByVal item As ListViewItem, ByVal wrong As Boolean)
        If wrong Then
            item.ImageIndex = 1
        Else
            item.ImageIndex = 0
        End If
    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Turns off designer selection while the mover changes the list's selection.
    ''' </summary>
    Private Sub OnBeforeMove() Handles _itemMover.BeforeMove
        _selectionRunsCommand = False
    End Sub

    ''' <summary>
    ''' Renumbering comes before the flag is turned back on, so selection changes during renumbering
    ''' do not reach the designer.
    ''' </summary>
    Private Sub OnAfterMove() Handles _itemMover.AfterMove
        RenumberTabIndexes()
        _selectionRunsCommand = True
    End Sub

    ''' <summary>
    ''' canMove is the result that the mover reads for this row.
    ''' </summary>
    Private Sub FilterItem(ByVal item As ListViewItem, ByRef canMove As Boolean) Handles _itemMover.ItemFilter
        ' Rows are movable only when CanWriteTabIndex is True. Nothing is movable by default.
        canMove = False
        If item IsNot Nothing Then
            Dim lvi As TabIndexListItem = CType(item, TabIndexListItem)
            If lvi.CanWriteTabIndex Then
                canMove = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called for each row the mover renumbers. Rows that are read-only or have no control are
    ''' skipped. The value is written only when it differs, so unchanged controls cause no designer
    ''' change.
    ''' </summary>
    Private Sub AssignNewTabIndex(ByVal item As ListViewItem, ByVal tabIndex As Integer) Handles _itemMover.ItemRenumbered
        If item Is Nothing Then Exit Sub

        Dim lvi As TabIndexListItem = CType(item, TabIndexListItem)

        If Not lvi.CanWriteTabIndex Then Exit Sub

        Dim ce As ControlWrapper = lvi.GetControl

        If ce Is Nothing Then Exit Sub

        If ce.GetTabIndex <> tabIndex Then
            ce.SetTabIndex(tabIndex, Definitions.UpdateMode.Immediate)
        End If

    End Sub

    ''' <summary>
    ''' And does not short-circuit, so the item count is read even without an active document.
    ''' </summary>
    Private Function CanChangeTabIndex() As Boolean
        Dim r As Boolean = False

        If HasActiveDocument And TabIndexList.Items.Count > 0 Then
            r = True
        End If

        Return r
    End Function

    ''' <summary>
    ''' SetBusy(False) runs in the Finally even if renumbering fails. MarkControls runs afterwards
    ''' so the marks reflect the new indexes.
    ''' </summary>
    Private Sub RenumberTabIndexes()
        Try
            SetBusy(True)
            _itemMover.RenumberItems(TabIndexList, 2, 3, 0)
        Catch ex As Exception
            HostProperty.ShowException(ex, "")
        Finally
            SetBusy(False)
        End Try
        MarkControls()
    End Sub

#End Region

End Class
