''' <summary>
''' Keeps the orders of the sample's customers (input of the quality review).
''' </summary>
Public Class OrderBook

    Public Sub AddOrder(ByVal order As String)
        Dim x As String = order.Trim()
        _orders.Add(x)
        MessageBox.Show("Order recieved")
    End Sub

    Private _orders As New List(Of String)

    Private Sub Forget()
        _orders.Clear()
    End Sub

End Class
