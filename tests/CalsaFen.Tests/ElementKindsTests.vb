''' <summary>
''' Each code element is taken for its own kind by the sort rules, the review's
''' rules and the header templates (C# indexers and conversion operators, module and structure
''' fields, Sub delegates, Declare statements).
''' </summary>
Public Class ElementKindsTests

    ''' <summary>
    ''' The trailing vbCrLf makes the expected text end in a line break, like the saved files it is
    ''' compared with.
    ''' </summary>
    Private Shared Function Lines(ByVal ParamArray text() As String) As String
        Return String.Join(vbCrLf, text) & vbCrLf
    End Function

    ''' <summary>A nomenclature rule of this kind that every name breaks (100 characters or more).</summary>
    Private Shared Function LongNameRule(ByVal kind As String) As String
        ' Both ID and Kind take the kind passed in, so the review tags each finding with that
        ' kind, as in [ModuleFieldProperties].
        Return "<NomenclatureRule><Active>True</Active><ID>" & kind & "</ID><Description>Long</Description><Kind>" & kind & "</Kind><WhenConditions /><Type>2</Type>" &
            "<NameCondition><PropertyName>NameLength</PropertyName><PropertyKind>0</PropertyKind><Operator>8</Operator><PropertyValue><SingleValue><Text>100</Text>" &
            "<Type>System.Int32</Type><Value>100</Value></SingleValue><MultipleValues /></PropertyValue></NameCondition></NomenclatureRule>"
    End Function

    ''' <summary>A VB header template named after its header kind (AppliesTo).</summary>
    Private Shared Function Header(ByVal name As String, ByVal appliesTo As Integer) As String
        ' Language 2 is the one the VB templates use elsewhere in these tests. The text is a VB
        ' comment line naming the header plus a line feed, so an inserted header reads "' Sub
        ' delegate" on the line above its element.
        Return "<CodeElementHeader><Description>" & name & "</Description><Language>2</Language><Text>' " & name & vbLf & "</Text><AppliesTo>" & appliesTo & "</AppliesTo></CodeElementHeader>"
    End Function

    <Fact>
    Public Sub ACSharpIndexerAndConversionOperatorArePlacedByTheRulesAddedOnThePage()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Box.cs"), Lines("namespace CsSample", "{", "    public class Box", "    {",
            "        public int Total() { return 0; }", "", "        public static implicit operator int(Box value) { return 0; }", "",
            "        public int this[int index] { get { return index; } }", "    }", "}"))
        ' The answer string adds Indexer and then Conversion operator to the C# class order on the
        ' options page. The goto at 5,9 puts the caret inside Box on Total's declaration, so the
        ' sort applies to that class.
        start.Run("/command", "Options", "/answer", "Code elements order\C#|Class|Add|Indexer|OK|Add|Conversion operator|OK|OK",
                  "/edit", "CsSample/Box.cs", "/goto", "5,9", "/command", "SortCodeElements", "/saveall")
        ' The expected order is indexer, then conversion operator, then the method, with the blank
        ' lines between members kept.
        Assert.Equal(Lines("namespace CsSample", "{", "    public class Box", "    {", "        public int this[int index] { get { return index; } }", "",
            "        public static implicit operator int(Box value) { return 0; }", "", "        public int Total() { return 0; }", "    }", "}"), start.ReadFile("CsSample/Box.cs"))
    End Sub

    <Fact>
    Public Sub ModuleAndStructureFieldsMeetTheirOwnRulesAndSubDelegatesAndDeclaresGetTheirHeaders()
        Dim start As New Start()
        ' Both nomenclature rules break on every name, so each field of the kinds they cover is
        ' reported. Every header is named after its kind, so the inserted text shows which kind
        ' each element was taken for.
        start.WriteOptions("<PersonalOptions><QualityReviewAdminOptions><NomenclatureRulesReviewAdminOptions><AllowedAcronyms /><NomenclatureRules>" &
            LongNameRule("ModuleFieldProperties") & LongNameRule("StructFieldProperties") & "</NomenclatureRules></NomenclatureRulesReviewAdminOptions></QualityReviewAdminOptions>" &
            "<CodeElementHeadersAdminOptions><CodeElementHeaders>" & Header("Type", 62) & Header("Field", 2048) & Header("Sub delegate", 64) &
            Header("Function delegate", 128) & Header("External declaration", 512) & Header("Function", 524288) & "</CodeElementHeaders></CodeElementHeadersAdminOptions></PersonalOptions>")
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Kinds.vb"), Lines("Public Module Tools", "    Private _calls As Integer",
            "    Public Declare Function GetTickCount Lib ""kernel32"" () As Integer", "End Module", "", "Public Structure Spot", "    Public X As Integer", "End Structure", "",
            "Public Delegate Sub Notify(ByVal text As String)"))
        ' Headers are inserted into the whole file and saved before the nomenclature review runs
        ' on the same project.
        Dim output As String = start.Run("/edit", "VbSample/Kinds.vb", "/goto", "2,5", "/command", "InsertCodeElementHeaders", "/answer", "Current file", "/saveall",
                                         "/command", "ReviewQuality", "/answer", "Nomenclature")
        ' The review output nests the type, then its element two spaces deeper, then one finding
        ' per broken rule two spaces deeper again.
        Assert.Contains(String.Join(vbLf, {"        Tools", "          _calls", "            [NomenclatureRulesReview] [Class field properties][ModuleFieldProperties] Long",
            "            [NomenclatureRulesReview] [Class field properties][StructFieldProperties] Long", "        Spot", "          X",
            "            [NomenclatureRulesReview] [Class field properties][ModuleFieldProperties] Long"}), output)
        Dim text As String = start.ReadFile("VbSample/Kinds.vb")
        ' The Declare is expected to get the External declaration header at its own indent, not
        ' the Function header.
        Assert.Contains("    ' External declaration" & vbCrLf & "    Public Declare Function", text)
        ' A delegate declared with Sub gets the Sub delegate header, not the Function delegate
        ' one.
        Assert.Contains("' Sub delegate" & vbCrLf & "Public Delegate Sub Notify", text)
    End Sub
End Class
