''' <summary>
''' The insert button beside a nomenclature rule's prefix offers its menu and lists the
''' variables the review expands; the one chosen goes into the rule, and the review follows it.
''' </summary>
Public Class NomenclatureRuleTests

    <Fact>
    Public Sub ATypePrefixChosenThroughThePrefixButtonIsSavedAndFollowedByTheReview()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Grocer.vb"), String.Join(vbLf, {"Imports System.Text", "Public Class Grocer", "    Public Sub Sell()",
            "        Dim grapes As New StringBuilder", "        Dim sbPears As New StringBuilder", "    End Sub", "End Class"}))
        start.Run("/command", "Options", "/answer", "Type tags|Add|Type name=System.Text.StringBuilder|Assembly=mscorlib|Tag=sb|OK|Nomenclature rules review|Add|ID=LocalTag|" &
                  "Description=Locals start with their type tag|Method variable properties|ButtonInsertPrefix1|Insert predefined variable|Type prefix|OK|?|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature")

        Assert.Contains("| Example objPascal case example | $P[TypePrefix] |", start.Output)
        Assert.Contains("grapes" & vbLf & "              [NomenclatureRulesReview] [Method variable properties][LocalTag] Locals start with their type tag (Name 'grapes' should have prefix 'sb'.)", start.Output)
        Assert.DoesNotContain("sbPears", start.Output)
    End Sub
End Class
