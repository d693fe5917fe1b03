''' <summary>
''' Issue 75: the MessageBox assistant writes typographic quotes in a VB text as ChrW calls.
''' </summary>
Public Class MessageBoxAndOptionsCancelTests

    <Fact>
    Public Sub TypographicQuotesInAVbTextBecomeChrWCalls()
        Dim start As New Start()
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,9", "/answer", "Text=Press " & ChrW(&H201C) & "OK" & ChrW(&H201D) & " now", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains("        MessageBox.Show(""Press "" & ChrW(&H201C) & ""OK"" & ChrW(&H201D) & "" now"")", start.ReadFile("VbSample/Program.vb"))
    End Sub
End Class
