Imports System.Windows.Forms

Partial Friend Class AccessKeysReviewAdminPage
    Inherits UserControl
    Implements IOptionsPage

    ''' <summary>
    ''' Stays Nothing until LoadOptions runs; SetReadOnly tests for that, while PageTitle reads it
    ''' directly.
    ''' </summary>
    Private mHost As AddInHost

#Region "Implementation of IOptionsPage"

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            ' A fixed keyword that does not use mHost, so it can be read before LoadOptions.
            Return "Access_Keys_Review_Options"
        End Get
    End Property

    ''' <summary>
    ''' Implements IOptionsPage.Description despite its name; the text comes from the host's string
    ''' table by key.
    ''' </summary>
    Private ReadOnly Property PageTitle() As String Implements IOptionsPage.Description
        Get
            Return mHost.GetString("TextAccessKeysReviewExplanation")
        End Get
    End Property

    ''' <summary>
    ''' These settings are kept at application level.
    ''' </summary>
    Private ReadOnly Property GetConditionType(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            ' The request argument is not consulted, so every request gets the same value.
            Return Definitions.ConditionTypes.Application
        End Get
    End Property

    ''' <summary>
    ''' Sets mHost, so it must run before Title is read. SetReadOnly does nothing until then.
    ''' </summary>
    Private Sub LoadOptions(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' CType throws InvalidCastException for any other options type; AccessKeysReviewContext
        ' creates this page and is the type expected here.
        Dim accessKeysOptions As AccessKeysReviewContext = CType(options, AccessKeysReviewContext)
        mHost = accessKeysOptions.Host
        Me.HintPictureBox.Image = accessKeysOptions.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

        FormLayout.SetLocalizedCaption(mHost, Me.MissingKeysCheckBox, "TextReviewMissingAccessKeys")
        FormLayout.SetLocalizedCaption(mHost, Me.DuplicateKeysCheckBox, "TextReviewDuplicatedAccessKeys")
        ' The explanation names the exact tag text that makes AccessKeysReviewRule skip a control.
        Me.ExplanationText.Text = mHost.GetString("TextSkipControlsWithSkipReviewInTag", New String() {AccessKeysReviewRule.SkipTagName})

        ' Each getter calls EnsureLoaded on the context, so the boxes show the stored values, or
        ' True when none were stored.
        Me.MissingKeysCheckBox.Checked = accessKeysOptions.ReviewMissingAccessKeys
        Me.DuplicateKeysCheckBox.Checked = accessKeysOptions.CheckDuplicatedAccessKeys

    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If mHost IsNot Nothing Then
            ' Every child control is switched together: read-only means disabled.
            mHost.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    ''' <summary>
    ''' Writes both check boxes back into the same options type that LoadOptions reads from.
    ''' </summary>
    Private Sub Apply(ByVal options As OptionsPageBase, ByRef applied As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        Dim accessKeysOptions As AccessKeysReviewContext = CType(options, AccessKeysReviewContext)

        ' Only the context's fields change here; writing them to XML is left to the context's
        ' SaveSettings.
        accessKeysOptions.ReviewMissingAccessKeys = Me.MissingKeysCheckBox.Checked
        accessKeysOptions.CheckDuplicatedAccessKeys = Me.DuplicateKeysCheckBox.Checked
    End Sub

    ''' <summary>
    ''' No sub-pages are registered and no navigation argument is used; both members are left empty.
    ''' </summary>
    Private Sub AddPages(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub SetContext(ByVal context As Object) Implements IOptionsPage.Navigate
    End Sub

#End Region
End Class
