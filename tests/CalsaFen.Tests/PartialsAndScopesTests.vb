Imports System.Text.RegularExpressions

''' <summary>
''' The stand-in's code model takes the parts of a partial class together (their
''' access, their overloads, CodeClass2.Parts), and the parameter dialog's scopes keep to the files
''' of the operation.
''' </summary>
Public Class PartialsAndScopesTests

    <Fact>
    Public Sub APartWithoutAnAccessWordIsExportedWithTheTypesAccessAndItsPublicMembersKept()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Board.vb"), String.Join(vbCrLf, {"Public Class Board", "    Public Sub Fill(ByVal n As Integer)", "    End Sub", "End Class", ""}))
        ' This part has no access word and adds a second Fill overload with two parameters. Both
        ' parts therefore declare Board, and Fill is overloaded across them.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Board2.vb"), String.Join(vbCrLf, {"Partial Class Board", "    Public Sub Fill(ByVal n As Integer, ByVal m As Integer)", "    End Sub", "End Class", ""}))
        ' With only public declarations exported, the part without an access word still has to
        ' appear, along with both overloads.
        start.WriteOptions("<PersonalOptions><XMLGenerationDocumentationAdminOptions><OnlyPublicDeclarations>True</OnlyPublicDeclarations></XMLGenerationDocumentationAdminOptions></PersonalOptions>")
        start.Run("/command", "XMLGenerationDocumentation")

        Dim xml As String = start.ReadFile("Sample.xml")
        ' The tempered group stops at the next FullName, so each match pairs a Board element with
        ' an Access value inside that same element. A count of 2 means both parts export as
        ' Public.
        Assert.Equal(2, Regex.Matches(xml, "<FullName>VbSample.Board</FullName>((?!<FullName>)[\s\S])*<Access>Public</Access>").Count)
        Assert.Equal(2, Regex.Matches(xml, "<FullName>VbSample.Board.Fill</FullName>((?!<FullName>)[\s\S])*<IsOverloaded>True</IsOverloaded>").Count)
    End Sub

    <Fact>
    Public Sub AddLineNumbersOnOpenFilesLeavesAnOpenCSharpFileUnchanged()
        Dim start As New Start()
        Dim account As String = start.ReadFile("CsSample/Account.cs")
        ' OrderForm.vb is open in the designer and Account.cs in the editor, so Open files covers
        ' a VB file and a C# file.
        start.Run("/design", "VbSample/OrderForm.vb", "/edit", "CsSample/Account.cs", "/command", "AddLineNumbers", "/answer", "Open files", "/saveall")

        ' An identical text shows that no line numbers were written into the C# file, while the
        ' next assert shows the VB file got them.
        Assert.Equal(account, start.ReadFile("CsSample/Account.cs"))
        Assert.Matches("(?m)^\d+:", start.ReadFile("VbSample/OrderForm.vb"))
    End Sub
End Class
