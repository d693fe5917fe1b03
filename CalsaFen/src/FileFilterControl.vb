Imports System.Xml

''' <summary>
''' The file part of the import and export dialog: the XML file and its Browse button. On import,
''' the items of the chosen file are put in the dialog's list; on export, the file is where the
''' checked items go.
''' </summary>
Friend Class FileFilterControl
    Inherits UserControl
    Implements ICommandRunner

    Private _host As AddInHost
    Private _flags As ExecutionFlags
    Private _context As CommandContext
    Private _collectionName As String
    Private _factory As CollectionEditorControl.NodeItemFactory
    Private _fileLabel As Label
    Private _fileTextBox As TextBox
    Private _browseButton As Button

    Public Sub New()
        _fileLabel = New Label()
        _fileLabel.AutoSize = True
        _fileLabel.Location = New Point(0, 6)
        _fileTextBox = New TextBox()
        _fileTextBox.Location = New Point(60, 3)
        _fileTextBox.Width = 300
        _fileTextBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        _browseButton = New Button()
        _browseButton.Text = "..."
        _browseButton.Width = 32
        _browseButton.Location = New Point(370, 2)
        _browseButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        AddHandler _browseButton.Click, AddressOf BrowseButton_Click
        Me.Size = New Size(410, 28)
        Me.Controls.Add(_fileLabel)
        Me.Controls.Add(_fileTextBox)
        Me.Controls.Add(_browseButton)
    End Sub

    ''' <summary>
    ''' text is the name of the collection element in the file. Without a factory the control
    ''' chooses a file to write (export); with one it reads the chosen file (import).
    ''' </summary>
    Friend Sub Run(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal context As CommandContext, ByVal scope As AddInSupport.CommandScope, ByVal text As String, ByVal factory As CollectionEditorControl.NodeItemFactory) Implements ICommandRunner.Run
        _host = host
        _flags = flags
        _context = context
        _collectionName = text
        _factory = factory
        SetCaptions()
    End Sub

    ''' <summary>
    ''' The chosen file.
    ''' </summary>
    Private Function GetFileName() As String Implements ICommandRunner.GetFileName
        Return _fileTextBox.Text
    End Function

    Friend Sub SetCaptions()
        If _host IsNot Nothing Then
            _fileLabel.Text = _host.GetString("TextFile")
        End If
    End Sub

    Friend Sub ClearFileName()
        _fileTextBox.Text = ""
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim filter As String = "XML (*.xml)|*.xml|" & _host.GetString("TextAllFiles") & " (*.*)|*.*"
        Dim dialog As FileDialog
        If _factory Is Nothing Then
            dialog = New SaveFileDialog()
            dialog.FileName = _collectionName & ".xml"
        Else
            dialog = New OpenFileDialog()
        End If
        Using dialog
            dialog.Filter = filter
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If
            _fileTextBox.Text = dialog.FileName
        End Using
        If _factory IsNot Nothing Then
            Try
                LoadItems(_fileTextBox.Text)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                _host.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts the items of the collection element of the file in the list.
    ''' </summary>
    Private Sub LoadItems(ByVal fileName As String)
        Dim document As New XmlDocument()
        document.XmlResolver = Nothing
        document.Load(fileName)
        Dim items As New List(Of IExportable)
        FilterHelper.LoadChildItems(_host, _flags, document, items, _collectionName, _factory)
        _context.ClearItems()
        For Each item As IExportable In items
            _context.AddItem(item, Nothing, -1, AddInSupport.ItemHandle.il_AtBottom, Definitions.ItemOrigin.Loaded, Definitions.ItemSelection.None)
        Next
        _context.EndLoading()
    End Sub

End Class
