Public Class CustomerForm

    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        Dim customer As New Customer(NameTextBox.Text)
        customer.Deposit(1)
        StatusLabel.Text = "Saved " & customer.Name
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

End Class
