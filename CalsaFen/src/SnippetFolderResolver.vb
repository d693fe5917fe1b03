''' <summary>
''' The languages that have code snippet folders, and the root folder of each in the code
''' templates tree (a snippet's folder is that root followed by its categories).
''' </summary>
Friend NotInheritable Class SnippetFolderResolver

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Visual Basic, C# and XML, the languages whose snippets the IDE indexes.
    ''' </summary>
    Friend Shared Function SupportedLanguages() As List(Of ExecutionFlags)
        Return New List(Of ExecutionFlags)(New ExecutionFlags() {ExecutionFlags.Option2, ExecutionFlags.Option4, ExecutionFlags.Option1024})
    End Function

    ''' <summary>
    ''' The root folder of a language: its display name, e.g. "C#".
    ''' </summary>
    Friend Shared Function GetDefaultFolder(ByVal host As AddInHost, ByVal language As ExecutionFlags) As String
        Return LanguageNameMap.GetDisplayName(host, language, AddInSupport.DisplayScope.Default)
    End Function

End Class
