Imports System.Windows.Forms

''' <summary>
''' Editor of one review rule. A derived editor puts its page (an IDocumentManager) in it with
''' SetControl; the rule is then shown in the page and read back from it.
''' </summary>
Friend Class RuleEditor
    Inherits UserControl

    Private _page As UserControl
    Private _host As AddInHost
    Private _rule As RuleNode
    Private _isReadOnly As Boolean

    Public Sub New()
        MyBase.New()
        Me.Size = New Drawing.Size(560, 400)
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
            If result AndAlso _rule IsNot Nothing Then
                result = Manager.Register(_rule, _isReadOnly)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes the values of the page into the rule. Returns False when they are not valid.
    ''' </summary>
    Friend Function SaveRule(ByVal rule As RuleNode) As Boolean
        Return Manager IsNot Nothing AndAlso Manager.IsLoaded(rule)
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
