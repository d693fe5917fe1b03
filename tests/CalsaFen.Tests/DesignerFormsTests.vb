''' <summary>
''' The tab index assistant's Move up takes a control past a container's whole branch
''' (CustomerForm's CloseButton above OptionsGroupBox and its VipCheckBox), and each level's tab
''' indexes stay unique.
''' </summary>
Public Class DesignerFormsTests

    <Fact>
    Public Sub MoveUpTakesAControlPastAContainersWholeBranch()
        Dim start As New Start()
        start.Run("/design", "VbSample/CustomerForm.vb", "/command", "TabIndexAssistant", "/click", "Tab index assistant|CloseButton|ButtonMoveUp")
        Assert.Contains(String.Join(vbLf, {
            "     CloseButton | &Close | 0,3",
            "     OptionsGroupBox | Options | 0,4",
            "        VipCheckBox | &VIP customer | 0,4,0"}), start.Output)
        Assert.Contains("  OptionsGroupBox | Options | 4" & vbLf & "  VipCheckBox | &VIP customer | 0", start.Output)
        Assert.Contains("  CloseButton | &Close | 3", start.Output)
    End Sub
End Class
