''' <summary>
''' SortSelectedLines sorts the selected lines ignoring case; SwitchAssignment swaps the
''' two sides of the first = on each selected line, keeping a trailing comment and the terminator; a line without one stays as it is.
''' </summary>
Public Class SelectedLinesTests

    <Fact>
    Public Sub SortsVbLinesAndSwitchesCSharpAssignmentsInPlace()
        Dim start As New Start()
        start.Run("/edit", "VbSample/Customer.vb", "/select", "4-6", "/command", "SortSelectedLines", "/saveall")
        Assert.Contains("command TalsaLin.SortSelectedLines done", start.Output)
        Assert.Contains("    Private _balance As Decimal" & vbCrLf & "    Private _name As String" & vbCrLf & "    Public Shared Created As Integer" & vbCrLf, start.ReadFile("VbSample/Customer.vb"))

        start.Run("/edit", "CsSample/Account.cs", "/select", "18-18", "/command", "SwitchAssignment", "/saveall")
        Assert.Contains("            owner = _owner;" & vbCrLf & "            Opened++;", start.ReadFile("CsSample/Account.cs"))
    End Sub

    <Fact>
    Public Sub CaseIsIgnoredAndCommentsAndTerminatorsStayAtTheEnd()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Lines.vb"), String.Join(vbCrLf, {
            "Module Lines", "    Sub Run()", "        Dim b, a, C As Integer", "        b = 1", "        C = 2", "        a = b + C ' sum", "    End Sub", "End Module", ""}))
        ' Sorting b, C and a ignoring case gives a, b, C; a case-sensitive ordinal order would
        ' have put C first.
        start.Run("/edit", "VbSample/Lines.vb", "/select", "4-6", "/command", "SortSelectedLines", "/saveall")
        Assert.Contains("        a = b + C ' sum" & vbCrLf & "        b = 1" & vbCrLf & "        C = 2" & vbCrLf & "    End Sub", start.ReadFile("VbSample/Lines.vb"))
        start.Run("/edit", "VbSample/Lines.vb", "/select", "4-5", "/command", "SwitchAssignment", "/saveall")
        Assert.Contains("        b + C = a ' sum" & vbCrLf & "        1 = b" & vbCrLf & "        C = 2", start.ReadFile("VbSample/Lines.vb"))

        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Lines.cs"), String.Join(vbCrLf, {
            "class Lines", "{", "    void Run(int[] a, int b)", "    {", "        a[0] = b;  // first", "        b  =  a[1] ;", "    }", "}", ""}))
        ' The selection includes the closing brace, which has no = and stays; each side keeps the
        ' spacing around it, so "b  =  a[1] ;" becomes "a[1]  =  b ;" with the semicolon before
        ' the comment.
        start.Run("/edit", "CsSample/Lines.cs", "/select", "5-7", "/command", "SwitchAssignment", "/saveall")
        Assert.Contains("        b = a[0];  // first" & vbCrLf & "        a[1]  =  b ;" & vbCrLf & "    }" & vbCrLf, start.ReadFile("CsSample/Lines.cs"))
    End Sub

    <Fact>
    Public Sub WithoutSelectionNeitherRunsAndSwitchingRefusesAFileOfNoLanguage()
        Dim start As New Start()
        ' A caret without selection makes the command unavailable, and the file keeps its line.
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "9,9", "/command", "SwitchAssignment", "/saveall")
        Assert.Contains("Command ""TalsaLin.SwitchAssignment"" is not available", start.Output)
        Assert.Contains("        _name = name" & vbCrLf, start.ReadFile("VbSample/Customer.vb"))

        Dim project As String = start.ReadFile("VbSample/VbSample.vbproj")
        ' A project file has no language to switch in; its text is compared with the copy read
        ' before the run.
        start.Run("/edit", "VbSample/VbSample.vbproj", "/select", "1-2", "/command", "SwitchAssignment", "/saveall")
        Assert.Contains("CalsaFen 7.0: File 'VbSample.vbproj' is not supported.", start.Output)
        Assert.Equal(project, start.ReadFile("VbSample/VbSample.vbproj"))
    End Sub
End Class
