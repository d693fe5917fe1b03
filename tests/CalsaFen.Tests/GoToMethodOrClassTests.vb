''' <summary>
''' GoToBeginningOfMethod, GoToEndOfMethod, GoToBeginningOfClass and GoToEndOfClass move
''' the caret to the start or end of the body of the enclosing method or type.
''' </summary>
Public Class GoToMethodOrClassTests

    Private Const Shapes As String =
        "Namespace Geometry" & vbCrLf &
        "    Public Structure Point" & vbCrLf &
        "        Public X As Integer" & vbCrLf &
        "        Public Function Twice() As Integer" & vbCrLf &
        "            Return X * 2" & vbCrLf &
        "        End Function" & vbCrLf &
        "    End Structure" & vbCrLf &
        "End Namespace" & vbCrLf

    ''' <summary>
    ''' Each call is a fresh run that opens the file, puts the caret at the given "line,column",
    ''' runs the command and returns the "line,column" of the first "caret" line printed. The
    ''' Contains check makes a command that never finished fail here rather than show up as a wrong
    ''' position.
    ''' </summary>
    Private Shared Function CaretAfter(ByVal start As Start, ByVal file As String, ByVal at As String, ByVal command As String) As String
        Dim output As String = start.Run("/edit", file, "/goto", at, "/command", command)
        Assert.Contains("command TalsaLin." & command & " done", output)
        Return Text.RegularExpressions.Regex.Match(output, "(?m)^caret (\d+,\d+)").Groups(1).Value
    End Function

    <Fact>
    Public Sub EachCommandMovesTheCaretToTheBodyBoundaryOfTheEnclosingMethodOrClass()
        Dim start As New Start()
        ' Both carets sit inside a method body. The Beginning commands land on column 1 of a line
        ' above the caret, and the End commands land on column 1 of a line below it.
        Assert.Equal("29,1", CaretAfter(start, "VbSample/Customer.vb", "30,13", "GoToBeginningOfMethod"))
        Assert.Equal("48,1", CaretAfter(start, "CsSample/Account.cs", "45,17", "GoToEndOfMethod"))
        Assert.Equal("3,1", CaretAfter(start, "VbSample/Customer.vb", "30,13", "GoToBeginningOfClass"))
        Assert.Equal("54,1", CaretAfter(start, "CsSample/Account.cs", "45,17", "GoToEndOfClass"))
    End Sub

    <Fact>
    Public Sub ClassCommandsTakeTheInnermostStructureOfANamespaceOrAModule()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Shapes.vb"), Shapes)
        Assert.Equal("7,1", CaretAfter(start, "VbSample/Shapes.vb", "5,13", "GoToEndOfClass"))
        Assert.Equal("3,1", CaretAfter(start, "VbSample/Shapes.vb", "5,13", "GoToBeginningOfClass"))
        Assert.Equal("36,1", CaretAfter(start, "VbSample/Program.vb", "31,13", "GoToEndOfClass"))
    End Sub

    <Fact>
    Public Sub OutsideAnyMethodOrTypeOrInAFileOfNoLanguageTheCodesMessageShowsAndTheCaretStays()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Shapes.vb"), Shapes)

        ' Each failing case expects the caret to stay where it was put and the code's message in
        ' start.Output. The three cases are a line outside any method, End Namespace of Shapes
        ' (outside every type), and a project file, which has no language.
        Assert.Equal("4,5", CaretAfter(start, "VbSample/Customer.vb", "4,5", "GoToBeginningOfMethod"))
        Assert.Contains("CalsaFen 7.0: Line does not belong to method.", start.Output)
        Assert.Equal("8,1", CaretAfter(start, "VbSample/Shapes.vb", "8,1", "GoToEndOfClass"))
        Assert.Contains("CalsaFen 7.0: The cursor position (8, 1) does not belong to a code element declaration.", start.Output)
        Assert.Equal("2,1", CaretAfter(start, "VbSample/VbSample.vbproj", "2,1", "GoToEndOfMethod"))
        Assert.Contains("CalsaFen 7.0: File 'VbSample.vbproj' is not supported.", start.Output)
    End Sub
End Class
