<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeElementsOrderPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents OrderButton As System.Windows.Forms.Button
    Friend WithEvents OrderLabel As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OrderButton = New System.Windows.Forms.Button
        Me.OrderLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OrderButton
        '
        Me.OrderButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OrderButton.Location = New System.Drawing.Point(6, 41)
        Me.OrderButton.Name = "ButtonCodeElementsOrder"
        Me.OrderButton.Size = New System.Drawing.Size(104, 26)
        Me.OrderButton.TabIndex = 1
        '
        'OrderLabel
        '
        Me.OrderLabel.Location = New System.Drawing.Point(3, 9)
        Me.OrderLabel.Name = "LabelCodeElementsOrder"
        Me.OrderLabel.Size = New System.Drawing.Size(416, 20)
        Me.OrderLabel.TabIndex = 0
        '
        'CodeElementsOrderPage
        '
        Me.Controls.Add(Me.OrderLabel)
        Me.Controls.Add(Me.OrderButton)
        Me.Name = "CodeElementsOrderReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(608, 368)
        Me.ResumeLayout(False)

    End Sub
End Class
