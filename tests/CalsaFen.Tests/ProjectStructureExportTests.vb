''' <summary>
''' XMLGenerationDocumentation and HTMLDocumentationGeneration export the solution's
''' projects, files and code elements with their documentation comments, as XML and as HTML through
''' an XSL file of the test's own; with "generate on build" set, a build writes them again.
''' </summary>
Public Class ProjectStructureExportTests

    ''' <summary>The test's XSL: a heading per project and file, a list item "Kind: Name -- summary" per code element.</summary>
    Private Const Xsl As String =
        "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:output method=""html""/>" &
        "<xsl:template match=""/Solution""><html><body><xsl:for-each select=""Projects/Project""><h2><xsl:value-of select=""Properties/Name""/></h2>" &
        "<xsl:for-each select=""Files/File""><h3><xsl:value-of select=""Properties/FileName""/></h3><ul><xsl:apply-templates select=""CodeElements/CodeElement""/></ul></xsl:for-each>" &
        "</xsl:for-each></body></html></xsl:template>" &
        "<xsl:template match=""CodeElement""><li><xsl:value-of select=""Properties/Kind""/>: <xsl:value-of select=""Properties/Name""/>" &
        "<xsl:if test=""Properties/XmlDocComment//summary""> -- <xsl:value-of select=""normalize-space(Properties/XmlDocComment//summary)""/></xsl:if>" &
        "<ul><xsl:apply-templates select=""CodeElements/CodeElement""/></ul></li></xsl:template></xsl:stylesheet>"

    ''' <summary>
    ''' A fresh sample with a VB file of the test's own and options: the HTML page's XSL file (a name
    ''' in the sample's folder; none when empty), its output folder, both pages' "generate on build",
    ''' and the XML page's public-only filter (set with its "generate on build").
    ''' </summary>
    Private Shared Function StartWith(ByVal xslName As String, ByVal htmlOnBuild As Boolean, ByVal xmlOnBuild As Boolean) As Start
        Dim start As New Start()
        ' An empty name gives an empty XslFilePath, which is the not set case. Any other name
        ' becomes a path in the sample folder that need not exist, as with missing.xsl.
        Dim xslFile As String = If(xslName = "", "", Path.Combine(start.Folder, xslName))
        ' The summaries on the class and the function give the HTML its "-- summary" text for
        ' Invoice and Total.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Invoice.vb"),
            "''' <summary>An invoice of the test's own.</summary>" & vbCrLf & "Public Class Invoice" & vbCrLf &
            "    ''' <summary>The amount due.</summary>" & vbCrLf & "    Public Function Total() As Decimal" & vbCrLf &
            "        Return 0" & vbCrLf & "    End Function" & vbCrLf & "End Class" & vbCrLf)
        ' doc.xsl is always written, but it is used only when xslName names it.
        File.WriteAllText(Path.Combine(start.Folder, "doc.xsl"), Xsl)
        ' The options file sits under config/CalsaFen Software/CalsaFen7, and XDG_CONFIG_HOME is
        ' pointed at config below, so this start reads these options.
        Dim folder As String = Path.Combine(start.Folder, "config", "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(folder)
        ' Booleans concatenated into the string render as True or False. xmlOnBuild sets both the
        ' XML page's generate on build and its public-only filter, and the HTML page writes into
        ' the doc folder.
        File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"),
            "<PersonalOptions><HTMLDocumentationGenerationAdminOptions><XslFilePath>" & xslFile & "</XslFilePath>" &
            "<GenerateOnBuild>" & htmlOnBuild & "</GenerateOnBuild><Location>" & Path.Combine(start.Folder, "doc") & "</Location></HTMLDocumentationGenerationAdminOptions>" &
            "<XMLGenerationDocumentationAdminOptions><GenerateOnBuild>" & xmlOnBuild & "</GenerateOnBuild><OnlyPublicDeclarations>" & xmlOnBuild & "</OnlyPublicDeclarations></XMLGenerationDocumentationAdminOptions></PersonalOptions>")
        start.Variables("XDG_CONFIG_HOME") = Path.Combine(start.Folder, "config")
        Return start
    End Function

    <Fact>
    Public Sub XmlAndHtmlHoldTheSampleClassesMembersAndComments()
        Dim start As Start = StartWith("doc.xsl", False, False)
        ' Both commands run in one start. The XML uses no public filter here, so private members
        ' such as _startCount are exported.
        start.Run("/command", "XMLGenerationDocumentation", "/command", "HTMLDocumentationGeneration")

        Dim xml As String = start.ReadFile("Sample.xml")
        Assert.Contains("<Name>CsSample</Name>", xml)
        Assert.Contains("<FullName>CsSample.Account.Deposit</FullName>", xml)
        Assert.Contains("<Name>CanWithdraw</Name>", xml)
        Assert.Contains("<FullName>VbSample.Customer.Balance</FullName>", xml)
        Assert.Contains("<Declaration>Private _startCount As Integer</Declaration>", xml)
        Assert.Contains("A bank account with its movements.", xml)
        ' The page is written to the Location folder under the solution's name.
        Dim html As String = start.ReadFile("doc/Sample.htm")
        Assert.Contains("<h3>Customer.vb</h3>", html)
        ' The XSL's item template writes Kind: Name, the normalized summary, then a nested list.
        ' The opening ul right after the summary shows Invoice's members nested under it.
        Assert.Contains("<li>Class: Invoice -- An invoice of the test's own.<ul>", html)
        Assert.Contains("<li>Method: Total -- The amount due.", html)
        Assert.Contains("<li>Class: Account -- A bank account with its movements.", html)
    End Sub

    <Fact>
    Public Sub APropertyWithGetAndSetIsReadWriteAndAGetOnlyOneReadOnlyInVbAndCSharp()
        Dim start As New Start()
        start.Run("/command", "XMLGenerationDocumentation")

        Dim xml As String = start.ReadFile("Sample.xml")
        For Each expected As String In {"VbSample.Customer.Name ReadWrite", "VbSample.Customer.Balance ReadOnly", "CsSample.Account.Owner ReadWrite", "CsSample.Account.Balance ReadOnly"}
            Dim parts() As String = expected.Split(" "c)
            ' Each entry splits into a full name and an expected value, for example Balance and
            ' ReadOnly. The tempered group keeps the ReadWrite tag inside that member's own
            ' element.
            Assert.Matches("<FullName>" & parts(0) & "</FullName>((?!<FullName>)[\s\S])*<ReadWrite>" & parts(1) & "</ReadWrite>", xml)
        Next
    End Sub

    <Fact>
    Public Sub ABuildWritesAgainOnlyTheFileSetToGenerateOnBuild()
        ' XML is generated on build with the public-only filter; HTML is not generated on build.
        Dim start As Start = StartWith("doc.xsl", False, True)
        start.Run("/command", "Build.BuildSolution")

        ' The project's build line shows the build actually ran.
        Assert.Contains("VbSample -> ", start.Output)
        Dim xml As String = start.ReadFile("Sample.xml")
        Assert.Contains("<FullName>CsSample.Account.Deposit</FullName>", xml)
        ' CanWithdraw is exported without the filter, as the first test shows, but is absent here,
        ' so the rewritten file used the public-only filter. Deposit's presence shows the build
        ' wrote the file.
        Assert.DoesNotContain("<Name>CanWithdraw</Name>", xml)
        ' htmlOnBuild is False, so the build writes no page.
        Assert.False(File.Exists(Path.Combine(start.Folder, "doc", "Sample.htm")))
    End Sub

    <Fact>
    Public Sub HtmlStopsWithTheCodesMessageWhenItsXslFileIsNotSetOrMissing()
        Dim start As Start = StartWith("", False, False)
        start.Run("/command", "HTMLDocumentationGeneration")
        Assert.Contains("CalsaFen 7.0: XSL file not set.", start.Output)

        ' A fresh start gets options naming missing.xsl, which is never written.
        start = StartWith("missing.xsl", False, False)
        start.Run("/command", "HTMLDocumentationGeneration")
        Assert.Contains("CalsaFen 7.0: File of '" & Path.Combine(start.Folder, "missing.xsl") & "' not found.", start.Output)
        ' Neither failure writes the page.
        Assert.False(File.Exists(Path.Combine(start.Folder, "doc", "Sample.htm")))
    End Sub
End Class
