' Lets the user choose whether code templates are imported from a file through the FileFilter
' control or from the snippet index files installed with the IDE. Run stores the host and command
' arguments, passes them to FileFilter, then sets the captions. Checking the Visual Studio option
' disables the file controls, clears the list and reads three index files. Their SnippetDir and
' SnippetSubDir entries are walked recursively, and each .snippet file becomes a SnippetItem added
' to optionsForm. An exception in one snippet file is reported on its own, while an exception
' anywhere else in an index abandons the rest of that index.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports System.Xml
Imports System.Windows.Forms

Partial Friend Class CodeTemplateKindControl
    Inherits System.Windows.Forms.UserControl
    Implements ICommandRunner

    ''' <summary>
    ''' These fields stay Nothing until Run is called. The radio handlers test optionsForm so that
    ''' the CheckedChanged raised when InitializeComponent checks CalsaFenRadioButton does nothing.
    ''' </summary>
    Private applicationObject As AddInHost
    Private optionsForm As CommandContext
    Private commandScope As AddInSupport.CommandScope
    Private parameterText As String
    Private nodeItemFactory As CollectionEditorControl.NodeItemFactory

    ''' <summary>
    ''' Create an instance
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The arguments go to FileFilter unchanged before optionsForm is assigned, so the radio
    ''' handlers stay inert until that call returns; LoadData needs applicationObject, which is set
    ''' first.
    ''' </summary>
    Private Sub Run(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal context As CommandContext, ByVal scope As AddInSupport.CommandScope, ByVal text As String, ByVal factory As CollectionEditorControl.NodeItemFactory) Implements ICommandRunner.Run
        Me.applicationObject = host
        FileFilter.Run(host, flags, context, scope, text, factory)
        optionsForm = context
        commandScope = scope
        parameterText = text
        nodeItemFactory = factory
        LoadData()
    End Sub

    Private Function GetFileName() As String Implements ICommandRunner.GetFileName
        Return ""
    End Function

    Private Sub CalsaFenRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CalsaFenRadioButton.CheckedChanged
        Try
            ' Both handlers call ClearItems, so switching source empties the list before the other
            ' source is used.
            If CalsaFenRadioButton.Checked AndAlso optionsForm IsNot Nothing Then
                applicationObject.ThemeManager.SetControlsEnabled(FileFilter.Controls, True)
                optionsForm.ClearItems()
            End If
        Catch ex As Exception
            applicationObject.ShowException(ex, "")
        End Try
    End Sub


    Private Sub LoadData()
        KindGroupBox.Text = applicationObject.GetString("TextCodeTemplateKindToImport")
        FileFilter.SetCaptions()
        FormLayout.SetCaption(CalsaFenRadioButton, applicationObject.GetString("TextCodeTemplateKindCalsaFen"))
        FormLayout.SetCaption(VisualStudioRadioButton, applicationObject.GetString("TextCodeTemplateKindVisualStudio"))
    End Sub


    Private Sub VisualStudioRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VisualStudioRadioButton.CheckedChanged
        Try
            If VisualStudioRadioButton.Checked AndAlso optionsForm IsNot Nothing Then
                applicationObject.ThemeManager.SetControlsEnabled(FileFilter.Controls, False)
                ' The file name is cleared along with the items, so the list is left holding only
                ' the installed snippets loaded next.
                FileFilter.ClearFileName()
                optionsForm.ClearItems()
                Try
                    ' The wait cursor is put back in the Finally block even when loading throws.
                    Cursor.Current = Cursors.WaitCursor
                    LoadVisualStudioCodeTemplates()
                Finally
                    Cursor.Current = Cursors.Default
                End Try
            End If
        Catch ex As Exception
            applicationObject.ShowException(ex, "")
        End Try
    End Sub


    Private Sub LoadVisualStudioCodeTemplates()
        Dim installRoot As String = applicationObject.Ide.ProductDirectory()
        ' With no install root, nothing is loaded and optionsForm.EndLoading() is not called.
        If installRoot = "" Then
            Exit Sub
        Else
            ' The separated root is reused later as the replacement for %InstallRoot% inside
            ' DirPath values.
            installRoot = FileHelper.AddDirectorySeparator(installRoot)
        End If
        ' If LocaleId is 1033, the VB index is read from the root's
        ' VB\Snippets\1033\SnippetIndex.xml; the XML index path does not use the locale at all.
        Dim LCID As String = applicationObject.Ide.LocaleId().ToString

        ' Visual basic snippets
        LoadVisualStudioCodeTemplates(installRoot, LCID, ExecutionFlags.Option2, Path.Combine(installRoot, "VB\Snippets\" & LCID & "\SnippetIndex.xml"), "d:CodeSnippets/d:CodeSnippet")

        ' Visual C# snippets
        LoadVisualStudioCodeTemplates(installRoot, LCID, ExecutionFlags.Option4, Path.Combine(installRoot, "VC#\Snippets\" & LCID & "\SnippetsIndex.xml"), "d:CodeSnippets/d:CodeSnippet")

        ' XML snippets
        LoadVisualStudioCodeTemplates(installRoot, LCID, ExecutionFlags.Option1024, Path.Combine(installRoot, "Xml\SnippetsIndex.xml"), "d:CodeSnippet")

        ' Called once after all three indexes, whether or not any index file existed.
        optionsForm.EndLoading()

    End Sub


    Private Sub LoadVisualStudioCodeTemplates(ByVal installRoot As String, ByVal LCID As String, ByVal fileFilterKind As ExecutionFlags, ByVal filePath As String, ByVal CodeSnippetNodeName As String)

        Try
            ' A missing index file is skipped without a message; the folder resolver gives the
            ' root path that every item from this index records.
            If FileHelper.FileExists(applicationObject, filePath, Definitions.FileOptions.b) Then

                Dim installPath As String = SnippetFolderResolver.GetDefaultFolder(applicationObject, fileFilterKind)

                Dim indexFile As New XmlDocument
                ' With no resolver, Load fetches no external DTDs or entities referenced by the
                ' index.
                indexFile.XmlResolver = Nothing
                indexFile.Load(filePath)

                ' This path has no namespace prefix, so it matches only index elements that are in
                ' no namespace.
                Dim nodes As XmlNodeList = indexFile.SelectNodes("SnippetCollection/Language/SnippetDir")
                If nodes IsNot Nothing Then
                    LoadVisualStudioCodeTemplates(installRoot, LCID, fileFilterKind, installPath, nodes, CodeSnippetNodeName)
                End If
            End If
        Catch ex As Exception
            applicationObject.ShowException(ex, filePath)
        End Try

    End Sub


    Private Sub LoadVisualStudioCodeTemplates(ByVal installRoot As String, ByVal LCID As String, ByVal fileFilterKind As ExecutionFlags, _
                                               ByVal installPath As String, ByVal nodes As XmlNodeList, ByVal codeSnippetNodeName As String)

        Dim subNodes As XmlNodeList
        Dim subDirectory As String, subInstallPath As String
        Dim shortcut As String

        ' Read again at each recursion level; when the registry value is absent, %MyDocs% is
        ' replaced with an empty string.
        Dim myDocuments As String = RegistryHelper.ReadStringValue(applicationObject, RegistryHive.CurrentUser, applicationObject.Ide.RegistryRoot(), "VisualStudioLocation", "")

        For Each Node As XmlNode In nodes

            shortcut = Node.SelectSingleNode("LocalizedName").InnerText
            subDirectory = Node.SelectSingleNode("DirPath").InnerText
            ' The item path grows by one LocalizedName per level, e.g. "Root" plus "Common" gives
            ' "Root\Common", and that result is the base passed to nested SnippetSubDir entries.
            subInstallPath = installPath & "\" & shortcut

            ' Replace globals
            subDirectory = subDirectory.Replace("%LCID%", LCID)
            subDirectory = subDirectory.Replace("%InstallRoot%", installRoot)
            subDirectory = subDirectory.Replace("%MyDocs%", myDocuments)

            ' A folder that does not exist is skipped together with all of its SnippetSubDir
            ' children.
            If FileHelper.FolderExists(applicationObject, subDirectory, Definitions.FileOptions.a) Then

                Dim snippetFiles As FileInfo() = (New DirectoryInfo(subDirectory)).GetFiles("*.snippet")
                If snippetFiles IsNot Nothing Then
                    For Each snippetFile As FileInfo In snippetFiles
                        LoadVisualStudioCodeTemplate(fileFilterKind, subInstallPath, snippetFile.FullName, codeSnippetNodeName)
                    Next
                End If

                ' Sub directory
                subNodes = Node.SelectNodes("SnippetSubDir")
                ' Recursion stops at a SnippetDir that has no SnippetSubDir children, because the
                ' loop then has no nodes.
                LoadVisualStudioCodeTemplates(installRoot, LCID, fileFilterKind, subInstallPath, subNodes, codeSnippetNodeName)

            End If
        Next

    End Sub


    Private Sub LoadVisualStudioCodeTemplate(ByVal fileFilterKind As ExecutionFlags, ByVal installPath As String, ByVal fullName As String, ByVal codeSnippetNodeName As String)

        Try
            Dim snippetFile As New XmlDocument
            snippetFile.XmlResolver = Nothing
            snippetFile.Load(fullName)

            Dim namespaceManager As New XmlNamespaceManager(snippetFile.NameTable)
            ' The "d" prefix used in codeSnippetNodeName and in the paths below resolves only
            ' through this manager; VB and C# files are searched under CodeSnippets, XML files
            ' directly under CodeSnippet.
            namespaceManager.AddNamespace("d", "http://schemas.microsoft.com/VisualStudio/2005/CodeSnippet")

            Dim nodeTitle As XmlNode = snippetFile.SelectSingleNode(codeSnippetNodeName & "/d:Header/d:Title", namespaceManager)
            Dim nodeCode As XmlNode = snippetFile.SelectSingleNode(codeSnippetNodeName & "/d:Snippet/d:Code", namespaceManager)
            Dim nodeShortcut As XmlNode = snippetFile.SelectSingleNode(codeSnippetNodeName & "/d:Header/d:Shortcut", namespaceManager)
            Dim nodeAuthor As XmlNode = snippetFile.SelectSingleNode(codeSnippetNodeName & "/d:Header/d:Author", namespaceManager)

            Dim codeTemplate As New SnippetItem(applicationObject)
            If nodeTitle IsNot Nothing Then
                codeTemplate.Description = nodeTitle.InnerText
            End If
            codeTemplate.Language = fileFilterKind
            ' The item stores the accumulated path built from LocalizedName values, not the folder
            ' the file was read from.
            DirectCast(codeTemplate, IDataItem).SetValue = installPath
            If nodeCode IsNot Nothing Then
                Dim code As String = nodeCode.InnerText
                ' Replace. snippets may have $MyDollarLiteral$ keywords and regex metacharacters would fail
                code = Regex.Replace(code, "\$(?<match>.+?)\$", "$U[${match}]")
                codeTemplate.Text = code
            End If
            If nodeShortcut IsNot Nothing Then
                codeTemplate.ExpansionKeyword = nodeShortcut.InnerText
            End If
            If nodeAuthor IsNot Nothing Then
                codeTemplate.Notes = nodeAuthor.InnerText
            End If
            ' Every snippet that parses is added and selected, even when its title, code, shortcut
            ' or author is missing.
            optionsForm.AddItem(codeTemplate, Nothing, -1, AddInSupport.ItemHandle.b, Definitions.ItemOrigin.Added, Definitions.ItemSelection.Select)

        Catch ex As Exception
            applicationObject.ShowException(ex, fullName)
        End Try

    End Sub

End Class
