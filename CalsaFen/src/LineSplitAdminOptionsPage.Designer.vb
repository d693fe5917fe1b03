<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class LineSplitAdminOptionsPage
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MaxCharactersUpDown = New System.Windows.Forms.NumericUpDown()
        Me.SplitLinesLabel = New System.Windows.Forms.Label()
        CType(Me.MaxCharactersUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MaxCharactersUpDown
        '
        Me.MaxCharactersUpDown.Location = New System.Drawing.Point(432, 2)
        Me.MaxCharactersUpDown.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.MaxCharactersUpDown.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.MaxCharactersUpDown.Name = "NumericUpDownMaxNumberOfCharactersPerLine"
        Me.MaxCharactersUpDown.Size = New System.Drawing.Size(48, 20)
        Me.MaxCharactersUpDown.TabIndex = 1
        Me.MaxCharactersUpDown.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'SplitLinesLabel
        '
        Me.SplitLinesLabel.Location = New System.Drawing.Point(0, 0)
        Me.SplitLinesLabel.Name = "LabelSplitLines"
        Me.SplitLinesLabel.Size = New System.Drawing.Size(407, 23)
        Me.SplitLinesLabel.TabIndex = 0
        Me.SplitLinesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LineSplitAdminOptionsPage
        '
        Me.Controls.Add(Me.MaxCharactersUpDown)
        Me.Controls.Add(Me.SplitLinesLabel)
        Me.Name = "LineSplitAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(512, 150)
        CType(Me.MaxCharactersUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MaxCharactersUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents SplitLinesLabel As System.Windows.Forms.Label

End Class
