' Options page that lets an administrator choose which kinds of code element headers the review
' checks, stored as a flag set in CodeElementHeadersReviewAdminOptions.Values. LoadOptions must
' run first: it binds the host used for strings and theming, builds the list handler, fills the
' list and ticks each kind whose flag is set. SaveOptions then ORs the ticked kinds back into
' Values. The action button only switches the hosting form to the ConfigReader page.
Partial Friend Class CodeElementHeadersReviewPage
    Implements IOptionsPage

    ''' <summary>
    ''' Set in LoadOptions; Description dereferences it without a check, so it must not be read
    ''' before the page is loaded.
    ''' </summary>
    Private m_lang As AddInHost
    ''' <summary>
    ''' Created in LoadOptions, so DisposePage and SetReadOnly test for Nothing in case they run on
    ''' a page that was never loaded.
    ''' </summary>
    Private m_helper As CheckedListViewHandler

#Region "IOptionsPage interface"

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        If m_helper IsNot Nothing Then
            m_helper.Release()
        End If
    End Sub

    Private ReadOnly Property Id() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Code_Element_Headers_Review_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            ' The localized element-headers caption is passed as an argument into the explanation
            ' text, so the two strings stay consistent.
            Dim s As String = m_lang.GetString("TextCodeElementHeaders")
            Return m_lang.GetString("TextCodeElementHeadersReviewExplanation", s)
        End Get
    End Property

    Private ReadOnly Property Image(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.CodeElementHeaders
        End Get
    End Property

    Private Sub InitPropertyPage(ByVal o As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim op As CodeElementHeadersReviewAdminOptions = CType(o, CodeElementHeadersReviewAdminOptions)

        m_lang = op.Host
        ' The two Nothing arguments are passed through unchanged to the list handler.
        m_helper = New CheckedListViewHandler(m_lang, CodeElementsList, "CheckedListViewCodeElementHeadersAdminOptions", Nothing, Nothing)

        ' List the code element kinds
        ListViewHelper.AddHeaderKinds(m_lang, CodeElementsList)
        ' A kind is ticked when its flag bit overlaps Values; for example, Values = 5 ticks the
        ' items whose LanguageElement is 1 or 4.
        For Each item As ListViewHelper.ElementListItem In CodeElementsList.Items
            If (op.Values And item.LanguageElement) <> 0 Then item.Checked = True
        Next

        ' Translations
        HeaderGroupBox.Text = m_lang.GetString("TextCodeElementHeaders")
        FormLayout.SetLocalizedCaption(m_lang, ExplanationLabel, "TextCodeElementHeadersExplanation")
        ActionButton.ImageList = m_lang.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
        ActionButton.ImageIndex = 18
        FormLayout.SetLocalizedCaption(m_lang, ActionButton, "TextCodeElementHeaders2")
        FormLayout.AlignVerticallyTo(ActionButton, ExplanationLabel)
        ' Placed 10 pixels right of the explanation label, after the vertical alignment, so the
        ' button sits beside the label's text.
        ActionButton.Left = ExplanationLabel.Right + 10

        ReviewGroupBox.Text = m_lang.GetString("TextCodeElementHeadersToReview")

    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If m_helper IsNot Nothing Then
            m_helper.SetReadOnly(isReadOnly)
        End If
        If m_lang IsNot Nothing Then
            ' Enables or disables every control on the page through the theme manager; this is
            ' skipped before LoadOptions has run.
            m_lang.ThemeManager.SetControlsEnabled(Controls, Not isReadOnly)
        End If
    End Sub

    Private Sub GetPropertyPage(ByVal o As OptionsPageBase, ByRef dirty As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        Dim op As CodeElementHeadersReviewAdminOptions = CType(o, CodeElementHeadersReviewAdminOptions)

        ' The value is rebuilt from scratch, so kinds unticked since loading drop out; if nothing
        ' is ticked, None is stored.
        Dim values As AddInSupport.HeaderKinds = AddInSupport.HeaderKinds.None
        For Each item As ListViewHelper.ElementListItem In CodeElementsList.Items
            If item.Checked Then
                values = values Or item.LanguageElement
            End If
        Next
        ' dirty and errorMessage are left untouched, so this page never reports a change or a
        ' validation error itself.
        op.Values = values
    End Sub

    Private Sub TranslateProperties(ByVal properties As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub HelpRequested(ByVal objet As Object) Implements IOptionsPage.Navigate
    End Sub
#End Region

    Private Sub ActionButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ActionButton.Click
        Try
            ' The cast assumes the page is hosted on a HostForm; any failure, including a wrong
            ' form type, is caught below and shown by the host.
            Dim form As HostForm = CType(Me.FindForm(), HostForm)
            form.SelectPage(Of ConfigReader)()
        Catch ex As Exception
            m_lang.ShowException(ex, "")
        End Try
    End Sub

End Class
