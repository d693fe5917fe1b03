''' <summary>
''' Downloads web content over HTTP, applying proxy settings to each request first. ConfigureProxy
''' installs a proxy with the given or default credentials when an address is supplied, and
''' otherwise puts default credentials on the request's existing proxy. FetchPageText returns the
''' whole response as text, or Nothing when the final response address differs from the requested
''' URL, ignoring case, as after a redirect. DownloadFileWithProgress reads proxy settings from the
''' update options and asks where to save, suggesting the Content-Disposition name or a fixed
''' fallback. It then copies the body chunk by chunk while updating the progress bar, and always
''' resets the bar.
''' </summary>
Friend Class WebDownloader

    Friend Shared Sub ConfigureProxy(ByVal request As System.Net.HttpWebRequest, ByVal proxyAddress As String, ByVal proxyPort As Integer, ByVal userName As String, ByVal password As String)

        If proxyAddress <> "" Then
            request.Proxy = New System.Net.WebProxy(proxyAddress, proxyPort)
            Dim credential As System.Net.ICredentials

            If userName <> "" Then
                credential = New System.Net.NetworkCredential(userName, password)
            Else
                credential = System.Net.CredentialCache.DefaultCredentials
            End If
            request.Proxy.Credentials = credential
        Else
            Dim credential As System.Net.ICredentials = System.Net.CredentialCache.DefaultCredentials
            request.Proxy.Credentials = credential
        End If

    End Sub

    Friend Shared Function FetchPageText(ByVal URL As String, ByVal proxyAddress As String, ByVal proxyPort As Integer, ByVal userName As String, ByVal password As String) As String

        Dim request As System.Net.HttpWebRequest
        Dim reader As System.IO.StreamReader
        Dim response As System.Net.WebResponse
        Dim responseStream As System.IO.Stream = Nothing

        Try
            request = DirectCast(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)
            ConfigureProxy(request, proxyAddress, proxyPort, userName, password)

            response = request.GetResponse()
            If [String].Compare(response.ResponseUri.AbsoluteUri, URL, True) <> 0 Then
                response.Close()
                Exit Function
            End If

            responseStream = response.GetResponseStream()

            reader = New System.IO.StreamReader(responseStream)

            FetchPageText = reader.ReadToEnd()

        Finally
            If responseStream IsNot Nothing Then
                responseStream.Close()
            End If
        End Try

        Return FetchPageText

    End Function

    ''' <summary>
    ''' Extract the file name from an HttpWebResponse
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="response"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetFileNameFromResponse(ByVal host As AddInHost, ByVal response As System.Net.HttpWebResponse) As String

        Dim fileName As String = ""
        Dim contentDisposition As String = ""
        Try
            contentDisposition = response.Headers.Item("Content-Disposition")
        Catch ex As Exception
            host.ShowException(ex, "")
        End Try
        If contentDisposition <> "" Then
            fileName = StringHelpers.TextBetween(contentDisposition, """", """")
        End If
        If fileName = "" Then
            fileName = "CalsaFenSetup.exe"
        End If

        Return fileName

    End Function

    ''' <summary>
    ''' Retrieve a file given it's url. Used for retrieving the newest version from the Net.
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="parentWindow"></param>
    ''' <param name="URL"></param>
    ''' <param name="progressBar"></param>
    ''' <remarks></remarks>
    Friend Shared Sub DownloadFileWithProgress(ByVal host As AddInHost, ByVal parentWindow As IntPtr, ByVal URL As String, ByVal progressBar As System.Windows.Forms.ProgressBar)

        Dim offset As Long
        Dim read As Integer
        Dim responseStream As System.IO.Stream = Nothing
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse = Nothing
        Dim writeStream As System.IO.FileStream = Nothing
        Dim buffer(MaxBufferSize) As Byte
        Dim maxValue As Long
        Dim percentage As Integer
        Dim options As CheckForUpdatesOptions
        Dim fileName As String

        Try

            request = DirectCast(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)

            options = host.OptionsManager.GetPage(Of CheckForUpdatesOptions)()
            ConfigureProxy(request, options.ProxyServer(), options.ProxyPort(), options.ProxyUser(), options.ProxyPassword())

            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            Dim suggestedFileName As String = GetFileNameFromResponse(host, response)

            fileName = FileHelper.AskSaveFileName(host, parentWindow, "", System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), "", suggestedFileName)

            If fileName <> "" Then

                writeStream = New System.IO.FileStream(fileName, System.IO.FileMode.Create)

                responseStream = response.GetResponseStream()
                maxValue = response.ContentLength
                If maxValue = 0 Then
                    Throw New System.ApplicationException("Couldn't retrieve the file from the URL: " & URL)
                End If
                progressBar.Visible = True

                Do
                    read = responseStream.Read(buffer, 0, buffer.Length)
                    writeStream.Write(buffer, 0, read)

                    offset += read

                    If maxValue > 0 Then
                        percentage = System.Convert.ToInt32(offset * 100 / maxValue)

                        progressBar.Value = percentage
                    End If
                    progressBar.Refresh()

                    System.Windows.Forms.Application.DoEvents()

                Loop While (read <> 0)
                writeStream.Flush()
            End If

        Finally

            If writeStream IsNot Nothing Then
                writeStream.Close()
            End If

            If responseStream IsNot Nothing Then
                responseStream.Close()
            End If

            If response IsNot Nothing Then
                response.Close()
            End If

            progressBar.Visible = False
            progressBar.Value = 0

        End Try

    End Sub

End Class
