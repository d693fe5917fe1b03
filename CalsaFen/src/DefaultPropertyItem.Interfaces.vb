''' <summary>
''' The interface properties of a default property item, over its IExportable_Level and
''' IDataItem_Value members.
''' </summary>
Partial Friend Class DefaultPropertyItem

    Private ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return IExportable_Level()
        End Get
    End Property

    Private ReadOnly Property Value() As Object Implements IDataItem.Value
        Get
            Return IDataItem_Value
        End Get
    End Property

    ''' <summary>
    ''' The assignment is discarded, like every assignment to IDataItem_Value.
    ''' </summary>
    Private WriteOnly Property SetValue() As Object Implements IDataItem.SetValue
        Set(ByVal value As Object)
            IDataItem_Value = value
        End Set
    End Property

End Class
