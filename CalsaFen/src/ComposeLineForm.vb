Imports System.Windows.Forms

''' <summary>
''' Composes the line that replaces the lines of a found text. The line may hold predefined
''' variables (the found text, the text before and after it, the file, the project...), which
''' the "Insert" button puts at the caret.
''' </summary>
Friend Class ComposeLineForm
    Inherits Form

    Private ReadOnly _picture As New PictureBox()
    Private ReadOnly _label As New Label()
    Private ReadOnly _lineBox As New RichTextBox()
    Private ReadOnly _insertButton As New Button()
    Private ReadOnly _okButton As New Button()
    Private ReadOnly _cancelButton As New Button()

    Private _host As AddInHost
    Private _conditionFlags As Definitions.ConditionFlags

    Public Sub New()
        MyBase.New()
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.ClientSize = New Drawing.Size(560, 260)

        _picture.Location = New Drawing.Point(8, 8)
        _picture.Size = New Drawing.Size(32, 32)
        _picture.SizeMode = PictureBoxSizeMode.CenterImage
        _label.Location = New Drawing.Point(48, 8)
        _label.AutoSize = True

        _lineBox.Location = New Drawing.Point(48, 32)
        _lineBox.Size = New Drawing.Size(Me.ClientSize.Width - 56, Me.ClientSize.Height - 80)
        _lineBox.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        _lineBox.AcceptsTab = True
        _lineBox.WordWrap = False
        _lineBox.Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9.0F)

        Dim buttonTop As Integer = Me.ClientSize.Height - 36
        _insertButton.Location = New Drawing.Point(48, buttonTop)
        _insertButton.AutoSize = True
        _insertButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        _cancelButton.Location = New Drawing.Point(Me.ClientSize.Width - _cancelButton.Width - 8, buttonTop)
        _cancelButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        _cancelButton.DialogResult = DialogResult.Cancel
        _okButton.Location = New Drawing.Point(_cancelButton.Left - _okButton.Width - 8, buttonTop)
        _okButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        _okButton.DialogResult = DialogResult.OK
        AddHandler _insertButton.Click, AddressOf InsertButtonClick

        Me.Controls.AddRange(New Control() {_picture, _label, _lineBox, _insertButton, _okButton, _cancelButton})
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
    End Sub

    ''' <summary>
    ''' Shows the form with the line composed last time, or the default line the first time. On
    ''' OK the composed line is returned in newText.
    ''' </summary>
    ''' <param name="conditionFlags">The predefined variables the line may use.</param>
    ''' <param name="tabSize">Width of a tab in the line, in characters.</param>
    Friend Function Execute(ByVal host As AddInHost, ByVal caption As String, ByVal image As Drawing.Image, ByVal labelText As String, _
                            ByVal conditionFlags As Definitions.ConditionFlags, ByVal editFlags As Definitions.EditFlags, _
                            ByVal tabSize As Integer, ByVal defaultText As String, ByRef newText As String) As DialogResult
        _host = host
        _conditionFlags = conditionFlags

        Me.Text = StringHelpers.RemoveAccelerators(caption)
        _picture.Image = image
        _label.Text = labelText
        _insertButton.Text = host.GetString("TextInsertPredefinedVariable")
        _okButton.Text = host.GetString("TextOK")
        _cancelButton.Text = host.GetString("TextCancel")
        ' A declaration line keeps its tabs; the tab stops follow the editor's tab size.
        _lineBox.AcceptsTab = (editFlags And Definitions.EditFlags.Declaration) <> 0
        Dim charWidth As Integer = TextRenderer.MeasureText("M", _lineBox.Font).Width
        Dim stops(31) As Integer
        For i As Integer = 0 To stops.Length - 1
            stops(i) = (i + 1) * Math.Max(1, tabSize) * charWidth
        Next
        _lineBox.SelectionTabs = stops

        If newText <> "" Then
            _lineBox.Text = newText
        Else
            _lineBox.Text = defaultText
        End If
        _lineBox.SelectAll()
        _lineBox.SelectionTabs = stops

        Dim result As DialogResult = Me.ShowDialog()
        If result = DialogResult.OK Then
            newText = _lineBox.Text
        End If
        Return result
    End Function

    Private Sub InsertButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim variable As String = Nothing
        Using form As New InsertExpressionForm()
            If form.ShowInsertDialog(Me, _host, Definitions.ExpressionKind.Predefined_Variables, _conditionFlags, Nothing, "", variable) = DialogResult.OK Then
                _lineBox.SelectedText = variable
            End If
        End Using
        _lineBox.Focus()
    End Sub

End Class
