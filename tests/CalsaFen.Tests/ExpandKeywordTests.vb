''' <summary>
''' ExpandKeyword replaces the word before the caret by the code template (or active
''' exception handler) of the options whose expansion keyword it is, in the document's language.
''' </summary>
Public Class ExpandKeywordTests

    ''' <summary>
    ''' The keyword done maps to one template per language (2 for VB, 4 for C#), halt exists only
    ''' for VB and say only for C#. gap's text is just a cursor marker and a line feed. say asks for
    ''' the user variable what. Of the two exception handlers, off is marked inactive.
    ''' </summary>
    Private Const Options As String =
        "<PersonalOptions>" &
        "<CodeTemplatesAdminOptions><CodeTemplates>" &
        "<CodeTemplate><Description>Done VB</Description><Language>2</Language><Text>MessageBox.Show(""Done"")</Text><ExpansionKeyword>done</ExpansionKeyword></CodeTemplate>" &
        "<CodeTemplate><Description>Done C#</Description><Language>4</Language><Text>MessageBox.Show(""Done"");</Text><ExpansionKeyword>done</ExpansionKeyword></CodeTemplate>" &
        "<CodeTemplate><Description>Gap</Description><Language>2</Language><Text>$P[Cursor]" & vbLf & "</Text><ExpansionKeyword>gap</ExpansionKeyword></CodeTemplate>" &
        "<CodeTemplate><Description>VB only</Description><Language>2</Language><Text>Stop</Text><ExpansionKeyword>halt</ExpansionKeyword></CodeTemplate>" &
        "<CodeTemplate><Description>Say</Description><Language>4</Language><Text>Console.WriteLine(""$U[what]"");</Text><ExpansionKeyword>say</ExpansionKeyword></CodeTemplate>" &
        "</CodeTemplates></CodeTemplatesAdminOptions>" &
        "<ExceptionHandlersAdminOptions><ExceptionHandlers>" &
        "<ExceptionHandler><Description>Log</Description><Language>4</Language><Text>try" & vbLf & "{" & vbLf & "}" & vbLf & "catch (Exception ex)" & vbLf & "{" & vbLf & "Console.WriteLine(ex);" & vbLf & "}</Text><ExpansionKeyword>trylog</ExpansionKeyword></ExceptionHandler>" &
        "<ExceptionHandler><Description>Off</Description><Language>4</Language><Text>off</Text><ExpansionKeyword>off</ExpansionKeyword><Active>False</Active></ExceptionHandler>" &
        "</ExceptionHandlers></ExceptionHandlersAdminOptions>" &
        "</PersonalOptions>"

    ''' <summary>A fresh sample whose start reads the options above; line 10 of Program.vb and line 47 of Account.cs hold the given words.</summary>
    Private Shared Function StartWith(ByVal vbWord As String, ByVal csWords() As String) As Start
        Dim start As New Start()
        start.WriteOptions(Options)
        Dim program As List(Of String) = File.ReadAllLines(Path.Combine(start.Folder, "VbSample", "Program.vb")).ToList()
        program.Insert(9, "        " & vbWord)
        ' The lines are rejoined with CRLF plus a final CRLF, which keeps a line break at the end
        ' of the file.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Program.vb"), String.Join(vbCrLf, program) & vbCrLf)
        Dim account As List(Of String) = File.ReadAllLines(Path.Combine(start.Folder, "CsSample", "Account.cs")).ToList()
        account.InsertRange(46, csWords.Select(Function(w) "            " & w))
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Account.cs"), String.Join(vbCrLf, account) & vbCrLf)
        Return start
    End Function

    <Fact>
    Public Sub TheKeywordBeforeTheCaretBecomesTheTemplateOfTheDocumentsLanguage()
        Dim start As Start = StartWith("done", {"done"})
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,13", "/command", "ExpandKeyword", "/saveall")
        ' The command output names the keyword found before the caret.
        Assert.Contains("command TalsaLin.ExpandKeyword done", start.Output)
        ' The template replaces the keyword in place, keeps its indent and leaves the neighbouring
        ' lines alone.
        Assert.Contains("        _startCount += 1" & vbCrLf & "        MessageBox.Show(""Done"")" & vbCrLf & "        Application.Run", start.ReadFile("VbSample/Program.vb"))
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,17", "/command", "ExpandKeyword", "/saveall")
        Assert.Contains("            MessageBox.Show(""Done"");" & vbCrLf & "            _movements.Add(amount);", start.ReadFile("CsSample/Account.cs"))
        ' A template that leaves only blank lines down to the end of the file.
        File.AppendAllText(Path.Combine(start.Folder, "VbSample", "Program.vb"), "gap" & vbCrLf)
        start.Run("/edit", "VbSample/Program.vb", "/goto", "38,4", "/command", "ExpandKeyword", "/saveall")
        ' The expansion leaves only the line break after the cursor marker, so the file ends in
        ' blank lines after End Module.
        Assert.EndsWith("End Module" & vbCrLf & vbCrLf & vbCrLf, start.ReadFile("VbSample/Program.vb"))
    End Sub

    <Fact>
    Public Sub AnActiveExceptionHandlerExpandsIndentedAndAnInactiveOneOrAnotherLanguagesKeywordDoesNot()
        Dim start As Start = StartWith("done", {"trylog", "off", "halt"})
        ' Column 19 is right after "trylog" (13 + 6).
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,19", "/command", "ExpandKeyword", "/saveall")
        Dim handler As String = String.Join(vbCrLf, {"            try", "            {", "            }", "            catch (Exception ex)", "            {", "                Console.WriteLine(ex);", "            }", ""})
        Assert.Contains(handler & "            off" & vbCrLf, start.ReadFile("CsSample/Account.cs"))
        ' The caret at 54,16 follows "off", whose handler is inactive, so nothing is expected to
        ' change.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "54,16", "/command", "ExpandKeyword", "/saveall")
        ' The caret at 55,17 follows "halt", which has only a VB template, so nothing changes in
        ' the C# file.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "55,17", "/command", "ExpandKeyword", "/saveall")
        Assert.Contains(handler & "            off" & vbCrLf & "            halt" & vbCrLf, start.ReadFile("CsSample/Account.cs"))
    End Sub

    <Fact>
    Public Sub AWordThatIsNoKeywordOrACaretInsideTheWordLeavesTheText()
        Dim start As Start = StartWith("nokeyword", {"done"})
        ' Column 18 follows the nine letters of "nokeyword", a word that no template or handler
        ' uses.
        start.Run("/edit", "VbSample/Program.vb", "/goto", "10,18", "/command", "ExpandKeyword", "/saveall")
        ' Column 15 falls inside "done" (columns 13 to 16), so the text before the caret is not a
        ' whole keyword.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,15", "/command", "ExpandKeyword", "/saveall")
        Assert.Contains("        nokeyword" & vbCrLf, start.ReadFile("VbSample/Program.vb"))
        Assert.Contains("            done" & vbCrLf, start.ReadFile("CsSample/Account.cs"))
    End Sub

    ''' <summary>A code template added on the options' code library page expands in the next run.</summary>
    <Fact>
    Public Sub ACodeTemplateAddedOnTheOptionsPageExpandsInTheNextRun()
        Dim start As Start = StartWith("done", {"deposit"})
        ' The dialog adds a C# template with keyword deposit and saves the options; the next Run
        ' starts anew and has to read it back.
        start.Run("/command", "Options", "/answer", "Code library|Add|Description=Deposit|C#|Code template expansion keyword=deposit|Text=Deposit(1);|OK|OK")
        ' Column 20 is right after "deposit" (13 + 7).
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,20", "/command", "ExpandKeyword", "/saveall")
        Assert.Contains("            Deposit(1);" & vbCrLf & "            _movements.Add(amount);", start.ReadFile("CsSample/Account.cs"))
    End Sub

    ''' <summary>Templates exported from the code library page come back through Import's "..." (the Open dialog) and expand.</summary>
    <Fact>
    Public Sub TemplatesExportedFromTheCodeLibraryPageAreImportedThroughTheOpenDialogAndExpand()
        Dim start As Start = StartWith("done", {"done"})
        ' Mono's file dialog keeps its last folder (Desktop at first) in HOME/.mono and refuses a missing one: a home of the test's own.
        start.Variables("HOME") = start.Folder
        ' The Desktop folder has to exist under the new HOME before the Open dialog is shown.
        Directory.CreateDirectory(Path.Combine(start.Folder, "Desktop"))
        Dim templates As String = Path.Combine(start.Folder, "Templates.xml")
        ' The export writes the templates to a file inside the test's folder.
        start.Run("/command", "Options", "/answer", "Code library|Export|File=" & templates & "|OK|OK")
        ' Deleting the personal options file means that done can only expand again through the
        ' import.
        File.Delete(Path.Combine(start.Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen7", "CalsaFen7PersonalOptions.xml"))
        ' "..." opens the Open dialog, answered by the second /answer with the exported file;
        ' after that the VB keyword is expanded with the templates just imported.
        start.Run("/command", "Options", "/answer", "Code library|Import|...|OK|OK", "/answer", "File name=" & templates & "|Open",
            "/edit", "VbSample/Program.vb", "/goto", "10,13", "/command", "ExpandKeyword", "/saveall")
        Assert.Contains("        MessageBox.Show(""Done"")" & vbCrLf, start.ReadFile("VbSample/Program.vb"))
    End Sub

    ''' <summary>The template's user variable is asked for; Cancel leaves the keyword.</summary>
    <Fact>
    Public Sub AUserVariableIsAskedForAndCancelLeavesTheKeyword()
        Dim start As Start = StartWith("done", {"say", "say"})
        ' Column 16 follows "say". The answer fills the variable what with hello.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "47,16", "/command", "ExpandKeyword", "/answer", "what=hello|OK", "/saveall")
        start.Run("/edit", "CsSample/Account.cs", "/goto", "48,16", "/command", "ExpandKeyword", "/answer", "Cancel", "/saveall")
        Assert.Contains("            Console.WriteLine(""hello"");" & vbCrLf & "            say" & vbCrLf, start.ReadFile("CsSample/Account.cs"))
    End Sub
End Class
