''' <summary>
''' Options page for the tab order review. It has no editable setting, only the hint icon and the
''' skip-tag text, so Apply1 stores nothing.
''' </summary>
Friend Class TabIndexReviewOptionsPage

    Implements IOptionsPage

    Private m_language As AddInHost

    Private Sub IOptionsPage_Apply() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "TabIndex_Review_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpText() As String Implements IOptionsPage.Description
        Get
            Return m_language.GetString("TextTabIndexReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpType(ByVal pageKind As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.TabIndexReview
        End Get
    End Property

    Private Sub IOptionsPage_Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        With CType(options, TabIndexReviewOptions)
            ' Initialize member variables
            m_language = .Host
            Me.HintPictureBox.Image = .Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

            ' Same string as TabIndexReviewRule.SkipTag. If one changes, the other must follow, or
            ' the page names a tag the rule ignores.
            SkipReviewLabel.Text = m_language.GetString("TextSkipControlsWithSkipReviewInTag", New String() {"SkipCalsaFenTabIndexReview"})
        End With
    End Sub

    Private Sub IOptionsPage_SetDirty(ByVal isDirty As Boolean) Implements IOptionsPage.SetReadOnly
        ' Skips calls made before Initialize has assigned m_language.
        If m_language IsNot Nothing Then
            m_language.ThemeManager.SetControlsEnabled(Me.Controls, Not isDirty)
        End If
    End Sub

    Private Sub IOptionsPage_Apply1(ByVal options As OptionsPageBase, ByRef pfCancelled As Boolean, ByRef pvarRst As String) Implements IOptionsPage.SaveOptions
        With CType(options, TabIndexReviewOptions)
        End With
    End Sub

    Private Sub IOptionsPage_InitializeActiveCodeReview(ByVal codeReviews As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
        ' Nothing to do
    End Sub

    Private Sub IOptionsPage_Initialize1(ByVal codeReview As Object) Implements IOptionsPage.Navigate
        ' Nothing to do
    End Sub

End Class
