Imports Definitions

Partial Friend Class ProgrammingRulesReviewOptionsControl
    Implements IOptionsPage
    Implements IEntryListProvider

    Private host As AddInHost
    ''' <summary>
    ''' Entries returns this same instance, so callers share the list rather than getting a copy.
    ''' </summary>
    Private loadedAssemblies As List(Of LoadedAssembly) = New List(Of LoadedAssembly)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "IOptionsPropertyPage"
    Private Sub HelpKeyword() Implements IOptionsPage.a
        Me.CollectionEditor.g()
    End Sub

    Public ReadOnly Property HelpKeywordValue() As String Implements IOptionsPage.c
        Get
            Return "Programming_Rules_Review_Options"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements IOptionsPage.b
        Get
            ' Reads through host, which stays Nothing until Init runs, so Init must come first.
            Return Me.host.n("TextProgrammingRulesReviewExplanation")
        End Get
    End Property

    Public ReadOnly Property SettingsKey(ByVal objectTag As CodeModelService) As ConditionTypes Implements IOptionsPage.a
        Get
            Return ConditionTypes.al
        End Get
    End Property

    ''' <summary>
    ''' Sets host, so it must run before PageDescription. Rule items are created through
    ''' ProgrammingRuleBase.CreateFromXml.
    ''' </summary>
    Private Sub Init(ByVal objects As PageSettings) Implements IOptionsPage.a
        ' Throws InvalidCastException unless the settings object is a ReviewSession.
        Dim page As ReviewSession = DirectCast(objects, ReviewSession)

        Me.host = page.u()

        Me.CollectionEditor.a(page.u(), ExecutionFlags.Option1, Me, _
            "FormProgrammingRule", Me.host.n("TextProgrammingRule"), Me.host.n("TextRuleExplanation"), _
            GetType(ProgrammingRuleBase), "ProgrammingRules", "ProgrammingRules", EditorStyle.d, page.b(), ConditionTypes.al, _
                page.u().b4().c(ImageKind.a).a(), GetType(ProgrammingRuleEditor), GetType(FileFilterControl), GetType(FileFilterControl), _
                New CollectionEditorControl.NodeItemFactory(AddressOf ProgrammingRuleBase.CreateFromXml))
    End Sub

    Private Sub SetEnabled(ByVal value As Boolean) Implements IOptionsPage.a
        ' Allows calls made before Init, while host is still Nothing.
        If Me.host IsNot Nothing Then
            Me.host.b4().a(Me.Controls, Not value)
        End If
    End Sub

    Private Sub LoadData(ByVal objects As PageSettings, ByRef value As Boolean, ByRef propertyStatus As String) Implements IOptionsPage.a
        Dim page As ReviewSession = DirectCast(objects, ReviewSession)

        Me.CollectionEditor.a(page.b(), ItemRemoval.a)
    End Sub

    Private Sub LoadLocalizedData(ByVal itemData As Dictionary(Of String, PageHost)) Implements IOptionsPage.a

    End Sub

    Public Sub LoadGridItem(ByVal objectItem As Object) Implements IOptionsPage.a
        ' Anything other than a programming rule is ignored. The cast to IExportable throws at run
        ' time if a rule type does not implement it.
        If TypeOf objectItem Is ProgrammingRuleBase Then
            Dim prgRule As ProgrammingRuleBase = DirectCast(objectItem, ProgrammingRuleBase)
            Me.CollectionEditor.a(DirectCast(prgRule, IExportable))
        End If
    End Sub

    Public Function Entries() As List(Of LoadedAssembly) Implements IEntryListProvider.Entries
        Return Me.loadedAssemblies
    End Function
#End Region

#Region "Private methods"
    Private Sub CollectionEditor_CollectionPropertyGetter(ByVal obj As Object, ByVal p As PropertySpecEventArgs, ByRef value As Object) Handles CollectionEditor.CollectionPropertyGetter
        ' Only this property is answered; for any other, value stays as passed in. A child item
        ' resolves to its parent first, so the node's tag supplies the rule kind. CType throws if
        ' the tag does not convert to RuleKind.
        If p = PropertySpecEventArgs.a Then
            If TypeOf obj Is IReviewChild Then
                obj = DirectCast(obj, IReviewChild).Parent
            End If
            If TypeOf obj Is CommandTreeNode Then
                Dim kind As RuleKind
                Dim node As CommandTreeNode = DirectCast(obj, CommandTreeNode)
                kind = CType(node.GetTag(), RuleKind)
                value = kind
            End If
        End If
    End Sub
#End Region

End Class
