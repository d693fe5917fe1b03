' Options page where the user chooses whether unused public members count as dead code, with an
' example of marking a member to be skipped. LoadOptions has to run first: it takes the host from
' the DeadCodeOptions config, and the localized texts, images and themed drawing all read that
' host. LoadOptions then fills the texts, builds the C# and VB.NET example viewers on their tabs,
' and sets the radio buttons from ReviewPublicMembers. SaveOptions writes the radio choice back to
' the same options object. SetReadOnly and the tab change handler do nothing until the host is
' set.
Option Strict On
Option Explicit On

Friend Class DeadCodeReviewOptionsPage
    Implements IOptionsPage

    ''' <summary>
    ''' Host taken from the config in LoadOptions; the source of localized strings and theming for
    ''' the rest of the page.
    ''' </summary>
    Private m_Context As AddInHost
    ''' <summary>
    ''' The example viewers are kept after LoadExample creates them so tab changes can refresh their
    ''' scroll bars.
    ''' </summary>
    Private m_exComponentCSharp As HighlightingRichTextBox
    Private m_exComponentVBNET As HighlightingRichTextBox

    ''' <summary>
    ''' Implements DisposePage; the page releases nothing here.
    ''' </summary>
    Private Sub IOptionsPage_Cancel() Implements IOptionsPage.DisposePage

    End Sub

    Private ReadOnly Property IOptionsPage_ID() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Dead_Code_Review_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_Title() As String Implements IOptionsPage.Description
        Get
            ' Reads m_Context, so the description is only available after LoadOptions has set the
            ' host.
            Return m_Context.GetString("TextDeadCodeReviewExplanation")
        End Get
    End Property

    ''' <summary>
    ''' The page kind argument is ignored; every request gets ConditionTypes.All.
    ''' </summary>
    Private ReadOnly Property IOptionsPage_TabVisibility(ByVal document As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.All
        End Get
    End Property

    Private Sub IOptionsPage_SetConfig(ByVal config As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' CType throws InvalidCastException if the config is not a DeadCodeOptions.
        Dim deadCodeAdminConfig As DeadCodeOptions = CType(config, DeadCodeOptions)
        ' Must come before the image, LoadText and LoadExample, which all go through the host.
        m_Context = deadCodeAdminConfig.Host

        ' Image
        HintPictureBox.Image = m_Context.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(5)

        LoadText()
        LoadExample()

        ' Treat as dead code
        If deadCodeAdminConfig.ReviewPublicMembers Then
            TreatAsDeadCodeRadioButton.Checked = True
        Else
            DoNotTreatRadioButton.Checked = True
        End If
    End Sub

    Private Sub LoadText()
        ' Treat as dead code
        PublicMethodsGroupBox.Text = m_Context.GetString("TextPublicMethodsAsDeadCode")
        TreatAsDeadCodeRadioButton.Text = m_Context.GetString("TextTreatAsDeadCodeIfUnusedInSolution")
        DoNotTreatRadioButton.Text = m_Context.GetString("TextDoNotTreatAsDeadCodeIfUnusedInSolution")

        ' Skip
        SkipReviewLabel.Text = m_Context.GetString("TextSkipDeadCodeReview", New String() {"SkipCalsaFenDeadCodeReview"})
    End Sub

    Private Sub LoadExample()
        ' Both snippets declare the same attribute class and apply it to a private constant, so
        ' the two tabs show equivalent code.
        Dim exampleCSharp As New System.Text.StringBuilder(1000)
        exampleCSharp.AppendLine("[System.AttributeUsage(System.AttributeTargets.All)]")
        exampleCSharp.AppendLine("public class SkipCalsaFenDeadCodeReview: System.Attribute")
        exampleCSharp.AppendLine("{")
        exampleCSharp.AppendLine("}")
        exampleCSharp.AppendLine("")
        exampleCSharp.AppendLine("public class C1")
        exampleCSharp.AppendLine("{")
        exampleCSharp.AppendLine("    [SkipCalsaFenDeadCodeReview()]")
        exampleCSharp.AppendLine("    private const int Const1 = 0;")
        exampleCSharp.AppendLine("}")

        Dim exampleVBNET As New System.Text.StringBuilder(1000)
        ' The trailing " _" continues the line, keeping the VB attribute attached to the
        ' declaration below it.
        exampleVBNET.AppendLine("<System.AttributeUsage(System.AttributeTargets.All)> _")
        exampleVBNET.AppendLine("Public Class SkipCalsaFenDeadCodeReview")
        exampleVBNET.AppendLine("    Inherits System.Attribute")
        exampleVBNET.AppendLine("")
        exampleVBNET.AppendLine("End Class")
        exampleVBNET.AppendLine("")
        exampleVBNET.AppendLine("Public Class C1")
        exampleVBNET.AppendLine("")
        exampleVBNET.AppendLine("    <SkipCalsaFenDeadCodeReview()> _")
        exampleVBNET.AppendLine("    Private Const Const1 As Integer = 0")
        exampleVBNET.AppendLine("")
        exampleVBNET.AppendLine("End Class")

        ' CSharp
        m_exComponentCSharp = New HighlightingRichTextBox(m_Context, ExecutionFlags.Option4, Definitions.EditMode.Code)
        AddCodeSnippetControl(m_exComponentCSharp, CSharpTabPage)

        ' VBNET
        m_exComponentVBNET = New HighlightingRichTextBox(m_Context, ExecutionFlags.Option2, Definitions.EditMode.Code)
        AddCodeSnippetControl(m_exComponentVBNET, VbNetTabPage)

        ' Receives both tabs, both viewers and both snippet texts, pairing each text with the
        ' viewer for its language.
        FilterHelper.ConfigureTabs(m_Context, ExamplesTabControl, CSharpTabPage, VbNetTabPage, m_exComponentCSharp, m_exComponentVBNET, exampleCSharp.ToString, exampleVBNET.ToString)
    End Sub

    Private Sub AddCodeSnippetControl(ByVal exComponent As HighlightingRichTextBox, ByVal tabPage As TabPage)
        ' Anchoring to all four sides makes the viewer resize with its tab page.
        exComponent.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
        exComponent.Left = 6
        exComponent.Top = 6
        exComponent.TabIndex = 0
        tabPage.Controls.Add(exComponent)
        ' Runs after Controls.Add, once the viewer has its tab page as parent.
        FormLayout.FillParentSize(exComponent)
    End Sub


    Private Sub IOptionsPage_Activate(ByVal enabled As Boolean) Implements IOptionsPage.SetReadOnly
        If m_Context IsNot Nothing Then
            ' The flag is inverted: True means read-only, so all controls are disabled.
            m_Context.ThemeManager.SetControlsEnabled(Controls, Not enabled)
        End If
    End Sub

    ''' <summary>
    ''' continue_apply and reason are never assigned, so the caller's values pass through unchanged.
    ''' </summary>
    Private Sub IOptionsPage_Apply(ByVal config As OptionsPageBase, ByRef continue_apply As Boolean, ByRef reason As String) Implements IOptionsPage.SaveOptions
        Dim deadCodeAdminConfig As DeadCodeOptions = CType(config, DeadCodeOptions)

        ' search public method
        If TreatAsDeadCodeRadioButton.Checked Then
            deadCodeAdminConfig.ReviewPublicMembers = True
        Else
            deadCodeAdminConfig.ReviewPublicMembers = False
        End If
    End Sub

    Private Sub IOptionsPage_ApplyProject(ByVal projectConfigurations As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Private Sub IOptionsPage_Help(ByVal sender As Object) Implements IOptionsPage.Navigate

    End Sub

    Private Sub ExamplesTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ExamplesTabControl.DrawItem
        ' Drawing of each tab header is handed to the theme manager.
        m_Context.ThemeManager.DrawTabItem(ExamplesTabControl, e)
    End Sub

    Private Sub ExamplesTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExamplesTabControl.SelectedIndexChanged
        If m_Context IsNot Nothing Then
            ' Both viewers are refreshed, whichever tab is now selected.
            m_Context.ThemeManager.RefreshScrollBars(m_exComponentVBNET)
            m_Context.ThemeManager.RefreshScrollBars(m_exComponentCSharp)
        End If
    End Sub
End Class
