''' <summary>
''' The collection-item interfaces declare properties; RuleNode keeps its functions and these
''' properties carry the Implements clauses over them.
''' </summary>
Partial Friend MustInherit Class RuleNode

    ''' <summary>
    ''' IsEnabled maps onto the Active flag, so toggling the item changes what WriteProperties
    ''' saves.
    ''' </summary>
    Private Property ToggleableIsEnabled() As Boolean Implements IToggleable.IsEnabled
        Get
            Return GetActive()
        End Get
        Set(ByVal value As Boolean)
            SetActive(value)
        End Set
    End Property

    Private ReadOnly Property DataItemKey() As String Implements IDataItem.Key
        Get
            Return KeyText()
        End Get
    End Property

    ''' <summary>
    ''' Level is whatever the derived class's Value function returns, through GetCodeValue.
    ''' </summary>
    Private ReadOnly Property ExportableLevel() As Integer Implements IExportable.Level
        Get
            Return GetCodeValue()
        End Get
    End Property

    ''' <summary>
    ''' Title is the kind's display name from host resources, not the rule's own description.
    ''' </summary>
    Private ReadOnly Property DataItemTitle() As String Implements IDataItem.Title
        Get
            Return ItemTitle()
        End Get
    End Property

    Private ReadOnly Property DataItemValue() As Object Implements IDataItem.Value
        Get
            Return ItemValue()
        End Get
    End Property

    Private WriteOnly Property DataItemSetValue() As Object Implements IDataItem.SetValue
        Set(ByVal value As Object)
            SetItemValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Order is the numeric rule kind, so sorting by Order groups rules by kind.
    ''' </summary>
    Private ReadOnly Property DataItemOrder() As Integer Implements IDataItem.Order
        Get
            Return ItemOrder()
        End Get
    End Property

End Class
