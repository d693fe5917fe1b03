''' <summary>
''' Issues 70, 86 and 88: the variables ($P[...]) of code templates, code element headers and the
''' documentation folder location are filled when they are used.
''' </summary>
Public Class TemplateVariablesTests

    ''' <summary>
    ''' Issue 70: every variable is picked by its description in the code template dialog's insert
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
End Class
