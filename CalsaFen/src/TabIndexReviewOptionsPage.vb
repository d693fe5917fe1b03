''' <summary>
''' Options page for the tab order review. It has no editable setting, only the hint icon and the
''' skip-tag text, so SaveOptions stores nothing.
''' </summary>
Friend Class TabIndexReviewOptionsPage

    Implements IOptionsPage

    Private m_host As AddInHost

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "TabIndex_Review_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return m_host.GetString("TextTabIndexReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property IconIndex(ByVal pageKind As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.TabIndexReview
        End Get
    End Property

    Private Sub LoadOptions(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        With CType(options, TabIndexReviewOptions)
            ' Initialize member variables
            m_host = .Host
            Me.HintPictureBox.Image = .Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

            ' Same string as TabIndexReviewRule.SkipTag. If one changes, the other must follow, or
            ' the page names a tag the rule ignores.
            SkipReviewLabel.Text = m_host.GetString("TextSkipControlsWithSkipReviewInTag", New String() {"SkipCalsaFenTabIndexReview"})
        End With
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' Skips calls made before LoadOptions has assigned m_host.
        If m_host IsNot Nothing Then
            m_host.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    Private Sub SaveOptions(ByVal options As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        With CType(options, TabIndexReviewOptions)
        End With
    End Sub

    Private Sub SetPageHosts(ByVal pages As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
        ' Nothing to do
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
        ' Nothing to do
    End Sub

End Class
