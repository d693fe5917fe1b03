Imports System.Xml

''' <summary>
''' Dead code review: whether public methods that the solution never calls count as dead code.
''' </summary>
Friend Class DeadCodeOptions
    Inherits SymbolNodeBase

    ''' <summary>
    ''' False both here and as the ReadValue default in LoadSettings, so the option stays off until
    ''' True is set or loaded.
    ''' </summary>
    Private _reviewPublicMembers As Boolean = False

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "DeadCodeReviewAdminOptions")
    End Sub

    Friend Property ReviewPublicMembers() As Boolean
        Get
            EnsureLoaded()
            Return _reviewPublicMembers
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _reviewPublicMembers = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' Each call builds a new page; this class keeps no reference to it.
        Return New DeadCodeReviewOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _reviewPublicMembers = ReadValue(node, "ReviewPublicMembers", False)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Writes under the same element name that LoadSettings reads.
        WriteValue(writer, "ReviewPublicMembers", _reviewPublicMembers)
    End Sub

End Class
