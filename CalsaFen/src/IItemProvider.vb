Friend Interface IItemProvider : Inherits IExportable
    ''' <summary>
    ''' Returns an Object array, not a Boolean, despite the name.
    ''' </summary>
    Function IsEnabled() As Object()
End Interface
