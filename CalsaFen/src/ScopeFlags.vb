''' <summary>
''' Five combinable bit flags; no member names zero, the empty combination.
''' </summary>
<Flags()>
Friend Enum ScopeFlags As Integer
    Scope1 = 1
    Scope2 = 2
    Scope4 = 4
    Scope8 = 8
    Scope16 = 16
End Enum
