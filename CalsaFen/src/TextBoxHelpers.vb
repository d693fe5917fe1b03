''' <summary>
''' Helpers for the read-only text boxes of the dialogs.
''' </summary>
Friend NotInheritable Class TextBoxHelpers

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shows the details of an error: every line break becomes CR LF, as a multi-line text box
    ''' needs, and the box shows the start of the text with nothing selected.
    ''' </summary>
    Friend Shared Sub SetErrorDetails(ByVal box As TextBox, ByVal details As String)
        Dim text As String = If(details, "")
        text = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
        box.Text = text
        box.SelectionStart = 0
        box.SelectionLength = 0
        box.ScrollToCaret()
    End Sub

End Class
