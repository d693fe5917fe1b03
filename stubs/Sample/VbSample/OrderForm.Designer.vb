<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrderForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OrderLabel = New System.Windows.Forms.Label()
        Me.OrderTextBox = New System.Windows.Forms.TextBox()
        Me.OpenButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'OrderLabel
        '
        Me.OrderLabel.Location = New System.Drawing.Point(12, 12)
        Me.OrderLabel.Name = "OrderLabel"
        Me.OrderLabel.Size = New System.Drawing.Size(80, 20)
        Me.OrderLabel.TabIndex = 0
        Me.OrderLabel.Text = "&Order:"
        '
        'OrderTextBox
        '
        Me.OrderTextBox.Location = New System.Drawing.Point(12, 40)
        Me.OrderTextBox.Name = "OrderTextBox"
        Me.OrderTextBox.Size = New System.Drawing.Size(200, 20)
        Me.OrderTextBox.TabIndex = 2
        '
        'OpenButton
        '
        Me.OpenButton.Location = New System.Drawing.Point(12, 70)
        Me.OpenButton.Name = "OpenButton"
        Me.OpenButton.Size = New System.Drawing.Size(75, 23)
        Me.OpenButton.TabIndex = 1
        Me.OpenButton.Text = "&Open"
        '
        'OrderForm
        '
        Me.ClientSize = New System.Drawing.Size(224, 105)
        Me.Controls.Add(Me.OpenButton)
        Me.Controls.Add(Me.OrderTextBox)
        Me.Controls.Add(Me.OrderLabel)
        Me.Name = "OrderForm"
        Me.Text = "Order"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents OrderLabel As System.Windows.Forms.Label
    Friend WithEvents OrderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenButton As System.Windows.Forms.Button

End Class
