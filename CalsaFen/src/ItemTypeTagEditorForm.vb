''' <summary>
''' Editor of one specific type tag in ItemDialog: the type's full name, its assembly and the tag.
''' </summary>
Friend Class ItemTypeTagEditorForm
    Inherits UserControl
    Implements IItemEditor

    Private _host As AddInHost
    Private _item As ItemTypeTag
    Private _layout As TableLayoutPanel
    Private _typeNameLabel As Label
    Private _typeNameTextBox As New TextBox()
    Private _assemblyLabel As Label
    Private _assemblyTextBox As New TextBox()
    Private _tagLabel As Label
    Private _tagTextBox As New TextBox()

    Public Sub New()
        _layout = New TableLayoutPanel()
        _layout.Dock = DockStyle.Fill
        _layout.ColumnCount = 2
        ' Column 0 sizes itself to the longest label and column 1 takes all the remaining width
        ' for the text boxes.
        _layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        _layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        _typeNameLabel = CodeElementContextMenu.AddRow(_layout, _typeNameTextBox)
        _assemblyLabel = CodeElementContextMenu.AddRow(_layout, _assemblyTextBox)
        _tagLabel = CodeElementContextMenu.AddRow(_layout, _tagTextBox)
        Me.Size = New Size(380, 100)
        Me.Controls.Add(_layout)
    End Sub

    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        _host = host
        ' TryCast yields Nothing for any other kind of item, so the text boxes keep their current
        ' text and SaveItem later creates a new ItemTypeTag.
        _item = TryCast(item, ItemTypeTag)
        _typeNameLabel.Text = host.GetString("TextTypeName")
        _assemblyLabel.Text = host.GetString("TextAssembly")
        _tagLabel.Text = host.GetString("TextTag")
        If _item IsNot Nothing Then
            _typeNameTextBox.Text = _item.TypeName
            _assemblyTextBox.Text = _item.AssemblyName
            _tagTextBox.Text = _item.Tag
        End If
        ' Read-only is applied even when no item was loaded.
        _typeNameTextBox.ReadOnly = isReadOnly
        _assemblyTextBox.ReadOnly = isReadOnly
        _tagTextBox.ReadOnly = isReadOnly
    End Sub

    ''' <summary>
    ''' The type name is mandatory.
    ''' </summary>
    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        ' A name of only spaces counts as empty. The error names the field by its label without
        ' the accelerator, and _item stays unchanged.
        If _typeNameTextBox.Text.Trim() = "" Then
            errorMessage = _host.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(_typeNameLabel.Text))
            Return Nothing
        End If
        ' The new tag is kept in _item, so a later SaveItem updates and returns the same object.
        If _item Is Nothing Then
            _item = New ItemTypeTag()
        End If
        ' Type and assembly names are trimmed, but the tag is stored exactly as typed.
        _item.TypeName = _typeNameTextBox.Text.Trim()
        _item.AssemblyName = _assemblyTextBox.Text.Trim()
        _item.Tag = _tagTextBox.Text
        Return _item
    End Function

End Class
