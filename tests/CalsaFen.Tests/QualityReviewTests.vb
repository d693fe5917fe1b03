Imports System.Text.RegularExpressions

''' <summary>
''' ReviewQuality builds the solution first, runs the reviews checked in its dialog and
''' lists the violations in its results window; going to a violation shows it. The sample's
''' VbSample/OrderBook.vb (a local named x, a method before a field) and OrderForm (two access keys
''' O, a text box and a button swapped in the tab order) are its input.
''' </summary>
Public Class QualityReviewTests

    ''' <summary>A fresh sample whose start reads an options file of its own (none, or the given one).</summary>
    Private Shared Function NewStart(Optional ByVal options As String = Nothing) As Start
        Dim start As New Start()
        start.Variables("XDG_CONFIG_HOME") = start.Folder
        If options IsNot Nothing Then
            Dim folder As String = Path.Combine(start.Folder, "CalsaFen Software", "CalsaFen7")
            Directory.CreateDirectory(folder)
            File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), options)
        End If
        Return start
    End Function

    ''' <summary>Rules as the rule editors save them: local variables have two characters or more
    ''' (nomenclature); methods have five code lines or fewer (programming rules).</summary>
    Private Const ReviewRules As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><PersonalOptions><QualityReviewAdminOptions><NomenclatureRulesReviewAdminOptions>" &
        "<AllowedAcronyms /><NomenclatureRules><NomenclatureRule><Active>True</Active><ID>LocalNameLength</ID>" &
        "<Description>Local variable names have two characters or more</Description><Kind>MethodVariableProperties</Kind>" &
        "<WhenConditions /><Type>2</Type><NameCondition><PropertyName>NameLength</PropertyName><PropertyKind>0</PropertyKind>" &
        "<Operator>8</Operator><PropertyValue><SingleValue><Text>2</Text><Type>System.Int32</Type><Value>2</Value></SingleValue>" &
        "<MultipleValues /></PropertyValue></NameCondition></NomenclatureRule></NomenclatureRules></NomenclatureRulesReviewAdminOptions>" &
        "<ProgrammingRulesReviewAdminOptions><ProgrammingRules><ProgrammingRule><Active>True</Active><ID>ShortMethods</ID>" &
        "<Description>Methods have five code lines or fewer</Description><Kind>MethodProperties</Kind><WhenConditions /><Type>1</Type>" &
        "<ObjectPropertiesCondition><PropertyName>CodeLineCount</PropertyName><PropertyPath>CodeLineCount</PropertyPath><PropertyKind>0</PropertyKind>" &
        "<Operator>10</Operator><PropertyValue><SingleValue><Text>5</Text><Type>System.Int32</Type><Value>5</Value></SingleValue>" &
        "<MultipleValues /></PropertyValue></ObjectPropertiesCondition></ProgrammingRule></ProgrammingRules></ProgrammingRulesReviewAdminOptions>" &
        "</QualityReviewAdminOptions></PersonalOptions>"

    <Fact>
    Public Sub TheCheckedReviewsListTheSamplesViolationsAndNextResultGoesToOne()
        Dim start As Start = NewStart(ReviewRules)
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Nomenclature|Programming|Tab index|Access keys|Code elements order", "/command", "NextResult")

        Assert.Contains("Build succeeded.", output)
        Dim pane As String = output.Substring(output.IndexOf("toolwindow ""Show Review quality"""))
        Assert.Contains(String.Join(vbLf, {
            "      OrderBook.vb",
            "        OrderBook",
            "          AddOrder(String)",
            "            [CodeElementsOrderReview] Unexpected code element. Code element expected here: VbSample.OrderBook._orders.",
            "            x",
            "              [NomenclatureRulesReview] [Method variable properties][LocalNameLength] Local variable names have two characters or more",
            "      OrderForm.vb",
            "        OrderForm",
            "          OrderTextBox",
            "            [TabIndexReview] Wrong tab index: position 2, expected 1.",
            "          OpenButton",
            "            [AccessKeysReview] Access key 'O' is also used by control 'OrderLabel'.",
            "            [TabIndexReview] Wrong tab index: position 1, expected 2."}), pane)
        Assert.Contains(String.Join(vbLf, {
            "          Total(List(Of Integer))",
            "            [ProgrammingRulesReview] [Method properties][ShortMethods] Methods have five code lines or fewer"}), pane)
        Assert.DoesNotContain("AddOrder(String)" & vbLf & "            [ProgrammingRulesReview]", pane)
        ' Only the local named x breaks the rule; the label (tab index 0, first on the form) is in place.
        Assert.Equal(1, Regex.Matches(pane, "\[NomenclatureRulesReview\]").Count)
        Assert.DoesNotContain("OrderLabel" & vbLf & "            [TabIndexReview]", pane)
        ' NextResult went to the first violation: Account.Opened, in the code window at its start.
        Assert.Contains("document " & Path.Combine(start.Folder, "CsSample", "Account.cs") & vbLf & "caret 14,9", output)
    End Sub

    <Fact>
    Public Sub NextResultGoesToTheDeclarationOfALocalInCSharpAndInVisualBasic()
        ' Locals are not in the code model: NextResult finds them among their method's declarations.
        Dim start As Start = NewStart(ReviewRules)
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Ledger.cs"), "namespace CsSample" & vbLf & "{" & vbLf & "    public class Ledger" & vbLf & "    {" & vbLf &
            "        public int Sum()" & vbLf & "        {" & vbLf & "            int s = 0;" & vbLf & "            return s;" & vbLf & "        }" & vbLf & "    }" & vbLf & "}" & vbLf)
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Nomenclature", "/command", "NextResult", "/command", "NextResult")

        Assert.Contains("Sum()" & vbLf & "              s" & vbLf & "                [NomenclatureRulesReview]", output)
        Assert.DoesNotContain("not found", output)
        Assert.Contains("document " & Path.Combine(start.Folder, "VbSample", "OrderBook.vb") & vbLf & "caret 7,1", output)
    End Sub

    <Fact>
    Public Sub ASolutionThatDoesNotBuildGivesTheCodesMessageAndReviewsNothing()
        Dim start As Start = NewStart()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Broken.vb"), "Public Class Broken" & vbLf & "    Dim value As UnknownType" & vbLf & "End Class" & vbLf)
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Tab index")

        Assert.Contains("Build FAILED.", output)
        Assert.Contains("CalsaFen 7.0: Solution with build errors." & vbLf, output)
        Assert.Contains("CalsaFen 7.0: Review quality: operation cancelled.", output)
        Assert.DoesNotContain("[TabIndexReview]", output)
    End Sub

    <Fact>
    Public Sub ProgrammingRulesSavedForProjectsAndControlsReportThere()
        ' The review's project and control hooks name their kinds by letter (k/l, z/aa): they must
        ' be the kinds a saved rule names (ProjectProperties, ControlProperties).
        Dim rule As String = "<ProgrammingRule><Active>True</Active><ID>{0}</ID><Description>{1}</Description><Kind>{2}</Kind><WhenConditions /><Type>1</Type>" &
            "<ObjectPropertiesCondition><PropertyName>{3}</PropertyName><PropertyPath>{3}</PropertyPath><PropertyKind>0</PropertyKind><Operator>{4}</Operator>" &
            "<PropertyValue><SingleValue><Text>{5}</Text><Type>{6}</Type><Value>{5}</Value></SingleValue><MultipleValues /></PropertyValue></ObjectPropertiesCondition></ProgrammingRule>"
        Dim start As Start = NewStart("<?xml version=""1.0"" encoding=""utf-8""?><PersonalOptions><QualityReviewAdminOptions><ProgrammingRulesReviewAdminOptions><ProgrammingRules>" &
            String.Format(rule, "LibNames", "Project names end with Lib", "ProjectProperties", "Name", 6, "Lib", "System.String") &
            String.Format(rule, "FirstTabs", "Controls have tab index 1 or less", "ControlProperties", "TabIndex", 10, 1, "System.Int32") &
            "</ProgrammingRules></ProgrammingRulesReviewAdminOptions></QualityReviewAdminOptions></PersonalOptions>")
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Programming")

        Dim pane As String = output.Substring(output.IndexOf("toolwindow ""Show Review quality"""))
        Assert.Contains("    CsSample" & vbLf & "      [ProgrammingRulesReview] [Project properties][LibNames] Project names end with Lib", pane)
        Assert.Contains(String.Join(vbLf, {
            "      OrderForm.vb",
            "        OrderForm",
            "          OrderTextBox",
            "            [ProgrammingRulesReview] [Control properties][FirstTabs] Controls have tab index 1 or less"}), pane)
        Assert.DoesNotContain("OpenButton" & vbLf & "            [ProgrammingRulesReview]", pane)
    End Sub

    <Fact>
    Public Sub ARuleAddedOnTheNomenclaturePageIsReportedByTheReview()
        Dim start As Start = NewStart()
        start.Run("/command", "Options", "/answer", "Nomenclature rules review|Add|ID=LocalPrefix|Description=Local names start with l|Method variable properties|Prefix 1=l|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature")

        Assert.Contains("            x" & vbLf & "              [NomenclatureRulesReview] [Method variable properties][LocalPrefix] Local names start with l (Name 'x' should have prefix 'l'.)", start.Output)
    End Sub

    <Fact>
    Public Sub LocalsOfAClassOfTheProjectOrOfAnImportedOneAreReviewedAndNextResultGoesToThem()
        ' A local is kept when its type resolves, in the project's source or through the file's
        ' imports in a referenced assembly; Nowhere exists nowhere (the reader reads #If False too).
        Dim start As Start = NewStart(ReviewRules.Replace("<Value>2<", "<Value>10<"))
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Pantry.cs"), String.Join(vbLf, {"using System.Text;", "namespace CsSample", "{", "    public class Pantry", "    {",
            "        public void Stock()", "        {", "            Account plums;", "            StringBuilder figs = new StringBuilder();", "        }", "    }", "}"}))
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Grocer.vb"), String.Join(vbLf, {"Imports System.Text", "Public Class Grocer", "    Public Sub Sell()",
            "        Dim melons As Customer", "        Dim grapes As New StringBuilder", "#If False Then", "        Dim kiwis As Nowhere", "#End If", "    End Sub", "End Class"}))
        ' The seventh result: Account's total (in a getter), Branch's customer, plums, figs, CustomerForm's customer, melons, grapes.
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Nomenclature", "/command", "NextResult", "/command", "NextResult", "/command", "NextResult",
                                         "/command", "NextResult", "/command", "NextResult", "/command", "NextResult", "/command", "NextResult")

        Assert.Contains("Stock()" & vbLf & "              plums" & vbLf & "                [NomenclatureRulesReview]", output)
        Assert.Contains(vbLf & "              figs" & vbLf & "                [NomenclatureRulesReview]", output)
        Assert.Contains("Sell()" & vbLf & "            melons" & vbLf & "              [NomenclatureRulesReview]", output)
        Assert.Contains(vbLf & "            grapes" & vbLf & "              [NomenclatureRulesReview]", output)
        Assert.DoesNotContain("kiwis", output)
        Assert.DoesNotContain("not found", output)
        Assert.Contains("document " & Path.Combine(start.Folder, "VbSample", "Grocer.vb") & vbLf & "caret 5,1", output)
    End Sub

    <Fact>
    Public Sub AProgrammingRuleWithAConditionAddedOnThePageIsReported()
        ' The page offers the operators of the chosen property's kind (text: starting with, ...).
        Dim start As Start = NewStart()
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=FilePrefix|Description=File names start with C|File properties|(Name)|Starting with|Value=C|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        Assert.Contains("      Account.cs" & vbLf & "        [ProgrammingRulesReview] [File properties][FilePrefix] File names start with C", start.Output)
        Assert.DoesNotContain("Customer.vb" & vbLf & "        [ProgrammingRulesReview]", start.Output)
    End Sub

    <Fact>
    Public Sub RulesOfEveryKindTheRulePagesListAreFollowed()
        ' Method properties was a blank entry of the programming page; a new name condition rule had no properties.
        Dim start As Start = NewStart()
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=ShortMethods|Description=Methods have five code lines or fewer|Method properties|CodeLineCount|<=|Value=5|OK|" &
                  "Nomenclature rules review|Add|ID=LocalLength|Description=Locals have three characters or more|Method variable properties|Name condition rule|NameLength|>=|Value=3|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature|Programming")

        Assert.Contains("          Total(List(Of Integer))" & vbLf & "            [ProgrammingRulesReview] [Method properties][ShortMethods]", start.Output)
        Assert.DoesNotContain("AddOrder(String)" & vbLf & "            [ProgrammingRulesReview]", start.Output)
        Assert.Contains("            x" & vbLf & "              [NomenclatureRulesReview] [Method variable properties][LocalLength]", start.Output)
        Assert.Equal(1, Regex.Matches(start.Output, "\[LocalLength\]").Count)
    End Sub

    <Fact>
    Public Sub AParameterCollectionRuleIsReportedOnlyOnElementsWithParameters()
        ' A count of one parameter: Greet has two; the class Program has no parameter list at all.
        Dim start As Start = NewStart()
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=OneParameter|Description=Methods take one parameter|Parameter collection|Count of Parameter collection=1|=|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        Assert.Contains("          Greet(String, Boolean)" & vbLf & "            [ProgrammingRulesReview] [Parameter collection][OneParameter]", start.Output)
        Assert.DoesNotContain("        Program" & vbLf & "          [ProgrammingRulesReview]", start.Output)
    End Sub

    <Fact>
    Public Sub ACollectionItemRuleWithAConditionAddedOnThePageIsReported()
        ' One .vb file is enough: CsSample has none.
        Dim start As Start = NewStart()
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=VbFiles|Description=Projects have a VB file|File collection|At least one item of File collection|all|Add|(Name)|Ending with|Value=.vb|OK|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Programming")

        Assert.Contains("    CsSample" & vbLf & "      [ProgrammingRulesReview] [File collection][VbFiles] Projects have a VB file", start.Output)
        Assert.DoesNotContain("    VbSample" & vbLf & "      [ProgrammingRulesReview]", start.Output)
    End Sub

End Class
