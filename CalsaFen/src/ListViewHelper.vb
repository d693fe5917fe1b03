' Works on Windows Forms ListView controls: persisting column display order under the current
' user's registry hive, checking and selecting items, exporting contents as tab-separated text,
' and sorting with automatic column sizing. SortAndRefresh, SortByColumns and ApplySortState all
' lead into SortListView. It asks ComputeSortOrder for the direction, which is recorded per column
' through ColumnSorting, then sorts by assigning an ItemSorter. GetSortedColumn finds the current
' sort column by asking ColumnSorting which column has an order. Callers that batch work wrap
' sorting and AutoSizeColumns in one BeginUpdate/EndUpdate pair so the list redraws once.
Partial Friend Class ListViewHelper

    Private Sub New()
    End Sub

#Region "Shared"

    ''' <summary>
    ''' Writes one value per column: the value name is the column's display position and the data is
    ''' its index in Columns. For example, if column 2 is shown first, value "0" holds 2.
    ''' RestoreColumnOrder reads this mapping back.
    ''' </summary>
    Friend Shared Sub SaveColumnOrder(ByVal application As AddInHost, ByVal lstv As ListView, ByVal registryKey As String)
        For i As Integer = 0 To lstv.Columns.Count - 1
            Dim column As ColumnHeader = lstv.Columns(i)
            RegistryHelper.WriteIntegerValue(application, Microsoft.Win32.RegistryHive.CurrentUser, registryKey, column.DisplayIndex.ToString(), i)
        Next
    End Sub

    ''' <summary>
    ''' For each display position i, reads the column index stored under the name i and moves that
    ''' column to position i. Positions are applied from last to first. A missing value reads as -1
    ''' and leaves that position alone. Stored indexes must still fit the current column set.
    ''' </summary>
    Friend Shared Sub RestoreColumnOrder(ByVal application As AddInHost, ByVal lstv As ListView, ByVal registryKey As String)
        For i As Integer = lstv.Columns.Count - 1 To 0 Step -1
            Dim index As Integer = RegistryHelper.ReadIntegerValue(application, Microsoft.Win32.RegistryHive.CurrentUser, registryKey, i.ToString(), -1)
            If index <> -1 Then
                Dim column As ColumnHeader = lstv.Columns(index)
                column.DisplayIndex = i
            End If
        Next
    End Sub

    ''' <summary>
    ''' With nothing selected, takes focus off the focused item so no item shows as current.
    ''' </summary>
    Friend Shared Sub ClearUnselectedFocus(ByVal lstv As ListView)
        If lstv.SelectedItems.Count = 0 Then
            Dim item As ListViewItem = lstv.FocusedItem
            If item IsNot Nothing Then
                item.Focused = False
            End If
        End If
    End Sub
#End Region

#Region "ListView ext"

    ''' <summary>
    ''' Unchecks every item, then checks the first selected item if there is one. With no selection,
    ''' everything ends unchecked.
    ''' </summary>
    Friend Shared Sub CheckOnlyFocused(ByVal lstv As ListView)
        SetAllChecked(lstv, False)
        Dim item As ListViewItem = GetFirstSelectedItem(lstv)
        If item IsNot Nothing Then
            item.Checked = True
        End If
    End Sub

    Friend Shared Sub SetAllChecked(ByVal lstv As ListView, ByVal check As Boolean)
        Dim item As ListViewItem

        For Each item In lstv.Items
            item.Checked = check
        Next

    End Sub

    ''' <summary>
    ''' Produces one header line of column captions, then one line per item with its text followed
    ''' by each sub-item, all tab-separated. Lines end with ControlChars.NewLine, a carriage return
    ''' plus line feed.
    ''' </summary>
    Friend Shared Function ExportToText(ByVal lstv As ListView) As String
        Dim sb As New Text.StringBuilder(5000)
        Dim first As Boolean = True

        ' Headers
        For Each header As ColumnHeader In lstv.Columns
            If first Then
                first = False
            Else
                sb.Append(ControlChars.Tab)
            End If
            sb.Append(header.Text)
        Next
        sb.Append(ControlChars.NewLine)

        ' Items and sub-items
        Dim lastIndex As Integer = lstv.Columns.Count - 1
        For Each i As ListViewItem In lstv.Items
            With i
                ' Item text is trimmed and then indented by 3 spaces per level from
                ' ColumnSorting.GetIndentLevel. Level 2 gives 6 leading spaces.
                sb.Append(" "c, 3 * ColumnSorting.GetIndentLevel(i))
                sb.Append(.Text.Trim())
                ' Sub-items are read by Columns index 1 to last, the same order the header loop
                ' uses. A view with reordered columns therefore still exports in Columns order.
                ' Each item needs a sub-item for every column.
                For j As Integer = 1 To lastIndex
                    sb.Append(ControlChars.Tab & .SubItems(j).Text)
                Next
            End With
            sb.Append(ControlChars.NewLine)
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Finds the columns currently shown first and second and passes them to SortListView as
    ''' columnIndex and firstLevelColumnIndex. Each column's stored direction is kept. If no column
    ''' sits at display index 1, index 0 is used for both.
    ''' </summary>
    Friend Shared Sub ApplySortState(ByVal application As AddInHost, ByVal lstv As ListView, ByVal selectMode As Definitions.ItemSelectMode)
        Dim columnDisplayIndexName As Integer = 0
        Dim columnDisplayIndexDescription As Integer = 0

        ' Get the indexes of the columns at display index 0 and 1
        For Each column As ColumnHeader In lstv.Columns
            If column.DisplayIndex() = 0 Then
                columnDisplayIndexName = column.Index
            ElseIf column.DisplayIndex() = 1 Then
                columnDisplayIndexDescription = column.Index
            End If
        Next

        ' SortListView gets UpdateMode2.None so it does not open its own BeginUpdate inside this
        ' pair; EndUpdate in Finally runs even if sizing throws.
        Try
            lstv.BeginUpdate()

            ' Sort name and description
            SortListView(application, lstv, columnDisplayIndexName, columnDisplayIndexDescription, Definitions.SortApplyMode.Apply, _
                       Definitions.SortDirectionMode.Keep, selectMode, Definitions.UpdateMode2.None)

            ' Auto resize
            AutoSizeColumns(lstv)
        Finally
            lstv.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Counts whitespace before the first non-whitespace character. Text of only spaces gives its
    ''' full length, so "   " gives 3.
    ''' </summary>
    Friend Shared Function CountLeadingSpaces(ByVal item As ListViewItem) As Integer
        Dim text As String = item.Text
        Return text.Length - text.TrimStart().Length
    End Function

    ''' <summary>
    ''' Both sides are trimmed, so the leading spaces ExportToText-style indentation adds do not
    ''' block a match. Returns the first hit in Items order, or Nothing.
    ''' </summary>
    Friend Shared Function FindItemByText(ByVal lstv As ListView, ByVal text As String) As ListViewItem
        Dim result As ListViewItem = Nothing
        Dim searchText As String = text.Trim()

        If lstv.Items.Count > 0 Then
            For Each item As ListViewItem In lstv.Items
                If item.Text.Trim() = searchText Then
                    result = item
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing list or an empty selection, otherwise the first entry of
    ''' SelectedItems.
    ''' </summary>
    Friend Shared Function GetFirstSelectedItem(ByVal lstv As ListView) As ListViewItem
        Dim items As ListView.SelectedListViewItemCollection
        Dim result As ListViewItem = Nothing

        If lstv IsNot Nothing Then
            items = lstv.SelectedItems
            If items IsNot Nothing AndAlso items.Count > 0 Then
                result = items(0)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Re-sorts by the column that already has an order, keeping its direction and the current
    ''' selection, with the same index for both sort arguments. With no sorted column nothing is
    ''' sorted, but columns are still resized.
    ''' </summary>
    Friend Shared Sub SortAndRefresh(ByVal application As AddInHost, ByVal lstv As ListView)
        Try
            lstv.BeginUpdate()
            Dim index As Integer
            Dim column As ColumnHeader = GetSortedColumn(lstv)
            If column IsNot Nothing Then
                index = column.Index
                SortListView(application, lstv, index, index, Definitions.SortApplyMode.Apply, _
                    Definitions.SortDirectionMode.Keep, Definitions.ItemSelectMode.Keep, Definitions.UpdateMode2.None)
            End If
            AutoSizeColumns(lstv)
        Finally
            lstv.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the direction when columnIndex is already the sort column, otherwise starts
    ''' Ascending. Selection resets to the first item, and SortListView manages its own
    ''' BeginUpdate/EndUpdate.
    ''' </summary>
    Friend Shared Sub SortByColumns(ByVal application As AddInHost, ByVal lstv As ListView, _
        ByVal columnIndex As Integer, ByVal firstLevelColumnIndex As Integer)
        SortListView(application, lstv, columnIndex, firstLevelColumnIndex, Definitions.SortApplyMode.Apply, Definitions.SortDirectionMode.Toggle, _
            Definitions.ItemSelectMode.Reset, Definitions.UpdateMode2.Internal)
    End Sub

    ''' <summary>
    ''' Only a non-negative columnIndex sorts; otherwise only selection handling runs. In Keep mode
    ''' an existing selection is scrolled into view, or the first item is selected if none exists.
    ''' Any other mode clears the selection and selects the first item. Exceptions go to the host's
    ''' ShowException instead of propagating. The cursor value saved before sorting is put back in
    ''' Finally.
    ''' </summary>
    Friend Shared Sub SortListView(ByVal application As AddInHost, ByVal lstv As ListView, _
        ByVal columnIndex As Integer, ByVal firstLevelColumnIndex As Integer, ByVal applyMode As Definitions.SortApplyMode, _
        ByVal direction As Definitions.SortDirectionMode, ByVal selectMode As Definitions.ItemSelectMode, ByVal updateMode As Definitions.UpdateMode2)

        Dim def As Cursor = Nothing
        Dim order As SortOrder

        Try
            If updateMode = Definitions.UpdateMode2.Internal Then
                lstv.BeginUpdate()
            End If

            If columnIndex >= 0 Then
                ' Sort column...
                def = Cursor.Current
                Cursor.Current = Cursors.WaitCursor  ' [VB6] screen.MousePointer = vbHourglass
                ' With Apply mode the new order is stored on the column even when the list is
                ' empty, so the header state is set before any items exist.
                order = ComputeSortOrder(lstv, columnIndex, applyMode, SortOrder.None, direction)
                If lstv.Items.Count > 0 Then
                    ' Sort sub-items
                    lstv.Sorting = SortOrder.None
                    ' Sorting is set to None so the built-in sort stays out of the way. Assigning
                    ' ListViewItemSorter makes the ListView sort once with the ItemSorter.
                    ' Clearing it right after keeps later inserts from being re-sorted
                    ' automatically.
                    lstv.ListViewItemSorter = New ItemSorter(columnIndex, firstLevelColumnIndex, order)
                    lstv.ListViewItemSorter = Nothing
                End If
            End If

            If lstv.Items.Count > 0 Then
                If selectMode = Definitions.ItemSelectMode.Keep Then
                    If lstv.SelectedItems.Count > 0 Then
                        lstv.SelectedItems(0).EnsureVisible()
                    Else
                        SelectFirstItem(lstv)
                    End If
                Else
                    lstv.SelectedItems.Clear()
                    SelectFirstItem(lstv)
                End If
            End If
        Catch ex As Exception
            application.ShowException(ex, "")
        Finally
            If updateMode = Definitions.UpdateMode2.Internal Then
                lstv.EndUpdate()
            End If
            Cursor.Current = def  ' [VB6] screen.MousePointer = vbDefault
        End Try
    End Sub

    ''' <summary>
    ''' Moves a block of count adjacent items one item per pass. Moving down, the item at fromIndex
    ''' is taken each pass. Moving up, the block's last item is taken each pass and inserted at
    ''' toIndex. Either way the block keeps its order, and firstItem is the block's original first
    ''' item, which is then selected, focused and scrolled into view. Example moving up: from 5, to
    ''' 2, count 3 puts the items from 5, 6 and 7 at 2, 3 and 4.
    ''' </summary>
    Friend Shared Sub MoveItems(ByVal lstv As ListView, ByVal fromIndex As Integer, ByVal toIndex As Integer, ByVal count As Integer)
        Dim item As ListViewItem = Nothing
        Dim firstItem As ListViewItem = Nothing

        For i As Integer = 1 To count
            If toIndex > fromIndex Then
                item = lstv.Items.Item(fromIndex)
                lstv.Items.RemoveAt(fromIndex)
                lstv.Items.Insert(toIndex, item)
                If i = 1 Then firstItem = item
            Else
                item = lstv.Items.Item(fromIndex + count - 1)
                lstv.Items.Remove(item)
                lstv.Items.Insert(toIndex, item)
                If i = count Then firstItem = item
            End If
        Next

        SelectAndFocus(firstItem)

        firstItem.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Selects and focuses Items(0), the first item in Items order, and scrolls to it. An empty
    ''' list is left alone.
    ''' </summary>
    Friend Shared Sub SelectFirstItem(ByVal lstv As ListView)
        If lstv.Items.Count > 0 Then
            Dim item As ListViewItem = lstv.TopItem
            SelectAndFocus(lstv.Items(0))
            lstv.Items(0).EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Adds the item to the selection without clearing others, and gives it focus. Nothing is
    ''' ignored.
    ''' </summary>
    Friend Shared Sub SelectAndFocus(ByVal item As ListViewItem)
        If Not item Is Nothing Then
            item.EnsureVisible()
            item.Selected = True
            item.Focused = True
        End If
    End Sub

    ''' <summary>
    ''' After removal, the item that moved into the removed index (the next one) is selected. If the
    ''' last item was removed, the new last item is chosen. Example: removing index 4 of 5 leaves 4
    ''' items, and 4 equals Count, so index 3 is selected. Returns False only for a Nothing item.
    ''' </summary>
    Friend Shared Function RemoveItemAndSelectNext(ByVal lstv As ListView, ByVal item As ListViewItem) As Boolean
        Dim removed As Boolean = False

        If Not item Is Nothing Then
            removed = True
            Dim index As Integer = item.Index
            item.Remove()
            With lstv
                If .Items.Count > 0 Then
                    If index = .Items.Count Then
                        SelectAndFocus(.Items.Item(index - 1))
                    Else
                        SelectAndFocus(.Items.Item(index))
                    End If
                End If
            End With
        End If

        Return removed
    End Function

    ''' <summary>
    ''' Returns the first column in Columns order whose ColumnSorting order is not None, or Nothing.
    ''' ComputeSortOrder clears the old column before marking a new one.
    ''' </summary>
    Friend Shared Function GetSortedColumn(ByVal lstv As ListView) As ColumnHeader
        Dim col As ColumnHeader

        For Each col In lstv.Columns
            If ColumnSorting.GetSortOrder(lstv, col) <> SortOrder.None Then
                Return col
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' A requestedOrder other than None wins outright. Otherwise the result is Ascending unless the
    ''' target column is already the sort column, matched by header text. In that case Toggle turns
    ''' Ascending into Descending and anything else into Ascending, while other modes keep the
    ''' current order. Example: a column sorted Descending gives Ascending under Toggle and stays
    ''' Descending under Keep. With Apply, the old column's order is cleared and the new one stored.
    ''' With no columns, None is returned.
    ''' </summary>
    Friend Shared Function ComputeSortOrder(ByVal lstv As ListView, ByVal columnIndex As Integer, ByVal applyMode As Definitions.SortApplyMode, _
        ByVal requestedOrder As SortOrder, ByVal direction As Definitions.SortDirectionMode) As SortOrder

        Dim currentOrder As SortOrder
        Dim newOrder As SortOrder = SortOrder.None

        If lstv.Columns.Count > 0 Then
            Dim column As ColumnHeader = lstv.Columns(columnIndex)
            Dim sortedColumn As ColumnHeader = GetSortedColumn(lstv)
            If sortedColumn IsNot Nothing Then
                currentOrder = ColumnSorting.GetSortOrder(lstv, sortedColumn)
            End If

            If requestedOrder <> SortOrder.None Then
                newOrder = requestedOrder
            Else
                newOrder = SortOrder.Ascending
                If sortedColumn IsNot Nothing AndAlso sortedColumn.Text = column.Text Then
                    If direction = Definitions.SortDirectionMode.Toggle Then
                        If currentOrder = SortOrder.Ascending Then
                            newOrder = SortOrder.Descending
                        Else
                            newOrder = SortOrder.Ascending
                        End If
                    Else
                        newOrder = currentOrder
                    End If
                End If
            End If

            If applyMode = Definitions.SortApplyMode.Apply Then
                If sortedColumn IsNot Nothing Then
                    ColumnSorting.SetSortOrder(lstv, sortedColumn, SortOrder.None)
                End If
                ColumnSorting.SetSortOrder(lstv, column, newOrder)
            End If
        End If

        Return newOrder
    End Function

    ''' <summary>
    ''' Width -2 on the last column stretches it to fill the view. A zero-width filler column is
    ''' appended so it is last, and real columns size to their content. An empty list gets a blank
    ''' item for the duration. Columns are sized from last to first, filler included, and both
    ''' temporaries are removed afterwards.
    ''' </summary>
    Friend Shared Sub AutoSizeColumns(ByVal lstv As ListView)
        Dim tempItem As ListViewItem = Nothing
        Dim fillerColumn As ColumnHeader = lstv.Columns.Add("", 0, HorizontalAlignment.Left)
        Dim lastIndex As Integer = lstv.Columns.Count - 1

        If lstv.Items.Count = 0 Then
            tempItem = lstv.Items.Add("")
        End If

        For i As Integer = lastIndex To 0 Step -1
            AutoSizeColumn(lstv, i)
        Next

        If tempItem IsNot Nothing Then
            tempItem.Remove()
        End If

        lstv.Columns.Remove(fillerColumn)
    End Sub

    ''' <summary>
    ''' Width -2 makes the ListView size the column to the wider of header and content. Column 0
    ''' with a small image list gets 18 pixels more, and another 18 with check boxes when an item
    ''' has no image. Bold scaling follows, then column 0 gets 3 more. Example: 100 in column 0 with
    ''' images and check boxes gives 136, then 170 with a bold item, then 173.
    ''' </summary>
    Friend Shared Sub AutoSizeColumn(ByVal lstv As ListView, ByVal columnIndex As Integer)
        With lstv
            Dim columnHasCheckBox As Boolean = False
            Dim hasBoldItem As Boolean = False

            If .Items.Count > 0 Then
                Dim item As ListViewItem
                For Each item In lstv.Items
                    If item.ImageIndex = -1 Then
                        columnHasCheckBox = True
                    End If
                    If item.Font.Bold = True Then
                        hasBoldItem = True
                        Exit For
                    End If
                Next
            End If
            ' Widths change only in Details view; other views leave the column untouched.
            If .View = View.Details Then
                Dim column As ColumnHeader = .Columns(columnIndex)
                column.Width = -2
                If columnIndex = 0 AndAlso column.Width >= 0 AndAlso .SmallImageList IsNot Nothing Then
                    column.Width += 18
                    If .CheckBoxes And columnHasCheckBox Then
                        column.Width += 18
                    End If
                End If
                If hasBoldItem AndAlso .Columns.Count - 1 > 1 Then
                    ' Bold text widens the column by a quarter, but only when there is more than
                    ' one column besides the filler. 100 becomes 125.
                    column.Width = CInt(column.Width * 1.25)
                End If
                If columnIndex = 0 AndAlso column.Width >= 0 Then column.Width += 3
            End If
        End With
    End Sub

#End Region

End Class
