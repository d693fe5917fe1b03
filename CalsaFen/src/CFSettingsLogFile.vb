Imports System.IO

''' <summary>
''' Shows the options file read-only, with its path as the title.
''' </summary>
Friend Class CFSettingsLogFile
    Inherits Form

    Private _contentTextBox As TextBox

    Public Sub New()
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(640, 480)
        _contentTextBox = New TextBox()
        _contentTextBox.Multiline = True
        _contentTextBox.ReadOnly = True
        _contentTextBox.ScrollBars = ScrollBars.Both
        ' No wrapping and a monospace font keep each line of the file on one row with its columns
        ' aligned.
        _contentTextBox.WordWrap = False
        _contentTextBox.Dock = DockStyle.Fill
        _contentTextBox.Font = New Font(FontFamily.GenericMonospace, 9)
        Me.Controls.Add(_contentTextBox)
    End Sub

    ''' <summary>
    ''' Takes its title and content from host's options file path, then shows modally with host as
    ''' the owner window. When no file exists at that path, the dialog still opens, with an empty
    ''' box.
    ''' </summary>
    Friend Overloads Function ShowDialog(ByVal host As AddInHost) As DialogResult
        Dim filePath As String = host.OptionsManager.FilePath
        Me.Text = filePath
        If File.Exists(filePath) Then
            _contentTextBox.Text = File.ReadAllText(filePath)
        End If
        Return MyBase.ShowDialog(host)
    End Function

End Class
