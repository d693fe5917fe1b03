Imports System.Text.RegularExpressions

''' <summary>
''' "Check for updates now" on the options page, and the check at start, read the latest
''' version through the page's custom proxy: the update server's stand-in (stubs/UpdateServer).
''' </summary>
Public Class CheckForUpdatesTests

    Private Const LatestVersionRequest As String = "GET http://www.calsafen.example/v7/latestversion.txt 200"

    <Fact>
    Public Sub CheckNowThroughTheCustomProxyReportsTheNewerVersion()
        Using server As New UpdateServer("7.1.0.0")
            Dim start As New Start()
            Dim output As String = start.Run("/command", "Options", "/answer", "Check for updates|Custom proxy|Proxy server=127.0.0.1|Proxy port=" & server.Port & "|Check for updates now|OK", "/answer", "No")
            Assert.Contains("Installed version: 7.0.0.0", output)
            Assert.Contains("Latest version: 7.1.0.0", output)
            Assert.Contains(LatestVersionRequest, server.Requests())
        End Using
    End Sub

    ''' <summary>
    ''' The same version is no update, an unreachable proxy gives the code's message, and a custom
    ''' proxy without a port is refused on OK (the stored settings stay as they were).
    ''' </summary>
    <Fact>
    Public Sub SameVersionUnreachableProxyAndMissingPortGiveTheirMessages()
        Using server As New UpdateServer("7.0.0.0")
            Dim start As New Start()
            Dim output As String = start.Run("/command", "Options", "/answer", "Check for updates|Custom proxy|Proxy server=127.0.0.1|Proxy port=" & server.Port & "|Check for updates now|Proxy port=1|Check for updates now|Proxy port=|OK", "/answer", "OK", "/answer", "OK")
            Assert.Contains("No new updates available", output)
            Assert.Contains("Unable to check for updates or to get them.", output)
            Assert.Contains("Field 'Proxy port' is mandatory.", output)
            Assert.Equal(1, Regex.Matches(server.Requests(), "latestversion").Count)
            Assert.Contains("<ProxyServer />", File.ReadAllText(OptionsFile(start)))
        End Using
    End Sub

    ''' <summary>
    ''' With CheckForUpdatesOnStartup the start asks the server (not when a command is run by name,
    ''' an unattended run); the proxy password is stored encrypted and reads back.
    ''' </summary>
    <Fact>
    Public Sub TheStartChecksWhenTheOptionsSayAndThePasswordIsStoredEncrypted()
        Using server As New UpdateServer("7.2.0.0")
            Dim start As New Start()
            start.Run("/command", "Options", "/answer", "Check for updates|Check for updates automatically|Custom proxy|Proxy server=127.0.0.1|Proxy port=" & server.Port & "|Proxy requires authentication|User=j7|Password=secret|OK")
            Dim password As String = Regex.Match(File.ReadAllText(OptionsFile(start)), "<ProxyPassword>(.*)</ProxyPassword>").Groups(1).Value
            Assert.NotEqual("", password)
            Assert.NotEqual("secret", password)
            Assert.Equal("", server.Requests())

            Assert.Contains("Latest version: 7.2.0.0", start.Run("/answer", "No"))
            Assert.Contains(LatestVersionRequest, server.Requests())

            ' Saved again: the password read back is encrypted to the same text.
            start.Run("/command", "Options", "/answer", "Check for updates|OK")
            Assert.Contains("<ProxyPassword>" & password & "</ProxyPassword>", File.ReadAllText(OptionsFile(start)))
            Assert.Contains("<ProxyUser>j7</ProxyUser>", File.ReadAllText(OptionsFile(start)))
            Assert.Equal(1, Regex.Matches(server.Requests(), "latestversion").Count)
        End Using
    End Sub

    Friend Shared Function OptionsFile(ByVal start As Start) As String
        Return Path.Combine(start.Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen7", "CalsaFen7PersonalOptions.xml")
    End Function
End Class

''' <summary>
''' Runs the update server's stand-in (stubs/UpdateServer, built beside the start) on a free port of
''' 127.0.0.1 with a latestversion.txt of the given version; Requests() is what it was asked so far.
''' </summary>
Friend NotInheritable Class UpdateServer
    Implements IDisposable

    Friend ReadOnly Port As Integer
    Private ReadOnly _process As Process
    Private ReadOnly _requests As New Text.StringBuilder()

    Friend Sub New(ByVal latestVersion As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "CalsaFenUpdates" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "latestversion.txt"), latestVersion & vbCrLf)
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Start.RepositoryRoot(), "stubs", "DevEnv", "bin", "Debug", "UpdateServer.exe") & """ """ & folder & """ " & Port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        _process = Process.Start(info)
        AddHandler _process.OutputDataReceived, Sub(sender, e)
                                                    SyncLock _requests
                                                        If e.Data IsNot Nothing Then _requests.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        _process.BeginOutputReadLine()
        For wait As Integer = 1 To 100
            SyncLock _requests
                If _requests.Length > 0 Then Exit For ' "listening 127.0.0.1:PORT"
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Friend Function Requests() As String
        Threading.Thread.Sleep(200)
        SyncLock _requests
            Return String.Join(vbLf, _requests.ToString().Split(ControlChars.Lf).Where(Function(line) line.StartsWith("GET ")))
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _process.HasExited Then _process.Kill()
        _process.Dispose()
    End Sub
End Class
