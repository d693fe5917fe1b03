''' <summary>
''' Rules made through the review dialogs reach structure fields, forms'
''' controls and control tags.
''' </summary>
Public Class RulesOnFormsAndKindsTests

    <Fact>
    Public Sub ANamingRuleMadeOnTheFieldEntryReportsAStructureField()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Spot.vb"), String.Join(vbCrLf, {"Public Structure Spot", "    Public X As Integer", "End Structure", ""}))
        ' The answer walks the dialog: the page, Add, the rule's fields, the Class field
        ' properties entry, its prefix, then OK for the rule and OK for Options; the rule must
        ' also reach a field of a Structure.
        start.Run("/command", "Options", "/answer", "Nomenclature rules review|Add|ID=FieldPrefix|Description=Fields start with f|Class field properties|Prefix 1=f|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature")

        Assert.Contains("        Spot" & vbLf & "          X" & vbLf & "            [NomenclatureRulesReview] [Class field properties][FieldPrefix] Fields start with f (Name 'X' should have prefix 'f'.)", start.Output)
    End Sub

    <Fact>
    Public Sub AControlCollectionCountRuleOnAFormCountsItsControlsWithoutTheForm()
        Dim start As New Start()
        ' The rule compares the control count with 3 using "="; CustomerForm must be reported and
        ' OrderForm not, so the form itself is not counted among its controls.
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=ThreeControls|Description=Forms hold three controls|Control collection|Count of Control collection=3|=|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        Assert.Contains("CustomerForm" & vbLf & "          [ProgrammingRulesReview] [Control collection][ThreeControls]", start.Output)
        Assert.DoesNotContain("OrderForm" & vbLf & "          [ProgrammingRulesReview] [Control collection]", start.Output)
    End Sub

    <Fact>
    Public Sub AControlPrefixRuleReportsAButtonNamedWithoutItsControlTagWithTheTypeTagsBoxUnticked()
        Dim start As New Start()
        ' The Button type first gets the tag btn, then the rule's prefix $P[ControlPrefix]
        ' resolves to that tag for each control; OpenButton lacks it and the message names btn.
        start.Run("/command", "Options", "/answer", "Control tags|Add|Type name=System.Windows.Forms.Button|Assembly=System.Windows.Forms|Tag=btn|OK|" &
                  "Nomenclature rules review|Add|ID=ControlTag|Description=Controls start with their tag|Control properties|Prefix 1=$P[ControlPrefix]|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature")

        Assert.Contains("OpenButton" & vbLf & "            [NomenclatureRulesReview] [Control properties][ControlTag] Controls start with their tag (Name 'OpenButton' should have prefix 'btn'.)", start.Output)
    End Sub
End Class
