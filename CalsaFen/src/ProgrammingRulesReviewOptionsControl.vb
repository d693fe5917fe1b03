' Options page that lets the user edit the session's programming rules in a tree-style collection
' editor. LoadOptions stores the host and shows the ReviewSession's Rules list, building rules
' from XML through ProgrammingRuleBase.CreateFromXml. SaveOptions filters the edited items back
' into that same list. PageDescription needs LoadOptions to have set the host, while SetReadOnly
' does nothing until then.
Imports Definitions

Partial Friend Class ProgrammingRulesReviewOptionsControl
    Implements IOptionsPage
    Implements IEntryListProvider

    Private host As AddInHost
    ''' <summary>
    ''' Entries returns this same list instance, not a copy.
    ''' </summary>
    Private loadedAssemblies As List(Of LoadedAssembly) = New List(Of LoadedAssembly)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "IOptionsPropertyPage"
    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        ' Disposing the page clears the editor's collection.
        Me.CollectionEditor.ClearCollection()
    End Sub

    Public ReadOnly Property HelpKeywordValue() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Programming_Rules_Review_Options"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements IOptionsPage.Description
        Get
            Return Me.host.GetString("TextProgrammingRulesReviewExplanation")
        End Get
    End Property

    ''' <summary>
    ''' Returns ConditionTypes.al for every request, the same category that
    ''' ProgrammingRulesReviewCheck reports.
    ''' </summary>
    Public ReadOnly Property SettingsKey(ByVal objectTag As PageKindRequest) As ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return ConditionTypes.al
        End Get
    End Property

    Private Sub Init(ByVal objects As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim page As ReviewSession = DirectCast(objects, ReviewSession)

        Me.host = page.Host

        ' page.Rules is the collection the editor shows and edits. Items are typed as
        ' ProgrammingRuleBase and are created from XML by the factory delegate.
        Me.CollectionEditor.DisplayCollection(page.Host, ExecutionFlags.Option1, Me, _
            "FormProgrammingRule", Me.host.GetString("TextProgrammingRule"), Me.host.GetString("TextRuleExplanation"), _
            GetType(ProgrammingRuleBase), "ProgrammingRules", "ProgrammingRules", EditorStyle.NodeTree, page.Rules, ConditionTypes.al, _
                page.Host.ThemeManager.GetPrimaryImages(ImageKind.General).ImageList, GetType(ProgrammingRuleEditor), GetType(FileFilterControl), GetType(FileFilterControl), _
                New CollectionEditorControl.NodeItemFactory(AddressOf ProgrammingRuleBase.CreateFromXml))
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If Me.host IsNot Nothing Then
            Me.host.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    Private Sub SaveOptions(ByVal objects As OptionsPageBase, ByRef value As Boolean, ByRef propertyStatus As String) Implements IOptionsPage.SaveOptions
        Dim page As ReviewSession = DirectCast(objects, ReviewSession)

        ' Writes the editor's items back into page.Rules, the list that BeginSession later filters
        ' by activity.
        Me.CollectionEditor.FilterCollectionItems(page.Rules, ItemRemoval.a)
    End Sub

    Private Sub SetPageHosts(ByVal pageHosts As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Public Sub LoadGridItem(ByVal objectItem As Object) Implements IOptionsPage.Navigate
        ' Objects that are not ProgrammingRuleBase are ignored.
        If TypeOf objectItem Is ProgrammingRuleBase Then
            Dim prgRule As ProgrammingRuleBase = DirectCast(objectItem, ProgrammingRuleBase)
            Me.CollectionEditor.AddItem(DirectCast(prgRule, IExportable))
        End If
    End Sub

    Public Function Entries() As List(Of LoadedAssembly)
        Return Me.loadedAssemblies
    End Function
#End Region

#Region "Private methods"
    Private Sub CollectionEditor_CollectionPropertyGetter(ByVal obj As Object, ByVal p As ItemActionKind, ByRef value As Object) Handles CollectionEditor.ItemAction
        ' Only action a is answered. For it, a child object resolves to its parent, and value is
        ' left unchanged when the result is not a CommandTreeNode.
        If p = ItemActionKind.a Then
            If TypeOf obj Is IReviewChild Then
                obj = DirectCast(obj, IReviewChild).Parent
            End If
            If TypeOf obj Is CommandTreeNode Then
                Dim kind As RuleKind
                Dim node As CommandTreeNode = DirectCast(obj, CommandTreeNode)
                ' The node tag is converted with CType, so it must hold a value convertible to
                ' RuleKind.
                kind = CType(node.GetTag(), RuleKind)
                value = kind
            End If
        End If
    End Sub
#End Region

End Class
