' Produces HTML documentation by exporting the project structure to a temporary XML file and
' transforming it with a user-chosen XSL stylesheet. ExecuteCommand checks the XSL and output
' paths, stores them in m_xslPath, m_outputPath and m_currentXmlPath, and starts the export.
' PrepareCommand reads those same fields to run the transform, delete the temporary XML and, in
' normal run mode, open the result, so it depends on ExecuteCommand having set them.
' CompleteCommand deletes the temporary file again if it still exists. FindCommand returns an
' options command only when generate-on-build is on.
Imports System.IO
Imports System.Xml.Xsl

Friend NotInheritable Class HtmlDocumentationGenerator
    Inherits ProjectStructureXmlWriter

    ''' <summary>
    ''' Empty until ExecuteCommand assigns it; CompleteCommand tests for empty before touching the
    ''' file system.
    ''' </summary>
    Private m_currentXmlPath As String
    Private m_outputPath As String
    Private m_xslPath As String

    ''' <summary>
    ''' Resolves the configured location with the "htm" extension; the XML generator uses "xml"
    ''' through the same helper.
    ''' </summary>
    Friend Function GetOutputFileName(ByVal options As HtmlSettings) As String
        Return ResolveOutputPath(options.Location, "htm")
    End Function

    ''' <summary>
    ''' The implicit conversions expect an HtmlOutputOptions command and HtmlSettings operation, as
    ''' CreateCommand, FindCommand and ResolveElement supply. Each failed check sets isErrorOrCancel
    ''' and returns before any export starts.
    ''' </summary>
    Protected Overrides Sub ExecuteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef isErrorOrCancel As Boolean)
        Dim htmlOptions As HtmlOutputOptions = command
        Dim o As HtmlSettings = operation

        m_xslPath = GetXslFilePath(o)
        ' An empty result from GetXslFilePath means no stylesheet is configured.
        If m_xslPath = "" Then
            Host.ShowMessage(Host.GetString("MsgXSLFileNotSet"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            isErrorOrCancel = True
            Exit Sub
        End If

        ' The ShowMessage option reports a missing file itself, so this branch only flags the
        ' failure.
        If Not FileHelper.FileExists(Host, m_xslPath, Definitions.FileOptions.ShowMessage) Then
            isErrorOrCancel = True
            Exit Sub
        End If

        ' m_outputPath is the final transform output. The exported XML itself goes to the temporary
        ' file below.
        m_outputPath = htmlOptions.OutputFileName

        If Not FileHelper.CanWriteFile(Host, m_outputPath, Definitions.ErrorPolicy.ShowMessage) Then
            isErrorOrCancel = True
            Exit Sub
        End If

        m_currentXmlPath = GetTempXMLFilePath(m_outputPath)

        Dim folder As String
        Dim subfolder As String
        ' The public-only choice comes from the XML settings page, so both generators share that
        ' one option.
        Dim xmlSettings As XmlSettings = Host.OptionsManager.GetPage(Of XmlSettings)()
        folder = FileHelper.GetFolder(m_outputPath)
        subfolder = o.DestinationSubfolder
        ' With subfolder "img", the export folder becomes the output file's folder plus "img";
        ' CreateDirectory does nothing if it already exists.
        If subfolder <> "" Then
            folder = Path.Combine(folder, subfolder)
            Directory.CreateDirectory(folder) ' Make sure that the folder exists
        End If

        ' HTML export always writes UTF-8; XmlSettings.Encoding applies only to the XML generator.
        BeginExport(folder, xmlSettings.OnlyPublicDeclarations, System.Text.Encoding.UTF8, m_currentXmlPath, htmlOptions.Kind, isErrorOrCancel)

        Dim outputFile As String = GetImageFileName(0)
        SaveImage(outputFile, 4)
    End Sub

    Protected Overrides Sub PrepareCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        Dim xslt As New XslCompiledTransform()
        MyBase.PrepareCommand(operation, command)
        If FileHelper.FileExists(Host, m_currentXmlPath, Definitions.FileOptions.Silent) Then
            Try
                xslt.Load(Me.m_xslPath)
                xslt.Transform(m_currentXmlPath, m_outputPath)
            Catch ex As Exception
                ' Fatal exceptions propagate; any other is shown and execution carries on, so the
                ' temporary XML is still deleted below.
                If FilterHelper.IsFatalException(ex) Then Throw
                Host.ShowException(ex, "")
            End Try
            ' Deletion runs whether or not the transform succeeded.
            FileHelper.DeleteFile(Me.m_currentXmlPath)

            ' Open the output file
            If Host.RunMode = Definitions.CommandDefinition.Normal Then
                If FileHelper.FileExists(Host, m_outputPath, Definitions.FileOptions.Silent) Then
                    FileHelper.StartProcess(Host, m_outputPath, "open", "", ProcessWindowStyle.Maximized, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)
        settings.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        settings.Kinds = ScopeFlags.Scope1 Or ScopeFlags.Scope2 Or ScopeFlags.Scope4
        settings.Pattern = "HTMLDocumentationGeneration"
        settings.Index = 113
        settings.MatchMode = SearchOptions.Option1
        settings.Includes = AddInSupport.CommandFlags2.Project Or AddInSupport.CommandFlags2.ProjectItems
        settings.Excludes = AddInSupport.CommandFlags2.WebSite
        settings.Replacement = Host.GetString("TextCommandHTMLDocumentationGeneration")
    End Sub

    Protected Overrides Sub CompleteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        MyBase.CompleteCommand(operation, command)

        ' Covers runs where PrepareCommand did not delete the temporary file.
        If m_currentXmlPath <> "" AndAlso FileHelper.FileExists(Host, m_currentXmlPath, Definitions.FileOptions.Silent) Then
            FileHelper.DeleteFile(m_currentXmlPath)
        End If
    End Sub

    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand
        Return New HtmlOutputOptions(Me)
    End Function

    Protected Overrides Function FindCommand(ByVal operation As ContextualOperation) As CodeCommand
        ' Returns Nothing unless generate-on-build is on and the configured location resolves to a
        ' non-empty path.
        Dim htmlOptions As HtmlSettings = operation
        Dim outputOptions As HtmlOutputOptions
        Dim outputPath As String
        If htmlOptions.GenerateOnBuild Then
            outputPath = GetOutputFileName(htmlOptions)
            If outputPath <> "" Then
                outputOptions = New HtmlOutputOptions(Me)
                outputOptions.OutputFileName = outputPath
            End If
        End If
        Return outputOptions
    End Function

    Protected Overrides Function ResolveElement() As ContextualOperation
        Return New HtmlSettings(Me, Definitions.ResourceProvider.Default)
    End Function

    ''' <summary>
    ''' A name with no backslash is joined to Host.SettingsFolder: "doc.xsl" becomes the settings
    ''' folder plus "doc.xsl", while "sub\doc.xsl" is returned as given. Empty input stays empty.
    ''' </summary>
    Private Function GetXslFilePath(ByVal options As HtmlSettings) As String
        Dim filePath As String = ""
        filePath = options.XslFilePath

        If filePath = "" Then Return ""
        If filePath.Contains("\") Then Return filePath

        ' Get the folder for xsl file
        Dim progFolder As String
        progFolder = Host.SettingsFolder
        If progFolder <> "" Then filePath = Path.Combine(progFolder, filePath)

        Return filePath
    End Function

    Private Function GetTempXMLFilePath(ByVal fileName As String) As String
        ' The name is fixed, so every run writes and deletes the same file in the temp folder.
        Return Path.Combine(Path.GetTempPath, "MZTemp.xml")
    End Function

End Class

''' <summary>
''' Output-option command for the HTML generator, supplying its options control and the localized
''' output-file title.
''' </summary>
Friend Class HtmlOutputOptions
    Inherits GeneratorOptionsBase

    Friend Sub New(ByVal writer As HtmlDocumentationGenerator)
        MyBase.New(writer)
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New HtmlOptionsControl
    End Function

    Protected Overrides ReadOnly Property Title() As String
        Get
            Return Me.Host.GetString("TextOutputFile")
        End Get
    End Property

End Class
