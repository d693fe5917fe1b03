''' <summary>
''' A position in a list of exportable items, giving its index, the current item, an insertion
''' handle and a parent, plus a Remove operation.
''' </summary>
Friend Interface IListCursor

    ReadOnly Property Index As Integer

    ReadOnly Property Current As IExportable

    ReadOnly Property InsertLocation As AddInSupport.ItemHandle

    ReadOnly Property ParentNode As Object

    Sub Remove()

End Interface
