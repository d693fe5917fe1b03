Imports System.Xml

''' <summary>
''' Access keys review: whether missing access keys and duplicated access keys are reported.
''' </summary>
Friend Class AccessKeysReviewContext
    Inherits SymbolNodeBase

    ''' <summary>
    ''' Both flags start True, matching the defaults LoadSettings passes to ReadValue, so a missing
    ''' setting and a fresh object agree.
    ''' </summary>
    Private _reviewMissingAccessKeys As Boolean = True
    Private _checkDuplicatedAccessKeys As Boolean = True

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "AccessKeysReviewAdminOptions")
    End Sub

    Friend Property ReviewMissingAccessKeys() As Boolean
        Get
            ' Every getter and setter loads first, so the stored values replace the defaults
            ' before they are read or overwritten.
            EnsureLoaded()
            Return _reviewMissingAccessKeys
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _reviewMissingAccessKeys = value
        End Set
    End Property

    Friend Property CheckDuplicatedAccessKeys() As Boolean
        Get
            EnsureLoaded()
            Return _checkDuplicatedAccessKeys
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _checkDuplicatedAccessKeys = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' A new page on each call; its LoadOptions and SaveOptions cast their options back to this
        ' type.
        Return New AccessKeysReviewAdminPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Fields are set directly here, not through the properties and their EnsureLoaded calls.
        _reviewMissingAccessKeys = ReadValue(node, "ReviewMissingAccessKeys", True)
        _checkDuplicatedAccessKeys = ReadValue(node, "CheckDuplicatedAccessKeys", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Written under the same names LoadSettings reads, so both flags survive a save and
        ' reload.
        WriteValue(writer, "ReviewMissingAccessKeys", _reviewMissingAccessKeys)
        WriteValue(writer, "CheckDuplicatedAccessKeys", _checkDuplicatedAccessKeys)
    End Sub

End Class
