''' <summary>
''' An exportable item with a title, an order and a key; reading uses the read-only Value and
''' writing uses the separate write-only SetValue.
''' </summary>
Friend Interface IDataItem : Inherits IExportable
    ReadOnly Property Value As Object
    WriteOnly Property SetValue As Object
    ReadOnly Property Title As String
    ReadOnly Property Order As Integer
    ReadOnly Property Key As String
End Interface
