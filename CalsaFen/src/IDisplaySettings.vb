''' <summary>
''' Position can be read and written, Total only written, Done only read.
''' </summary>
Friend Interface IDisplaySettings
    ReadOnly Property CancelRequested As Boolean
    Property Position As Integer
    WriteOnly Property Total As Integer
    ReadOnly Property Done As Integer
    Sub Title(text As String)
    Sub Caption(text As String)
    Sub EndProgress()
End Interface
