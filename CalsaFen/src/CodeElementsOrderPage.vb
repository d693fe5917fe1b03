' Options page for the code-elements-order review that stores no settings of its own. LoadOptions
' binds the host, localizes the label and button, and lines the button up with the label.
' SaveOptions does nothing. The button sends the user to the sort options page, where the order
' that this review checks against is set.
Partial Friend Class CodeElementsOrderPage
    Implements IOptionsPage

    ''' <summary>
    ''' Assigned only in LoadOptions; Description uses it unchecked, while SetReadOnly guards
    ''' against it being Nothing.
    ''' </summary>
    Private m_lang As AddInHost

#Region "IOptionsPage interface"

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property Id() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Code_Elements_Order_Review_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            ' Depends on m_lang, so it is valid only after LoadOptions has run.
            Return m_lang.GetString("TextCodeElementsOrderReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property Image(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.CodeElementsOrder
        End Get
    End Property

    Private Sub InitPropertyPage(ByVal o As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim op As CodeElementsOrderReviewAdminOptions = CType(o, CodeElementsOrderReviewAdminOptions)

        m_lang = op.Host

        ' Translations
        FormLayout.SetLocalizedCaption(m_lang, OrderLabel, "TextCodeElementsOrderExplanation")
        OrderButton.ImageList = m_lang.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        OrderButton.ImageIndex = 24
        FormLayout.SetLocalizedCaption(m_lang, OrderButton, "TextCodeElementsOrder")
        ' Aligns the button's left edge with the label's left edge.
        OrderButton.Left = OrderLabel.Left
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If m_lang IsNot Nothing Then
            m_lang.ThemeManager.SetControlsEnabled(Controls, Not isReadOnly)
        End If
    End Sub

    Private Sub GetPropertyPage(ByVal o As OptionsPageBase, ByRef dirty As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
    End Sub

    Private Sub TranslateProperties(ByVal properties As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub HelpRequested(ByVal objet As Object) Implements IOptionsPage.Navigate
    End Sub
#End Region

    Private Sub OrderButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OrderButton.Click
        Try
            ' Switches the hosting form to the sort options page; a failed cast or a navigation
            ' error is shown through the host instead of being thrown.
            Dim form As HostForm = CType(Me.FindForm(), HostForm)
            form.SelectPage(Of SortCodeElementsAdminOptionsPage)()
        Catch ex As Exception
            m_lang.ShowException(ex, "")
        End Try
    End Sub

End Class
