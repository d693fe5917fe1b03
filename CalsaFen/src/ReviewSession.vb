Imports System.Xml

''' <summary>
''' Programming rules review: the programming rules that are checked.
''' </summary>
Friend Class ReviewSession
    Inherits SymbolNodeBase

    ''' <summary>
    ''' Starts empty and is filled by LoadSettings. SaveSettings writes the same list back under the
    ''' same "ProgrammingRules" name, and both calls must keep that name equal for saved rules to
    ''' load again.
    ''' </summary>
    Private _rules As New List(Of ProgrammingRuleBase)

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "ProgrammingRulesReviewAdminOptions")
    End Sub

    Friend ReadOnly Property Rules() As List(Of ProgrammingRuleBase)
        Get
            ' Calls EnsureLoaded before returning the live list, not a copy, so edits made by
            ' callers change what SaveSettings writes.
            EnsureLoaded()
            Return _rules
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New ProgrammingRulesReviewOptionsControl()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _rules, "ProgrammingRules", AddressOf ProgrammingRuleBase.CreateFromXml)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        FilterHelper.WriteItems(writer, _rules, "ProgrammingRules")
    End Sub

End Class
