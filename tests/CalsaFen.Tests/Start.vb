' Each test runs the start, which puts the add-in's build beside itself: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the README's start (stubs/DevEnv under mono) in job mode on a fresh copy of the sample
''' solution, as a person would from the command line, and keeps what it printed.
''' </summary>
Friend NotInheritable Class Start

    Friend ReadOnly Folder As String
    Friend Output As String = ""
    ''' <summary>Environment variables set for the start (XDG_CONFIG_HOME: see New).</summary>
    Friend ReadOnly Variables As New Dictionary(Of String, String)
    ''' <summary>The solution the start opens (in Folder).</summary>
    Friend Solution As String = "Sample.sln"
    Private _hung As Boolean

    Friend Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "CalsaFenTest" & Guid.NewGuid().ToString("N"))
        CopyFolder(Path.Combine(RepositoryRoot(), "stubs", "Sample"), Folder)
        ' The options file of the start's own (never the developer's): FOLDER.config/CalsaFen Software/CalsaFen7.
        Variables("XDG_CONFIG_HOME") = Folder & ".config"
    End Sub

    Friend Shared Function RepositoryRoot() As String
        Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(folder.FullName, "CalsaFen.sln"))
            folder = folder.Parent
        End While
        Return folder.FullName
    End Function

    ''' <summary>Runs the start with these arguments (after the solution) and /exit; returns its output.</summary>
    Friend Function Run(ByVal ParamArray args() As String) As String
        Dim info As New ProcessStartInfo("mono", "--debug """ & Path.Combine(RepositoryRoot(), "stubs", "DevEnv", "bin", "Debug", "DevEnv.exe") & """ """ & Path.Combine(Folder, Solution) & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")) & " /exit")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = Folder
        For Each variable In Variables
            info.EnvironmentVariables(variable.Key) = variable.Value
        Next
        Using process As Process = Process.Start(info)
            Dim errors = process.StandardError.ReadToEndAsync()
            Dim printed = process.StandardOutput.ReadToEndAsync()
            If Not process.WaitForExit(300000) Then
                ' Mono here may hang in its native crash reporting (see DEVELOPERS.md): the start is run once more.
                process.Kill()
                Assert.False(_hung, "the start did not exit")
                _hung = True
                Return Run(args)
            End If
            Output = printed.Result & errors.Result
        End Using
        Return Output
    End Function

    ''' <summary>Writes the start's options file (see New) with this text.</summary>
    Friend Sub WriteOptions(ByVal text As String)
        Dim folder As String = Path.Combine(Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), text)
    End Sub

    Friend Function ReadFile(ByVal relativePath As String) As String
        Return File.ReadAllText(Path.Combine(Folder, relativePath))
    End Function

    Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            ' Read and written whole: Mono's File.Copy can spin for ever in its native copy.
            IO.File.WriteAllBytes(Path.Combine(target, Path.GetFileName(file)), IO.File.ReadAllBytes(file))
        Next
        For Each child As String In Directory.GetDirectories(source)
            Dim name As String = Path.GetFileName(child)
            If name <> "bin" AndAlso name <> "obj" Then CopyFolder(child, Path.Combine(target, name))
        Next
    End Sub
End Class
