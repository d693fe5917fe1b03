''' <summary>
''' A window of the add-in that the host lists in ThemedControls, so that ThemeManager can have it
''' apply the new colours when the IDE theme changes.
''' </summary>
Friend Interface IFavoriteItemsView
    Sub ApplyTheme()
End Interface
