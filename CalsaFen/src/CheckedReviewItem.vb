Imports System.Windows.Forms

''' <summary>
''' A review rule in the list of reviews to run: its title and image, checked when it runs.
''' </summary>
Friend Class CheckedReviewItem
    Inherits ListViewItem

    Private ReadOnly _review As ReviewItem

    Friend Sub New(ByVal review As ReviewItem)
        MyBase.New(review.Title, review.ImageIndex)
        _review = review
    End Sub

    Friend ReadOnly Property Review() As ReviewItem
        Get
            Return _review
        End Get
    End Property

End Class
