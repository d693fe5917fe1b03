''' <summary>
''' One read-write Boolean for turning the implementer on or off.
''' </summary>
Friend Interface IToggleable
    Property IsEnabled As Boolean
End Interface
