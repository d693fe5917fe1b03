Imports EnvDTE

''' <summary>
''' Base of the quality review rules. ReviewQualityCommand runs every selected rule through the
''' same passes (solution, projects, configurations, references, files, designers, controls and
''' code elements); each pass calls a hook that a rule overrides for what it reviews. The other
''' hooks do nothing. A rule reports a violation by adding a result named after the rule to the
''' command's results tree, so the command can find the rule of a result again.
''' </summary>
Friend MustInherit Class ReviewItem

    Private _operation As ReviewQualityCommand
    Private ReadOnly _definition As New RuleBuilder()

    Protected Sub New()
        ConfigureRule(_definition)
    End Sub

#Region "Identity"

    Friend Sub AttachCommand(ByVal command As ReviewQualityCommand)
        _operation = command
    End Sub

    ''' <summary>
    ''' The command that runs the rule and holds its results.
    ''' </summary>
    Friend ReadOnly Property Operation() As ReviewQualityCommand
        Get
            Return _operation
        End Get
    End Property

    Friend ReadOnly Property Host() As AddInHost
        Get
            Return _operation.Host
        End Get
    End Property

    ''' <summary>
    ''' The key under which the rule is registered, selected and stored in the options.
    ''' </summary>
    Friend ReadOnly Property Key() As String
        Get
            Return _definition.Name
        End Get
    End Property

    ''' <summary>
    ''' The name the rule gives its results, which leads from a result back to the rule.
    ''' </summary>
    Friend ReadOnly Property Name() As String
        Get
            Return _definition.Name
        End Get
    End Property

    Friend ReadOnly Property TitleKey() As String
        Get
            Return _definition.TitleKey
        End Get
    End Property

    Friend ReadOnly Property Title() As String
        Get
            Return StringHelpers.RemoveAccelerators(Host.GetString(_definition.TitleKey))
        End Get
    End Property

    ''' <summary>
    ''' The rule's image among the review images; it also orders the rule's options page.
    ''' </summary>
    Friend ReadOnly Property ImageIndex() As Integer
        Get
            Return _definition.ImageIndex
        End Get
    End Property

    ''' <summary>
    ''' The kinds of items the rule reviews (files, designers, code elements...).
    ''' </summary>
    Friend ReadOnly Property Scopes() As ScopeFlags
        Get
            Return _definition.Scope
        End Get
    End Property

    ''' <summary>
    ''' Creates the page that holds the rule's settings.
    ''' </summary>
    Friend Function CreatePage() As SymbolNodeBase
        Return CreateContext()
    End Function

    Protected MustOverride Sub ConfigureRule(ByVal builder As RuleBuilder)

    Protected MustOverride Function CreateContext() As SymbolNodeBase

    ''' <summary>
    ''' True when the rule needs the extended review of method contents.
    ''' </summary>
    Friend Overridable Function UsesExtendedReview(ByVal page As OptionsPageBase) As Boolean
        Return False
    End Function

#End Region

#Region "Run"

    Friend Sub BeginReview(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
        BeginSession(page, cancel)
    End Sub

    Friend Sub EndReview(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
        EndSession(page, cancel)
    End Sub

    Friend Sub Cleanup(ByVal page As SymbolNodeBase)
        CloseSession(page)
    End Sub

    Friend Sub Release()
        EndCheck()
    End Sub

    Friend Sub ReviewProjects(ByVal page As OptionsPageBase, ByVal projects As List(Of ProjectInfo), ByRef cancel As Boolean)
        CheckProjectNames(page, projects, cancel)
    End Sub

    Friend Sub ReviewSolution(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
        CheckSolution(page, cancel)
    End Sub

    Friend Sub ReviewSolutionConfigurations(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
        CheckNames(page, names, cancel)
    End Sub

    Friend Sub ReviewSolutionPlatforms(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
        CheckParentNames(page, names, cancel)
    End Sub

    Friend Sub ReviewProjectReferences(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
        CheckSubjectItems(page, project, references, cancel)
    End Sub

    Friend Sub ReviewProject(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
        CheckProjectItemNames(page, project, references, cancel)
    End Sub

    Friend Sub ReviewProjectConfigurationNames(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
        CheckSubjectNames(page, project, names, cancel)
    End Sub

    Friend Sub ReviewProjectPlatforms(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
        CheckSubjectItems(page, project, names, cancel)
    End Sub

    Friend Sub ReviewProjectConfigurations(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal configurations As List(Of Configuration), ByRef cancel As Boolean)
        CheckConfigurations(page, project, configurations, cancel)
    End Sub

    Friend Sub ReviewReference(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal reference As ReferenceInfo, ByRef cancel As Boolean)
        CheckItemCondition(page, project, reference, cancel)
    End Sub

    ''' <summary>
    ''' A code or designer file (opened in its windows): the file hook, whose rules read the
    ''' document (spelling of message boxes, order of code elements, file names).
    ''' </summary>
    Friend Sub ReviewProjectItem(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
        CheckItemPath(page, item, cancel)
    End Sub

    ''' <summary>
    ''' An item that is not opened: a folder goes to the project item hook (folder rules), a file
    ''' that is not a code file to the file hook.
    ''' </summary>
    Friend Sub ReviewFile(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
        If item.IsFolder Then
            CheckProjectItems(page, item, cancel)
        Else
            CheckItemPath(page, item, cancel)
        End If
    End Sub

    Friend Sub ReviewDesigner(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList, ByRef cancel As Boolean)
        CheckElementFilter(page, item, designer, controls, cancel)
    End Sub

    Friend Sub ReviewComponents(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList, ByRef cancel As Boolean)
        CheckElementAttributes(page, item, designer, controls, cancel)
    End Sub

    Friend Sub ReviewControl(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByRef cancel As Boolean)
        CheckControl(page, item, designer, control, cancel)
    End Sub

    Friend Sub ReviewCodeElement(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parent As CodeModelItem, ByRef cancel As Boolean)
        CheckElement(page, item, element, parent, cancel)
    End Sub

#End Region

#Region "Hooks of the passes"

    Protected Overridable Sub BeginSession(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub EndSession(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CloseSession(ByVal page As SymbolNodeBase)
    End Sub

    Protected Overridable Sub EndCheck()
    End Sub

    Protected Overridable Sub CheckProjectNames(ByVal page As OptionsPageBase, ByVal projects As List(Of ProjectInfo), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckSolution(ByVal page As OptionsPageBase, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckNames(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckParentNames(ByVal page As OptionsPageBase, ByVal names As List(Of String), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckSubjectItems(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckProjectItemNames(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal references As List(Of ReferenceInfo), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckSubjectNames(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckSubjectItems(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal names As List(Of String), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckConfigurations(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal configurations As List(Of Configuration), ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckItemCondition(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal reference As ReferenceInfo, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckProjectItems(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckItemPath(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckElementFilter(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckElementAttributes(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal controls As NamedItemList, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckControl(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal control As ControlWrapper, ByRef cancel As Boolean)
    End Sub

    Protected Overridable Sub CheckElement(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parent As CodeModelItem, ByRef cancel As Boolean)
    End Sub

#End Region

#Region "Activated results"

    ' A result node of the rule hands its activation to the rule by the kind of its target. Only
    ' a fix of a control's text or of a text range needs the rule; going to the other targets is
    ' all their activation does.

    Friend Sub PreExecute(ByVal page As OptionsPageBase, ByVal data As Object)
    End Sub

    Friend Sub Execute(ByVal page As OptionsPageBase, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithText(ByVal page As OptionsPageBase, ByVal text As String, ByVal data As Object)
    End Sub

    Friend Sub PostExecute(ByVal page As OptionsPageBase, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithArg(ByVal page As OptionsPageBase, ByVal argument As String, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithItem(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal data As Object)
    End Sub

    Friend Sub QueryItem(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithItemArg(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal argument As String, ByVal data As Object)
    End Sub

    Friend Sub PostExecuteWithItem(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal data As Object)
    End Sub

    Friend Sub PostExecuteWithItemArg(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal argument As String, ByVal data As Object)
    End Sub

    Friend Sub PreExecuteWithItem(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithItemTexts(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal firstText As String, ByVal secondText As String, ByVal data As Object)
    End Sub

    Friend Sub ItemQuery(ByVal page As OptionsPageBase, ByVal project As ProjectInfo, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithTarget(ByVal page As OptionsPageBase, ByVal reference As ReferenceInfo, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithSource(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithKind(ByVal page As OptionsPageBase, ByVal element As CodeModelItem, ByVal data As Object)
    End Sub

    Friend Sub ExecuteWithCode(ByVal page As OptionsPageBase, ByVal control As ControlWrapper, ByVal data As Object)
        ApplySpellingFix(page, control, data)
    End Sub

    Friend Sub ExecuteInDocument(ByVal page As OptionsPageBase, ByVal document As TextDocument, ByVal text As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal data As Object)
        ApplyTextFix(page, document, text, startLine, startColumn, endLine, endColumn, data)
    End Sub

    Protected Overridable Sub ApplySpellingFix(ByVal page As OptionsPageBase, ByVal control As ControlWrapper, ByVal data As Object)
    End Sub

    Protected Overridable Sub ApplyTextFix(ByVal page As OptionsPageBase, ByVal document As TextDocument, ByVal text As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal data As Object)
    End Sub

#End Region

End Class
