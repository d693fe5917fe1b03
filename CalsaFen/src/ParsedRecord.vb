''' <summary>
''' Holds the six parts only and does no parsing; each is Nothing until set.
''' </summary>
Friend Class ParsedRecord

    Friend Part1 As String
    Friend Part2 As String
    Friend Part3 As String
    Friend Part4 As String
    Friend Part5 As String
    Friend Part6 As String

    Public Sub New()
    End Sub

End Class
