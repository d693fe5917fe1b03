''' <summary>
''' Hosts a new NomenclatureRuleEditorPage, passed to SetControl when the form loads.
''' </summary>
Friend Class NomenclatureRuleEditor

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub NomenclatureRuleEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetControl(New NomenclatureRuleEditorPage)
    End Sub

End Class
