''' <summary>
''' List view item that carries the file path it was built for.
''' </summary>
Friend Class SolutionItem
    Inherits System.Windows.Forms.ListViewItem

    Private _filePath As String

    Friend Sub New(ByVal path As String)
        _filePath = path
    End Sub

    Friend ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property
End Class
