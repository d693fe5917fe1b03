Imports System.Text.RegularExpressions

''' <summary>
''' Reads the user variables ($U[name]) of a template text.
''' </summary>
Friend NotInheritable Class CommandOptions

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds to names each user variable name of text, once, in the order of first appearance.
    ''' </summary>
    Friend Shared Sub CollectUserVariables(ByVal text As String, ByVal names As List(Of String))
        If text Is Nothing Then Return
        Dim pattern As String = Regex.Escape(AppConstants.UStartMarker) & "(?<name>[^\]\r\n]+?)" & Regex.Escape(AppConstants.UEndMarker)
        For Each found As Match In Regex.Matches(text, pattern)
            Dim name As String = found.Groups("name").Value
            If Not names.Contains(name) Then
                names.Add(name)
            End If
        Next
    End Sub

End Class
