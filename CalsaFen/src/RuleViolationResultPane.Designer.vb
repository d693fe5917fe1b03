<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RuleViolationResultPane
    Inherits MultiTreeResultPane

    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Name = "QualityReviewOperationMultiTreeResultPane"
        Me.Size = New System.Drawing.Size(360, 168)
    End Sub

End Class
