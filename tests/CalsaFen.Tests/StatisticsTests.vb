Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Statistics counts lines and code elements per file into its results pane, with
''' totals per project and for the solution.
''' </summary>
Public Class StatisticsTests

    <Fact>
    Public Sub CountsEachFileAndAddsThemUpPerProjectAndSolution()
        Dim start As New Start()
        ' Worked counts: the 29 joined elements give 29 editor lines, the last one empty. Seven
        ' are blank. Three are comments: both block-comment lines and "// A square.". The Area
        ' line with its inline comment counts as code, so code is 29-3-7=19. The shares are
        ' 19/29≈66%, 3/29≈10% and 7/29≈24%. Methods are 2, the interface's Area and Square's.
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Shapes.cs"), String.Join(vbCrLf, {
            "using System;", "", "namespace CsSample", "{",
            "    /* A block comment", "       over two lines */",
            "    public interface IShape", "    {", "        double Area();", "    }", "",
            "    public struct Point", "    {", "        public int X;", "    }", "",
            "    public enum Color { Red, Green }", "",
            "    public delegate void Changed(object sender);", "",
            "    // A square.", "    public class Square : IShape", "    {",
            "        public double Side { get; set; }", "",
            "        public double Area() { return Side * Side; } /* inline */", "    }", "}", ""}))
        Dim output As String = start.Run("/command", "Statistics")
        ' Every file it opened is closed again: no document is left.
        Assert.DoesNotContain(vbLf & "document ", output)

        ' Counted by hand: lines (the editor's last, empty one too), code, comments, blank; then
        ' classes, modules, methods, properties, interfaces, structures, enums, delegates.
        Assert.Contains(vbLf & "      Shapes.cs | C# | 1 | 29 | 19 | 3 | 7 | 66% | 10% | 24% | 1 | 0 | 2 | 1 | 1 | 1 | 1 | 1 |", output)
        ' Program.vb and Account.cs come unchanged from the copied sample, so their rows are fixed
        ' by its files: 25+6+6=37 lines, and 25/37≈68%.
        Assert.Contains(vbLf & "      Program.vb | VB.NET | 1 | 37 | 25 | 6 | 6 | 68% | 16% | 16% | 0 | 1 | 3 | 0 | 0 | 0 | 0 | 0 |", output)
        Assert.Contains(vbLf & "      Account.cs | C# | 1 | 56 | 46 | 3 | 7 | 82% | 5% | 13% | 1 | 0 | 3 | 2 | 0 | 0 | 0 | 0 |", output)
        ' Each project row holds the sums of its file rows, the solution row those of the projects.
        Dim rows = Regex.Matches(output, "(?m)^(  +)(\S+) \| [^|]+ \| (\d+(?: \| \d+%?){15})").Cast(Of Match)().
            Select(Function(m) New With {.Depth = m.Groups(1).Length, .Counts = m.Groups(3).Value.Split({" | "}, StringSplitOptions.None)}).ToList()
        ' Each matched row gives its depth (the indent's length) and 16 values after the language
        ' column. Values 0–4 are the file count and the line counts, 5–7 the shares and 8–15 the
        ' element counts. At least the solution, its projects and the three files above must be
        ' found.
        Assert.True(rows.Count >= 8, output)
        For i As Integer = 0 To rows.Count - 1
            Dim row = rows(i)
            ' Children are the rows after this one, up to the first row that is not deeper, that
            ' sit exactly two spaces deeper. File rows have none and are skipped.
            Dim children = rows.Skip(i + 1).TakeWhile(Function(r) r.Depth > row.Depth).Where(Function(r) r.Depth = row.Depth + 2).ToList()
            If children.Count = 0 Then Continue For
            For column As Integer = 0 To 15
                ' The three share columns are percentages, not sums, so they are not compared.
                If column >= 5 AndAlso column <= 7 Then Continue For
                ' Copied so the lambda captures a local rather than the loop variable.
                Dim c As Integer = column
                Assert.Equal(children.Sum(Function(r) CInt(r.Counts(c))), CInt(row.Counts(c)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub ClosesTheFilesItOpenedAndTheOpenOneStaysActive()
        Dim start As New Start()
        ' Program.vb is opened before Statistics runs.
        Dim output As String = start.Run("/edit", "VbSample/Program.vb", "/command", "Statistics")

        ' Program.vb's document line, with its full path, must still be printed after the files
        ' Statistics opened were closed.
        Assert.Contains(vbLf & "document " & Path.Combine(start.Folder, "VbSample", "Program.vb") & vbLf, output)
    End Sub

    <Fact>
    Public Sub CurrentProjectWithoutAnActiveDocumentIsRefusedAndCountsNothing()
        ' The Current project scope needs an active document, and none is open here.
        Dim output As String = New Start().Run("/command", "Statistics", "/answer", "Current project")

        Assert.Contains("CalsaFen 7.0: No active document window.", output)
        Assert.DoesNotContain("toolwindow ""Show Statistics""", output)
    End Sub

    <Fact>
    Public Sub TotalsAddUpAndTheirSharesAlwaysMakeAHundredPercent()
        ' The pane is tested directly, without running the start.
        Dim pane As New StatisticsResultPane()
        Dim row As New ListViewItem("Sample")
        ' The item's text plus 17 subitems gives 18 columns. Column 1 is not summed and stays "0".
        For i As Integer = 1 To 17
            row.SubItems.Add("0")
        Next
        Dim counts As New StatisticsCounts With {.FileCount = 1, .TotalLines = 3, .CodeLines = 1, .CommentLines = 1, .BlankLines = 1, .MethodCount = 2, .DelegateCount = 1}

        Assert.True(pane.UpdateTotals(row, counts))
        Assert.True(pane.UpdateTotals(row, counts))

        ' Each share is 2/6≈33.3%. Rounding all three would give 99%, so the code share takes the
        ' missing point (34%) and the total is 100%.
        Assert.Equal({"Sample", "0", "2", "6", "2", "2", "2", "34%", "33%", "33%", "0", "0", "4", "0", "0", "0", "0", "2"},
                     row.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray())
        ' With no row there is nothing to update, and the result is False.
        Assert.False(pane.UpdateTotals(Nothing, counts))
    End Sub
End Class
