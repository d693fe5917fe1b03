Imports System.Xml

''' <summary>
''' Favorite items: whether the favorites window closes when an item is selected.
''' </summary>
Friend Class FavoriteItemsSettings
    Inherits OptionsPageBase

    ''' <summary>
    ''' Read by the favorites list each time an item is activated; when True, the favorites window
    ''' is hidden after a selectable item is chosen.
    ''' </summary>
    Private _closeWindowWhenSelectingFavoriteItem As Boolean = False

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "FavoriteItemsAdminOptions", resources, "", "TextFavoriteItems", 22, AddInSupport.OptionsCategory.Personal)
    End Sub

    ''' <summary>
    ''' Each accessor calls EnsureLoaded first, so callers such as FavoriteItemsBaseControl and
    ''' FavoriteItemsAdminOptionsPage go through the load step.
    ''' </summary>
    Friend Property CloseWindowWhenSelectingFavoriteItem() As Boolean
        Get
            EnsureLoaded()
            Return _closeWindowWhenSelectingFavoriteItem
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _closeWindowWhenSelectingFavoriteItem = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' The page casts the options object back to FavoriteItemsSettings when loading and saving,
        ' so it works only with this class.
        Return New FavoriteItemsAdminOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _closeWindowWhenSelectingFavoriteItem = ReadValue(node, "CloseWindowWhenSelectingFavoriteItem", False)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Uses the same element name that LoadSettings reads; a missing element loads as False.
        WriteValue(writer, "CloseWindowWhenSelectingFavoriteItem", _closeWindowWhenSelectingFavoriteItem)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Reports the page as disabled in every case.
            Return False
        End Get
    End Property

End Class
