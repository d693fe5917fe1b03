''' <summary>
''' Default has the value zero, so an uninitialized DisplayMode reads as Default.
''' </summary>
Friend Enum DisplayMode As Integer
    [Default] = 0
    Compact = 1
    Full = 2
End Enum
