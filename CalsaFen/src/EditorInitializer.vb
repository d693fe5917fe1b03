''' <summary>
''' Sets the behaviour a code editor box needs before any text is shown: no word wrap, no link
''' detection, both scroll bars and the selection kept visible when the box loses focus.
''' </summary>
Friend NotInheritable Class EditorInitializer

    Private Sub New()
    End Sub

    Friend Shared Sub Initialize(ByVal box As RichTextBox)
        box.WordWrap = False
        box.DetectUrls = False
        box.ScrollBars = RichTextBoxScrollBars.Both
        box.HideSelection = False
    End Sub
End Class
