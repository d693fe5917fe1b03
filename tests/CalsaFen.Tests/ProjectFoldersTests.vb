Imports System.Text.RegularExpressions

''' <summary>
''' The folders of a project. Statistics counts no folder as a file and, in its
''' mode with folders, gives each folder a row with the totals of the files under it; the quality
''' review checks file rules on every file, code or not, and folder rules on the folders.
''' </summary>
Public Class ProjectFoldersTests

    ''' <summary>The sample with VbSample/Model/{Price,Discount}.vb, VbSample/Model/Tax/Rate.vb and
    ''' CsSample/Data/Ledger.cs, read with options of its own (none).</summary>
    Private Shared Function NewStart() As Start
        Dim start As New Start()
        start.Variables("XDG_CONFIG_HOME") = start.Folder
        For Each name As String In {"Model/Price.vb", "Model/Discount.vb", "Model/Tax/Rate.vb"}
            Dim filePath As String = Path.Combine(start.Folder, "VbSample", name)
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            File.WriteAllText(filePath, "' Of the model." & vbLf & "Public Class " & Path.GetFileNameWithoutExtension(name) & vbLf & "End Class" & vbLf)
        Next
        Directory.CreateDirectory(Path.Combine(start.Folder, "CsSample", "Data"))
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Data", "Ledger.cs"), "namespace CsSample" & vbLf & "{" & vbLf & "    public class Ledger { }" & vbLf & "}" & vbLf)
        Return start
    End Function

    ''' <summary>The rows of the statistics pane: indent, name, type and the 16 counts.</summary>
    Private Shared Function StatisticsRows(ByVal output As String) As List(Of String())
        Dim pane As String = output.Substring(output.IndexOf("toolwindow ""Show Statistics"""))
        Return Regex.Matches(pane, "(?m)^( +)(\S+) \| ([^|]+) \| (\d+(?: \| \d+%?){15})").Cast(Of Match)().
            Select(Function(m) {m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value}.Concat(m.Groups(4).Value.Split({" | "}, StringSplitOptions.None)).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub StatisticsCountFilesOnlyAndListEachFoldersFilesUnderIt()
        ' As the window opens: with folders; the File header clicked once sorts descending.
        Dim folders As List(Of String()) = StatisticsRows(NewStart().Run("/command", "Statistics", "/click", "Show Statistics||File"))
        Dim flatStart As Start = NewStart()
        Dim flat As List(Of String()) = StatisticsRows(flatStart.Run("/command", "Statistics", "/click", "Show Statistics||Show folders in statistics"))
        Assert.Contains("click ""Show folders in statistics""" & vbLf & "unchecked" & vbLf, flatStart.Output)

        ' Each folder, a plain Folder row counting the files under it, holds its files and
        ' subfolders, one level deeper, sorted within it.
        Dim lines As List(Of String) = folders.Select(Function(r) r(0).Length & " " & r(1) & " " & r(2) & " " & r(3)).ToList()
        Dim model As Integer = lines.IndexOf("6 Model Folder 3")
        Assert.True(model > 0, String.Join(vbLf, lines))
        Assert.Equal({"6 Model Folder 3", "8 Price.vb VB.NET 1", "8 Discount.vb VB.NET 1", "8 Tax Folder 1", "10 Rate.vb VB.NET 1"}, lines.Skip(model).Take(5).ToArray())
        Assert.Equal({"6 Data Folder 1", "8 Ledger.cs C# 1"}, lines.Skip(lines.IndexOf("6 Data Folder 1")).Take(2).ToArray())
        ' Every row with rows under it holds their sums (the shares aside).
        For i As Integer = 0 To folders.Count - 1
            Dim depth As Integer = folders(i)(0).Length
            Dim children = folders.Skip(i + 1).TakeWhile(Function(r) r(0).Length > depth).Where(Function(r) r(0).Length = depth + 2).ToList()
            For column As Integer = 3 To 18
                Dim c As Integer = column
                If children.Count > 0 AndAlso (c < 8 OrElse c > 10) Then Assert.Equal(children.Sum(Function(r) CInt(r(c))), CInt(folders(i)(c)))
            Next
        Next

        ' Without folders no folder is listed; the solution and project rows are the same in both
        ' modes and count the files: 8 + 3 in VbSample, 2 + 1 in CsSample.
        Assert.DoesNotContain(flat, Function(r) r(2) = "Folder" OrElse r(1) = "Model")
        Dim totals = Function(rows As List(Of String())) rows.Where(Function(r) r(2) = "Solution" OrElse r(2) = "Project").Select(Function(r) String.Join(" ", r)).OrderBy(Function(s) s).ToArray()
        Assert.Equal(totals(flat), totals(folders))
        Assert.Equal({"  Sample Solution 14", "    CsSample Project 3", "    VbSample Project 11"}, flat.Where(Function(r) r(0).Length < 6).Select(Function(r) r(0) & r(1) & " " & r(2) & " " & r(3)).ToArray())
    End Sub

    <Fact>
    Public Sub AFileRuleIsCheckedOnEveryFileAndAFolderRuleOnTheFolders()
        Dim start As Start = NewStart()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Readme.txt"), "Read me." & vbLf)
        Dim project As String = Path.Combine(start.Folder, "VbSample", "VbSample.vbproj")
        File.WriteAllText(project, File.ReadAllText(project).Replace("</Project>", "  <ItemGroup>" & vbLf & "    <None Include=""Readme.txt"" />" & vbLf & "  </ItemGroup>" & vbLf & "</Project>"))
        start.Run("/command", "Options", "/answer", "Programming rules review|Add|ID=FileQ|Description=File names start with Q|File properties|(Name)|Starting with|Value=Q|OK|" &
                  "Add|ID=TwoFolders|Description=Projects have two folders|Project folder collection|Count of Project folder collection=2|=|OK|" &
                  "Nomenclature rules review|Add|ID=FolderQ|Description=Folders start with Q|Project folder properties|Prefix 1=Q|OK|OK",
                  "/command", "ReviewQuality", "/answer", "Nomenclature|Programming")

        Dim pane As String = start.Output.Substring(start.Output.IndexOf("toolwindow ""Show Review quality"""))
        Assert.Contains("      Model" & vbLf & "        [NomenclatureRulesReview] [Project folder properties][FolderQ] Folders start with Q (Name 'Model' should have prefix 'Q'.)" & vbLf, pane)
        Assert.Contains("        Tax" & vbLf & "          [NomenclatureRulesReview] [Project folder properties][FolderQ]", pane)
        Assert.Contains("          Rate.vb" & vbLf & "            [ProgrammingRulesReview] [File properties][FileQ] File names start with Q" & vbLf, pane)
        Assert.Contains("      Readme.txt" & vbLf & "        [ProgrammingRulesReview] [File properties][FileQ]", pane)
        ' Model, Tax and Data; the files not generated: 6 + 3 + Readme.txt in VbSample, 2 + 1 in CsSample.
        Assert.Equal(3, Regex.Matches(pane, "\[FolderQ\]").Count)
        Assert.Equal(13, Regex.Matches(pane, "\[FileQ\]").Count)
        ' The folder collection holds the folders only: two in VbSample, one in CsSample.
        Assert.Contains("    CsSample" & vbLf & "      [ProgrammingRulesReview] [Project folder collection][TwoFolders]", pane)
        Assert.Equal(1, Regex.Matches(pane, "\[TwoFolders\]").Count)
    End Sub

End Class
