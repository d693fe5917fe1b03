''' <summary>
''' Accessors of the icon image lists, as ThemeManager reads them.
''' </summary>
Partial Class IconResourceForm

    ''' <summary>
    ''' Each getter returns the matching ImageList member of the form directly, with no check or
    ''' change, so a member that is Nothing reaches the caller as Nothing. Most areas have three
    ''' getters: a plain list, a Gray list and a GrayInverted list, each read from its own member.
    ''' </summary>
    Friend Function GetCodeLibraryIcons() As ImageList
        Return ImageListCodeLibraryIcons
    End Function

    ''' <summary>
    ''' The Gray list of an area is a separate member from the plain one, so it is returned here
    ''' without being derived from it.
    ''' </summary>
    Friend Function GetCodeLibraryIconsGray() As ImageList
        Return ImageListCodeLibraryIconsGray
    End Function

    ''' <summary>
    ''' GrayInverted is a third member of its own; nothing here relates its images to the plain or
    ''' Gray list.
    ''' </summary>
    Friend Function GetCodeLibraryIconsGrayInverted() As ImageList
        Return ImageListCodeLibraryIconsGrayInverted
    End Function

    Friend Function GetCollectionEditorIcons() As ImageList
        Return ImageListCollectionEditorIcons
    End Function

    Friend Function GetCollectionEditorIconsGray() As ImageList
        Return ImageListCollectionEditorIconsGray
    End Function

    Friend Function GetCollectionEditorIconsGrayInverted() As ImageList
        Return ImageListCollectionEditorIconsGrayInverted
    End Function

    ''' <summary>
    ''' The colour selector has only a plain list, with no Gray or GrayInverted getter, so a caller
    ''' asking for a variant of this area has no accessor to use.
    ''' </summary>
    Friend Function GetColorSelectorIcons() As ImageList
        Return ImageListColorSelectorIcons
    End Function

    Friend Function GetControlExplorerIcons() As ImageList
        Return ImageListControlExplorerIcons
    End Function

    Friend Function GetControlExplorerIconsGray() As ImageList
        Return ImageListControlExplorerIconsGray
    End Function

    Friend Function GetControlExplorerIconsGrayInverted() As ImageList
        Return ImageListControlExplorerIconsGrayInverted
    End Function

    Friend Function GetExplanationPanelIcons() As ImageList
        Return ImageListExplanationPanelIcons
    End Function

    Friend Function GetExplanationPanelIconsGray() As ImageList
        Return ImageListExplanationPanelIconsGray
    End Function

    Friend Function GetExplanationPanelIconsGrayInverted() As ImageList
        Return ImageListExplanationPanelIconsGrayInverted
    End Function

    Friend Function GetFavoriteCodeElementsIcons() As ImageList
        Return ImageListFavoriteCodeElementsIcons
    End Function

    Friend Function GetFavoriteCodeElementsIconsGray() As ImageList
        Return ImageListFavoriteCodeElementsIconsGray
    End Function

    Friend Function GetFavoriteCodeElementsIconsGrayInverted() As ImageList
        Return ImageListFavoriteCodeElementsIconsGrayInverted
    End Function

    Friend Function GetFavoriteSolutionsIcons() As ImageList
        Return ImageListFavoriteSolutionsIcons
    End Function

    Friend Function GetFavoriteSolutionsIconsGray() As ImageList
        Return ImageListFavoriteSolutionsIconsGray
    End Function

    Friend Function GetFavoriteSolutionsIconsGrayInverted() As ImageList
        Return ImageListFavoriteSolutionsIconsGrayInverted
    End Function

    ''' <summary>
    ''' The general icons follow the same three-getter pattern as the other themed areas.
    ''' </summary>
    Friend Function GetGeneralIcons() As ImageList
        Return ImageListGeneralIcons
    End Function

    Friend Function GetGeneralIconsGray() As ImageList
        Return ImageListGeneralIconsGray
    End Function

    Friend Function GetGeneralIconsGrayInverted() As ImageList
        Return ImageListGeneralIconsGrayInverted
    End Function

    Friend Function GetMessageBoxAssistantIcons() As ImageList
        Return ImageListMessageBoxAssistantIcons
    End Function

    Friend Function GetMessageBoxAssistantIconsGray() As ImageList
        Return ImageListMessageBoxAssistantIconsGray
    End Function

    Friend Function GetMessageBoxAssistantIconsGrayInverted() As ImageList
        Return ImageListMessageBoxAssistantIconsGrayInverted
    End Function

    ''' <summary>
    ''' The moveable items list view also has only a plain list, like the colour selector.
    ''' </summary>
    Friend Function GetMoveableItemsListViewIcons() As ImageList
        Return ImageListMoveableItemsListViewIcons
    End Function

    Friend Function GetResultWindowIcons() As ImageList
        Return ImageListResultWindowIcons
    End Function

    Friend Function GetResultWindowIconsGray() As ImageList
        Return ImageListResultWindowIconsGray
    End Function

    Friend Function GetResultWindowIconsGrayInverted() As ImageList
        Return ImageListResultWindowIconsGrayInverted
    End Function

    ''' <summary>
    ''' The tab index assistant has only a plain list and no Gray or GrayInverted getter.
    ''' </summary>
    Friend Function GetTabIndexAssistantIcons() As ImageList
        Return ImageListTabIndexAssistantIcons
    End Function

    Friend Function GetToolbarButtonsAndMenusIcons() As ImageList
        Return ImageListToolbarButtonsAndMenusIcons
    End Function

    Friend Function GetToolbarButtonsAndMenusIconsGray() As ImageList
        Return ImageListToolbarButtonsAndMenusIconsGray
    End Function

    Friend Function GetToolbarButtonsAndMenusIconsGrayInverted() As ImageList
        Return ImageListToolbarButtonsAndMenusIconsGrayInverted
    End Function

    ''' <summary>
    ''' The tristate tree view keeps the full set of three lists.
    ''' </summary>
    Friend Function GetTristateTreeViewIcons() As ImageList
        Return ImageListTristateTreeViewIcons
    End Function

    Friend Function GetTristateTreeViewIconsGray() As ImageList
        Return ImageListTristateTreeViewIconsGray
    End Function

    Friend Function GetTristateTreeViewIconsGrayInverted() As ImageList
        Return ImageListTristateTreeViewIconsGrayInverted
    End Function

    ''' <summary>
    ''' The unit testing area has only a plain list; this is the last getter of the file.
    ''' </summary>
    Friend Function GetUnitTestingIcons() As ImageList
        Return ImageListUnitTestingIcons
    End Function

End Class
