Imports System.Windows.Forms

''' <summary>
''' Editor of one review rule: its ID, description, the kind of item it applies to and whether it
''' is active, above the page (an IDocumentManager) that a derived editor puts in it with
''' SetControl; the rule is then shown in the page and read back from it. A new rule is created by
''' the page for the kind chosen.
''' </summary>
Friend Class RuleEditor
    Inherits UserControl

    Private _page As UserControl
    Private _host As AddInHost
    Private _rule As RuleNode
    Private _isReadOnly As Boolean
    Private _header As New TableLayoutPanel()
    Private _idBox As New TextBox()
    Private _descriptionBox As New TextBox()
    Private WithEvents _kindBox As New ComboBox()
    Private _activeBox As New CheckBox()

    Public Sub New()
        MyBase.New()
        Me.Size = New Drawing.Size(560, 480)
        _header.Dock = DockStyle.Top
        _header.Height = 112
        _header.ColumnCount = 2
        _header.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120))
        _header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        _kindBox.DropDownStyle = ComboBoxStyle.DropDownList
        For Each box As Control In New Control() {_idBox, _descriptionBox, _kindBox, _activeBox}
            CodeElementContextMenu.AddRow(_header, box)
        Next
        _activeBox.Checked = True
        Me.Controls.Add(_header)
    End Sub

    ''' <summary>
    ''' Puts the editing page in the editor. A rule given before the page came is shown now.
    ''' </summary>
    Protected Sub SetControl(ByVal page As UserControl)
        If _page IsNot Nothing Then
            Me.Controls.Remove(_page)
            _page.Dispose()
        End If
        _page = page
        page.Dock = DockStyle.Fill
        Me.Controls.Add(page)
        page.BringToFront()
        If _host IsNot Nothing Then
            BindRule()
        End If
    End Sub

    Private ReadOnly Property Manager() As IDocumentManager
        Get
            Return TryCast(_page, IDocumentManager)
        End Get
    End Property

    ''' <summary>
    ''' Shows a rule in the editor. Returns False when the page refuses it.
    ''' </summary>
    Friend Function LoadRule(ByVal host As AddInHost, ByVal rule As RuleNode, ByVal isReadOnly As Boolean) As Boolean
        _host = host
        _rule = rule
        _isReadOnly = isReadOnly
        If _page Is Nothing Then
            Return True
        End If
        Return BindRule()
    End Function

    Private Function BindRule() As Boolean
        Dim result As Boolean = False
        If Manager IsNot Nothing Then
            result = Manager.IsRegistered(_host)
            Manager.Reset()
            BindHeader()
            If result Then
                result = Manager.Register(_rule, _isReadOnly)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Shows the rule's ID, description, kind and state. The kind is chosen for a new rule only,
    ''' from the kinds the page lists; a new rule starts active.
    ''' </summary>
    Private Sub BindHeader()
        Dim keys() As String = {"TextId", "TextDescription", "TextAppliesTo"}
        For index As Integer = 0 To keys.Length - 1
            FormLayout.SetLocalizedCaption(_host, _header.Controls(index * 2), keys(index))
        Next
        FormLayout.SetLocalizedCaption(_host, _activeBox, "TextActive")
        _kindBox.Items.Clear()
        Manager.FillList(_kindBox)
        If _rule IsNot Nothing Then
            _idBox.Text = _rule.GetId()
            _descriptionBox.Text = _rule.GetDescription()
            _activeBox.Checked = _rule.GetActive()
            _kindBox.SelectedItem = _kindBox.Items.Cast(Of NameValuePair)().FirstOrDefault(Function(item) CType(item.Value, Definitions.RuleKind) = _rule.GetRuleKind())
        ElseIf _kindBox.Items.Count > 0 Then
            _kindBox.SelectedIndex = 0
        End If
        _idBox.ReadOnly = _isReadOnly
        _descriptionBox.ReadOnly = _isReadOnly
        _kindBox.Enabled = Not _isReadOnly AndAlso _rule Is Nothing
        _activeBox.Enabled = Not _isReadOnly
    End Sub

    Private Sub KindBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _kindBox.SelectedIndexChanged
        If Manager IsNot Nothing AndAlso _kindBox.SelectedItem IsNot Nothing Then
            Manager.Select(SelectedKind(), Not _isReadOnly)
            Manager.Activate(_kindBox.Text.Trim())
        End If
    End Sub

    Private Function SelectedKind() As Definitions.RuleKind
        Return CType(CType(_kindBox.SelectedItem, NameValuePair).Value, Definitions.RuleKind)
    End Function

    ''' <summary>
    ''' Writes the values shown into the rule, or into a new one that the page creates for the kind
    ''' chosen when the editor was given none. Returns the rule, or Nothing when the values are not
    ''' valid.
    ''' </summary>
    Friend Function SaveRule() As RuleNode
        Dim rule As RuleNode = _rule
        If Manager Is Nothing Then Return Nothing
        If rule Is Nothing Then
            If _kindBox.SelectedItem Is Nothing Then Return Nothing
            rule = Manager.Find(SelectedKind())
            If rule Is Nothing Then Return Nothing
            rule.SetRuleKind(SelectedKind())
        End If
        If Not Manager.IsLoaded(rule) Then Return Nothing
        rule.SetId(_idBox.Text)
        rule.SetDescription(_descriptionBox.Text)
        rule.SetActive(_activeBox.Checked)
        Return rule
    End Function

    ''' <summary>
    ''' Shows a rule read-only in a dialog holding an editor of the given type.
    ''' </summary>
    Friend Shared Sub ShowRule(ByVal host As AddInHost, ByVal editorType As Type, ByVal category As Definitions.ConditionTypes, ByVal rule As RuleNode, ByVal title As String)
        Using dialog As New Form()
            Dim editor As RuleEditor = DirectCast(Activator.CreateInstance(editorType), RuleEditor)
            Dim closeButton As New Button()
            Dim buttons As New Panel()

            dialog.Text = title
            dialog.StartPosition = FormStartPosition.CenterParent
            dialog.ShowInTaskbar = False
            dialog.MinimizeBox = False
            dialog.MaximizeBox = False
            dialog.ClientSize = New Drawing.Size(editor.Width, editor.Height + 40)
            dialog.Icon = CategoryIcon(host, category)
            dialog.ShowIcon = dialog.Icon IsNot Nothing

            closeButton.Text = host.GetString("TextOK")
            closeButton.DialogResult = DialogResult.OK
            closeButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            closeButton.Top = 8
            closeButton.Left = dialog.ClientSize.Width - closeButton.Width - 8
            buttons.Dock = DockStyle.Bottom
            buttons.Height = 40
            buttons.Controls.Add(closeButton)
            editor.Dock = DockStyle.Fill

            dialog.Controls.Add(editor)
            dialog.Controls.Add(buttons)
            dialog.AcceptButton = closeButton
            dialog.CancelButton = closeButton

            editor.LoadRule(host, rule, True)
            dialog.ShowDialog()
            If editor.Manager IsNot Nothing Then editor.Manager.Refresh()
        End Using
    End Sub

    Private Shared Function CategoryIcon(ByVal host As AddInHost, ByVal category As Definitions.ConditionTypes) As Drawing.Icon
        Dim images As ImageList = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList
        Dim index As Integer = CInt(category)
        If images Is Nothing OrElse index < 0 OrElse index >= images.Images.Count Then Return Nothing
        Return Drawing.Icon.FromHandle(New Drawing.Bitmap(images.Images(index)).GetHicon())
    End Function

End Class
