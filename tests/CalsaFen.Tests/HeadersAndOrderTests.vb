''' <summary>
''' The code elements order review meets region lines between members; a file
''' starting with Imports gets the file header; a method whose body starts with a comment gets its
''' header.
''' </summary>
Public Class HeadersAndOrderTests

    ' AppliesTo: File = 1, the types = 254, Sub/Function/Declare = 786944.
    Private Const Options As String =
        "<PersonalOptions><CodeElementHeadersAdminOptions><CodeElementHeaders>" &
        "<CodeElementHeader><Description>VB file</Description><Language>2</Language><Text>' File header." & vbLf & "</Text><AppliesTo>1</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>VB type</Description><Language>2</Language><Text>''' Type $P[ClassName]." & vbLf & "</Text><AppliesTo>254</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>VB method</Description><Language>2</Language><Text>''' Method $P[MemberName]." & vbLf & "</Text><AppliesTo>786944</AppliesTo></CodeElementHeader>" &
        "</CodeElementHeaders></CodeElementHeadersAdminOptions></PersonalOptions>"

    ''' <summary>A fresh sample with VbSample/Scale.vb, whose start reads the options above.</summary>
    Private Shared Function StartWithScale() As Start
        ' The options are written before any Run, so the commands of the first run already see the
        ' three templates.
        Dim start As New Start()
        start.WriteOptions(Options)
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Scale.vb"), String.Join(vbCrLf, {"Imports System.Text", "", "Public Class Scale",
            "    Public Sub Weigh()", "        ' weigh it first", "        Dim b As New StringBuilder()", "    End Sub", "End Class", ""}))
        Return start
    End Function

    <Fact>
    Public Sub TheOrderReviewOfAClassWithTwoRegionsOfOneMethodEachGivesNoRow()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Two.cs"), String.Join(vbCrLf, {"namespace CsSample", "{", "    public class Two", "    {",
            "        #region First", "        public void CsAlpha()", "        {", "        }", "        #endregion", "",
            "        #region Second", "        public void CsBeta()", "        {", "        }", "        #endregion", "    }", "}", ""}))
        ' The answer picks the order review. The output is then searched only from the tool window
        ' line onward, so only its rows count.
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Code elements order")

        Assert.DoesNotContain("Exception", output)
        ' Account.cs must be listed, which shows the review did produce rows. Two.cs, with one
        ' method in each of its two regions, must give none.
        Assert.Contains("Account.cs", output.Substring(output.IndexOf("toolwindow ""Show Review quality""")))
        Assert.DoesNotContain("Two.cs", output.Substring(output.IndexOf("toolwindow ""Show Review quality""")))
    End Sub

    <Fact>
    Public Sub TheHeaderOnTheFirstLineOfAFileStartingWithImportsIsTheFileHeader()
        Dim start As Start = StartWithScale()
        ' With the caret on the Imports line, the file template (AppliesTo 1) is the one expected,
        ' and it goes in above the Imports rather than below them.
        start.Run("/edit", "VbSample/Scale.vb", "/goto", "1,1", "/command", "InsertCodeElementHeader", "/saveall")
        Assert.StartsWith("' File header." & vbCrLf & "Imports System.Text", start.ReadFile("VbSample/Scale.vb"))
    End Sub

    <Fact>
    Public Sub TheHeadersGiveAMethodWhoseBodyStartsWithACommentItsHeader()
        Dim start As Start = StartWithScale()
        ' "Current file" limits the run to Scale.vb. The method header must go above the Sub line,
        ' while the body's own comment stays below it.
        start.Run("/edit", "VbSample/Scale.vb", "/goto", "4,10", "/command", "InsertCodeElementHeaders", "/answer", "Current file", "/saveall")
        Assert.Contains("    ''' Method Weigh." & vbCrLf & "    Public Sub Weigh()" & vbCrLf & "        ' weigh it first", start.ReadFile("VbSample/Scale.vb"))
    End Sub
End Class
