''' <summary>
''' Shows an error message and its details in a modal dialog, then turns the user's reproduction
''' steps and those details into a mailto link that the shell opens in the default mail handler.
''' ShowReport must be called to open the dialog, since it stores the subject, fills the details box
''' and fixes the minimum size before ShowDialog. The send handler joins the subject and body,
''' escapes them, and passes them to SendMail, which caps the URL length and shows any launch
''' failure in a message box.
''' </summary>
Friend Class BugReportForm
    Private Const AppTitle As String = "CalsaFen 7.0"

    Private mSubject As String

    Public Sub New()
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Sub ShowReport(ByVal owner As IWin32Window, ByVal sMessage As String, ByVal subject As String, ByVal detail As String)
        MessageLabel.Text = sMessage
        mSubject = subject

        TextBoxHelpers.SetErrorDetails(DetailsTextBox, detail)
        ' Pins the minimum size to the current size so the dialog cannot shrink below its layout;
        ' WndProc later passes this size to KeyRouter.
        MinimumSize = New Size(Size.Width, Size.Height)

        ShowDialog(owner)
    End Sub

    ' Private Methods
    Private Sub BugReportForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = AppTitle
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

    Private Function FormatString(ByVal text As String) As String
        Dim result As String = text

        If result <> "" Then
            ' Only line breaks, quotes and ampersands are escaped. For example, "a&b" becomes
            ' "a%26b", so the ampersand is not read as the start of another mailto field.
            result = result.Replace(vbNewLine, "%0d%0a") ' New line
            result = result.Replace("""", "%22") ' "
            result = result.Replace("&", "%26") ' &
        End If

        Return result
    End Function

    Private Sub SendReportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendReportButton.Click
        Dim subject = AppTitle & " BUG: " & mSubject
        Dim body = "Steps to reproduce:" & vbNewLine & vbNewLine & StepsTextBox.Text
        body += (vbNewLine & vbNewLine)

        body += "Details:" & vbNewLine & vbNewLine & DetailsTextBox.Text

        subject = FormatString(subject)
        body = FormatString(body)

        Dim address = GetEmailAddress()

        SendMail(address, subject, body)
    End Sub

    Private Sub SendMail(ByVal address As String, ByVal subject As String, ByVal body As String)
        Dim url = "mailto:" & address & "?Subject=" & subject & "&Body=" & body
        ' Anything past 2020 characters, usually the end of the body, is dropped.
        If url.Length > 2020 Then url = url.Substring(0, 2020)

        Dim psi As New System.Diagnostics.ProcessStartInfo
        With psi
            .Verb = "open"
            .Arguments = ""
            .FileName = url
            .WindowStyle = ProcessWindowStyle.Maximized
            .UseShellExecute = True
        End With

        Try
            ' With UseShellExecute the URL goes to the registered mailto handler, and the returned
            ' process is disposed at once without waiting for it.
            Using proc = System.Diagnostics.Process.Start(psi)
            End Using
        Catch ex As Exception
            Dim sMessage As String = String.Format("The command '{0}' could not be executed due to the following reason:" & vbNewLine & vbNewLine & "{1}", _
                                                   url, ex.Message)
            MessageBox.Show(sMessage, AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function GetEmailAddress() As String
        Return "bugreport@support.example"
    End Function

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base form handles the message only when KeyRouter returns False.
        If Not KeyRouter.CalculateSizeOnResize(m, MinimumSize) Then
            MyBase.WndProc(m)
        End If
    End Sub
End Class
