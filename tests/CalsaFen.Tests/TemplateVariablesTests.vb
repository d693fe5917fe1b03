''' <summary>
''' The variables ($P[...]) of code templates, code element headers and the
''' documentation folder location are filled when they are used.
''' </summary>
Public Class TemplateVariablesTests

    ''' <summary>
    ''' Every variable is picked by its description in the code template dialog's insert
    ''' dialog (one it does not list leaves its first row picked); the template expands with none left.
    ''' </summary>
    <Fact>
    Public Sub EachVariableTheCodeTemplateDialogListsIsFilledInAMethodWithParameters()
        Dim start As New Start()
        Dim account As String = Path.Combine(start.Folder, "CsSample", "Account.cs")
        File.WriteAllText(account, File.ReadAllText(account).Replace("            _movements.Add(amount);", "            all" & vbCrLf & "            _movements.Add(amount);"))
        Dim picks = [Enum].GetNames(GetType(Definitions.ExpressionItemId)).Select(Function(name) "ButtonInsert|Insert predefined variable|" & System.Text.RegularExpressions.Regex.Replace(name, "(?<=[a-z])(?=[A-Z])", " ") & "|OK|")
        start.Run("/command", "Options", "/answer", "Code library|Add|Description=All|C#|Code template expansion keyword=all|" & String.Concat(picks) & "OK|OK",
                  "/edit", "CsSample/Account.cs", "/goto", "47,16", "/command", "ExpandKeyword", "/saveall")

        Dim text As String = start.ReadFile("CsSample/Account.cs")
        Assert.Contains("            Account.cs", text)
        Assert.DoesNotContain("$P[", text)
    End Sub

    ''' <summary>The method body variable alone makes the header look up the method, whose body it wraps.</summary>
    <Fact>
    Public Sub AHeaderTemplateHoldingOnlyTheMethodBodyWrapsTheBody()
        Dim start As New Start()
        start.WriteOptions("<PersonalOptions><CodeElementHeadersAdminOptions><CodeElementHeaders><CodeElementHeader>" &
            "<Description>Traced</Description><Language>2</Language><Text>' traced" & vbLf & "Trace.WriteLine(""in"")" & vbLf & "$P[MethodBody]" & vbLf & "Trace.WriteLine(""out"")" & vbLf & "</Text>" &
            "<AppliesTo>786944</AppliesTo></CodeElementHeader></CodeElementHeaders></CodeElementHeadersAdminOptions></PersonalOptions>")
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "28,10", "/command", "InsertCodeElementHeader", "/saveall")

        Dim text As String = start.ReadFile("VbSample/Customer.vb")
        Assert.Contains("    Public Sub Deposit(ByVal amount As Decimal)" & vbCrLf & "        ' traced" & vbCrLf & "        Trace.WriteLine(""in"")" & vbCrLf & "        If amount <= 0 Then", text)
        Assert.Contains("        _balance += amount" & vbCrLf & vbCrLf & "        Trace.WriteLine(""out"")" & vbCrLf & "    End Sub", text)
    End Sub

    ''' <summary>The XML documentation's folder location on build takes the solution's name.</summary>
    <Fact>
    Public Sub TheXmlExportOnBuildWritesIntoTheFolderNamedAfterTheSolution()
        Dim start As New Start()
        start.Run("/command", "Options", "/answer", "XML generation documentation|Generate on build|Folder location=" & Path.Combine(start.Folder, "Doc", "$P[SOLUTION_NAME]") & "|OK",
                  "/command", "Build.BuildSolution")

        Assert.True(File.Exists(Path.Combine(start.Folder, "Doc", "Sample", "Sample.xml")), start.Output)
    End Sub
End Class
