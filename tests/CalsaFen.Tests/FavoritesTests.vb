''' <summary>
''' Favorite solutions and favorite code elements are kept in the options file, listed by
''' their tool windows after a restart; loading a favorite solution opens it, going to a favorite
''' element puts the caret on it.
''' </summary>
Public Class FavoritesTests

    ''' <summary>The sample solution again, in the file format of the IDE's own version (9.0).</summary>
    Private Shared Sub WriteOtherSolution(ByVal start As Start)
        File.WriteAllText(Path.Combine(start.Folder, "Other.sln"), start.ReadFile("Sample.sln").Replace("Format Version 12.00", "Format Version 10.00"))
    End Sub

    Private Shared Function OptionsFile(ByVal start As Start) As String
        Return Path.Combine(start.Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen7", "CalsaFen7PersonalOptions.xml")
    End Function

    <Fact>
    Public Sub TwoSolutionsAndTwoElementsAreListedAfterARestartOneLoadsAndOneIsGoneTo()
        Dim start As New Start()
        WriteOtherSolution(start)
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "30,10", "/command", "AddCurrentSolutionToFavorites", "/command", "AddCurrentCodeElementToFavorites")
        start.Solution = "Other.sln"
        start.Run("/edit", "CsSample/Account.cs", "/goto", "24,20", "/command", "AddCurrentSolutionToFavorites", "/command", "AddCurrentCodeElementToFavorites")
        start.Solution = "Sample.sln"
        Dim output As String = start.Run("/command", "FavoriteSolutions", "/click", "Favorite solutions|Other.sln|Reuse", "/click", "Favorite solutions|Other.sln|Load solution",
                                         "/command", "FavoriteCodeElements", "/click", "Favorite code elements|Deposit|Go to code element")
        Assert.Contains("  Other.sln | Visual Studio 2008 | ", output)
        Assert.Contains("  Sample.sln | Visual Studio 2012 | ", output)
        Assert.Contains("  Deposit | Throw New ArgumentOutOfRangeException(""amount"") | Customer.vb | Sub | VbSample.vbproj", output)
        Assert.Contains("  Owner | get { return _owner; } | Account.cs", output)
        Assert.Contains("solution " & Path.Combine(start.Folder, "Other.sln"), output)
        Assert.Contains("document " & Path.Combine(start.Folder, "VbSample", "Customer.vb"), output)
        Assert.Contains("caret 30,1", output)
    End Sub

    ''' <summary>
    ''' A favorite whose line moved is found again by its line text within the element; one whose
    ''' element is gone gives the code's message (its file is opened, the caret stays at its start).
    ''' </summary>
    <Fact>
    Public Sub GoToFindsAMovedLineByItsTextAndReportsAMissingElement()
        Dim start As New Start()
        Directory.CreateDirectory(Path.GetDirectoryName(OptionsFile(start)))
        Dim element As String = "<CodeElement><ProjectUniqueName>VbSample/VbSample.vbproj</ProjectUniqueName><ProjectItemFileName>Customer.vb</ProjectItemFileName>" &
            "<CodeElementName>{0}</CodeElementName><CodeElementRelativeLine>0</CodeElementRelativeLine><LineText>        _balance += amount</LineText>" &
            "<CodeElementDeclaration>Public Sub {0}(ByVal amount As Decimal)</CodeElementDeclaration><CodeElementImage>36</CodeElementImage>" &
            "<CodeElementKindDescription>Sub</CodeElementKindDescription><CodeElementFullName>VbSample.Customer.{0}</CodeElementFullName></CodeElement>"
        File.WriteAllText(OptionsFile(start), "<PersonalOptions><FavoriteCodeElementsAdminOptions>" & String.Format(element, "Deposit") & String.Format(element, "Withdraw") & "</FavoriteCodeElementsAdminOptions></PersonalOptions>")

        Dim output As String = start.Run("/edit", "VbSample/Program.vb", "/goto", "3,1", "/command", "FavoriteCodeElements", "/click", "Favorite code elements|Deposit|Go to code element")
        Assert.Contains("caret 32,1", output)
        output = start.Run("/edit", "VbSample/Program.vb", "/goto", "3,1", "/command", "FavoriteCodeElements", "/click", "Favorite code elements|Withdraw|Go to code element")
        Assert.Contains("Code element 'VbSample.Customer.Withdraw' not found.", output)
        Assert.Contains("caret 1,1", output)
    End Sub

    ''' <summary>"Open solution folder" opens the favorite's folder with its solution selected.</summary>
    <Fact>
    Public Sub OpenSolutionFolderSelectsTheSolutionInItsFolder()
        Dim start As New Start()
        Dim output As String = start.Run("/command", "AddCurrentSolutionToFavorites", "/command", "FavoriteSolutions", "/click", "Favorite solutions|Sample.sln|Open solution folder")
        Assert.Contains("explorer: folder " & start.Folder & vbLf, output)
        Assert.Contains("explorer: > Sample.sln", output)
    End Sub

    ''' <summary>
    ''' A solution already a favorite is not stored twice; a favorite whose file is gone gets no
    ''' row.
    ''' </summary>
    <Fact>
    Public Sub AFavoriteIsStoredOnceAndAMissingFileGetsNoRow()
        Dim start As New Start()
        Directory.CreateDirectory(Path.GetDirectoryName(OptionsFile(start)))
        Dim sample As String = Path.Combine(start.Folder, "Sample.sln")
        ' A file whose first line has no space names no version: it gets no row and shows no error.
        File.WriteAllText(Path.Combine(start.Folder, "Plain.sln"), "garbage")
        File.WriteAllText(OptionsFile(start), "<PersonalOptions><FavoriteSolutionsAdminOptions><Solution>" & Path.Combine(start.Folder, "Plain.sln") & "</Solution><Solution>" & sample & "</Solution><Solution>" & Path.Combine(start.Folder, "Gone.sln") & "</Solution></FavoriteSolutionsAdminOptions></PersonalOptions>")
        Dim output As String = start.Run("/command", "AddCurrentSolutionToFavorites", "/command", "FavoriteSolutions")
        Dim rows As String() = output.Split(ControlChars.Lf).Where(Function(l) l.StartsWith("  ") AndAlso l.Contains(".sln | ")).ToArray()
        Assert.Equal(1, rows.Length)
        Assert.DoesNotContain("Exception", output)
        Assert.StartsWith("  Sample.sln | ", rows(0))
        Dim stored As String = File.ReadAllText(OptionsFile(start))
        Assert.Equal(1, stored.Split(New String() {"<Solution>" & sample & "</Solution>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Gone.sln", stored)
    End Sub
End Class
