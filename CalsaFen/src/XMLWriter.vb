''' <summary>
''' Writes the project structure as an XML documentation file and can then launch a user-chosen
''' program on it. FindCommand builds an XmlOutputOptions with a resolved output path only when
''' generate-on-build is on. ExecuteCommand takes the encoding and public-only settings from
''' XmlSettings and passes them to BeginExport. PrepareCommand, after the base step, starts the
''' configured executable with the file name as a quoted argument if the file exists.
''' XmlOutputOptions supplies the options control and title.
''' </summary>
Friend NotInheritable Class XmlDocumentationGenerator
    Inherits ProjectStructureXmlWriter

    Friend Function GetOutputPath(ByVal options As XmlSettings) As String
        Dim outputFile As String
        outputFile = ResolveOutputPath(options.Location, "xml")
        Return outputFile
    End Function

    Protected Overrides Sub ExecuteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef isErrorOrCancel As Boolean)
        Dim xmlOptions As XmlOutputOptions = command
        Dim o As XmlSettings = operation

        ' An empty setting falls back to Encoding.Default. Otherwise the stored WebName, such as
        ' "utf-8", is looked up by GetEncoding, which throws for a name it does not know.
        Dim textEncoding As System.Text.Encoding = System.Text.Encoding.Default
        If o.Encoding <> "" Then textEncoding = System.Text.Encoding.GetEncoding(o.Encoding)

        ' An empty folder is passed here, where the HTML generator passes the output folder or its
        ' subfolder.
        BeginExport("", o.OnlyPublicDeclarations, textEncoding, xmlOptions.OutputFileName, xmlOptions.Kind, isErrorOrCancel)
    End Sub

    Protected Overrides Sub PrepareCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        Dim xmlOptions As XmlOutputOptions = command
        Dim o As XmlSettings = operation
        ' The file name is read before the base step so the existence check uses the same path the
        ' export wrote.
        Dim filename As String = xmlOptions.OutputFileName

        MyBase.PrepareCommand(operation, command)
        If FileHelper.FileExists(Host, filename, Definitions.FileOptions.Silent) Then
            ' Launch the executable
            Dim ExeFilepath As String = o.ExecFilePath
            ' With no executable configured, nothing is launched.
            If ExeFilepath <> "" Then
                ' Quoting keeps a path with spaces as one argument: "C:\Out\my doc.xml" is passed
                ' as a leading space followed by the quoted path.
                FileHelper.StartProcess(Host, ExeFilepath, "", " """ & filename & """", ProcessWindowStyle.Maximized, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
            End If
        End If
    End Sub

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)
        settings.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        settings.Kinds = ScopeFlags.Scope1 Or ScopeFlags.Scope2 Or ScopeFlags.Scope4
        settings.Pattern = "XMLGenerationDocumentation"
        settings.Index = 114
        settings.MatchMode = SearchOptions.Option1
        settings.Includes = AddInSupport.CommandFlags2.Project Or AddInSupport.CommandFlags2.ProjectItems
        ' Unlike the HTML command, no project kind is excluded.
        settings.Excludes = AddInSupport.CommandFlags2.None
        settings.Replacement = Host.GetString("TextCommandXMLGenerationDocumentation")
    End Sub

    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand
        Return New XmlOutputOptions(Me)
    End Function

    Protected Overrides Function ResolveElement() As ContextualOperation
        Return New XmlSettings(Me, Definitions.ResourceProvider.Default)
    End Function

    ''' <summary>
    ''' The result is Nothing unless generate-on-build is on and the location resolves to a
    ''' non-empty path.
    ''' </summary>
    Protected Overrides Function FindCommand(ByVal operation As ContextualOperation) As CodeCommand
        Dim writer As XmlOutputOptions
        Dim xmlOptions As XmlSettings = operation
        Dim outputFile As String = ""
        If xmlOptions.GenerateOnBuild Then
            outputFile = GetOutputPath(xmlOptions)
            If outputFile <> "" Then
                writer = New XmlOutputOptions(Me)
                writer.OutputFileName = outputFile
            End If
        End If
        Return writer
    End Function

End Class

''' <summary>
''' Output-option command for the XML generator, supplying its options control and the localized
''' output-file title.
''' </summary>
Friend Class XmlOutputOptions
    Inherits GeneratorOptionsBase

    Friend Sub New(ByVal writer As XmlDocumentationGenerator)
        MyBase.New(writer)
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New XmlOptionsControl
    End Function

    Protected Overrides ReadOnly Property Title() As String
        Get
            Return Me.Host.GetString("TextOutputFile")
        End Get
    End Property

End Class
