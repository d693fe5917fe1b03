''' <summary>
''' A type tag in the field nomenclature names the field of a converted field;
''' a code template expanded in a method fills the class, member and parameter variables.
''' </summary>
Public Class TemplatesAndTagsTests

    ''' <summary>A fresh sample with these options and VbSample/Kw.vb holding these lines.</summary>
    Private Shared Function StartWith(ByVal options As String, ByVal ParamArray lines() As String) As Start
        Dim start As New Start()
        ' Lines are joined with CR LF, and one more is appended so the file ends with a line
        ' break.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Kw.vb"), String.Join(vbCrLf, lines) & vbCrLf)
        ' The options are wrapped in the PersonalOptions root and written before Run, so the start
        ' reads them when it begins.
        start.WriteOptions("<PersonalOptions>" & options & "</PersonalOptions>")
        Return start
    End Function

    <Fact>
    Public Sub TheTypeTagOfTheFieldNomenclatureNamesTheConvertedField()
        ' The field name is the type prefix followed by the property name. The type tag maps
        ' System.Int32 from mscorlib to "int", so _level As Integer becomes the field intLevel
        ' behind the property Level.
        Dim start As Start = StartWith("<NewMethodAssistantAdminOptions><VBNETNewMethodAssistantAdminOptions><PropertyFieldNomenclature>$P[TypePrefix]$P[PropertyName]</PropertyFieldNomenclature>" &
            "</VBNETNewMethodAssistantAdminOptions></NewMethodAssistantAdminOptions><TypeTagsAdminOptions><TypeTags><TypeTag><AssemblyName>mscorlib</AssemblyName>" &
            "<TypeName>System.Int32</TypeName><Tag>int</Tag></TypeTag></TypeTags></TypeTagsAdminOptions>",
            "Public Class Kw", "    Private _level As Integer = 5", "End Class")
        start.Run("/edit", "VbSample/Kw.vb", "/select", "2-2", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("| Name | Level | Field | intLevel |", start.Output)
        Assert.Contains("            Return intLevel" & vbCrLf, start.ReadFile("VbSample/Kw.vb"))
        ' The declaration is renamed and keeps its initializer, while the getter returns the
        ' renamed field.
        Assert.Contains("    Private intLevel As Integer = 5" & vbCrLf, start.ReadFile("VbSample/Kw.vb"))
    End Sub

    <Fact>
    Public Sub ACodeTemplateExpandedInAMethodFillsItsClassMemberAndParameters()
        ' The template prints the class, the member and the function's parameter names and types
        ' after a VB comment mark. Its keyword, info, sits alone on the method's first body line.
        Dim start As Start = StartWith("<CodeTemplatesAdminOptions><CodeTemplates><CodeTemplate><Description>Info</Description><Language>2</Language>" &
            "<Text>' $P[ClassName].$P[MemberName]($P[FunctionParameterName] As $P[FunctionParameterType])</Text><ExpansionKeyword>info</ExpansionKeyword></CodeTemplate></CodeTemplates></CodeTemplatesAdminOptions>",
            "Public Class Kw", "    Public Function Three(ByVal size As Integer, ByVal label As String) As Integer", "        info", "        Return 0", "    End Function", "End Class")
        start.Run("/edit", "VbSample/Kw.vb", "/goto", "3,13", "/command", "ExpandKeyword", "/saveall")
        ' The names are joined by ", ", and so are the types, giving "size, label As Integer,
        ' String". The keyword line is replaced, and Return 0 follows unchanged.
        Assert.Contains("        ' Kw.Three(size, label As Integer, String)" & vbCrLf & "        Return 0", start.ReadFile("VbSample/Kw.vb"))
    End Sub
End Class
