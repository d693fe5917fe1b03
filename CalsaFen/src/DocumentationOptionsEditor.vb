' Drives the documentation-on-build options panel. Bind stores the host and creates a
' DocumentationBinder over the location box and insert button, and that binder's Populating event
' adds fixed flags to each builder it raises. Refresh sets the localized captions, LoadSettings
' and SaveSettings move the checkbox state and folder text in and out, and the folder button lets
' the user browse. Bind has to run first, since Refresh, LoadSettings and the folder button use
' the host it stores.
Imports System.Windows.Forms

Partial Friend Class DocumentationOptionsEditor
    Private _oConnect As AddInHost
    Private WithEvents _documentationBinder As DocumentationBinder

    Friend Sub Bind(ByVal oConnect As AddInHost, ByVal buildHelpTextKey As String)
        ' Keep a reference to the connect object
        _oConnect = oConnect

        Me.HintPictureBox.Image = oConnect.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images.Item(5)

        ' Because the field is WithEvents, assigning it here hooks DocumentationBinder_Changed to
        ' this binder's Populating event.
        _documentationBinder = New DocumentationBinder(Me, oConnect, buildHelpTextKey, Me.LocationTextBox, Me.InsertButton)
    End Sub

    Private Sub DocumentationBinder_Changed(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles _documentationBinder.Populating
        ' Every Populating event adds these two flags to the builder.
        builder.Add(Definitions.ConditionFlags.Flag9)
        builder.Add(Definitions.EditFlags.Flag4)
    End Sub

    Friend Shadows Sub Refresh()
        Me.DocumentationGroup.Text = _oConnect.GetString("TextDocumentationGenerationOnBuild")

        FormLayout.SetLocalizedCaption(_oConnect, Me.GenerateOnBuildCheckBox, "TextGenerateOnBuild")
        FormLayout.SetLocalizedCaption(_oConnect, Me.LocationLabel, "TextFolderLocation")

        _documentationBinder.UpdateTexts()

        FormLayout.SetLocalizedCaption(_oConnect, Me.ExampleLabel, "TextExamples")
        ' Set after ExampleLabel's caption, so the examples start at its right edge as the
        ' localized caption leaves it.
        Me.ExamplesLabel.Left = Me.ExampleLabel.Right
        Me.ExamplesLabel.Text = "\\Share\Doc\$P[SOLUTION_NAME]" & vbNewLine & "$P(SOLUTION_FOLDER)\Doc"
    End Sub

    Friend Sub LoadSettings(ByVal generateOnBuild As Boolean, ByVal filename As String)
        Me.GenerateOnBuildCheckBox.Checked = generateOnBuild

        DocumentationBinder.SetText(_oConnect, Me.LocationTextBox, filename, _documentationBinder)

        If _oConnect.UILanguage = Definitions.CommandDefinition.English Then
            Me.FolderButton.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Results go back through the ByRef parameters; the folder text is returned exactly as typed,
    ''' without checks.
    ''' </summary>
    Friend Sub SaveSettings(ByRef generateOnBuild As Boolean, ByRef filename As String)
        generateOnBuild = Me.GenerateOnBuildCheckBox.Checked
        filename = Me.LocationTextBox.Text
    End Sub

    Friend Sub UpdateHelper()
        ' Guarded because the binder exists only after Bind has run.
        If _documentationBinder IsNot Nothing Then
            _documentationBinder.UpdateTexts()
        End If
    End Sub

    Private Sub FolderButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FolderButton.Click
        Dim selectedFolder As String
        Dim currentFolder As String = Me.LocationTextBox.Text
        selectedFolder = KeyRouter.SelectFolder(_oConnect, Me, _oConnect.GetString("TextSelectFolder"), currentFolder)
        ' An empty result leaves the current folder text as it was.
        If selectedFolder <> "" Then
            Me.LocationTextBox.Text = selectedFolder
        End If
    End Sub

End Class
