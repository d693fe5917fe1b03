''' <summary>
''' Rule editor that installs a RuleEditorPropertyPage as its control when loaded.
''' </summary>
Friend Class ProgrammingRuleEditor
    Inherits RuleEditor

    Private Sub ProgrammingRuleEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.SetControl(New RuleEditorPropertyPage())
    End Sub
End Class
