''' <summary>
''' Editor of one control default property in ItemDialog: the control type, the property and the
''' value given to new controls of that type.
''' </summary>
Friend Class StringTypeEditor
    Inherits UserControl
    Implements IItemEditor

    ''' <summary>
    ''' Set by LoadItem and read by SaveItem for its error messages, so LoadItem has to run before
    ''' SaveItem.
    ''' </summary>
    Private _host As AddInHost
    ''' <summary>
    ''' The item under edit; TryCast leaves it Nothing for a new entry or for any IExportable that
    ''' is not a DefaultPropertyItem, and SaveItem then creates one.
    ''' </summary>
    Private _item As DefaultPropertyItem
    Private _componentLabel As Label
    Private _componentTextBox As New TextBox()
    Private _assemblyLabel As Label
    Private _assemblyTextBox As New TextBox()
    Private _nameLabel As Label
    Private _nameTextBox As New TextBox()
    Private _valueLabel As Label
    Private _valueTextBox As New TextBox()

    Public Sub New()
        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 2
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' AddRow returns the row's label, and its text stays empty until LoadItem fills it from
        ' host strings, because the constructor has no host yet.
        _componentLabel = CodeElementContextMenu.AddRow(layout, _componentTextBox)
        _assemblyLabel = CodeElementContextMenu.AddRow(layout, _assemblyTextBox)
        _nameLabel = CodeElementContextMenu.AddRow(layout, _nameTextBox)
        _valueLabel = CodeElementContextMenu.AddRow(layout, _valueTextBox)
        Me.Size = New Size(380, 130)
        Me.Controls.Add(layout)
    End Sub

    ''' <summary>
    ''' For a new item, argument may give the control type (a ComponentEditorArgs).
    ''' </summary>
    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        _host = host
        _item = TryCast(item, DefaultPropertyItem)
        _componentLabel.Text = host.GetString("TextControl")
        _assemblyLabel.Text = host.GetString("TextAssembly")
        _nameLabel.Text = host.GetString("TextPropertyName")
        _valueLabel.Text = host.GetString("TextValue")
        ' An existing item takes precedence; the argument is read only for a new item and only
        ' prefills the type and assembly, leaving name and value empty.
        If _item IsNot Nothing Then
            _componentTextBox.Text = _item.ComponentType
            _assemblyTextBox.Text = _item.Assembly
            _nameTextBox.Text = _item.ItemName
            _valueTextBox.Text = _item.ItemValue
        ElseIf TypeOf argument Is ComponentEditorArgs Then
            _componentTextBox.Text = DirectCast(argument, ComponentEditorArgs).TypeFullName
            _assemblyTextBox.Text = DirectCast(argument, ComponentEditorArgs).AssemblyName
        End If
        For Each box As TextBox In New TextBox() {_componentTextBox, _assemblyTextBox, _nameTextBox, _valueTextBox}
            box.ReadOnly = isReadOnly
        Next
    End Sub

    ''' <summary>
    ''' The control type and the property name are mandatory.
    ''' </summary>
    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        ' Trim makes a blank entry count as empty; the message names the field by its label with
        ' the accelerator marker removed.
        If _componentTextBox.Text.Trim() = "" Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_componentLabel.Text))
            Return Nothing
        End If
        If _nameTextBox.Text.Trim() = "" Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_nameLabel.Text))
            Return Nothing
        End If
        ' An existing item is updated in place and returned, so the caller gets back the same
        ' instance it passed to LoadItem.
        If _item Is Nothing Then
            _item = New DefaultPropertyItem()
        End If
        _item.ComponentType = _componentTextBox.Text.Trim()
        _item.Assembly = _assemblyTextBox.Text.Trim()
        _item.ItemName = _nameTextBox.Text.Trim()
        ' Unlike the other three fields, the value is stored untrimmed, so any leading or trailing
        ' spaces are kept.
        _item.ItemValue = _valueTextBox.Text
        Return _item
    End Function

End Class
