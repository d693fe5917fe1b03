''' <summary>
''' The XML export gives each parameter the modifiers it is declared with.
''' SortCodeElements keeps a file's Option statements, imports and attributes at its head.
''' </summary>
Public Class ExportAndSortHeadTests

    <Fact>
    Public Sub TheExportGivesAByRefAnOptionalAndAParamArrayParameterTheirModifiers()
        Dim start As New Start()
        ' One parameter each is declared ByRef, Optional ByVal, and ByVal ParamArray, in that
        ' order.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Adder.vb"), "Public Class Adder" & vbCrLf &
            "    Public Sub Add(ByRef total As Integer, Optional ByVal times As Integer = 1, ByVal ParamArray parts() As String)" & vbCrLf &
            "    End Sub" & vbCrLf & "End Class" & vbCrLf)
        ' The export writes Sample.xml next to the solution, and the assertion below reads it.
        start.Run("/command", "XMLGenerationDocumentation")

        Dim xml As String = start.ReadFile("Sample.xml")
        For Each expected As String In {"total|ByRef", "times|Optional ByVal", "parts|ByVal ParamArray"}
            Dim parts() As String = expected.Split("|"c)
            ' The part between the name and Modifiers may contain any text except another <Name>,
            ' so each parameter's modifiers must appear before the next parameter starts.
            Assert.Matches("<Name>" & parts(0) & "</Name>((?!<Name>)[\s\S])*<Modifiers>" & parts(1) & "</Modifiers>", xml)
        Next
    End Sub

    <Fact>
    Public Sub TheSortKeepsTheOptionStatementsImportsAndAttributeAtTheHeadAndSortsTheClasses()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Head.vb"), String.Join(vbCrLf, "Option Strict On", "Option Explicit On", "",
            "Imports System.Text", "Imports System.IO", "", "<Assembly: System.Reflection.AssemblyTrademark(""zoo"")>", "",
            "Public Class Zeta", "End Class", "", "Public Class Alpha", "End Class", ""))
        start.Run("/edit", "VbSample/Head.vb", "/goto", "9,5", "/command", "SortCodeElements", "/saveall")

        ' The anchor ^ requires the Option statements at the very start of the file. Options and
        ' imports are each expected sorted, with the attribute still after the imports and Alpha
        ' now before Zeta; \s+ accepts any blank lines between them.
        Assert.Matches("^Option Explicit On\s+Option Strict On\s+Imports System.IO\s+Imports System.Text\s+<Assembly: [^>]+>\s+Public Class Alpha\s+End Class\s+Public Class Zeta", start.ReadFile("VbSample/Head.vb"))
    End Sub
End Class
