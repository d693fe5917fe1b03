Imports System.Windows.Forms

''' <summary>
''' Lists the registry (environment) reviews that failed, one row each, with the columns the
''' review rule names for itself (description, hive, key, condition, how to fix).
''' </summary>
Friend Class ReviewDialog
    Inherits Form

    Private ReadOnly _list As New ListView()
    Private ReadOnly _closeButton As New Button()

    Public Sub New()
        MyBase.New()
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.ClientSize = New Drawing.Size(720, 300)

        _list.View = View.Details
        _list.FullRowSelect = True
        _list.MultiSelect = False
        _list.Dock = DockStyle.Fill

        Dim buttons As New Panel()
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 40
        _closeButton.DialogResult = DialogResult.OK
        _closeButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _closeButton.Top = 8
        _closeButton.Left = Me.ClientSize.Width - _closeButton.Width - 8
        buttons.Controls.Add(_closeButton)

        Me.Controls.Add(_list)
        Me.Controls.Add(buttons)
        Me.AcceptButton = _closeButton
        Me.CancelButton = _closeButton
    End Sub

    ''' <summary>
    ''' Shows the failed reviews. A review the user asked for opens as a plain dialog; one run on
    ''' its own (at start-up) stays on top so that it is not missed.
    ''' </summary>
    Friend Sub ShowResults(ByVal host As AddInHost, ByVal failedReviews As List(Of RegistryReviewRule), ByVal requested As Boolean)
        Me.Text = host.GetString("TextCommandReviewQuality")
        _closeButton.Text = host.GetString("TextOK")
        Me.TopMost = Not requested

        _list.Columns.Clear()
        For Each attribute As CategoryNamesAttribute In GetType(RegistryReviewRule).GetCustomAttributes(GetType(CategoryNamesAttribute), True)
            For Each key As String In attribute.Names
                _list.Columns.Add(host.GetString(key), 140)
            Next
        Next

        _list.Items.Clear()
        For Each review As RegistryReviewRule In failedReviews
            Dim cells As Object() = DirectCast(review, IItemProvider).GetColumnValues()
            Dim row As New ListViewItem(Convert.ToString(cells(0)))
            For i As Integer = 1 To cells.Length - 1
                row.SubItems.Add(Convert.ToString(cells(i)))
            Next
            row.Tag = review
            _list.Items.Add(row)
        Next
        ListViewHelper.AutoSizeColumns(_list)

        Me.ShowDialog()
    End Sub

End Class
