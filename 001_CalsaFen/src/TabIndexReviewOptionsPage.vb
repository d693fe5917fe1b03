''' <summary>
''' Options page for the tab order review. It has no editable setting, only the hint icon and the
''' skip-tag text, so Apply1 stores nothing.
''' </summary>
Friend Class TabIndexReviewOptionsPage

    Implements IOptionsPage

    Private m_language As AddInHost

    Private Sub IOptionsPage_Apply() Implements IOptionsPage.a
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.c
        Get
            Return "TabIndex_Review_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpText() As String Implements IOptionsPage.b
        Get
            Return m_language.n("TextTabIndexReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpType(ByVal pageKind As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.a
        Get
            Return Definitions.ConditionTypes.TabIndexReview
        End Get
    End Property

    Private Sub IOptionsPage_Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.a
        With CType(options, TabIndexReviewOptions)
            ' Initialize member variables
            m_language = .u()
            Me.HintPictureBox.Image = .u().b4().c(Definitions.ImageKind.Standard).a().Images(5)

            ' Same string as TabIndexReviewRule.SkipTag. If one changes, the other must follow, or
            ' the page names a tag the rule ignores.
            SkipReviewLabel.Text = m_language.a("TextSkipControlsWithSkipReviewInTag", New String() {"SkipCalsaFenTabIndexReview"})
        End With
    End Sub

    Private Sub IOptionsPage_SetDirty(ByVal isDirty As Boolean) Implements IOptionsPage.a
        ' Skips calls made before Initialize has assigned m_language.
        If m_language IsNot Nothing Then
            m_language.b4().a(Me.Controls, Not isDirty)
        End If
    End Sub

    Private Sub IOptionsPage_Apply1(ByVal options As OptionsPageBase, ByRef pfCancelled As Boolean, ByRef pvarRst As String) Implements IOptionsPage.a
        With CType(options, TabIndexReviewOptions)
        End With
    End Sub

    Private Sub IOptionsPage_InitializeActiveCodeReview(ByVal codeReviews As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.a
        ' Nothing to do
    End Sub

    Private Sub IOptionsPage_Initialize1(ByVal codeReview As Object) Implements IOptionsPage.a
        ' Nothing to do
    End Sub

End Class
