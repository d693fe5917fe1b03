''' <summary>
''' List view row whose caption is the pair's name and which keeps the pair so the selected value
''' can be recovered.
''' </summary>
Friend Class NameValueListItem
    Inherits ListViewItem

    Private _pair As NameValuePair

    Private Sub New()
    End Sub

    Friend Sub New(ByVal pair As NameValuePair)
        _pair = pair
        Text = pair.Name
    End Sub

    Friend ReadOnly Property GetNameValue() As NameValuePair
        Get
            Return _pair
        End Get
    End Property

End Class
