''' <summary>
''' Checks whether a newer version of the add-in is published: reads the latest version number
''' from the version feed through the given proxy, compares it with the add-in's own and tells
''' the user. A check the user asked for always reports its result; a check at start-up speaks
''' only when there is a newer version.
''' </summary>
Friend NotInheritable Class SoftwareUpdater

    Private ReadOnly _host As AddInHost

    Friend Sub New(ByVal host As AddInHost)
        _host = host
    End Sub

    ''' <summary>
    ''' proxy "" (or Nothing) uses the system's proxy settings. Returns True when a newer version
    ''' was found.
    ''' </summary>
    Friend Function CheckSoftwareUpdates(ByVal feed As Definitions.VersionFeed, ByVal owner As IWin32Window, ByVal mode As AddInSupport.ReportMode, ByVal proxy As String, ByVal port As Integer, ByVal user As String, ByVal password As String) As Boolean
        Dim manual As Boolean = (mode = AddInSupport.ReportMode.CheckedManually)
        Dim latest As Version = Nothing
        Try
            Dim text As String = WebDownloader.FetchPageText(AppConstants.LatestVersionUrl, proxy, port, user, password)
            If text IsNot Nothing Then
                Dim lines As String() = text.Trim().Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                If lines.Length > 0 Then latest = New Version(lines(0).Trim())
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If manual Then
                MessageBox.Show(owner, _host.GetString("MsgUnableToCheckOrGetUpdates") & vbCrLf & vbCrLf & ex.Message, AppConstants.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return False
        End Try

        Dim installed As New Version(AppConstants.VersionFull)
        If latest IsNot Nothing AndAlso latest > installed Then
            Dim message As String = _host.GetString("TextInstalledVersion") & ": " & installed.ToString() & vbCrLf & _
                                    _host.GetString("TextLatestVersion") & ": " & latest.ToString() & vbCrLf & vbCrLf & _
                                    _host.GetString("TextDownloadLatestVersion") & "?"
            If MessageBox.Show(owner, message, AppConstants.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                FileHelper.StartProcess(_host, AppConstants.DownloadUrl, "open", "", ProcessWindowStyle.Normal, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
            End If
            Return True
        End If

        If manual Then
            MessageBox.Show(owner, _host.GetString("MsgNoNewUpdatesAvailable"), AppConstants.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return False
    End Function

End Class
