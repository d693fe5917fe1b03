''' <summary>
''' Options page for HTML documentation generation, editing the XSL file path and the
''' generate-on-build settings held in HtmlSettings. LoadOptions assigns host, fills the controls
''' and hands the flag and location to OptionsEditor. SaveOptions copies them back and restores
''' DestinationSubfolder from the value captured at load. In automation run mode, loading clicks the
''' browse button, passing the stored XSL path to SelectFile.
''' </summary>
Friend Class XslDocumentationOptionsPage
    Implements IOptionsPage

    Private host As AddInHost
    Private originalDestinationSubfolder As String
    ''' <summary>
    ''' Assigned only in automation run mode; otherwise the browse handler passes Nothing to
    ''' SelectFile.
    ''' </summary>
    Private originalXslFilePath As String

#Region "IOptionsPage interface"

    Private Sub LoadOptions(ByVal obj As OptionsPageBase) Implements IOptionsPage.LoadOptions

        Dim options As HtmlSettings = obj
        host = options.Host
        ' The page has no control for DestinationSubfolder, so this value is kept here and
        ' SaveOptions writes it back unchanged.
        originalDestinationSubfolder = options.DestinationSubfolder

        Me.OptionsEditor.Bind(obj.Host, "HTMLDocumentationGeneration")

        SetText()

        ' A bare file name typed here is later resolved against the settings folder by
        ' HtmlDocumentationGenerator; a value containing a backslash is used as given.
        Me.FileTextBox.Text = options.XslFilePath

        If host.RunMode = Definitions.CommandDefinition.Automation Then
            originalXslFilePath = options.XslFilePath
            Me.BrowseButton.PerformClick()
        End If

        Me.OptionsEditor.LoadSettings(options.GenerateOnBuild, options.Location)
    End Sub

    Private Sub IOptionsPage_SetReadOnly(ByVal value As Boolean) Implements IOptionsPage.SetReadOnly
        ' Before LoadOptions assigns host, this call changes nothing.
        If host IsNot Nothing Then
            host.ThemeManager.SetControlsEnabled(Me.Controls, Not value)
        End If
    End Sub

    ''' <summary>
    ''' SetText reads host, so it must run after LoadOptions has assigned host.
    ''' </summary>
    Private Sub SetText()
        Me.FileGroupBox.Text = host.GetString("TextXSLFile")
        Me.ExplanationLabel.Text = host.GetString("TextXSLFileExplanation")

        FormLayout.AlignVerticallyTo(Me.BrowseButton, Me.FileTextBox)

        Me.OptionsEditor.Refresh()
    End Sub

    Private Sub SaveOptions(ByVal obj As OptionsPageBase, ByRef [error] As Boolean, ByRef [message] As String) Implements IOptionsPage.SaveOptions
        Dim generateOnBuild As Boolean
        Dim options As HtmlSettings = obj

        ' Saved exactly as typed, so an empty box clears the stylesheet and makes HTML generation
        ' stop with the not-set message.
        options.XslFilePath = Me.FileTextBox.Text
        options.DestinationSubfolder = originalDestinationSubfolder

        Dim location As String
        ' The editor fills generateOnBuild with the generate-on-build flag and location with the
        ' location.
        Me.OptionsEditor.SaveSettings(generateOnBuild, location)
        options.GenerateOnBuild = generateOnBuild
        options.Location = location
    End Sub

    Private Sub SetPageHosts(ByVal pages As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
    End Sub

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        ' Called when the page is disposed, leaving the editor to update its helper.
        Me.OptionsEditor.UpdateHelper()
    End Sub

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.HtmlDocumentationGeneration
        End Get
    End Property

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "HTML_Documentation_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            ' Reads host, so this is valid only after LoadOptions has run.
            Return host.GetString("TextHTMLDocumentationGenerationExplanation")
        End Get
    End Property
#End Region

    Private Sub BrowseButton_Click(sender As System.Object, e As System.EventArgs) Handles BrowseButton.Click
        Dim filter, file As String

        ' Localized filter strings are joined with "|" into the dialog's description and pattern
        ' format.
        filter = host.GetString("TextXSLFiles") & "|" & host.GetString("TextAllFiles")
        file = FileHelper.SelectFile(host, Me.Handle, host.GetString("TextSelectFile"), "", filter, originalXslFilePath)
        ' A cancelled dialog returns empty and keeps the current text.
        If file <> "" Then
            FileTextBox.Text = file
        End If
    End Sub

End Class
