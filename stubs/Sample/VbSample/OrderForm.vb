''' <summary>
''' Each click adds the order to a new OrderBook, so no orders carry over between clicks.
''' </summary>
Public Class OrderForm

    Private Sub OpenButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenButton.Click
        Dim book As New OrderBook()
        book.AddOrder(OrderTextBox.Text)
    End Sub

End Class
