''' <summary>
''' Four combinable Integer bit flags; zero, None, means no option is set.
''' </summary>
<Flags()>
Friend Enum OptionFlags As Integer
    None = 0
    Option1 = 1
    Option2 = 2
    Option4 = 4
    Option8 = 8
End Enum
