''' <summary>
''' Opens the build output folder of each selected project in Explorer. Execute gets the selected
''' projects and calls OpenOutputFolder for each in turn, stopping at the first one that fails. The
''' returned result is therefore the outcome for the last project tried. It is False when the
''' selection is Nothing or empty, or when an exception occurs; exceptions are shown through the
''' host rather than thrown. OpenOutputFolder asks the project for its output directory. An empty
''' directory produces a folder-not-found message with an empty quoted name instead of opening
''' anything.
''' </summary>
Friend Class OpenBuildOutputFolderCommand
    Inherits CommandBase

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "OpenBuildOutputFolder", 150, AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project Or AddInSupport.CommandFlags2.WebSite Or AddInSupport.CommandFlags2.SolutionFolder, AddInSupport.CommandFlags2.None, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.Default)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Dim result As Boolean = False
        Try
            Dim projects As List(Of ProjectInfo) = FolderBrowser.GetSelectedProjects(Me.Host())
            If projects IsNot Nothing Then
                For Each project As ProjectInfo In projects
                    result = OpenOutputFolder(project)
                    If Not result Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Me.Host().ShowException(ex, "")
        End Try
        Return result
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host().GetString("TextCommandOpenBuildOutputFolder")
        End Get
    End Property

    Private Function OpenOutputFolder(ByVal project As ProjectInfo) As Boolean
        Dim result As Boolean = False
        Dim folder As String = project.GetOutputDirectory()
        If folder <> "" Then
            result = FileHelper.OpenInExplorer(Me.Host(), folder, AddInSupport.LinkTarget.OpenFolder)
        Else
            Me.Host().ShowMessage(Me.Host().GetString("MsgFolderNotFound", New String() {""""""}), MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
        Return result
    End Function

End Class
