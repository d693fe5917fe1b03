''' <summary>
''' A plain value type that bundles a validity flag, some text and an integer code; being a
''' Structure, it is copied on assignment.
''' </summary>
Friend Structure ParseResult
    Friend IsValid As Boolean
    Friend Text As String
    Friend Code As Integer
End Structure
