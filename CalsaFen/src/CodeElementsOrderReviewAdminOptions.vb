Imports System.Xml

''' <summary>
''' Code elements order review. The order itself is kept by the code elements order options.
''' </summary>
Friend Class CodeElementsOrderReviewAdminOptions
    Inherits SymbolNodeBase

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "CodeElementsOrderReviewAdminOptions")
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New CodeElementsOrderPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
    End Sub

End Class
