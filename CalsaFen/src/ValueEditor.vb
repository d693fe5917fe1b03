''' <summary>
''' Editor of one value of a multiple-value condition in ItemDialog: its text is both the value
''' and the text shown.
''' </summary>
Friend Class ValueEditor
    Inherits UserControl
    Implements IItemEditor

    Private _host As AddInHost
    Private _item As PropertyValue
    Private _valueLabel As Label
    Private _valueTextBox As New TextBox()

    Public Sub New()
        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 2
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' The label returned for the row gets its localized text later, in LoadItem, once a host
        ' is known.
        _valueLabel = CodeElementContextMenu.AddRow(layout, _valueTextBox)
        Me.Size = New Size(360, 40)
        Me.Controls.Add(layout)
    End Sub

    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        _host = host
        ' TryCast yields Nothing for any item that is not a PropertyValue; the text box then keeps
        ' its text, and SaveItem creates a new PropertyValue.
        _item = TryCast(item, PropertyValue)
        _valueLabel.Text = host.GetString("TextValue")
        If _item IsNot Nothing Then
            _valueTextBox.Text = _item.Text
        End If
        _valueTextBox.ReadOnly = isReadOnly
    End Sub

    ''' <summary>
    ''' errorMessage is never set, so saving never fails. Value and Text both take the text box's
    ''' text, so the stored value and the shown text always match.
    ''' </summary>
    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        If _item Is Nothing Then
            _item = New PropertyValue(_host)
        End If
        _item.Value = _valueTextBox.Text
        _item.Text = _valueTextBox.Text
        Return _item
    End Function

End Class
