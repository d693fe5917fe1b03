''' <summary>
''' Numbered from 1, so a zero ViewKind, the default for an unset value, matches no named member.
''' </summary>
Friend Enum ViewKind
    Primary = 1
    Secondary = 2
    Tertiary = 3
End Enum
