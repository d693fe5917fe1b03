<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NomenclatureRuleEditor
    Inherits RuleEditor

    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'NomenclatureRuleEditor
        '
        Me.Name = "NomenclatureRuleEditor"
        Me.ResumeLayout(False)

    End Sub

End Class
