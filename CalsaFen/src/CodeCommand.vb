''' <summary>
''' One run of a code operation: what it works on (Kind: the solution, some projects, some
''' project items, the selection, a code element) with the items themselves, the options of the
''' run, what to do with a document the run modified, and the page that asks for the run's
''' parameters. A subclass adds the settings of its operation.
''' </summary>
Friend Class CodeCommand

    Private ReadOnly _operation As CodeOperationBase
    Private _kind As Definitions.CommandKind = Definitions.CommandKind.WithParameters
    Private _filter As String = ""
    Private _projects As List(Of ProjectInfo)
    Private _items As List(Of ProjectItemWrapper)
    Private _fullName As String = ""
    Private _declaration As String = ""
    Private ReadOnly _options As OptionFlags
    Private _modifiedDocumentAction As DisplayMode

    ''' <summary>
    ''' A run whose target is still to be chosen: Kind is WithParameters until SetTarget, which
    ''' the parameters page calls.
    ''' </summary>
    Friend Sub New(ByVal operation As CodeOperationBase, ByVal result As ResultCode, ByVal options As OptionFlags, ByVal modifiedDocumentAction As DisplayMode)
        _operation = operation
        _options = options
        _modifiedDocumentAction = modifiedDocumentAction
    End Sub

    ''' <summary>
    ''' A run on the given target; see SetTarget.
    ''' </summary>
    Friend Sub New(ByVal operation As CodeOperationBase, ByVal kind As Definitions.CommandKind, ByVal filter As String, ByVal projects As List(Of ProjectInfo), ByVal items As List(Of ProjectItemWrapper), ByVal element As CodeModelItem)
        Me.New(operation, ResultCode.Succeeded, OptionFlags.None, DisplayMode.Full)
        SetTarget(kind, filter, projects, items, element)
    End Sub

    ''' <summary>
    ''' What the run works on. filter is a file-name pattern (regular expression) the project
    ''' items must match, "" for all; element is kept by its full name and declaration, because
    ''' the run finds it again in a freshly opened item.
    ''' </summary>
    Friend Sub SetTarget(ByVal kind As Definitions.CommandKind, ByVal filter As String, ByVal projects As List(Of ProjectInfo), ByVal items As List(Of ProjectItemWrapper), ByVal element As CodeModelItem)
        _kind = kind
        _filter = If(filter, "")
        _projects = projects
        _items = items
        If element IsNot Nothing Then
            _fullName = element.FullName()
            _declaration = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
        Else
            _fullName = ""
            _declaration = ""
        End If
    End Sub

    Friend ReadOnly Property Host() As AddInHost
        Get
            Return _operation.Host
        End Get
    End Property

    Friend ReadOnly Property Kind() As Definitions.CommandKind
        Get
            Return _kind
        End Get
    End Property

    Friend ReadOnly Property Filter() As String
        Get
            Return _filter
        End Get
    End Property

    Friend ReadOnly Property Projects() As List(Of ProjectInfo)
        Get
            Return _projects
        End Get
    End Property

    Friend ReadOnly Property Items() As List(Of ProjectItemWrapper)
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' Full name of the target code element; "" when the run has none.
    ''' </summary>
    Friend ReadOnly Property FullName() As String
        Get
            Return _fullName
        End Get
    End Property

    ''' <summary>
    ''' Declaration of the target code element, telling overloads apart; "" when none.
    ''' </summary>
    Friend ReadOnly Property Declaration() As String
        Get
            Return _declaration
        End Get
    End Property

    ''' <summary>
    ''' Which scopes the parameters page offers (OperationScopeSelector.ApplyOptions).
    ''' </summary>
    Friend ReadOnly Property Options() As OptionFlags
        Get
            Return _options
        End Get
    End Property

    ''' <summary>
    ''' What happens to a window the run opened and changed (WindowWrapper.HandleClose): Default
    ''' keeps it open when unsaved, Compact saves and closes it, Full closes it.
    ''' </summary>
    Friend Property ModifiedDocumentAction() As DisplayMode
        Get
            Return _modifiedDocumentAction
        End Get
        Set(ByVal value As DisplayMode)
            _modifiedDocumentAction = value
        End Set
    End Property

    ''' <summary>
    ''' The caption of the parameters page; "" when the run asks for none.
    ''' </summary>
    Friend ReadOnly Property Parameters() As String
        Get
            Return Title
        End Get
    End Property

    ''' <summary>
    ''' A new parameters page for this run; Nothing when it has none.
    ''' </summary>
    Friend ReadOnly Property ParametersControl() As UserControl
        Get
            Return CreateOptionsControl()
        End Get
    End Property

    Protected Overridable ReadOnly Property Title() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' What the run looks for, in words, for the results window; "" by default.
    ''' </summary>
    Friend Overridable ReadOnly Property Details() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

End Class
