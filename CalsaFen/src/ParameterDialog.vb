''' <summary>
''' The dialog shown before an operation runs. It shows the operation scope page when the
''' command asks for it, and the command's own page; each page implements ICommandHost.
''' </summary>
Friend Class ParameterDialog
    Inherits Form

    Private _host As AddInHost
    Private _operation As CodeOperationBase
    Private _options As OptionsPageBase
    Private _command As CodeCommand
    Private _pages As New List(Of ICommandHost)

    Private WithEvents _tabs As TabControl
    Private WithEvents _okButton As Button
    Private _cancelButton As Button

    ''' <summary>
    ''' Shows the pages of the command and, on OK, lets each page write itself back into the
    ''' command.
    ''' </summary>
    ''' <param name="parameters">Tab caption of the command's own page.</param>
    ''' <param name="parametersControl">The command's own page (an ICommandHost), or Nothing.</param>
    Friend Function ShowParameters(ByVal host As AddInHost, ByVal operation As CodeOperationBase, ByVal options As OptionsPageBase, ByVal command As CodeCommand, _
                                   ByVal parameters As String, ByVal parametersControl As UserControl) As DialogResult
        _host = host
        _operation = operation
        _options = options
        _command = command

        BuildControls(StringHelpers.RemoveAccelerators(operation.GetToolName()))

        ' The scope page comes first when the command still needs its scope.
        If command.Kind = Definitions.CommandKind.WithParameters Then
            AddPage(New OperationScopeSelector(), host.GetString("TextOperationScope"))
        End If
        If parametersControl IsNot Nothing AndAlso TypeOf parametersControl Is ICommandHost Then
            AddPage(parametersControl, parameters)
        End If

        Dim result As DialogResult = DialogResult.Cancel
        Try
            result = Me.ShowDialog()
        Finally
            For Each page As ICommandHost In _pages
                page.Disconnect(_operation, _options, _command)
                page.Release()
            Next
        End Try
        Return result
    End Function

    Private Sub BuildControls(ByVal title As String)
        Me.Text = title
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        _tabs = New TabControl()
        _tabs.Location = New Point(12, 12)
        _tabs.ImageList = New ImageList()
        _tabs.ImageList.ColorDepth = ColorDepth.Depth24Bit

        _okButton = New Button()
        _okButton.Text = _host.GetString("TextOK")
        _cancelButton = New Button()
        _cancelButton.Text = _host.GetString("TextCancel")
        _cancelButton.DialogResult = DialogResult.Cancel

        Me.Controls.AddRange(New Control() {_tabs, _okButton, _cancelButton})
        Me.AcceptButton = _okButton
        Me.CancelButton = _cancelButton
        LayoutDialog(New Size(400, 264))
    End Sub

    ''' <summary>
    ''' A page gets a tab with, above it, the page's explanation and picture when it has them.
    ''' </summary>
    Private Sub AddPage(ByVal control As UserControl, ByVal tabCaption As String)
        Dim page As ICommandHost = DirectCast(control, ICommandHost)
        page.Connect(_operation, _options, _command)
        _pages.Add(page)

        Dim tab As New TabPage(tabCaption)
        tab.UseVisualStyleBackColor = True
        Dim top As Integer = 6
        Dim explanation As String = page.Caption
        Dim icon As Image = page.Icon
        ' A run with a picture of its own (CommandButtonBase) shows it over a page that has none.
        If icon Is Nothing AndAlso TypeOf _command Is CommandButtonBase Then
            icon = DirectCast(_command, CommandButtonBase).Image
        End If
        If explanation <> "" OrElse icon IsNot Nothing Then
            Dim left As Integer = 6
            Dim bottom As Integer = top
            If icon IsNot Nothing Then
                Dim picture As New PictureBox()
                picture.SizeMode = PictureBoxSizeMode.AutoSize
                picture.Image = icon
                picture.Location = New Point(6, top)
                tab.Controls.Add(picture)
                left = picture.Right + 6
                bottom = picture.Bottom
                _tabs.ImageList.Images.Add(icon)
                tab.ImageIndex = _tabs.ImageList.Images.Count - 1
            End If
            Dim label As New Label()
            label.Text = explanation
            label.Location = New Point(left, top)
            label.MaximumSize = New Size(Math.Max(control.Width - left, 200), 0)
            label.AutoSize = True
            tab.Controls.Add(label)
            top = Math.Max(label.Bottom, bottom) + 6
        End If
        control.Location = New Point(0, top)
        tab.Controls.Add(control)
        _tabs.TabPages.Add(tab)

        ' The dialog grows to the largest page.
        Dim needed As New Size(Math.Max(_tabs.DisplayRectangle.Width, control.Right), Math.Max(_tabs.DisplayRectangle.Height, control.Bottom))
        LayoutDialog(needed)
    End Sub

    Private Sub LayoutDialog(ByVal pageSize As Size)
        Dim border As Size = _tabs.Size - _tabs.DisplayRectangle.Size
        _tabs.Size = pageSize + border
        _cancelButton.SetBounds(_tabs.Right - 75, _tabs.Bottom + 10, 75, 23)
        _okButton.SetBounds(_cancelButton.Left - 81, _cancelButton.Top, 75, 23)
        Me.ClientSize = New Size(_tabs.Right + 12, _okButton.Bottom + 12)
    End Sub

    ''' <summary>
    ''' Every page writes itself back into the command; a page that refuses keeps the dialog open
    ''' on that page.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            For i As Integer = 0 To _pages.Count - 1
                Dim cancel As Boolean = False
                Dim message As String = ""
                _pages(i).Apply(_command, cancel, message)
                If cancel Then
                    _tabs.SelectedIndex = i
                    If message <> "" Then
                        _host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Return
                End If
            Next
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ParameterDialog_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        If _tabs.SelectedIndex >= 0 AndAlso _tabs.SelectedIndex < _pages.Count Then
            Dim topic As String = _pages(_tabs.SelectedIndex).HelpKeyword
            ' A page without a topic of its own uses the run's (CommandButtonBase).
            If topic = "" AndAlso TypeOf _command Is CommandButtonBase Then
                topic = DirectCast(_command, CommandButtonBase).HelpKeyword
            End If
            HelpService.HandleHelpRequested(_host, topic, hlpevent)
        End If
    End Sub

End Class
