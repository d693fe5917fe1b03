''' <summary>
''' The refactoring dialog keeps a converted field's declaration (but
''' ReadOnly), renames its uses in code only and only where they name the field, and names the new
''' method assistant's result variable by its nomenclature.
''' </summary>
Public Class RefactorDialogTests

    ''' <summary>
    ''' The nomenclatures are the ones the tests check by name: with m_$P[PropertyNameLower], a
    ''' property Timer made from _timer keeps its field as m_timer, and with $P[FunctionName]Result
    ''' a new function Compute gets a result variable ComputeResult.
    ''' </summary>
    Private Const Options As String =
        "<PersonalOptions><NewMethodAssistantAdminOptions><VBNETNewMethodAssistantAdminOptions>" &
        "<PropertyFieldNomenclature>m_$P[PropertyNameLower]</PropertyFieldNomenclature><ResultVariableNomenclature>$P[FunctionName]Result</ResultVariableNomenclature>" &
        "</VBNETNewMethodAssistantAdminOptions></NewMethodAssistantAdminOptions></PersonalOptions>"

    ''' <summary>A fresh sample with VbSample/Gauge.vb of these lines and the options above.</summary>
    Private Shared Function StartWithGauge(ByVal ParamArray lines() As String) As Start
        Dim start As New Start()
        ' The lines are joined with CRLF, so a last empty argument ends the file with a line
        ' break; the assertions rely on that CRLF after converted lines.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Gauge.vb"), String.Join(vbCrLf, lines))
        start.WriteOptions(Options)
        Return start
    End Function

    <Fact>
    Public Sub AWithEventsFieldWithAHandlesClauseKeepsWithEventsUnderItsNewName()
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Private WithEvents _timer As System.Timers.Timer", "",
            "    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Disposed", "    End Sub", "End Class", "")
        start.Run("/edit", "VbSample/Gauge.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("    Private WithEvents m_timer As System.Timers.Timer" & vbCrLf, start.ReadFile("VbSample/Gauge.vb"))
        Assert.Contains("Handles m_timer.Disposed", start.ReadFile("VbSample/Gauge.vb"))
    End Sub

    <Fact>
    Public Sub AFieldNamedLikeItsPropertyButForCaseIsRenamedInCodeOnly()
        ' The field differs from its property Count only by case, and the text holds the same word
        ' inside a string literal, which must stay as it is.
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Private count As Integer", "",
            "    Public Function Describe() As String", "        Return ""count: "" & count", "    End Function", "End Class", "")
        start.Run("/edit", "VbSample/Gauge.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("    Public Property Count() As Integer", start.ReadFile("VbSample/Gauge.vb"))
        ' Only the identifier becomes m_count; the literal "count: " is untouched.
        Assert.Contains("        Return ""count: "" & m_count", start.ReadFile("VbSample/Gauge.vb"))
    End Sub

    <Fact>
    Public Sub AReadOnlyFieldIsConvertedWithoutReadOnlyAndTheSampleBuilds()
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Private ReadOnly _limit As Integer = 10", "End Class", "")
        ' Building after saving checks that the rewritten field, without ReadOnly but with its
        ' initializer of 10, still compiles.
        Dim output As String = start.Run("/edit", "VbSample/Gauge.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/saveall", "/command", "Build.BuildSolution")
        Assert.Contains("    Private m_limit As Integer = 10" & vbCrLf, start.ReadFile("VbSample/Gauge.vb"))
        Assert.Contains("Build succeeded.", output)
    End Sub

    <Fact>
    Public Sub AFieldConvertedBesideAListLeavesTheListsCountAsItWas()
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Private count As Integer", "    Private items As New List(Of String)", "",
            "    Public Function Total() As Integer", "        Return items.Count + count", "    End Function", "End Class", "")
        start.Run("/edit", "VbSample/Gauge.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/saveall")
        ' items.Count names the list's property, not the field, so only the bare count is renamed.
        Assert.Contains("        Return items.Count + m_count" & vbCrLf, start.ReadFile("VbSample/Gauge.vb"))
    End Sub

    <Fact>
    Public Sub AFriendFieldRenamedInASolutionWithAProjectWithoutFilesGetsItsPropertyAndItsUseFollows()
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Friend Count As Integer", "End Class", "", "Public Class Shop",
            "    Public Function Sum(ByVal g As Gauge) As Integer", "        Return g.Count", "    End Function", "End Class", "")
        ' Deleting every .cs file leaves CsSample a project without files, which the conversion
        ' must get through.
        For Each csFile As String In Directory.GetFiles(Path.Combine(start.Folder, "CsSample"), "*.cs")
            File.Delete(csFile)
        Next
        ' The answer renames the property to Total in the dialog, so both the declaration, which
        ' keeps Friend, and the use in Shop must take that name.
        start.Run("/edit", "VbSample/Gauge.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/answer", "Name=Total|OK", "/saveall")
        Assert.Contains("    Friend Property Total() As Integer", start.ReadFile("VbSample/Gauge.vb"))
        Assert.Contains("        Return g.Total" & vbCrLf, start.ReadFile("VbSample/Gauge.vb"))
    End Sub

    <Fact>
    Public Sub ANewFunctionNamesItsResultVariableByTheNomenclature()
        Dim start As Start = StartWithGauge("Public Class Gauge", "    Private count As Integer", "End Class", "")
        start.Run("/edit", "VbSample/Gauge.vb", "/select", "2,13-2,18", "/command", "NewMethodAssistant", "/answer", "Name=Compute|Code element=Function|Type name=Integer|OK", "/saveall")
        Assert.Contains("        Dim ComputeResult As Integer = Nothing", start.ReadFile("VbSample/Gauge.vb"))
    End Sub
End Class
