''' <summary>
''' Open folder on disk
''' </summary>
''' <remarks></remarks>
Friend Class OpenFolderOnDiskCommand
    Inherits CommandBase

    ''' <summary>
    ''' The caller supplies the flag set deciding where the command is offered. The code-window flag
    ''' is passed separately as a fixed second set.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal flags As AddInSupport.CommandFlags2)
        MyBase.New(host, "OpenFolderOnDisk", 117, flags, AddInSupport.CommandFlags2.CodeWindow, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.Default)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Dim result As Boolean = False
        ' OpenFolder is passed to FolderBrowser.ForEachSelectedItem as the callback. Whatever that
        ' helper returns becomes the command's result.
        result = FolderBrowser.ForEachSelectedItem(Me.Host(), New FolderBrowser.SelectedItemCallback(AddressOf OpenFolder))
        Return result
    End Function

    Private Function OpenFolder(ByVal item As ProjectItemWrapper, ByVal items As List(Of ProjectItemWrapper), ByVal path As String) As Boolean
        Dim result As Boolean = False
        ' An empty path opens nothing and reports False. Otherwise Explorer is asked to select the
        ' file at that path, not just open its folder.
        If path <> "" Then
            result = FileHelper.OpenInExplorer(Me.Host(), path, AddInSupport.LinkTarget.SelectFile)
        End If
        Return result
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host().GetString("TextCommandOpenFolderOnDisk")
        End Get
    End Property

End Class
