''' <summary>
''' The MessageBox assistant writes typographic quotes in a VB text as ChrW calls.
''' After the options dialog refused OK, Cancel leaves the values of the other pages as they were.
''' </summary>
Public Class MessageBoxAndOptionsCancelTests

    <Fact>
    Public Sub TypographicQuotesInAVbTextBecomeChrWCalls()
        Dim start As New Start()
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,9", "/answer", "Text=Press " & ChrW(&H201C) & "OK" & ChrW(&H201D) & " now", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains("        MessageBox.Show(""Press "" & ChrW(&H201C) & ""OK"" & ChrW(&H201D) & "" now"")", start.ReadFile("VbSample/Program.vb"))
    End Sub

    <Fact>
    Public Sub CancelAfterARefusedOkLeavesAnotherPagesValueUnsavedAndUnapplied()
        Dim start As New Start()
        OptionsTests.WriteLongLines(start)
        Dim output As String = start.Run("/command", "Options", "/answer", "Split lines|Max number of characters per line=40|Check for updates|Custom proxy|OK",
            "/edit", "VbSample/LongLines.vb", "/select", "3-3", "/command", "SplitLines", "/answer", "OK", "/saveall", "/command", "Options", "/answer", "OK")
        Assert.Contains("Field 'Proxy server' is mandatory.", output)
        Assert.Contains("""echo"", _" & vbCrLf, start.ReadFile("VbSample/LongLines.vb"))
        Assert.Contains("<MaxCharactersPerLine>80</MaxCharactersPerLine>", File.ReadAllText(CheckForUpdatesTests.OptionsFile(start)))
    End Sub
End Class
