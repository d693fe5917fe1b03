''' <summary>
''' Options page for the spell checker. Initialize loads the controls from a SpellCheckContext, and
''' SaveOptions writes them back to it.
''' </summary>
Friend Class SpellCheckerOptionsPage
    Implements IOptionsPage

    ''' <summary>
    ''' Pairs a culture's LCID with its display name, so the combo box shows the name through
    ''' ToString while SaveOptions reads the number back through Lcid.
    ''' </summary>
    Private Class CultureItem

        ''' <summary>
        ''' Being private, this constructor leaves the two-argument one as the only way to make an
        ''' item, so every entry carries both values.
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

    Private m_host As AddInHost

    Private Sub IOptionsPage_DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Spell_Checker_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpText() As String Implements IOptionsPage.Description
        Get
            Return m_host.GetString("TextSpellCheckerExplanation")
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_IconIndex(ByVal pageKind As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.SpellChecker
        End Get
    End Property

    ''' <summary>
    ''' The options argument must be a SpellCheckContext, because CType raises InvalidCastException
    ''' for any other OptionsPageBase.
    ''' </summary>
    Private Sub IOptionsPage_Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        With CType(options, SpellCheckContext)
            ' Initialize member variables
            m_host = .Host
            Me.HintPictureBox.Image = .Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

            ' Must run after m_host is assigned, because the captions are read through it.
            SetCaptions()

            ' The combo box is filled here and not at construction, so it holds CultureItem
            ' entries only once this handler has run, which the DirectCast in SaveOptions depends
            ' on.
            SelectLanguageInComboBox(.LanguageId)
            ReviewControlTextCheckBox.Checked = .LookInCode
            ' The hint label's enabled state is taken from the loaded LookInCode value, so it
            ' starts out greyed when control text is not reviewed.
            m_host.ThemeManager.SetControlEnabled(SkipReviewLabel, ReviewControlTextCheckBox.Checked)
            ReviewMsgBoxCheckBox.Checked = .LookInMessageBox
            ReviewDescriptionCheckBox.Checked = .LookInDescriptions
        End With
    End Sub

    Private Sub IOptionsPage_SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' SetReadOnly can arrive before Initialize. m_host is Nothing then, and the call is
        ' skipped.
        If m_host IsNot Nothing Then
            m_host.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list on every call. If no culture of the runtime has languageID, the first entry
    ''' stays selected.
    ''' </summary>
    Private Sub SelectLanguageInComboBox(ByVal languageID As Integer)
        ' Without clearing, a second load of the same page would append a second copy of every
        ' culture.
        LanguageComboBox.Items.Clear()

        ' Fill the combobox with languages
        Dim cultures() As Globalization.CultureInfo = Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.AllCultures)
        ' Each culture the runtime reports, neutral and specific alike, becomes one entry, in the
        ' order GetCultures returns them.
        For Each culture As Globalization.CultureInfo In cultures
            Dim item As CultureItem = New CultureItem(culture.LCID, culture.DisplayName)
            Me.LanguageComboBox.Items.Add(item)
        Next
        ' Setting an index before the search means SelectedItem is already set when the saved LCID
        ' matches no entry.
        Me.LanguageComboBox.SelectedIndex = 0

        ' Select the right language in the combobox
        For i As Integer = 0 To LanguageComboBox.Items.Count - 1
            Dim item As CultureItem = DirectCast(LanguageComboBox.Items.Item(i), CultureItem)
            ' Only the first entry whose Lcid equals the saved value is selected; any later entry
            ' with the same LCID is never reached because of Exit For.
            If item.Lcid = languageID Then
                LanguageComboBox.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads each caption by resource key through m_host and places the language combo box next to
    ''' its label, so the layout follows the length of the localized text.
    ''' </summary>
    Private Sub SetCaptions()
        ' Set captions
        LanguageGroup.Text = m_host.GetString("TextLanguage2")
        FormLayout.SetLocalizedCaption(m_host, LanguageLabel, "TextUseThisLanguage")

        ' Align controls
        LanguageComboBox.Left = LanguageLabel.Right + 10
        ' The Left set above uses LanguageLabel.Right, which is only correct after
        ' SetLocalizedCaption has given the label its text; this call then matches the two
        ' controls vertically.
        FormLayout.AlignVerticallyTo(LanguageComboBox, LanguageLabel)

        ItemsGroup.Text = m_host.GetString("TextItemsToSpellCheck")
        FormLayout.SetLocalizedCaption(m_host, ReviewControlTextCheckBox, "TextTextPropertyOfControls")
        ' The skip tag is passed as a format argument, so the hint shows the exact literal a user
        ' must put in a control to have it skipped.
        SkipReviewLabel.Text = m_host.GetString("TextSkipControlsWithSkipReviewInTag", New String() {"SkipCalsaFenSpellChecker"})
        FormLayout.SetLocalizedCaption(m_host, ReviewMsgBoxCheckBox, "TextTextOfMessageBoxes")
        FormLayout.SetLocalizedCaption(m_host, ReviewDescriptionCheckBox, "TextTextOfDescriptionAttribute")
    End Sub

    ''' <summary>
    ''' pfCancelled and pvarRst are not assigned here, so the caller gets them back unchanged and
    ''' the save is never refused by this page.
    ''' </summary>
    Private Sub IOptionsPage_SaveOptions(ByVal options As OptionsPageBase, ByRef pfCancelled As Boolean, ByRef pvarRst As String) Implements IOptionsPage.SaveOptions
        Dim item As CultureItem
        With CType(options, SpellCheckContext)
            item = DirectCast(LanguageComboBox.SelectedItem, CultureItem)
            ' The value stored is the LCID of the selected entry, not its display name, so a later
            ' load can match it against the rebuilt list.
            .LanguageId = item.Lcid
            .LookInCode = ReviewControlTextCheckBox.Checked
            .LookInMessageBox = ReviewMsgBoxCheckBox.Checked
            .LookInDescriptions = ReviewDescriptionCheckBox.Checked
        End With
    End Sub

    Private Sub IOptionsPage_SetPageHosts(ByVal pageHosts As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
        ' Nothing to do
    End Sub

    Private Sub IOptionsPage_Navigate(ByVal item As Object) Implements IOptionsPage.Navigate
        ' Nothing to do
    End Sub
End Class
