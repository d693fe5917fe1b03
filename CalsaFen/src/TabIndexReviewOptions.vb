Imports System.Xml

''' <summary>
''' TabIndex review. It keeps no values; its page explains the tag that skips a control.
''' </summary>
Friend Class TabIndexReviewOptions
    Inherits SymbolNodeBase

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "TabIndexReviewAdminOptions")
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New TabIndexReviewOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
    End Sub

End Class
