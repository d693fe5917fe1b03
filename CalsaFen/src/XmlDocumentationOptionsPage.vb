''' <summary>
''' Options page for XML documentation generation. LoadOptions copies XmlSettings into the controls
''' and SaveOptions writes them back, with OptionsEditor handling the generate-on-build flag and the
''' location. LoadOptions must run first because it assigns host, which SetText, Description and the
''' browse handler read. The encoding combo holds WebName strings, the form saved to
''' XmlSettings.Encoding and later given to Encoding.GetEncoding. In automation run mode, loading
''' clicks the browse button itself, passing the stored executable path to SelectFile.
''' </summary>
Friend Class XmlDocumentationOptionsPage
    Implements IOptionsPage

    ''' <summary>
    ''' Nothing until LoadOptions runs, which is why SetReadOnly checks it before use.
    ''' </summary>
    Private host As AddInHost
    ''' <summary>
    ''' Assigned only in automation run mode; otherwise BrowseButton_Click passes Nothing to
    ''' SelectFile.
    ''' </summary>
    Private originalExePath As String

    Private Sub LoadOptions(ByVal obj As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim o As XmlSettings = obj

        host = o.Host
        Me.OptionsEditor.Bind(obj.Host, "XMLDocumentationGeneration")
        ' Runs after host is assigned, since every caption is read through host.
        SetText()
        ' Filled before the stored encoding is selected, because selection searches these items.
        FillEncodingComboBox(Me.EncodingComboBox)
        Me.FileTextBox.Text = o.ExecFilePath

        If host.RunMode = Definitions.CommandDefinition.Automation Then
            originalExePath = o.ExecFilePath
            Me.BrowseButton.PerformClick()
        End If

        Dim encodingName As String = o.Encoding
        ' A stored name not among the three items, or an empty one, fails the lookup silently and
        ' selects index 0, the Encoding.Default WebName.
        If Not ComboBoxHelper2.SelectByStringValue(host, Me.EncodingComboBox, StringHelpers.RemoveAccelerators(Me.EncodingLabel.Text), encodingName, Definitions.CommandBarLookupError.NoMessage) Then
            Me.EncodingComboBox.SelectedIndex = 0
        End If

        Me.OptionsEditor.LoadSettings(o.GenerateOnBuild, o.Location)
        Me.GenerateOnlyPublicCheckBox.Checked = o.OnlyPublicDeclarations
    End Sub

    Private Sub IOptionsPage_SetReadOnly(ByVal value As Boolean) Implements IOptionsPage.SetReadOnly
        If host IsNot Nothing Then host.ThemeManager.SetControlsEnabled(Me.Controls, Not value)
    End Sub

    Private Sub SetText()
        Me.FileGroupBox.Text = host.GetString("TextExecutableAfterXMLDocumentation")
        Me.ExecutableLabel.Text = host.GetString("TextExecutableAfterXMLDocumentationExplanation")

        FormLayout.AlignVerticallyTo(Me.BrowseButton, Me.FileTextBox)

        Me.OptionsEditor.Refresh()

        Me.OtherGroupBox.Text = host.GetString("TextOtherDocumentationGenerationOptions")
        FormLayout.SetLocalizedCaption(host, Me.EncodingLabel, "TextDocumentationGenerationEncoding")
        ' Placed after the localized caption is set, 10 pixels past the label's right edge.
        Me.EncodingComboBox.Left = Me.EncodingLabel.Right + 10

        FormLayout.SetLocalizedCaption(host, Me.GenerateOnlyPublicCheckBox, "TextGenerateDocumentationOnlyForPublicDeclarations")
    End Sub

    ''' <summary>
    ''' The error and message arguments are left untouched, so saving never reports a failure.
    ''' </summary>
    Private Sub SaveOptions(ByVal obj As OptionsPageBase, ByRef [error] As Boolean, ByRef [message] As String) Implements IOptionsPage.SaveOptions
        Dim generateOnBuild As Boolean
        Dim o As XmlSettings = obj

        o.ExecFilePath = Me.FileTextBox.Text

        Dim location As String
        ' With no selection, o.Encoding keeps its previous value.
        If Me.EncodingComboBox.SelectedItem IsNot Nothing Then
            Dim enc As String = Me.EncodingComboBox.SelectedItem.ToString
            o.Encoding = enc
        End If

        ' SaveSettings fills both ByRef locals before they are copied to the settings.
        Me.OptionsEditor.SaveSettings(generateOnBuild, location)
        o.GenerateOnBuild = generateOnBuild
        o.Location = location

        o.OnlyPublicDeclarations = GenerateOnlyPublicCheckBox.Checked
    End Sub

    ''' <summary>
    ''' The items are WebName strings, the same form SaveOptions stores and XmlDocumentationGenerator
    ''' passes to Encoding.GetEncoding.
    ''' </summary>
    Private Sub FillEncodingComboBox(ByVal CtlCBO As ComboBox)

        CtlCBO.Items.Clear()
        CtlCBO.Items.Add(System.Text.Encoding.Default.WebName)
        CtlCBO.Items.Add(System.Text.Encoding.Unicode.WebName)
        CtlCBO.Items.Add(System.Text.Encoding.UTF8.WebName)

    End Sub

    Private Sub SetPageHosts(ByVal pages As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate
    End Sub

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        Me.OptionsEditor.UpdateHelper()
    End Sub

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.XmlDocumentationGeneration
        End Get
    End Property

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "XML_Documentation_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return host.GetString("TextXMLDocumentationGenerationExplanation")
        End Get
    End Property

    ''' <summary>
    ''' Each localized filter string supplies a description and pattern pair, joined with "|" in the
    ''' dialog filter format.
    ''' </summary>
    Private Sub BrowseButton_Click(sender As System.Object, e As System.EventArgs) Handles BrowseButton.Click
        Dim filter, file As String

        filter = host.GetString("TextEXEFiles")
        filter = filter & "|" & host.GetString("TextAllFiles")
        file = FileHelper.SelectFile(host, Me.Handle, host.GetString("TextSelectFile"), "", filter, originalExePath)
        ' A cancelled dialog returns empty, leaving the current path in the text box.
        If file <> "" Then
            FileTextBox.Text = file
        End If
    End Sub
End Class
