''' <summary>
''' MessageBoxAssistant opens MessageBoxDialog; on OK the MessageBox.Show call composed
''' from the choices goes in at the caret in the document's language, on Cancel nothing changes.
''' </summary>
Public Class MessageBoxAssistantTests

    <Fact>
    Public Sub ChoicesBecomeASelectCaseOverTheAnswersInVb()
        Dim start As New Start()
        ' The answer fills title and text, then picks buttons, icon, default button and option.
        ' The quote in the text comes out doubled in the VB literal.
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,9", "/answer", "Title=Save|Text=Save \""all\""?|YesNoCancel|Question|Button2|RightAlign", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains("dialog ""Message box assistant""", start.Output)
        ' YesNoCancel gives one Case per button, each followed by an empty line. The block goes
        ' after the statement on the caret's line and before the next one.
        Assert.Contains(String.Join(vbCrLf, {
            "        _startCount += 1",
            "        Select Case MessageBox.Show(""Save """"all""""?"", ""Save"", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.RightAlign)",
            "            Case DialogResult.Yes", "",
            "            Case DialogResult.No", "",
            "            Case DialogResult.Cancel", "",
            "        End Select",
            "        Application.Run(New CustomerForm())"}), start.ReadFile("VbSample/Program.vb"))
    End Sub

    <Fact>
    Public Sub CSharpGetsASwitchWithEscapedTextAndJoinedOptionsAfterTheCodeOfTheCaretLine()
        Dim start As New Start()
        ' In C#, the text's quotes and backslash are escaped, and the missing title becomes "".
        ' Button1 is written because arguments follow it, and the two options are joined with |.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,36", "/answer", "Text=Say \""hi\""\now|YesNo|Warning|RtlReading|ServiceNotification", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains(String.Join(vbCrLf, {
            "            _movements.Add(amount);",
            "            switch (MessageBox.Show(""Say \""hi\""\\now"", """", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.RtlReading | MessageBoxOptions.ServiceNotification))",
            "            {",
            "                case DialogResult.Yes:", "                    break;",
            "                case DialogResult.No:", "                    break;",
            "            }",
            "        }"}), start.ReadFile("CsSample/Account.cs"))
    End Sub

    <Fact>
    Public Sub DefaultArgumentsAtTheEndAreLeftOutAndCancelOrNoDocumentChangesNothing()
        Dim start As New Start()
        ' Only the text is given, so every argument after it is a default and is dropped. The
        ' result is MessageBox.Show("Hi") alone.
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,1", "/answer", "Text=Hi", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains("        _startCount += 1" & vbCrLf & "        MessageBox.Show(""Hi"")" & vbCrLf & "        Application.Run(", start.ReadFile("VbSample/Program.vb"))

        Dim account As String = start.ReadFile("CsSample/Account.cs")
        ' Cancel on the dialog must leave Account.cs exactly as read before the run.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,13", "/answer", "Text=Hi|Cancel", "/command", "MessageBoxAssistant", "/saveall")
        Assert.Contains("answer ""Cancel""", start.Output)
        Assert.Equal(account, start.ReadFile("CsSample/Account.cs"))

        ' With no document open, the command is reported as not available.
        start.Run("/command", "MessageBoxAssistant")
        Assert.Contains("Command ""TalsaLin.MessageBoxAssistant"" is not available", start.Output)
    End Sub
End Class
