Imports System.Xml

''' <summary>
''' Code element headers review: the kinds of code element whose header is checked.
''' </summary>
Friend Class CodeElementHeadersReviewAdminOptions
    Inherits SymbolNodeBase

    ''' <summary>
    ''' Stays None when the settings node has no Values entry.
    ''' </summary>
    Private _values As AddInSupport.HeaderKinds = AddInSupport.HeaderKinds.None

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "CodeElementHeadersReviewAdminOptions")
    End Sub

    Friend Property Values() As AddInSupport.HeaderKinds
        Get
            ' EnsureLoaded runs before both reading and writing, so a later load cannot overwrite
            ' a value that was already set.
            EnsureLoaded()
            Return _values
        End Get
        Set(ByVal value As AddInSupport.HeaderKinds)
            EnsureLoaded()
            _values = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New CodeElementHeadersReviewPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Stored as a Long. A missing entry reads back as None.
        _values = CType(ReadValue(node, "Values", CLng(AddInSupport.HeaderKinds.None)), AddInSupport.HeaderKinds)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "Values", CLng(_values))
    End Sub

End Class
