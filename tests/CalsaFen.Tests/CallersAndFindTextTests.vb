''' <summary>
''' MethodCallers lists the callers of the member at the caret in its results window,
''' a double-click on one goes to it, NextResult/PreviousResult step through the results;
''' FindText lists the lines with a text and its replace panel changes them with a composed line.
''' </summary>
Public Class CallersAndFindTextTests

    ''' <summary>The text find pane keeps its replace panel shown or hidden per solution in the
    ''' registry; the run starts from the hidden panel, as on a first start.</summary>
    Private Shared Sub HideReplacePanel(ByVal key As Microsoft.Win32.RegistryKey)
        If key Is Nothing Then Return
        key.DeleteValue("ReplacePanelVisible", False)
        For Each name As String In key.GetSubKeyNames()
            Using child As Microsoft.Win32.RegistryKey = key.OpenSubKey(name, True)
                HideReplacePanel(child)
            End Using
        Next
    End Sub

    Private Shared Function Section(ByVal output As String, ByVal window As String) As String
        Dim m = Text.RegularExpressions.Regex.Match(output, "(?ms)^toolwindow """ & window & """\r?\n(.*?)(?=^\S|\z)")
        Return m.Groups(1).Value
    End Function

    <Fact>
    Public Sub CallersFromBothLanguagesAreListedVisitedAndAFoundTextIsReplaced()
        Dim start As New Start()
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CalsaFen Software", True)
            HideReplacePanel(key)
        End Using
        ' Node 7 of the callers tree is CustomerForm's call (Sample > CsSample > Branch.cs > call > VbSample > CustomerForm.vb > call).
        Dim output As String = start.Run("/edit", "VbSample/Customer.vb", "/goto", "30,13", "/command", "MethodCallers",
            "/activate", "7", "/report", "/command", "NextResult", "/report", "/command", "PreviousResult", "/command", "PreviousResult", "/report",
            "/answer", "Searched text=Deposit(", "/answer", "Solution", "/answer", "New line=$P[TextBeforeFound]Credit($P[TextAfterFound]",
            "/command", "FindText", "/click", "Show Find text|Show replace", "/click", "Show Find text|Compose", "/click", "Show Find text|Change all", "/saveall")

        Dim callers As String = Section(output, "Show Method callers")
        Assert.Contains("Branch.cs" & vbLf & "        [Sample] customer.Deposit(firstDeposit);", callers.Replace(vbCr, ""))
        Assert.Contains("CustomerForm.vb" & vbLf & "        [Sample] customer.Deposit(1)", callers.Replace(vbCr, ""))
        Assert.Contains("Teller.vb" & vbLf & "        [Sample] customer.Deposit(amount)", callers.Replace(vbCr, ""))
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(callers, "\[Sample\]").Count)

        ' The double-click selects the call; Next goes to Teller's, Previous twice back to Branch's.
        Dim reports = Text.RegularExpressions.Regex.Matches(output, "(?m)^document .*?([^/\\]+)\r?\ncaret .*\r?\nselection (.*)$")
        Assert.Equal("CustomerForm.vb 5,18-5,25", reports(0).Groups(1).Value & " " & reports(0).Groups(2).Value.Trim())
        Assert.Equal("Teller.vb 7,18-7,25", reports(1).Groups(1).Value & " " & reports(1).Groups(2).Value.Trim())
        Assert.Equal("Branch.cs 13,22-13,29", reports(2).Groups(1).Value & " " & reports(2).Groups(2).Value.Trim())

        ' Every found "Deposit(" became "Credit(", the rest of each line kept.
        Assert.Contains("    Public Sub Credit(ByVal amount As Decimal)", start.ReadFile("VbSample/Customer.vb"))
        Assert.Contains("        customer.Credit(amount)", start.ReadFile("VbSample/Teller.vb"))
        Assert.Contains("            customer.Credit(firstDeposit);", start.ReadFile("CsSample/Branch.cs"))
        Assert.Contains("public void Credit(decimal amount)", start.ReadFile("CsSample/Account.cs"))
        Assert.DoesNotContain("Deposit(", start.ReadFile("VbSample/CustomerForm.vb"))
    End Sub

    ''' <summary>With "Show code elements" checked, each caller is listed under its class and member.</summary>
    <Fact>
    Public Sub CallersAreListedUnderTheirCodeElementsWhenTheOptionIsChecked()
        Dim start As New Start()
        Dim callers As String = Section(start.Run("/edit", "VbSample/Customer.vb", "/goto", "30,13", "/command", "MethodCallers",
            "/click", "Show Method callers||Show code elements"), "Show Method callers").Replace(vbCr, "")
        Assert.Contains("Branch.cs" & vbLf & "        CsSample" & vbLf & "          Branch" & vbLf & "            Open(string, decimal)" & vbLf & "              [Sample] customer.Deposit(firstDeposit);", callers)
        Assert.Contains("Teller.vb" & vbLf & "        Teller" & vbLf & "          PayIn(Customer, Decimal)" & vbLf & "            [Sample] customer.Deposit(amount)", callers)
    End Sub

    <Fact>
    Public Sub ACallerMustBeCodeThatResolvesToTheMemberAConstructorIsRefusedAndEachWindowHasItsCommand()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Ledger.vb"),
            "Public Class Audit" & vbCrLf &
            "    Public Sub Check(ByVal values As List(Of Integer))" & vbCrLf &
            "        ' Total(values) in a comment is no call." & vbCrLf &
            "        Dim text As String = ""Total(values)""" & vbCrLf &
            "        Dim sum As Integer = Program.Total(values)" & vbCrLf &
            "        sum = Unknown.Total(values)" & vbCrLf &
            "    End Sub" & vbCrLf &
            "End Class" & vbCrLf &
            "Public Class Shape" & vbCrLf & "    Public Sub Ping()" & vbCrLf & "    End Sub" & vbCrLf & "End Class" & vbCrLf &
            "Public Class Square" & vbCrLf & "    Inherits Shape" & vbCrLf & "    Public Sub Draw()" & vbCrLf & "        Ping()" & vbCrLf & "    End Sub" & vbCrLf & "End Class" & vbCrLf)

        Dim callers As String = Section(start.Run("/edit", "VbSample/Program.vb", "/goto", "18,9", "/command", "MethodCallers"), "Show Method callers")
        Assert.Contains("[Sample] Dim sum As Integer = Program.Total(values)", callers)
        Assert.Contains("[Sample] Unable to resolve Unknown.Total in VbSample.Program.Total.", callers)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(callers, "\[Sample\]").Count)
        ' A derived class calls its base class's method by its bare name.
        callers = Section(start.Run("/edit", "VbSample/Ledger.vb", "/goto", "10,16", "/command", "MethodCallers"), "Show Method callers")
        Assert.Contains("[Sample] Ping()", callers)

        Dim output As String = start.Run("/edit", "VbSample/Customer.vb", "/goto", "10,9", "/command", "MethodCallers",
            "/command", "ViewTextFindResults", "/command", "ViewStatisticsResults")
        Assert.Contains("CalsaFen 7.0: Method callers are not available for Constructor kind.", output)
        Assert.DoesNotContain("toolwindow ""Show Method callers""", output)
        ' Each results window has its command that shows it, the statistics window's too.
        Assert.Contains("toolwindow ""Show Find text""", output)
        Assert.Contains("toolwindow ""Show Statistics""", output)
    End Sub

    <Fact>
    Public Sub SeparatorsAreFoundOutsideBracketsForwardAndBackward()
        ' MethodCallers cuts the qualifier before a match and the text after it; the resolver splits a.b.c.
        Assert.Equal(6, EditHelper.IndexOfUnnested("f(a,b),c", Definitions.SearchDirection.Forward, ","c))
        Assert.Equal(3, EditHelper.IndexOfUnnested("x = obj(a b).Items", Definitions.SearchDirection.Backward, " "c))
        Assert.Equal(8, EditHelper.IndexOfUnnested("obj(a.b).Items", Definitions.SearchDirection.Backward, "."c))
        Assert.Equal(-1, EditHelper.IndexOfUnnested("f(a,b)", Definitions.SearchDirection.Forward, ","c))
    End Sub

    <Fact>
    Public Sub ALocalDeclarationWithoutInitialValueKeepsItsNameAndType()
        ' "Dim customer As New Customer(...)": no "=", so the declaration is the whole item...
        Assert.Equal("customer As Customer", StringHelpers.TextBeforeFirst("customer As Customer", "=", Definitions.NotFoundBehavior.Before))
        ' ...while a missing "As" gives no type.
        Assert.Equal("", StringHelpers.TextAfterFirst("total = 0", " As ", Definitions.NotFoundBehavior.After))
    End Sub

    <Fact>
    Public Sub AListedMatchIsTheResultNodeThePanesCountStepThroughAndReplace()
        ' A text given makes the node a listed match whatever its builder (CommandBase3 lists every match so).
        Dim tree As New System.Windows.Forms.TreeView()
        Dim node As SymbolTreeNode = TreeViewHelper.AddNode(Nothing, tree, tree.Nodes, "", "", "", Nothing, "", "", Nothing, Nothing, Nothing, Nothing,
            Definitions.OnOffSetting.FalseValue, Definitions.InsertScope.FalseValue, "customer.Deposit(1)", Definitions.CommandVisibility.Normal,
            New SolutionNodeBuilder(Nothing), Nothing)
        Assert.Equal(Definitions.NodeKind.Result, node.GetKind())
    End Sub
End Class
