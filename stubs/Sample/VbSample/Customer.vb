<Serializable()>
Public Class Customer

    Private _name As String
    Private _balance As Decimal
    Public Shared Created As Integer

    Public Sub New(ByVal name As String)
        _name = name
        Created += 1
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public ReadOnly Property Balance() As Decimal
        Get
            Return _balance
        End Get
    End Property

    Public Sub Deposit(ByVal amount As Decimal)
        If amount <= 0 Then
            Throw New ArgumentOutOfRangeException("amount")
        End If
        _balance += amount
    End Sub

End Class
