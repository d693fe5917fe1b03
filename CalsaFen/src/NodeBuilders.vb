Imports System.Windows.Forms

''' <summary>
''' Base of the builders of the solution and project nodes that group results by configuration
''' and platform. Activating such a node selects its solution or project in Solution Explorer,
''' then a result node hands its names to the command.
''' </summary>
Friend MustInherit Class GroupNodeBuilder
    Inherits INodeBuilder

    ''' <summary>
    ''' Nothing for the builders that pass Nothing to this constructor, and Project then returns
    ''' Nothing as well.
    ''' </summary>
    Private ReadOnly _project As ProjectInfo
    ''' <summary>
    ''' Read once here from UniqueName rather than on each Execute. Stays Nothing when no project is
    ''' given.
    ''' </summary>
    Private ReadOnly _projectName As String

    Protected Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host)
        _project = project
        If project IsNot Nothing Then _projectName = project.UniqueName()
    End Sub

    Protected ReadOnly Property Project() As ProjectInfo
        Get
            Return _project
        End Get
    End Property

    ''' <summary>
    ''' The wait cursor covers both the selection and the processor call, and is then set back to
    ''' the default. Because this is NotOverridable, subclasses change only the processor call,
    ''' through InvokeProcessor.
    ''' </summary>
    Protected NotOverridable Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean
        Cursor.Current = Cursors.WaitCursor
        ' VB string comparison treats Nothing as equal to "", so a builder made without a project,
        ' whose _projectName is Nothing, takes the solution branch. A project whose UniqueName is
        ' empty also takes that branch.
        If _projectName <> "" Then
            result = Me.Host.SelectInSolutionExplorer(_projectName, "", Definitions.ReferenceMessageKind.Project, AddInSupport.ExpandMode.Default)
        Else
            result = Me.Host.SelectInSolutionExplorer("", "", Definitions.ReferenceMessageKind.Solution, AddInSupport.ExpandMode.Default)
        End If
        ' The processor runs only after the selection succeeds. With a Nothing processor the node
        ' only selects, and it still reports the selection result.
        If result AndAlso processor IsNot Nothing Then
            InvokeProcessor(processor, context, command, text, arguments)
        End If
        Cursor.Current = Cursors.Default
        ' The value returned is the selection result. The processor call does not change it.
        Return result
    End Function

    ''' <summary>
    ''' Execute calls this only after a successful selection and with a processor that is not
    ''' Nothing, so overrides need no null check. Each override passes its own stored names to one
    ''' processor entry point.
    ''' </summary>
    Protected MustOverride Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)

End Class

''' <summary>The solution node.</summary>
Friend Class SolutionNodeBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost)
        ' No project is given, so Execute selects the solution itself.
        MyBase.New(host, Nothing)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Forwards the arguments unchanged and adds no name of its own.
        processor.InvokeExecute(context, command, text, arguments)
    End Sub
End Class

''' <summary>The solution's build configurations node.</summary>
Friend Class ReferencesNodeBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, Nothing)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Takes the same arguments as SolutionNodeBuilder but goes through InvokePreExecute.
        processor.InvokePreExecute(context, command, text, arguments)
    End Sub
End Class

''' <summary>One build configuration of the solution.</summary>
Friend Class SearchNodeBuilder
    Inherits GroupNodeBuilder

    Private ReadOnly _configurationName As String

    Friend Sub New(ByVal host As AddInHost, ByVal configurationName As String)
        ' The base gets no project, so activating this node selects the solution, not a project.
        MyBase.New(host, Nothing)
        _configurationName = configurationName
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' The stored configuration name is passed as an extra text between text and arguments.
        processor.InvokeExecuteWithText(context, command, text, _configurationName, arguments)
    End Sub
End Class

''' <summary>The solution's platforms node.</summary>
Friend Class ProjectsNodeBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, Nothing)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Takes the same arguments as SolutionNodeBuilder but goes through InvokePostExecute.
        processor.InvokePostExecute(context, command, text, arguments)
    End Sub
End Class

''' <summary>One platform of the solution.</summary>
Friend Class FilteredNodeBuilder
    Inherits GroupNodeBuilder

    Private ReadOnly _platformName As String

    Friend Sub New(ByVal host As AddInHost, ByVal platformName As String)
        ' As with the configuration node, no project is passed, so Execute selects the solution.
        MyBase.New(host, Nothing)
        _platformName = platformName
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' The stored platform name goes to InvokeExecuteWithArg, while SearchNodeBuilder passes
        ' its name to InvokeExecuteWithText.
        processor.InvokeExecuteWithArg(context, command, text, _platformName, arguments)
    End Sub
End Class

''' <summary>A project's configuration names node.</summary>
Friend Class ProjectFolderBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        ' Passing the project makes Execute select that project by its unique name rather than the
        ' solution.
        MyBase.New(host, project)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' The project itself, read through Project, is handed to the processor.
        processor.InvokeExecuteWithItem(context, command, text, Me.Project, arguments)
    End Sub
End Class

''' <summary>One configuration name of a project.</summary>
Friend Class NamedProjectBuilder
    Inherits GroupNodeBuilder

    Private ReadOnly _configurationName As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal configurationName As String)
        MyBase.New(host, project)
        _configurationName = configurationName
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Both the project and the stored configuration name go to the processor.
        processor.InvokeExecuteWithItemArg(context, command, text, Me.Project, _configurationName, arguments)
    End Sub
End Class

''' <summary>A project's platform names node.</summary>
Friend Class ProjectFilesBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host, project)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Passes only the project, as ProjectFolderBuilder does, but through InvokeQueryItem.
        processor.InvokeQueryItem(context, command, text, Me.Project, arguments)
    End Sub
End Class

''' <summary>One platform name of a project.</summary>
Friend Class ProjectNamedBuilder
    Inherits GroupNodeBuilder

    Private ReadOnly _platformName As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal platformName As String)
        MyBase.New(host, project)
        _platformName = platformName
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Passes the project and the stored platform name through InvokePostExecuteWithItemArg.
        processor.InvokePostExecuteWithItemArg(context, command, text, Me.Project, _platformName, arguments)
    End Sub
End Class

''' <summary>A project's build configurations node.</summary>
Friend Class ProjectRootBuilder
    Inherits GroupNodeBuilder

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host, project)
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' Passes only the project, through InvokePostExecuteWithItem.
        processor.InvokePostExecuteWithItem(context, command, text, Me.Project, arguments)
    End Sub
End Class

''' <summary>One configuration and platform pair of a project.</summary>
Friend Class ProjectPairBuilder
    Inherits GroupNodeBuilder

    Private ReadOnly _configurationName As String
    Private ReadOnly _platformName As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal configurationName As String, ByVal platformName As String)
        MyBase.New(host, project)
        ' Both names are kept so the processor gets the full pair. Activating the node still
        ' selects the project, not a single configuration.
        _configurationName = configurationName
        _platformName = platformName
    End Sub

    Protected Overrides Sub InvokeProcessor(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object)
        ' The configuration name comes before the platform name, in the same order as the
        ' constructor's parameters. Swapping them would put each name in the other's place.
        processor.InvokeExecuteWithItemTexts(context, command, text, Me.Project, _configurationName, _platformName, arguments)
    End Sub
End Class
