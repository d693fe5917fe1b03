''' <summary>
''' The external declaration kind has its name, a member's two override
''' words are both read, and a method's own declaration is not reviewed as one of its locals.
''' </summary>
Public Class ModifiersAndKindsTests

    <Fact>
    Public Sub TheHeadersReviewNamesTheKindOfADeclareFunctionWithoutAHeader()
        Dim start As New Start()
        ' The module declares an external function with no documentation comment above it, so the
        ' headers review has exactly this element to report; vbCrLf joins the lines as Visual
        ' Basic source.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Tools.vb"), String.Join(vbCrLf, {"Public Module Tools",
            "    Public Declare Function GetTickCount Lib ""kernel32"" () As Integer", "End Module", ""}))
        ' The first Run goes through the headers review page of Options, answers with the External
        ' declaration entry and then OK, and saves. The second Run reviews with only Code element
        ' headers checked, so any reported line comes from that review.
        Dim output As String = start.Run("/command", "Options", "/answer", "Code element headers review|External declaration|OK",
                                         "/command", "ReviewQuality", "/answer", "Code element headers")

        ' The element is named by its full name, project namespace VbSample then module then
        ' function, together with the kind's name.
        Assert.Contains("[CodeElementHeadersReview] External declaration 'VbSample.Tools.GetTickCount' has no header.", output)
    End Sub

    <Fact>
    Public Sub ANotOverridableOverridesFunctionIsExportedWithBothWords()
        Dim start As New Start()
        ' Shape's Overridable Area gives Square something to override, so NotOverridable Overrides
        ' is a valid pair of modifiers and both must be exported.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Shapes.vb"), String.Join(vbCrLf, {"Public Class Shape",
            "    Public Overridable Function Area() As Double", "        Return 0", "    End Function", "End Class", "",
            "Public Class Square", "    Inherits Shape", "    Public NotOverridable Overrides Function Area() As Double", "        Return 1", "    End Function", "End Class", ""}))
        start.Run("/command", "XMLGenerationDocumentation")

        Dim xml As String = start.ReadFile("Sample.xml")
        ' Cutting from Square.Area's FullName up to the next closing Properties tag keeps the
        ' asserts to that member alone, so Shape.Area's properties cannot satisfy them. A missing
        ' tag makes IndexOf return -1 and Substring throw, failing the test.
        Dim square As String = xml.Substring(xml.IndexOf("<FullName>VbSample.Square.Area</FullName>"))
        square = square.Substring(0, square.IndexOf("</Properties>"))
        Assert.Contains("<IsOverrides>True</IsOverrides>", square)
        Assert.Contains("<IsNotOverridable>True</IsNotOverridable>", square)
    End Sub

    <Fact>
    Public Sub ACSharpMethodWithoutAnAccessWordIsNotReviewedAsItsOwnLocal()
        Dim start As New Start()
        ' CsOnly has no access word and a one-line body. CsMulti's body holds the local bad, which
        ' is the only name the rule may flag.
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Locals.cs"), String.Join(vbLf, {"using System;", "namespace CsSample", "{", "    public class Locals", "    {",
            "        void CsOnly() { }", "        void CsMulti()", "        {", "            int bad = 0;", "        }", "    }", "}"}))
        ' The answers add the LocalPrefix rule on method variable properties with prefix l, then
        ' review with only Nomenclature checked.
        Dim output As String = start.Run("/command", "Options", "/answer", "Nomenclature rules review|Add|ID=LocalPrefix|Description=Local names start with l|Method variable properties|Prefix 1=l|OK|OK",
                                         "/command", "ReviewQuality", "/answer", "Nomenclature")

        Assert.Contains("(Name 'bad' should have prefix 'l'.)", output)
        ' Both method names start with Cs and lack the prefix l, so either one taken for a local
        ' would produce one of these messages.
        Assert.DoesNotContain("(Name 'CsOnly'", output)
        Assert.DoesNotContain("(Name 'CsMulti'", output)
    End Sub
End Class
