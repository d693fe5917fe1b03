Imports System.Text.RegularExpressions

''' <summary>
''' AddLineNumbers, RemoveLineNumbers, CombineLines and SplitLines run from the start over
''' the scope picked on the parameter dialog's scope page.
''' </summary>
Public Class LineNumbersTests

    ''' <summary>
    ''' Report holds a statement continued over three lines, a long Console line ending in a
    ''' comment, and a Sub header over 80 characters. Note holds a continuation broken by a comment
    ''' line.
    ''' </summary>
    Private Const Lines As String =
        "Module Lines" & vbCrLf & vbCrLf &
        "    Sub Report(ByVal first As String, ByVal second As String, ByVal third As String)" & vbCrLf &
        "        Dim message As String = first & "" and "" & _" & vbCrLf &
        "            second & "" and "" & _" & vbCrLf &
        "            third" & vbCrLf &
        "        Console.WriteLine(""A rather long line of text that goes past the limit: "" & first & second & third & first) ' says all" & vbCrLf &
        "    End Sub" & vbCrLf & vbCrLf &
        "    Sub Note(ByVal first As String)" & vbCrLf &
        "        Dim other As String = first & _" & vbCrLf &
        "        ' a comment ends the run" & vbCrLf &
        "            first" & vbCrLf &
        "    End Sub" & vbCrLf & vbCrLf &
        "End Module" & vbCrLf

    <Fact>
    Public Sub CombinesSplitsAndNumbersTheProjectAfterRefusingAMethodScopeOutsideAnyMethod()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Lines.vb"), Lines)
        ' One run chains four commands in order, each answering the scope page. The method scope
        ' is refused at 1,1, which is outside any method. Then lines are combined over the file,
        ' split over the project and numbered over the project, so the numbers land on lines
        ' already combined and split.
        Dim output As String = start.Run("/edit", "VbSample/Lines.vb", "/goto", "1,1",
            "/command", "AddLineNumbers", "/answer", "Current method",
            "/command", "CombineLines", "/answer", "Current file",
            "/command", "SplitLines", "/answer", "Current project",
            "/command", "AddLineNumbers", "/answer", "Current project", "/saveall")

        Assert.Contains("CalsaFen 7.0: Line does not belong to method.", output)
        Dim text As String = start.ReadFile("VbSample/Lines.vb")
        ' The three-line statement became one line, and its label "N:" sits at column 1, before
        ' the original indentation.
        Assert.Matches("(?m)^\d+:        Dim message As String = first & "" and "" & second & "" and "" & third\r$", text)
        ' A comment line ends a run: the lines before it stay as they are.
        Assert.Matches("(?m)^\d+:        Dim other As String = first & _\r\n        ' a comment ends the run\r\n(\d+:)?            first\r$", text)
        ' The cut falls at a space outside the string literal: the literal stays whole, with " _"
        ' added, and the rest goes on a line indented four more. That continued line carries no
        ' label.
        Assert.Matches("(?m)^\d+:        Console.WriteLine\(""A rather long line of text that goes past the limit: "" _\r\n            & first & second & third & first\) ' says all\r$", text)
        ' Longer than the options' 80 characters: cut before 80 at a space or comma, never in a string.
        Assert.Contains("    Sub Report(ByVal first As String, ByVal second As String, ByVal third As _" & vbCrLf & "        String)" & vbCrLf, text)
        ' Program.vb is in the same project, so the project scope numbers it too.
        Assert.Matches("(?m)^\d+:        MessageBox.Show\(text\)\r$", start.ReadFile("VbSample/Program.vb"))
    End Sub

    <Fact>
    Public Sub RemovesLabelsFromTheCurrentMethodAndNumbersOnlyLinesThatCanTakeOne()
        Dim start As New Start()
        ' Plain starts labelled 7 and 8. Pick mixes a comment, a blank line, a Select Case, a #If
        ' block holding a continued statement, and a Done: label line.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Rules.vb"), String.Join(vbCrLf, {
            "Module Rules", "",
            "    Sub Plain()", "7:        Dim a As Integer = 1", "8:        a += 1", "    End Sub", "",
            "    Function Pick(ByVal value As Integer) As String",
            "        ' choose a word", "        Dim word As String = ""none""", "",
            "        Select Case value", "            Case 1", "                word = ""one""", "        End Select",
            "#If DEBUG Then", "        word = word & _", "            ""!""", "#End If",
            "Done:", "        Return word", "    End Function", "", "End Module", ""}))
        ' The method scope is the method at the caret: one run each.
        start.Run("/edit", "VbSample/Rules.vb", "/goto", "4,9", "/command", "RemoveLineNumbers", "/answer", "Current method", "/saveall")
        ' The two runs each touch one method. Removing at 4,9 acts on Plain only, and numbering at
        ' 10,9 acts on Pick only.
        start.Run("/edit", "VbSample/Rules.vb", "/goto", "10,9", "/command", "AddLineNumbers", "/answer", "Current method", "/saveall")

        Dim text As String = start.ReadFile("VbSample/Rules.vb")
        ' Matches a line that is exactly the given text preceded by a number and a colon at column
        ' 1, with the number in group 1. An unlabelled line gives a failed match.
        Dim numbered = Function(line As String) Regex.Match(text, "(?m)^(\d+):" & Regex.Escape(line) & "\r$")
        Assert.DoesNotMatch("(?m)^\d+:\s*(Dim a|a \+=)", text)
        Assert.Matches("(?m)^ +Dim a As Integer = 1\r$", text)
        ' A method of its own starts at the step (LineIncrement) and counts up by it.
        Dim labels = {"        Dim word As String = ""none""", "        Select Case value", "                word = ""one"""}.Select(Function(l) CInt("0" & numbered(l).Groups(1).Value)).ToArray()
        Assert.True(labels(0) > 0, text)
        Assert.Equal({labels(0), labels(0)}, {labels(1) - labels(0), labels(2) - labels(1)})
        ' The first line of a continued statement is labelled even inside the #If block.
        Assert.True(numbered("        word = word & _").Success, text)
        Assert.True(numbered("        Return word").Success, text)
        ' Each of these lines must appear whole between LF and CR, that is, with no label. They
        ' are a comment, a Case line, both directives, a continued line, the existing Done: label
        ' and End Function.
        For Each unlabelled As String In {"        ' choose a word", "            Case 1", "#If DEBUG Then", "            ""!""", "#End If", "Done:", "    End Function"}
            Assert.Contains(vbLf & unlabelled & vbCr, text)
        Next
    End Sub
End Class
