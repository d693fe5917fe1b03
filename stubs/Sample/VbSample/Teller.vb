''' <summary>
''' Pays money in for customers at the counter.
''' </summary>
Public Class Teller

    Public Sub PayIn(ByVal customer As Customer, ByVal amount As Decimal)
        customer.Deposit(amount)
    End Sub

End Class
