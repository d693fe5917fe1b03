' Provides the options page for the new-method assistant. LoadOptions takes the host from the
' NewMethodAssistantPage it receives, and Description and the caption localization both read that
' host, so LoadOptions must run first. It also gives the type-tags button image 16 from the host's
' general image list and sets the localized captions of the nomenclature box and the button. The
' save, read-only, page-host, navigation and disposal hooks are empty, so this page writes no
' settings itself. The two button handlers switch the enclosing HostForm to the TypeTagsEditor or
' PageContext page. Any failure, including the form not being a HostForm, is shown through the
' host.
Partial Friend Class NewMethodAssistantOptionsPage
    Implements IOptionsPage

    Private _host As AddInHost

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "New_Method_Property_Assistant_Options"
        End Get
    End Property

    Private ReadOnly Property Explanation() As String Implements IOptionsPage.Description
        Get
            Return _host.GetString("TextNewMethodAssistantOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property PageCondition(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.NewMethodAssistantOptions
        End Get
    End Property

    Private Sub Initialize(ByVal page As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim assistantPage As NewMethodAssistantPage = CType(page, NewMethodAssistantPage)
        _host = assistantPage.Host()
        Me.TypeTagsButton.ImageList = _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        Me.TypeTagsButton.ImageIndex = 16
        LocalizeControls()
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
    End Sub

    Private Sub LocalizeControls()
        Me.NomenclatureBox.Text = _host.GetString("TextNomenclature")
        FormLayout.SetLocalizedCaption(_host, Me.TypeTagsButton, "TextTypeTags")
    End Sub

    Private Sub SaveOptions(ByVal page As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
    End Sub

    Private Sub SetPages(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
    End Sub

    Private Sub TypeTagsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TypeTagsButton.Click
        Try
            Dim hostForm As HostForm = CType(Me.FindForm(), HostForm)
            hostForm.SelectPage(Of TypeTagsEditor)()
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub PageContextButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim hostForm As HostForm = CType(Me.FindForm(), HostForm)
            hostForm.SelectPage(Of PageContext)()
        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

End Class
