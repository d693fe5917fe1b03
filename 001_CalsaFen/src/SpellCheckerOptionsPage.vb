''' <summary>
''' Options page for the spell checker. Initialize loads the controls from a SpellCheckContext, and
''' Apply1 writes them back to it.
''' </summary>
Friend Class SpellCheckerOptionsPage
    Implements IOptionsPage

    ''' <summary>
    ''' Combo box entry that pairs an LCID with its display name. ToString supplies the shown text,
    ''' so with Sorted set the list is ordered by name, not by LCID.
    ''' </summary>
    Private Class CultureItem

        ''' <summary>
        ''' Hidden so that every item is built with both an LCID and a name.
        ''' </summary>
        Private Sub New()
        End Sub

        Friend Sub New(ByVal languageId As Integer, ByVal name As String)
            m_lcid = languageId
            m_name = name
        End Sub

        Friend ReadOnly Property Lcid() As Integer
            Get
                Return m_lcid
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return m_name
        End Function

        Private m_lcid As Integer
        Private m_name As String

    End Class

    Private m_language As AddInHost

    Private Sub IOptionsPage_Apply() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Spell_Checker_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpText() As String Implements IOptionsPage.Description
        Get
            Return m_language.GetString("TextSpellCheckerExplanation")
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpType(ByVal pageKind As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.SpellChecker
        End Get
    End Property

    Private Sub IOptionsPage_Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        With CType(options, SpellCheckContext)
            ' Initialize member variables
            m_language = .Host
            Me.HintPictureBox.Image = .Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

            ' Must run after m_language is assigned, because the captions are read through it.
            FillCombo()

            SelectLanguageInComboBox(.LanguageId)
            ReviewControlTextCheckBox.Checked = .LookInCode
            ' Reads the checkbox state loaded just above, so it must stay after that assignment.
            m_language.ThemeManager.SetControlEnabled(SkipReviewLabel, ReviewControlTextCheckBox.Checked)
            ReviewMsgBoxCheckBox.Checked = .LookInMessageBox
            ReviewDescriptionCheckBox.Checked = .LookInDescriptions
        End With
    End Sub

    Private Sub IOptionsPage_SetDirty(ByVal isDirty As Boolean) Implements IOptionsPage.SetReadOnly
        ' SetDirty can arrive before Initialize. m_language is Nothing then, and the call is
        ' skipped.
        If m_language IsNot Nothing Then
            m_language.ThemeManager.SetControlsEnabled(Me.Controls, Not isDirty)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list on every call. If no culture of the runtime has languageID, the first entry
    ''' stays selected.
    ''' </summary>
    Private Sub SelectLanguageInComboBox(ByVal languageID As Integer)
        LanguageComboBox.Items.Clear()

        ' Fill the combobox with languages
        Dim cultures() As Globalization.CultureInfo = Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.AllCultures)
        For Each culture As Globalization.CultureInfo In cultures
            Dim item As CultureItem = New CultureItem(culture.LCID, culture.DisplayName)
            Me.LanguageComboBox.Items.Add(item)
        Next
        ' Ensures there is a selection even when no LCID matches. Index 0 is the alphabetically
        ' first name, because the combo is sorted.
        Me.LanguageComboBox.SelectedIndex = 0

        ' Select the right language in the combobox
        For i As Integer = 0 To LanguageComboBox.Items.Count - 1
            Dim item As CultureItem = DirectCast(LanguageComboBox.Items.Item(i), CultureItem)
            If item.Lcid = languageID Then
                LanguageComboBox.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets captions and positions only. The language items are added by SelectLanguageInComboBox.
    ''' </summary>
    Private Sub FillCombo()
        ' Set captions
        LanguageGroup.Text = m_language.GetString("TextLanguage2")
        ' The caption is set before the combo is placed, because the combo's Left comes from the
        ' label's Right. With the designer size, 8 + 100 = 108 gives Left 118.
        FormLayout.SetLocalizedCaption(m_language, LanguageLabel, "TextUseThisLanguage")

        ' Align controls
        LanguageComboBox.Left = LanguageLabel.Right + 10
        FormLayout.AlignVerticallyTo(LanguageComboBox, LanguageLabel)

        ItemsGroup.Text = m_language.GetString("TextItemsToSpellCheck")
        FormLayout.SetLocalizedCaption(m_language, ReviewControlTextCheckBox, "TextTextPropertyOfControls")
        ' The literal is the tag name shown to the user. It must match the tag the spell check
        ' skips.
        SkipReviewLabel.Text = m_language.GetString("TextSkipControlsWithSkipReviewInTag", New String() {"SkipCalsaFenSpellChecker"})
        FormLayout.SetLocalizedCaption(m_language, ReviewMsgBoxCheckBox, "TextTextOfMessageBoxes")
        FormLayout.SetLocalizedCaption(m_language, ReviewDescriptionCheckBox, "TextTextOfDescriptionAttribute")
    End Sub

    Private Sub IOptionsPage_Apply1(ByVal options As OptionsPageBase, ByRef pfCancelled As Boolean, ByRef pvarRst As String) Implements IOptionsPage.SaveOptions
        Dim item As CultureItem
        With CType(options, SpellCheckContext)
            ' Relies on Initialize having selected an item. Without one, SelectedItem is Nothing
            ' and item.Lcid throws.
            item = DirectCast(LanguageComboBox.SelectedItem, CultureItem)
            .LanguageId = item.Lcid
            .LookInCode = ReviewControlTextCheckBox.Checked
            .LookInMessageBox = ReviewMsgBoxCheckBox.Checked
            .LookInDescriptions = ReviewDescriptionCheckBox.Checked
        End With
    End Sub

    Private Sub IOptionsPage_InitializeActiveCodeReview(ByVal codeReviews As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
        ' Nothing to do
    End Sub

    Private Sub IOptionsPage_Initialize1(ByVal codeReview As Object) Implements IOptionsPage.Navigate
        ' Nothing to do
    End Sub
End Class
