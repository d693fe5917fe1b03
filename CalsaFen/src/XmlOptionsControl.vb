Imports System.Drawing

''' <summary>
''' Page shown before XML documentation is generated: the file to write.
''' </summary>
Friend Class XmlOptionsControl
    Inherits UserControl
    Implements ICommandHost

    ''' <summary>
    ''' Connect sets this field; Apply and Caption read it, so both need Connect to have run first.
    ''' </summary>
    Private _host As AddInHost
    Private _fileLabel As Label
    Private _fileTextBox As TextBox
    Private _browseButton As Button

    ''' <summary>
    ''' The text box is anchored left and right, so it stretches with the control's width. The
    ''' button is anchored right, so it stays beside the text box: 8 + 300 = 308, and the button
    ''' runs from 316 to 348, inside the width of 360.
    ''' </summary>
    Public Sub New()
        _fileLabel = New Label()
        _fileLabel.AutoSize = True
        _fileLabel.Location = New Point(8, 12)
        _fileTextBox = New TextBox()
        _fileTextBox.Location = New Point(8, 32)
        _fileTextBox.Width = 300
        _fileTextBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        _browseButton = New Button()
        _browseButton.Text = "..."
        _browseButton.Width = 32
        _browseButton.Location = New Point(316, 31)
        _browseButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        AddHandler _browseButton.Click, AddressOf BrowseButton_Click
        Me.Size = New Size(360, 70)
        Me.Controls.Add(_fileLabel)
        Me.Controls.Add(_fileTextBox)
        Me.Controls.Add(_browseButton)
    End Sub

    ''' <summary>
    ''' Filter of the file dialog of the Browse button.
    ''' </summary>
    Protected Overridable ReadOnly Property FileFilter() As String
        Get
            ' Pairs of description and pattern separated by "|", the format SaveFileDialog.Filter
            ' takes; a subclass can override it for another file type.
            Return "XML (*.xml)|*.xml"
        End Get
    End Property

    ''' <summary>
    ''' The command must be a GeneratorOptionsBase, or the CType below throws an
    ''' InvalidCastException.
    ''' </summary>
    Private Sub Connect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Connect
        _host = operation.Host()
        _fileLabel.Text = _host.GetString("TextOutputFile")
        _fileTextBox.Text = CType(command, GeneratorOptionsBase).OutputFileName
        ' Without a file yet, the one the options' location gives (beside the solution by default).
        If _fileTextBox.Text = "" Then _fileTextBox.Text = DefaultFileName(operation, page)
    End Sub

    ''' <summary>
    ''' Works only with an XmlDocumentationGenerator and an XmlSettings page, since any other types
    ''' make the CType casts throw; a subclass overrides it for other generators.
    ''' </summary>
    Protected Overridable Function DefaultFileName(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase) As String
        Return CType(operation, XmlDocumentationGenerator).GetOutputPath(CType(page, XmlSettings))
    End Function

    ''' <summary>
    ''' Connect only fills controls, so there is nothing to undo here.
    ''' </summary>
    Private Sub Disconnect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Disconnect
    End Sub

    ''' <summary>
    ''' An empty file name is refused.
    ''' </summary>
    Private Sub Apply(ByVal command As CodeCommand, ByRef cancel As Boolean, ByRef errorMessage As String) Implements ICommandHost.Apply
        ' Trim makes a name of only spaces count as empty, so "   " is refused too. On refusal
        ' OutputFileName keeps its old value.
        If _fileTextBox.Text.Trim() = "" Then
            cancel = True
            errorMessage = _host.GetString("MsgFilenameMandatory")
            Return
        End If
        ' The stored name is trimmed, so " out.xml " is saved as "out.xml".
        CType(command, GeneratorOptionsBase).OutputFileName = _fileTextBox.Text.Trim()
    End Sub

    Private Sub Release() Implements ICommandHost.Release
    End Sub

    ''' <summary>
    ''' Uses the same resource string as the label that Connect sets.
    ''' </summary>
    Private ReadOnly Property Caption() As String Implements ICommandHost.Caption
        Get
            Return _host.GetString("TextOutputFile")
        End Get
    End Property

    Private ReadOnly Property Icon() As Image Implements ICommandHost.Icon
        Get
            ' No icon is supplied.
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property HelpKeyword() As String Implements ICommandHost.HelpKeyword
        Get
            ' No help keyword is supplied.
            Return ""
        End Get
    End Property

    Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Using disposes the dialog on every path, Cancel included.
        Using dialog As New SaveFileDialog()
            dialog.Filter = FileFilter
            ' Opens the dialog at the current path. A Cancel leaves the text box as it was.
            dialog.FileName = _fileTextBox.Text
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                _fileTextBox.Text = dialog.FileName
            End If
        End Using
    End Sub

End Class
