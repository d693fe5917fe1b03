''' <summary>
''' Width can be read and written, Height only written, Depth only read.
''' </summary>
Friend Interface IDisplaySettings
    ReadOnly Property IsVisible As Boolean
    Property Width As Integer
    WriteOnly Property Height As Integer
    ReadOnly Property Depth As Integer
    Sub Title(text As String)
    Sub Caption(text As String)
    Sub Refresh()
End Interface
