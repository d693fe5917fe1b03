Imports System.Text.RegularExpressions

''' <summary>
''' The reviews that drive outside programs. Dead code disassembles each built assembly
''' with ildasm (its stand-in, stubs/Ildasm, hands on to Mono's monodis) and reports members its IL
''' never uses; the spell checker drives Word by its ProgId (stand-in stubs/Word, checking against
''' Debian's word list) over message box texts, control texts and descriptions.
''' </summary>
Public Class QualityReviewToolsTests

    ''' <summary>A fresh sample, with options of its own (none) and the given language.</summary>
    Private Shared Function NewStart(ByVal language As String) As Start
        Dim start As New Start()
        start.Variables("XDG_CONFIG_HOME") = start.Folder
        start.Variables("LANG") = language
        Return start
    End Function

    <Fact>
    Public Sub AnUnusedPrivateMethodAndAMisspeltMessageAreReported()
        Dim start As Start = NewStart("en_US.UTF-8")
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Dead code|Spell")

        Dim pane As String = output.Substring(output.IndexOf("toolwindow ""Show Review quality"""))
        Assert.Contains(String.Join(vbLf, {
            "        OrderBook",
            "          Forget()",
            "            [DeadCodeReview] Method 'Forget()' is not used."}), pane)
        Assert.Contains("      OrderBook.vb" & vbLf & "        [SpellChecker] Spelling errors in 'Order recieved' (English (United States)).", pane)
        ' Used members (AddOrder is called from OrderForm, the handler through Handles) and correct
        ' texts (the forms' captions and buttons) are not reported.
        Assert.DoesNotContain("AddOrder", pane)
        Assert.DoesNotContain("OpenButton_Click", pane)
        Assert.Equal(1, Regex.Matches(pane, "\[SpellChecker\]").Count)
    End Sub

    <Fact>
    Public Sub ACleanSolutionReportsNothing()
        Dim start As Start = NewStart("en_US.UTF-8")
        ' A solution of the test's own: one project whose private members are all used and whose
        ' texts are spelt right.
        Dim folder As String = Path.Combine(start.Folder, "Clean")
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "Clean.vbproj"), File.ReadAllBytes(Path.Combine(start.Folder, "VbSample", "VbSample.vbproj")))
        File.WriteAllText(Path.Combine(folder, "Clean.vbproj"), File.ReadAllText(Path.Combine(folder, "Clean.vbproj")).Replace("VbSample", "Clean"))
        File.WriteAllText(Path.Combine(folder, "Program.vb"), String.Join(vbLf, {
            "Module Program", "    Sub Main()", "        Greet(""world"")", "    End Sub", "",
            "    Private Sub Greet(ByVal name As String)", "        MessageBox.Show(""Hello, dear reader"")", "        Console.WriteLine(name)", "    End Sub", "End Module", ""}))
        File.WriteAllText(Path.Combine(start.Folder, "Sample.sln"), File.ReadAllText(Path.Combine(start.Folder, "Sample.sln")).
            Replace("""VbSample"", ""VbSample\VbSample.vbproj""", """Clean"", ""Clean\Clean.vbproj""").
            Replace("Project(""{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"") = ""CsSample"", ""CsSample\CsSample.csproj"", ""{7B2F5D9C-3A4E-4F6B-8C9D-2E3F4A5B6C7D}""" & vbCrLf & "EndProject" & vbCrLf, ""))
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Dead code|Spell")

        Assert.Contains("Clean -> ", output)
        Assert.Contains("command TalsaLin.ReviewQuality done", output)
        Assert.DoesNotContain("CalsaFen 7.0:", output)
        Assert.DoesNotContain("Exception", output)
        Assert.DoesNotContain("CsSample", output)
        Assert.DoesNotContain("[DeadCodeReview]", output)
        Assert.DoesNotContain("[SpellChecker]", output)
    End Sub

    <Fact>
    Public Sub TheLanguageChosenOnTheSpellCheckerPageIsSavedAndChecksTheTexts()
        ' Without a locale Word has no dictionary for the default language (below): the page's choice is the one used.
        Dim start As Start = NewStart("C")
        Dim output As String = start.Run("/command", "Options", "/answer", "Spell checker|English (United States)|OK", "/command", "ReviewQuality", "/answer", "Spell")

        Assert.Contains("<LanguageId>1033</LanguageId>", File.ReadAllText(Path.Combine(start.Folder, "CalsaFen Software", "CalsaFen7", "CalsaFen7PersonalOptions.xml")))
        Assert.Contains("[SpellChecker] Spelling errors in 'Order recieved' (English (United States)).", output)
    End Sub

    <Fact>
    Public Sub ALanguageWordHasNoDictionaryForGivesTheCodesMessage()
        ' Without a locale the language to check is the invariant one, which Word has no
        ' dictionary for: the code says so and the review stops.
        Dim output As String = NewStart("C").Run("/command", "ReviewQuality", "/answer", "Spell")

        Assert.Contains("CalsaFen 7.0: Microsoft Word language '0x7F (Invariant Language (Invariant Country))' is not installed.", output)
        Assert.Contains("CalsaFen 7.0: Review quality: operation cancelled.", output)
        Assert.DoesNotContain("[SpellChecker]", output)
    End Sub

End Class
