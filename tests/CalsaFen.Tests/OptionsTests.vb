Imports System.Text.RegularExpressions

''' <summary>
''' The options dialog (Options command) shows every page; values changed there are in the
''' options file at the next start and change what their jobs do; out-of-range numbers are held to
''' the page's bounds; old options are imported at the first start.
''' </summary>
Public Class OptionsTests

    Private Shared Function OptionsFile(ByVal start As Start) As String
        Return CheckForUpdatesTests.OptionsFile(start)
    End Function

    ''' <summary>VbSample/LongLines.vb: a module whose line 3 is too long for 40 characters.</summary>
    Friend Shared Sub WriteLongLines(ByVal start As Start)
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "LongLines.vb"),
            "Module LongLines" & vbCrLf & "    Sub Show()" & vbCrLf &
            "        Console.WriteLine(""alpha"", ""bravo"", ""charlie"", ""delta"", ""echo"", ""foxtrot"", ""golf"", ""hotel"", ""india"")" & vbCrLf &
            "    End Sub" & vbCrLf & "End Module" & vbCrLf)
    End Sub

    <Fact>
    Public Sub ThreeValuesChangedOnTheirPagesChangeTheirJobsAfterARestart()
        Dim start As New Start()
        WriteLongLines(start)
        Dim output As String = start.Run("/command", "Options", "/answer", "Split lines|Max number of characters per line=40|Add line numbers|Line increment=5|Toolbars and menus|Favorite solutions|OK")
        Dim pages As String = Regex.Match(output, "(?m)^tree (.*)$").Groups(1).Value
        Assert.Equal(26, pages.Split("|"c).Length) ' the 24 pages, two of them twice (C# and VB.NET)
        Assert.Contains("Check for updates | Toolbars and menus", pages)

        output = start.Run("/edit", "VbSample/LongLines.vb", "/select", "3-3", "/command", "SplitLines", "/saveall")
        Assert.Matches("bar ""CalsaFen7MainToolbar"" shown, \d+ controls \(hidden: Favorite solutions\)", output)
        Assert.Equal(4, start.ReadFile("VbSample/LongLines.vb").Split(New String() {" _" & vbCrLf}, StringSplitOptions.None).Length)

        start.Run("/edit", "VbSample/Customer.vb", "/goto", "30,10", "/command", "AddLineNumbers", "/answer", "Current method", "/saveall")
        Assert.Contains("5:        If amount <= 0 Then" & vbCrLf & "10:            Throw", start.ReadFile("VbSample/Customer.vb"))
    End Sub

    ''' <summary>The page's up-down box holds a number between 10 and 999: more is 999, less is 10.</summary>
    <Fact>
    Public Sub AnOutOfRangeLineLengthIsHeldToThePageBounds()
        Dim start As New Start()
        Dim output As String = start.Run("/command", "Options", "/answer", "Split lines|Max number of characters per line=5000|Max number of characters per line=5|OK")
        Assert.Contains("typed ""999""", output)
        Assert.Contains("typed ""10""", output)
        Assert.Contains("<MaxCharactersPerLine>10</MaxCharactersPerLine>", File.ReadAllText(OptionsFile(start)))
    End Sub

    ''' <summary>
    ''' Unchecking a bar hides it and all its buttons at the next start; checking it again shows
    ''' them all.
    ''' </summary>
    <Fact>
    Public Sub TheToolbarsPageHidesABarWithItsButtonsAndShowsThemAgain()
        Dim start As New Start()
        start.Run("/command", "Options", "/answer", "Toolbars and menus|Other utilities toolbar|OK")
        Dim output As String = start.Run("/command", "Options", "/answer", "Toolbars and menus|Other utilities toolbar|OK")
        Assert.Matches("bar ""CalsaFen7OtherUtilitiesToolbar"" hidden, \d+ controls \(hidden: Statistics, ", output)
        output = start.Run()
        Assert.Matches("bar ""CalsaFen7OtherUtilitiesToolbar"" shown, \d+ controls\n", output)
    End Sub

    ''' <summary>
    ''' At the first start (no options file) the old version's options are imported and the file is
    ''' written; the next start asks no more.
    ''' </summary>
    <Fact>
    Public Sub OldOptionsAreImportedAtTheFirstStartOnly()
        Dim start As New Start()
        Dim oldFolder As String = Path.Combine(start.Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen6")
        Directory.CreateDirectory(oldFolder)
        File.WriteAllText(Path.Combine(oldFolder, "CalsaFen6PersonalOptions.xml"), "<Options><FavoriteSolutions><Solution>" & Path.Combine(start.Folder, "Sample.sln") & "</Solution></FavoriteSolutions></Options>")
        Dim output As String = start.Run("/command", "FavoriteSolutions")
        Assert.Contains("Import old options.", output)
        Assert.Contains("  Sample.sln | Visual Studio 2012 | ", output)
        Assert.Contains("<Solution>" & Path.Combine(start.Folder, "Sample.sln") & "</Solution>", File.ReadAllText(OptionsFile(start)))
        Assert.DoesNotContain("Import old options.", start.Run("/command", "FavoriteSolutions"))
    End Sub

    ''' <summary>
    ''' The last box of the type tag and control default property dialogs is typed in and
    ''' stored whole; a step that matches nothing is printed as not found.
    ''' </summary>
    <Fact>
    Public Sub ATypeTagAndADefaultPropertyAreStoredWholeAndAMisspeltStepIsNotFound()
        Dim start As New Start()
        Dim output As String = start.Run("/command", "Options", "/answer", "Type tags|Add|Type name=System.IO.Stream|Assembly=mscorlib|Tag=stm|OK|Control default properties|Add|Control=System.Windows.Forms.Button|Assembly=System.Windows.Forms|Property name=Text|Value=Go|OK|Aply|OK")
        Assert.Contains("not found ""Aply""", output)
        Dim options As String = Regex.Replace(File.ReadAllText(OptionsFile(start)), "\s", "")
        Assert.Contains("<AssemblyName>mscorlib</AssemblyName><TypeName>System.IO.Stream</TypeName><Tag>stm</Tag>", options)
        Assert.Contains("<ComponentTypeFullName>System.Windows.Forms.Button</ComponentTypeFullName><Name>Text</Name><Value>Go</Value>", options)
    End Sub
End Class
