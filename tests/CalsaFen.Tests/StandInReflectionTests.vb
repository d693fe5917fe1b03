''' <summary>
''' Programming rules read the stand-in's elements and solution by reflection,
''' whatever interface the add-in used them as before, and an accessor has its property's parameters.
''' </summary>
Public Class StandInReflectionTests

    <Fact>
    Public Sub ARuleOnCanOverrideReportsTheOverridableMethodOnly()
        Dim start As New Start()
        ' Shape.vb gets two public methods that differ only in Overridable: Area has it and Sides
        ' does not. The trailing empty element makes the file end with a line feed.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Shape.vb"), String.Join(vbLf, {"Public Class Shape",
            "    Public Overridable Function Area() As Integer", "        Return 1", "    End Function",
            "    Public Function Sides() As Integer", "        Return 4", "    End Function", "End Class", ""}))
        ' The answers, split at "|", fill the Options dialogs in order and add a Method properties
        ' rule on CanOverride. The second command then runs ReviewQuality, choosing Programming.
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=Sealed|Description=Methods are not overridable|Method properties|CanOverride|None of selected values|True|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        ' The method row is indented ten spaces and its finding twelve; the finding shows the
        ' rule's category and then its ID.
        Assert.Contains("          Area()" & vbLf & "            [ProgrammingRulesReview] [Method properties][Sealed]", start.Output)
        ' Sides may still appear, but never with a finding on the line right below it.
        Assert.DoesNotContain("Sides()" & vbLf & "            [ProgrammingRulesReview]", start.Output)
    End Sub

    <Fact>
    Public Sub ASolutionNameRuleReportsOnlyASolutionOfAnotherName()
        Dim start As New Start()
        ' Two rules on the solution's (Name) are added: Other's value differs from the sample
        ' solution's name, Sample, and Same's value equals it.
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=Other|Description=d|Solution properties|(Name)|=|Value=Other|OK|" &
                  "Add|ID=Same|Description=d|Solution properties|(Name)|=|Value=Sample|OK|OK", "/command", "ReviewQuality", "/answer", "Programming")

        ' The solution row is indented two spaces and its finding four.
        Assert.Contains("  Sample" & vbLf & "    [ProgrammingRulesReview] [Solution properties][Other]", start.Output)
        ' The whole output is searched, so Same's ID may appear on no line.
        Assert.DoesNotContain("[Same]", start.Output)
    End Sub

    <Fact>
    Public Sub TheGetOfADefaultPropertyWithOneParameterHasIt()
        Dim start As New Start()
        ' Shelf's default property Item takes exactly one parameter, index, and has only a Get.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Shelf.vb"), String.Join(vbLf, {"Public Class Shelf",
            "    Default Public ReadOnly Property Item(ByVal index As Integer) As String", "        Get", "            Return """"", "        End Get", "    End Property", "End Class", ""}))
        ' The rule compares each element's parameter count with 1.
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=OneParam|Description=d|Parameter collection|Count of Parameter collection=1|=|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        ' Greet has two parameters; neither Item nor its Get (which has Item's index) has a row.
        Assert.Contains("Greet(String, Boolean)" & vbLf & "            [ProgrammingRulesReview] [Parameter collection][OneParam]", start.Output)
        ' Shelf.vb may appear nowhere in the output.
        Assert.DoesNotContain("Shelf.vb", start.Output)
    End Sub

End Class
