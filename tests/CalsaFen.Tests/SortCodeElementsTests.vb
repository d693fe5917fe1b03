''' <summary>
''' SortCodeElements rewrites the active VB or C# file in the order of the per-language
''' sort options (by name when there are none), with the region of each rule, and refuses a
''' preprocessor #If outside a method and duplicated imports with the code's messages.
''' </summary>
Public Class SortCodeElementsTests

    ''' <summary>A fresh sample whose start reads these options (none when Nothing).</summary>
    Private Shared Function StartWith(ByVal options As String) As Start
        Dim start As New Start()
        ' The folder is created even without options; with Nothing no options file exists there
        ' and members sort by name.
        Dim folder As String = Path.Combine(start.Folder, "config", "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(folder)
        If options IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), options)
        ' Pointing XDG_CONFIG_HOME at this config folder makes the start read the options file
        ' written above.
        start.Variables("XDG_CONFIG_HOME") = Path.Combine(start.Folder, "config")
        Return start
    End Function

    Private Shared Function Rule(ByVal kind As String, ByVal region As String, ByVal sorting As String) As String
        ' Each rule sets a kind, Accesses and Contexts of 1, a region name (empty for no region)
        ' and a criterion such as Name or ExistingOrder; for example Rule("Field", "Fields",
        ' "Name") puts the fields, by name, in a region Fields.
        Return "<ChildCodeElement><Kind>" & kind & "</Kind><Accesses>1</Accesses><Contexts>1</Contexts><Name>" & region & "</Name><SortingCriteria>" & sorting & "</SortingCriteria></ChildCodeElement>"
    End Function

    Private Shared Function Lines(ByVal ParamArray text() As String) As String
        ' The final CRLF matches a file ending with a line break, since the results are compared
        ' exactly.
        Return String.Join(vbCrLf, text) & vbCrLf
    End Function

    <Fact>
    Public Sub TheClassMembersComeOutInTheOrderOfTheRulesWithTheRegionOfTheirRule()
        Dim start As Start = StartWith("<PersonalOptions><SortCodeElementsAdminOptions><VBNETSortCodeElementsAdminOptions><Class>" &
            Rule("Field", "Fields", "Name") & Rule("Constructor", "", "Name") & Rule("Method", "", "Name") & Rule("Property", "", "ExistingOrder") &
            "</Class></VBNETSortCodeElementsAdminOptions></SortCodeElementsAdminOptions></PersonalOptions>")
        ' The caret is only inside the class; the whole active file is rewritten.
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "10,5", "/command", "SortCodeElements", "/saveall")
        Assert.Contains("command TalsaLin.SortCodeElements done", start.Output)
        ' Only the field rule has a region, so only the fields get #Region "Fields"; properties
        ' keep ExistingOrder, so Name stays before Balance although Balance comes first by name,
        ' and the Serializable attribute stays above its class.
        Assert.Equal(Lines("<Serializable()>", "Public Class Customer", "", "#Region ""Fields""", "",
            "    Private _balance As Decimal", "    Private _name As String", "    Public Shared Created As Integer", "", "#End Region", "",
            "    Public Sub New(ByVal name As String)", "        _name = name", "        Created += 1", "    End Sub", "",
            "    Public Sub Deposit(ByVal amount As Decimal)", "        If amount <= 0 Then", "            Throw New ArgumentOutOfRangeException(""amount"")", "        End If", "        _balance += amount", "    End Sub", "",
            "    Public Property Name() As String", "        Get", "            Return _name", "        End Get", "        Set(ByVal value As String)", "            _name = value", "        End Set", "    End Property", "",
            "    Public ReadOnly Property Balance() As Decimal", "        Get", "            Return _balance", "        End Get", "    End Property", "",
            "End Class"), start.ReadFile("VbSample/Customer.vb"))
    End Sub

    ''' <summary>
    ''' Without options every member sorts by name; a comment goes with the member below it, and the
    ''' sorted text (whose members no longer follow the blank lines of the original) sorts again to itself.
    ''' </summary>
    <Fact>
    Public Sub WithoutOptionsTheMembersSortByNameWithTheirCommentsAndSortingAgainChangesNothing()
        Dim start As Start = StartWith(Nothing)
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Shapes.cs"), Lines("using System.Text;", "using System;", "", "namespace CsSample", "{",
            "    // A square.", "    public class Square", "    {", "        public int Side;", "", "        public int Area() { return Side * Side; }", "",
            "        public Square(int side)", "        {", "            Side = side;", "        }", "    }", "",
            "    /// <summary>A circle.</summary>", "    public class Circle", "    {", "        public double Radius;", "    }", "}"))
        ' The imports sort too; Circle comes before Square with its doc comment, and in Square the
        ' constructor sorts by its name, Square, after Area and Side.
        Dim sorted As String = Lines("using System;", "using System.Text;", "", "namespace CsSample", "{",
            "    /// <summary>A circle.</summary>", "    public class Circle", "    {", "        public double Radius;", "    }", "",
            "    // A square.", "    public class Square", "    {", "        public int Area() { return Side * Side; }", "", "        public int Side;", "",
            "        public Square(int side)", "        {", "            Side = side;", "        }", "    }", "}")
        start.Run("/edit", "CsSample/Shapes.cs", "/goto", "9,5", "/command", "SortCodeElements", "/saveall")
        Assert.Equal(sorted, start.ReadFile("CsSample/Shapes.cs"))
        ' Sorting the sorted text again must give exactly the same text.
        start.Run("/edit", "CsSample/Shapes.cs", "/goto", "9,5", "/command", "SortCodeElements", "/saveall")
        Assert.Equal(sorted, start.ReadFile("CsSample/Shapes.cs"))
    End Sub

    ''' <summary>The kind box of the rule dialog offers fields, as the sorter knows them.</summary>
    <Fact>
    Public Sub AFieldRuleAddedOnThePagePutsTheFieldsFirstInTheNextSort()
        Dim start As Start = StartWith(Nothing)
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Order.vb"), Lines("Public Class Order", "", "    Public Sub Add()", "    End Sub", "", "    Private count As Integer", "", "End Class"))
        ' The answer opens the VB.NET Class order, adds a Field rule and closes both dialogs; the
        ' field comes first and the method, which no rule names, follows it.
        start.Run("/command", "Options", "/answer", "Code elements order\VB.NET|Class|Add|Field|OK|OK", "/edit", "VbSample/Order.vb", "/goto", "3,5", "/command", "SortCodeElements", "/saveall")
        Assert.Equal(Lines("Public Class Order", "", "    Private count As Integer", "", "    Public Sub Add()", "    End Sub", "", "End Class"), start.ReadFile("VbSample/Order.vb"))
    End Sub

    <Fact>
    Public Sub DuplicatedImportsAndAnIfOutsideAMethodAreRefusedWithTheirMessageAndTheTextStays()
        Dim start As Start = StartWith(Nothing)
        Dim duplicated As String = Lines("Imports System.Text", "Imports System.IO", "Imports System.Text", "", "Public Class Order", "", "    Private _number As Integer", "", "    Private _lines As String", "", "End Class")
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Order.vb"), duplicated)
        ' System.Text is imported twice, so the sort stops with a message naming it and the file
        ' stays as written.
        start.Run("/edit", "VbSample/Order.vb", "/goto", "7,5", "/command", "SortCodeElements", "/saveall")
        Assert.Contains("Duplicated code element 'System.Text'", start.Output)
        Assert.Equal(duplicated, start.ReadFile("VbSample/Order.vb"))
        Dim conditional As String = Lines("Public Class Order", "#If DEBUG Then", "    Private _debug As Boolean", "#End If", "", "    Private _number As Integer", "", "    Private _lines As String", "", "End Class")
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Order.vb"), conditional)
        start.Run("/edit", "VbSample/Order.vb", "/goto", "6,5", "/command", "SortCodeElements", "/saveall")
        Assert.Contains("not allowed outside a method (line 2)", start.Output)
        Assert.Equal(conditional, start.ReadFile("VbSample/Order.vb"))
    End Sub
End Class
