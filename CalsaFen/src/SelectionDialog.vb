''' <summary>
''' Lets the user choose one item of a list, for example the header template to insert. The
''' columns are the CategoryNames of the item type and the cells the values of IItemProvider.
''' </summary>
Friend Class SelectionDialog
    Inherits Form

    Private _host As AddInHost
    Private _settingsType As Type
    Private _helpTopic As String

    Private _explanationPicture As PictureBox
    Private _explanationLabel As Label
    Private WithEvents _itemList As ListView
    Private WithEvents _optionsButton As Button
    Private _okButton As Button
    Private _cancelButton As Button

    ''' <summary>
    ''' Shows the items; on OK result receives the chosen one, otherwise it is left as it was.
    ''' </summary>
    ''' <param name="settingsType">Options page that the Options button opens.</param>
    ''' <param name="explanationImageIndex">Picture of the explanation panel (32x32 images).</param>
    ''' <param name="itemImageIndex">Picture of each item (16x16 general images).</param>
    Friend Overloads Function Show(Of T)(ByVal host As AddInHost, ByVal settingsType As Type, ByVal items As List(Of T), ByVal title As String, _
                                         ByVal explanationImageIndex As Integer, ByVal itemImageIndex As Integer, ByVal helpTopic As String, ByRef result As T) As DialogResult
        ' The fields are set before BuildControls runs because it reads _host for the button
        ' captions, and the Options and help handlers read _settingsType and _helpTopic later,
        ' while the dialog is open.
        _host = host
        _settingsType = settingsType
        _helpTopic = helpTopic

        BuildControls(title)
        ' explanationImageIndex indexes the ExplanationPanel image list, while itemImageIndex
        ' indexes the General list that is assigned below as the list's SmallImageList.
        _explanationPicture.Image = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(explanationImageIndex)
        _itemList.SmallImageList = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList

        ' Column captions come from the CategoryNames attribute of the item type.
        Dim names As CategoryNamesAttribute = CType(Attribute.GetCustomAttribute(GetType(T), GetType(CategoryNamesAttribute)), CategoryNamesAttribute)
        ' Each key in Names becomes one column, captioned through host.GetString; SnippetItem's
        ' four keys give four columns. Without the attribute, a single blank column is added so
        ' the first value still has a column.
        If names IsNot Nothing AndAlso names.Names IsNot Nothing Then
            For Each key As String In names.Names
                _itemList.Columns.Add(host.GetString(key))
            Next
        Else
            _itemList.Columns.Add("")
        End If

        For Each item As T In items
            Dim values() As Object
            ' Items that do not implement IItemProvider show their own value, converted with CStr,
            ' as the only cell.
            If TypeOf item Is IItemProvider Then
                values = DirectCast(item, IItemProvider).GetColumnValues()
            Else
                values = New Object() {item}
            End If
            ' The first value becomes the row text, in column 0, and itemImageIndex picks the icon
            ' shown beside it.
            Dim row As New ListViewItem(CStr(values(0)), itemImageIndex)
            ' Subitems are capped by the column count. With 4 values and 4 columns, i runs from 1
            ' to 3. With 6 values, the last two are dropped. With 1 value, the loop does not run.
            For i As Integer = 1 To Math.Min(values.Length, _itemList.Columns.Count) - 1
                row.SubItems.Add(CStr(values(i)))
            Next
            ' The original item is kept in Tag so the OK branch below can hand back the object
            ' itself as T, not its displayed text.
            row.Tag = item
            _itemList.Items.Add(row)
        Next
        ' Preselecting the first row lets OK start enabled, so Enter accepts it at once; an empty
        ' list leaves OK disabled.
        If _itemList.Items.Count > 0 Then
            _itemList.Items(0).Selected = True
            _itemList.Items(0).Focused = True
        End If
        ' The columns are sized to their cell contents only after every row has been added.
        _itemList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        UpdateButtons()

        Dim answer As DialogResult = Me.ShowDialog()
        ' result is ByRef and stays as the caller passed it on Cancel, or when no row is selected.
        If answer = DialogResult.OK AndAlso _itemList.SelectedItems.Count > 0 Then
            result = CType(_itemList.SelectedItems(0).Tag, T)
        End If
        Return answer
    End Function

    Private Sub BuildControls(ByVal title As String)
        Me.Text = title
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(480, 320)
        Me.MinimumSize = New Size(360, 240)

        Dim panel As New Panel()
        panel.Dock = DockStyle.Top
        panel.Height = 48
        panel.BackColor = SystemColors.Window
        _explanationPicture = New PictureBox()
        _explanationPicture.SetBounds(8, 8, 32, 32)
        panel.Controls.Add(_explanationPicture)
        _explanationLabel = New Label()
        _explanationLabel.Text = title
        _explanationLabel.AutoEllipsis = True
        ' x 48 plus width 420 ends at 468, the same right edge as the list (12 + 456).
        _explanationLabel.SetBounds(48, 8, 420, 32)
        _explanationLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        panel.Controls.Add(_explanationLabel)

        Dim line As New SeparatorLine()
        line.Dock = DockStyle.Top

        _itemList = New ListView()
        _itemList.View = View.Details
        _itemList.FullRowSelect = True
        _itemList.MultiSelect = False
        _itemList.HideSelection = False
        _itemList.SetBounds(12, 62, 456, 212)
        _itemList.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom

        _optionsButton = New Button()
        _optionsButton.Text = _host.GetString("TextOptions")
        _optionsButton.SetBounds(12, 285, 90, 23)
        _optionsButton.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom

        _okButton = New Button()
        _okButton.Text = _host.GetString("TextOK")
        _okButton.DialogResult = DialogResult.OK
        _okButton.SetBounds(312, 285, 75, 23)
        _okButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        _cancelButton = New Button()
        _cancelButton.Text = _host.GetString("TextCancel")
        _cancelButton.DialogResult = DialogResult.Cancel
        _cancelButton.SetBounds(393, 285, 75, 23)
        _cancelButton.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom

        ' Docked controls are laid out from the end of the collection, so panel takes the top edge
        ' and line sits under it. The list at y 62 starts below both (48 + 2 = 50).
        Me.Controls.AddRange(New Control() {_itemList, _optionsButton, _okButton, _cancelButton, line, panel})
        ' Enter and Esc map to OK and Cancel. Because these buttons carry a DialogResult, clicking
        ' one closes ShowDialog with that value.
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
    End Sub

    Private Sub UpdateButtons()
        ' OK is usable only while a row is selected; this runs on every selection change.
        _okButton.Enabled = _itemList.SelectedItems.Count > 0
    End Sub

    Private Sub ItemList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _itemList.SelectedIndexChanged
        UpdateButtons()
    End Sub

    Private Sub ItemList_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) Handles _itemList.ItemActivate
        If _itemList.SelectedItems.Count > 0 Then
            ' Double-clicking or activating a row accepts it; setting DialogResult on a modal form
            ' closes it.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub OptionsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _optionsButton.Click
        Try
            ' The Options page opens over this dialog, and any exception is reported through the
            ' host instead of leaving the click handler.
            _host.ShowOptions(Me, _settingsType, Nothing, AddInSupport.ReportMode.Default, Nothing, Nothing)
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub SelectionDialog_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' F1 opens the topic given to Show.
        HelpService.HandleHelpRequested(_host, _helpTopic, hlpevent)
    End Sub

End Class
