Friend Interface IItemProvider : Inherits IExportable
    ''' <summary>
    ''' Returns the values the item shows in its columns.
    ''' </summary>
    Function GetColumnValues() As Object()
End Interface
