Option Strict On
Option Explicit On

Friend Class DeadCodeReviewOptionsPage
    Implements IOptionsPage

    Private m_Context As AddInHost
    Private m_exComponentCSharp As HighlightingRichTextBox
    Private m_exComponentVBNET As HighlightingRichTextBox

    Private Sub IOptionsPage_Cancel() Implements IOptionsPage.Cancel

    End Sub

    Private ReadOnly Property IOptionsPage_ID() As String Implements IOptionsPage.ID
        Get
            Return "Dead_Code_Review_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_Title() As String Implements IOptionsPage.Title
        Get
            Return m_Context.GetText("TextDeadCodeReviewExplanation")
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_TabVisibility(ByVal document As CodeModelService) As Definitions.ConditionTypes Implements IOptionsPage.TabVisibility
        Get
            Return Definitions.ConditionTypes.All
        End Get
    End Property

    Private Sub IOptionsPage_SetConfig(ByVal config As PageSettings) Implements IOptionsPage.SetConfig
        ' CType throws InvalidCastException unless config is a DeadCodeOptions, so this page only
        ' accepts that settings type.
        Dim deadCodeAdminConfig As DeadCodeOptions = CType(config, DeadCodeOptions)
        ' Title, LoadText, LoadExample and DrawItem read m_Context without a check, so SetConfig
        ' must run before any of them.
        m_Context = deadCodeAdminConfig.Host

        ' Image
        HintPictureBox.Image = m_Context.UserInterface.GetImages(Definitions.ImageKind.Small).ImageList.Images(5)

        ' Both loaders use m_Context, so they must stay after the assignment above.
        LoadText()
        LoadExample()

        ' Treat as dead code
        If deadCodeAdminConfig.SearchPublicMethod Then
            TreatAsDeadCodeRadioButton.Checked = True
        Else
            DoNotTreatRadioButton.Checked = True
        End If
    End Sub

    Private Sub LoadText()
        ' Treat as dead code
        PublicMethodsGroupBox.Text = m_Context.GetText("TextPublicMethodsAsDeadCode")
        TreatAsDeadCodeRadioButton.Text = m_Context.GetText("TextTreatAsDeadCodeIfUnusedInSolution")
        DoNotTreatRadioButton.Text = m_Context.GetText("TextDoNotTreatAsDeadCodeIfUnusedInSolution")

        ' Skip
        SkipReviewLabel.Text = m_Context.GetFormattedText("TextSkipDeadCodeReview", New String() {"SkipCalsaFenDeadCodeReview"})
    End Sub

    Private Sub LoadExample()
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

        ' The two snippets are passed as finished strings, so they must be built before this call.
        FilterHelper.ConfigureTabs(m_Context, ExamplesTabControl, CSharpTabPage, VbNetTabPage, m_exComponentCSharp, m_exComponentVBNET, exampleCSharp.ToString, exampleVBNET.ToString)
    End Sub

    ''' <summary>
    ''' FillParentSize runs after the control is added to the tab page, so its parent is already
    ''' set.
    ''' </summary>
    Private Sub AddCodeSnippetControl(ByVal exComponent As HighlightingRichTextBox, ByVal tabPage As TabPage)
        exComponent.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
        exComponent.Left = 6
        exComponent.Top = 6
        exComponent.TabIndex = 0
        tabPage.Controls.Add(exComponent)
        FormLayout.FillParentSize(exComponent)
    End Sub


    Private Sub IOptionsPage_Activate(ByVal enabled As Boolean) Implements IOptionsPage.Activate
        ' Activate can arrive before SetConfig, while m_Context is still Nothing.
        If m_Context IsNot Nothing Then
            m_Context.UserInterface.SetControlsReadOnly(Controls, Not enabled)
        End If
    End Sub

    Private Sub IOptionsPage_Apply(ByVal config As PageSettings, ByRef continue_apply As Boolean, ByRef reason As String) Implements IOptionsPage.Apply
        Dim deadCodeAdminConfig As DeadCodeOptions = CType(config, DeadCodeOptions)

        ' search public method
        If TreatAsDeadCodeRadioButton.Checked Then
            deadCodeAdminConfig.SearchPublicMethod = True
        Else
            deadCodeAdminConfig.SearchPublicMethod = False
        End If
    End Sub

    Private Sub IOptionsPage_ApplyProject(ByVal projectConfigurations As Dictionary(Of String, PageHost)) Implements IOptionsPage.ApplyProject

    End Sub

    Private Sub IOptionsPage_Help(ByVal sender As Object) Implements IOptionsPage.Help

    End Sub

    Private Sub ExamplesTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ExamplesTabControl.DrawItem
        ' DrawItem is raised only when the tab control is owner-drawn, and m_Context is not
        ' checked here.
        m_Context.UserInterface.DrawTabHeader(ExamplesTabControl, e)
    End Sub

    Private Sub ExamplesTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExamplesTabControl.SelectedIndexChanged
        If m_Context IsNot Nothing Then
            ' Both snippet controls are refreshed whichever tab is now selected.
            m_Context.UserInterface.RefreshControl(m_exComponentVBNET)
            m_Context.UserInterface.RefreshControl(m_exComponentCSharp)
        End If
    End Sub
End Class
