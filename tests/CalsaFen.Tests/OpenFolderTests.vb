''' <summary>
''' OpenFolderOnDisk opens the folder of the selected item with it selected, and
''' OpenBuildOutputFolder a project's build output folder, in Explorer's stand-in (stubs/Explorer,
''' which prints what it was asked to show); a project never built gives the code's message.
''' </summary>
Public Class OpenFolderTests

    ''' <summary>A fresh sample whose start reads an options file of its own (none).</summary>
    Private Shared Function NewStart() As Start
        Dim start As New Start()
        start.Variables("XDG_CONFIG_HOME") = start.Folder
        Return start
    End Function

    <Fact>
    Public Sub AFileShowsItsFolderAndABuiltProjectItsOutputFolder()
        Dim start As Start = NewStart()
        start.Run("/edit", "VbSample/Customer.vb", "/command", "OpenFolderOnDisk")
        Assert.Contains("explorer: folder " & Path.Combine(start.Folder, "VbSample") & vbLf, start.Output)
        Assert.Contains("explorer: selected Customer.vb", start.Output)
        Assert.Contains("explorer: > Customer.vb", start.Output)

        start.Run("/item", "VbSample", "/command", "Build.BuildSolution", "/command", "OpenBuildOutputFolder")
        Assert.Contains("explorer: folder " & Path.Combine(start.Folder, "VbSample", "bin", "Debug") & "/" & vbLf, start.Output)
        Assert.Contains("explorer:   VbSample.exe", start.Output)
    End Sub

    <Fact>
    Public Sub AProjectNeverBuiltGivesTheCodesMessageAndOpensNothing()
        Dim start As Start = NewStart()
        start.Run("/item", "CsSample", "/command", "OpenBuildOutputFolder")
        Assert.Contains("CalsaFen 7.0: Folder '" & Path.Combine(start.Folder, "CsSample", "bin", "Debug") & "/' not found.", start.Output)
        Assert.DoesNotContain("explorer:", start.Output)
    End Sub

    <Fact>
    Public Sub ASelectedProjectShowsItsFolderWithTheProjectFileSelected()
        Dim start As Start = NewStart()
        start.Run("/item", "CsSample", "/command", "OpenFolderOnDisk")
        Assert.Contains("explorer: folder " & Path.Combine(start.Folder, "CsSample") & vbLf, start.Output)
        Assert.Contains("explorer: > CsSample.csproj", start.Output)
    End Sub

    ''' <summary>The solution node gives the solution as the selected item: its folder, with the .sln selected.</summary>
    <Fact>
    Public Sub TheSelectedSolutionShowsItsFolderWithTheSolutionFileSelected()
        Dim start As Start = NewStart()
        start.Run("/item", "", "/command", "OpenFolderOnDisk")
        Assert.Contains("explorer: folder " & start.Folder & vbLf, start.Output)
        Assert.Contains("explorer: > Sample.sln", start.Output)
    End Sub
End Class
