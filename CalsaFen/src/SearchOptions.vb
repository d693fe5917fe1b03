''' <summary>
''' Two bit flags; combined they give 3, and zero has no name.
''' </summary>
<Flags()>
Friend Enum SearchOptions As Integer
    Option1 = 1
    Option2 = 2
End Enum
