''' <summary>
''' An options page with one check box bound to
''' FavoriteItemsSettings.CloseWindowWhenSelectingFavoriteItem. LoadOptions must run first: it takes
''' the host from the settings page, localizes the caption and copies the setting into the check
''' box. SaveOptions copies the check box back. SetReadOnly does nothing until LoadOptions has
''' captured the host.
''' </summary>
Friend Class FavoriteItemsAdminOptionsPage
    Implements IOptionsPage

#Region "Fields"

    Private AddIn As AddInHost

#End Region ' Fields

#Region "IOptionsPage"

    Private Sub Initialize() Implements IOptionsPage.DisposePage

    End Sub ' Initialize

    Private ReadOnly Property PageName() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Favorite_Items_Options"
        End Get
    End Property ' PageName

    ''' <summary>
    ''' Returns Yes for every request, ignoring the argument.
    ''' </summary>
    Private ReadOnly Property ShowInCombinedOptionsDialog(ByVal ide As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Yes
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return AddIn.GetString("TextFavoriteItemsAdminOptionsExplanation")
        End Get
    End Property

    Private Sub Activate(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' CType throws InvalidCastException if a different OptionsPageBase subtype is passed in.
        Dim page As FavoriteItemsSettings = CType(options, FavoriteItemsSettings)
        AddIn = page.Host
        FormLayout.SetLocalizedCaption(AddIn, Me.CloseWindowCheckBox, "TextCloseWindowWhenSelectingFavoriteItem")
        Me.CloseWindowCheckBox.Checked = page.CloseWindowWhenSelectingFavoriteItem
    End Sub

    ''' <summary>
    ''' The argument is a read-only flag, so the controls are enabled with its negation.
    ''' </summary>
    Private Sub LoadOptionsDialog(ByVal enabled As Boolean) Implements IOptionsPage.SetReadOnly
        If AddIn IsNot Nothing Then AddIn.ThemeManager.SetControlsEnabled(MyBase.Controls, Not enabled)
    End Sub

    ''' <summary>
    ''' Only the check box value is written, and restartNeeded and errorMesage are left as the
    ''' caller passed them.
    ''' </summary>
    Private Sub SaveOptionsDialog(ByVal options As OptionsPageBase, ByRef restartNeeded As Boolean, ByRef errorMesage As String) Implements IOptionsPage.SaveOptions
        Dim page As FavoriteItemsSettings = CType(options, FavoriteItemsSettings)
        page.CloseWindowWhenSelectingFavoriteItem = Me.CloseWindowCheckBox.Checked
    End Sub

    Private Sub FillTextTypes(ByVal textTypes As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Private Sub UpdateTextTypes(ByVal [lang] As Object) Implements IOptionsPage.Navigate

    End Sub

#End Region
End Class
