''' <summary>
''' The start: the stand-in Visual Studio creates CalsaFen7 from its ProgId, connects it, runs a
''' command by name through IDTCommandTarget.Exec and disconnects it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub ConnectRegistersCommandsRunsOneAndDisconnectRemovesThem()
        Dim start As New Start()
        Dim output As String = start.Run("/edit", "VbSample/Program.vb", "/goto", "10,5", "/command", "GoToEndOfMethod")

        Dim counts = Text.RegularExpressions.Regex.Matches(output, "^commands (\d+), their buttons (\d+)", Text.RegularExpressions.RegexOptions.Multiline)
        Assert.Equal(2, counts.Count)
        Assert.True(CInt(counts(0).Groups(1).Value) > 30, output)
        Assert.True(CInt(counts(0).Groups(2).Value) > 30, output)
        Assert.Contains("bar ""CalsaFen7MainToolbar"" shown", output)
        Assert.Contains("command TalsaLin.GoToEndOfMethod done", output)
        Assert.Contains("caret 11,1", output)
        Assert.Equal("0", counts(1).Groups(1).Value)
        Assert.Equal("0", counts(1).Groups(2).Value)
    End Sub

    ''' <summary>
    ''' A tool bar button follows the add-in's QueryStatus: with no document, Sort selected
    ''' lines is greyed and not clicked, and the start goes on and disconnects.
    ''' </summary>
    <Fact>
    Public Sub AnUnavailableCommandsButtonIsGreyedAndTheStartGoesOn()
        Dim output As String = New Start().Run("/click", "Microsoft Visual Studio||Sort selected lines")
        Assert.Contains("click ""Sort selected lines"" (disabled): not clicked", output)
        Assert.DoesNotContain("is not available", output)
        Assert.Contains("commands 0, their buttons 0", output)
    End Sub
End Class
