''' <summary>
''' Options page control where the user sets naming patterns for a new method's result variable and
''' for a new property's backing field and value parameter, with live code examples. LoadSettings
''' reads one language's settings object, creates the two example editors and the three
''' insert-button binders, lays out and localizes the controls through SetLanguage, then fills the
''' inputs; SaveSettings copies the inputs back. Edits to the text boxes or the checkbox re-render
''' an example through CodeUpdateResultVariable or CodeUpdateNewProperty, which get type tags from
''' GetTypeTagsEditor. SetPages renders both examples once the page hosts are stored, and
''' myEventHandlerInUse mutes the change handlers while LoadSettings fills the inputs.
''' </summary>
Friend Class NewMethodAssistantOptionsControl
    Implements IOptionsPage

    Private theApplication As AddInHost
    Private myOptionsPages As Dictionary(Of String, PageHost)
    Private theLanguage As ExecutionFlags
    ''' <summary>
    ''' Set to True only while LoadSettings writes stored values into the inputs, so each change
    ''' handler returns at once instead of rendering an example for every intermediate value.
    ''' </summary>
    Private myEventHandlerInUse As Boolean = False
    Private myExampleNewMethodEditor As HighlightingRichTextBox
    Private myExampleNewPropertyEditor As HighlightingRichTextBox
    Private WithEvents FieldInsertButtonAssistant As DocumentationBinder
    Private WithEvents ResultVariableInsertButtonAssistant As DocumentationBinder
    Private WithEvents ValueParameterInsertButtonAssistant As DocumentationBinder

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Asks each binder that has been created to refresh its state; binders are Nothing until
    ''' LoadSettings runs, hence the checks.
    ''' </summary>
    Private Sub RefreshAll() Implements IOptionsPage.DisposePage
        If Me.FieldInsertButtonAssistant IsNot Nothing Then
            Me.FieldInsertButtonAssistant.RefreshState()
        End If
        If Me.ResultVariableInsertButtonAssistant IsNot Nothing Then
            Me.ResultVariableInsertButtonAssistant.RefreshState()
        End If
        If Me.ValueParameterInsertButtonAssistant IsNot Nothing Then
            Me.ValueParameterInsertButtonAssistant.RefreshState()
        End If
    End Sub

#Region "IOptionsPage"

    Private ReadOnly Property PageName() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "New_Method_Property_Assistant_Options"
        End Get
    End Property

    Private ReadOnly Property Explanation() As String Implements IOptionsPage.Description
        Get
            Return theApplication.GetString("TextNewMethodAssistantOptionsExplanation")
        End Get
    End Property

    ''' <summary>
    ''' Reports Used for every request kind; the argument is not inspected.
    ''' </summary>
    Private ReadOnly Property PageUsage(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Used
        End Get
    End Property

    ''' <summary>
    ''' True only when the language flag stored by LoadSettings is Option2, the value LoadSettings
    ''' maps to the "VBNet" resource suffix.
    ''' </summary>
    Private Function IsVisualBasic() As Boolean
        If Me.theLanguage = ExecutionFlags.Option2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Must run before SetPages can render anything, since it sets theApplication and theLanguage,
    ''' and the render methods and SetLanguage read both of them.
    ''' </summary>
    Private Sub LoadSettings(ByVal page As OptionsPageBase) Implements IOptionsPage.LoadOptions

        'Retrieve objects
        Dim propertyPage As NewMethodAssistantOptionsBase = CType(page, NewMethodAssistantOptionsBase)
        theApplication = propertyPage.Host
        theLanguage = propertyPage.Language
        Dim stringLanguage As String
        ' Picks the resource-key suffix for the binders: Option4 gives "CSharp", Option2 gives
        ' "VBNet"; no other flag is handled here.
        Select Case theLanguage
            Case ExecutionFlags.Option4
                stringLanguage = "CSharp"
            Case ExecutionFlags.Option2
                stringLanguage = "VBNet"
        End Select
        ' With the value-parameter row shown, the property example label sits 10 pixels under that
        ' row; otherwise the row is hidden and the label moves up to 10 pixels under the
        ' field-prefix box.
        If Me.IsVisualBasic() Then
            Me.NewPropertyExampleLabel.Top = Me.ValueParameterTextBox.Bottom + 10
        Else
            Me.ValueParameterLabel.Visible = False
            Me.ValueParameterTextBox.Visible = False
            Me.ValueParameterInsertButton.Visible = False
            Me.NewPropertyExampleLabel.Top = Me.FieldNomenclatureTextBox.Bottom + 10
        End If

        ' Examples and insert buttons
        myExampleNewMethodEditor = PrepareTabPage(Me.NewMethodTabPage, Me.NewMethodExampleLabel)
        ' The binders must exist before SetLanguage, which calls UpdateTexts on each of them.
        ResultVariableInsertButtonAssistant = New DocumentationBinder(Me, theApplication, "InsertButtonResultVariable" & stringLanguage, Me.ResultVariableTextBox, Me.ResultVariableInsertButton)
        ' Each binder pairs a text box with its insert button and takes a resource key made of a
        ' fixed prefix plus the language suffix.
        myExampleNewPropertyEditor = PrepareTabPage(Me.NewPropertyTabPage, Me.NewPropertyExampleLabel)
        FieldInsertButtonAssistant = New DocumentationBinder(Me, theApplication, "InsertButtonField" & stringLanguage, Me.FieldNomenclatureTextBox, Me.FieldInsertButton)
        ValueParameterInsertButtonAssistant = New DocumentationBinder(Me, theApplication, "InsertButtonValueParameter" & stringLanguage, Me.ValueParameterTextBox, Me.ValueParameterInsertButton)

        SetLanguage()

        ' Raised before the inputs are filled so the TextChanged and CheckedChanged handlers skip
        ' rendering; examples are rendered later by SetPages.
        myEventHandlerInUse = True
        DocumentationBinder.SetText(theApplication, Me.ResultVariableTextBox, propertyPage.ResultVariableName, Me.ResultVariableInsertButtonAssistant)
        Me.FieldAbovePropertyCheckBox.Checked = propertyPage.DeclareFieldAboveProperty
        DocumentationBinder.SetText(theApplication, Me.FieldNomenclatureTextBox, propertyPage.PropertyFieldPrefix, Me.FieldInsertButtonAssistant)
        DocumentationBinder.SetText(theApplication, Me.ValueParameterTextBox, propertyPage.PropertyValueParameterName, Me.ValueParameterInsertButtonAssistant)
        ' Cleared so that later user edits re-render the examples.
        myEventHandlerInUse = False

    End Sub

    ''' <summary>
    ''' Creates a read-only example editor for the current language, places it under the given label
    ''' and fills the rest of the tab page, keeping the same margin on the right and bottom as its
    ''' left offset. For example, with Left 8, a 400 by 300 client area and a label bottom of 40,
    ''' the editor is 384 wide and 252 high.
    ''' </summary>
    Private Function PrepareTabPage(ByVal myTabPage As TabPage, ByVal labelExample As Label) As HighlightingRichTextBox
        'Initialize position and content
        Dim myCodeEditor As New HighlightingRichTextBox(theApplication, theLanguage, Definitions.EditMode.Example)
        With myCodeEditor
            .Left = labelExample.Left
            .Top = labelExample.Bottom
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
            ' Puts the editor right after its label in the tab order.
            .TabIndex = labelExample.TabIndex + 1
        End With

        'Show
        myTabPage.Controls.Add(myCodeEditor)

        'Adjust dimensions
        myCodeEditor.Width = myTabPage.ClientSize.Width - 2 * myCodeEditor.Left
        myCodeEditor.Height = myTabPage.ClientSize.Height - labelExample.Bottom - myCodeEditor.Left

        Return myCodeEditor
    End Function

    ''' <summary>
    ''' Enables or disables every control on the page through the theme manager; does nothing before
    ''' LoadSettings has set theApplication.
    ''' </summary>
    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        If theApplication IsNot Nothing Then
            theApplication.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    ''' <summary>
    ''' Sets localized captions, then sizes the text boxes to the new caption widths: each box
    ''' starts at its label's right edge and stops 10 pixels before its insert button. Needs the
    ''' binders to exist, since it calls UpdateTexts on them.
    ''' </summary>
    Private Sub SetLanguage()
        Me.NewMethodTabPage.Text = theApplication.GetString("TextNewMethod")
        FormLayout.SetLocalizedCaption(theApplication, Me.ResultVariableLabel, "TextResultVariableNomenclature")
        Me.ResultVariableTextBox.Left = Me.ResultVariableLabel.Right
        Me.ResultVariableTextBox.Width = Me.ResultVariableInsertButton.Left - Me.ResultVariableTextBox.Left - 10
        Me.ResultVariableInsertButtonAssistant.UpdateTexts()
        FormLayout.SetLocalizedCaption(theApplication, Me.NewMethodExampleLabel, "TextExample")
        Me.NewPropertyTabPage.Text = theApplication.GetString("TextNewProperty")
        FormLayout.SetLocalizedCaption(theApplication, Me.FieldAbovePropertyCheckBox, "TextFieldDeclarationAbovePropertyDeclaration")
        FormLayout.SetLocalizedCaption(theApplication, Me.FieldNomenclatureLabel, "TextFieldNomenclature")
        FormLayout.SetLocalizedCaption(theApplication, Me.ValueParameterLabel, "TextValueParameterNomenclature")
        Dim leftPosition As Integer
        ' With the value-parameter row visible, both boxes start at the wider of the two labels so
        ' they line up; otherwise only the field label counts.
        If Me.IsVisualBasic() Then
            leftPosition = Math.Max(Me.FieldNomenclatureLabel.Right, Me.ValueParameterLabel.Right)
        Else
            leftPosition = Me.FieldNomenclatureLabel.Right
        End If
        Me.FieldNomenclatureTextBox.Left = leftPosition
        Me.ValueParameterTextBox.Left = leftPosition
        Me.FieldNomenclatureTextBox.Width = Me.FieldInsertButton.Left - Me.FieldNomenclatureTextBox.Left - 10
        ' The value-parameter box copies the field box width, so both boxes end at the same place.
        Me.ValueParameterTextBox.Width = Me.FieldNomenclatureTextBox.Width
        Me.FieldInsertButtonAssistant.UpdateTexts()
        Me.ValueParameterInsertButtonAssistant.UpdateTexts()
        FormLayout.SetLocalizedCaption(theApplication, Me.NewPropertyExampleLabel, "TextExample")
    End Sub

    ''' <summary>
    ''' Copies the four inputs into the settings object unchanged; cancel and errorMessage are never
    ''' set, so saving always proceeds.
    ''' </summary>
    Private Sub SaveSettings(ByVal page As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        'Retrieve objects
        Dim myPropertyPage As NewMethodAssistantOptionsBase = CType(page, NewMethodAssistantOptionsBase)

        ' Save Settings
        myPropertyPage.DeclareFieldAboveProperty = Me.FieldAbovePropertyCheckBox.Checked
        myPropertyPage.PropertyFieldPrefix = Me.FieldNomenclatureTextBox.Text
        myPropertyPage.ResultVariableName = Me.ResultVariableTextBox.Text
        myPropertyPage.PropertyValueParameterName = Me.ValueParameterTextBox.Text

    End Sub

    ''' <summary>
    ''' Field placement only changes the property example, so only that example is rendered again.
    ''' </summary>
    Private Sub FieldAbovePropertyCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldAbovePropertyCheckBox.CheckedChanged
        If myEventHandlerInUse Then Exit Sub
        CodeUpdateNewProperty()
    End Sub

    ''' <summary>
    ''' Stores the page hosts, which GetOptionsPage needs to find the type tags page, then renders
    ''' both examples; before LoadSettings has run there is no host to render with, so it stops
    ''' after storing.
    ''' </summary>
    Private Sub SetPages(ByVal values As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

        'Store data
        myOptionsPages = values

        If theApplication Is Nothing Then
            Exit Sub
        End If
        CodeUpdateResultVariable()
        CodeUpdateNewProperty()

    End Sub

    Private Sub Notify(ByVal sender As Object) Implements IOptionsPage.Navigate
    End Sub

    Private Sub FieldNomenclatureTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldNomenclatureTextBox.TextChanged
        If myEventHandlerInUse Then Exit Sub
        CodeUpdateNewProperty()
    End Sub

    Private Sub ValueParameterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValueParameterTextBox.TextChanged
        If myEventHandlerInUse Then Exit Sub
        CodeUpdateNewProperty()
    End Sub

    Private Sub ResultVariableTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResultVariableTextBox.TextChanged
        If myEventHandlerInUse Then Exit Sub
        CodeUpdateResultVariable()
    End Sub

#End Region

    ''' <summary>
    ''' Renders a sample Int32 function named GetBalance that returns 0 through a result variable
    ''' named from the current pattern, the Int32 type tag and the method name. Stops without
    ''' rendering when no type tags editor is available, and reports any exception through the host
    ''' instead of throwing from an event handler.
    ''' </summary>
    Private Sub CodeUpdateResultVariable()

        Try
            'Retrieve type tags editor
            Dim tagsEditor As TypeTagsEditor = GetTypeTagsEditor()
            If tagsEditor Is Nothing Then
                Exit Sub
            End If

            'Variable type
            Dim int32Keyword As String = theApplication.GetTypeKeywordTables().FindByFullName("System.Int32").GetValue(theLanguage)
            ' The type tag is taken from the type tags editor so the example reflects the tag
            ' settings in use.
            Dim int32Tag As String = tagsEditor.GetTypeTag("System.Int32", Definitions.NameSource.TypeName, Nothing)

            'Variable name 
            Dim variableName As String = theApplication.ApplyLocalNomenclature(Me.ResultVariableTextBox.Text, "GetBalance", int32Tag)

            ' Example function with the result variable
            Dim editorSettings As TextEditorSettings = TextEditorSettings.Create(theApplication, theLanguage)
            ' Builds the whole function text in the page language, with public access and the
            ' editor settings for formatting, so the example shows the result variable as it would
            ' be generated.
            Dim functionText As String = LanguageSyntax.BuildFunctionText(theApplication, editorSettings, theLanguage, "GetBalance", AddInSupport.AccessLevel.PublicAccess, "", False, _
                                variableName, int32Keyword, "0", "", Definitions.ImplementationKind.None)
            myExampleNewMethodEditor.RenderText(functionText, Nothing, "", Definitions.CursorMode.None, Definitions.InsertScope.All)

        Catch ex As Exception
            theApplication.ShowException(ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Renders two sample Int32 properties, FirstName and LastName, with backing fields and value
    ''' parameters named from the current prefix and parameter patterns. As with the function
    ''' example, it stops when no type tags editor is available and reports exceptions through the
    ''' host.
    ''' </summary>
    Private Sub CodeUpdateNewProperty()

        Try
            'Retrieve type tags editor
            Dim tagsEditor As TypeTagsEditor = GetTypeTagsEditor()
            If tagsEditor Is Nothing Then
                Exit Sub
            End If

            'Variable type
            Dim int32Keyword As String = theApplication.GetTypeKeywordTables().FindByFullName("System.Int32").GetValue(theLanguage)
            Dim int32Tag As String = tagsEditor.GetTypeTag("System.Int32", Definitions.NameSource.TypeName, Nothing)

            'Parameter names
            Dim parameterNameWithFirstName As String = theApplication.ApplyParameterNomenclature(Me.ValueParameterTextBox.Text, "FirstName", int32Tag)
            ' Both parameter names come from the same pattern and differ only in the member name
            ' passed in.
            Dim parameterNameWithLastName As String = theApplication.ApplyParameterNomenclature(Me.ValueParameterTextBox.Text, "LastName", int32Tag)

            'Field names
            Dim fieldNameWithFirstName As String = FieldRefactorCommand.BuildFieldName(theApplication, Me.FieldNomenclatureTextBox.Text, "FirstName", int32Tag)
            ' Field names come from the field prefix pattern, the member name and the Int32 type
            ' tag.
            Dim fieldNameWithLastName As String = FieldRefactorCommand.BuildFieldName(theApplication, Me.FieldNomenclatureTextBox.Text, "LastName", int32Tag)

            ' Field declarations
            Dim fieldDeclarationFirstName As String = LanguageSyntax.BuildDeclarationLine(theLanguage, fieldNameWithFirstName, "", int32Keyword, False)
            Dim fieldDeclarationLastName As String = LanguageSyntax.BuildDeclarationLine(theLanguage, fieldNameWithLastName, "", int32Keyword, False)

            ' Property declarations
            Dim editorSettings As TextEditorSettings = TextEditorSettings.Create(theApplication, theLanguage)
            ' Each property text refers to its backing field and value parameter by the names
            ' built above.
            Dim propertyFirstName As String = LanguageSyntax.BuildPropertyText(theApplication, editorSettings, theLanguage, "FirstName", AddInSupport.AccessLevel.PublicAccess, AddInSupport.AccessLevel.NotSet, AddInSupport.AccessLevel.NotSet, "", False, _
                        int32Keyword, fieldNameWithFirstName, "", "", True, True, Definitions.BodyStyle.Standard, parameterNameWithFirstName)
            Dim propertyLastName As String = LanguageSyntax.BuildPropertyText(theApplication, editorSettings, theLanguage, "LastName", AddInSupport.AccessLevel.PublicAccess, AddInSupport.AccessLevel.NotSet, AddInSupport.AccessLevel.NotSet, "", False, _
                        int32Keyword, fieldNameWithLastName, "", "", True, True, Definitions.BodyStyle.Standard, parameterNameWithLastName)

            Dim declarationString As String
            ' Checked interleaves the lines as field, property, field, property; unchecked lists
            ' both fields first and then both properties.
            If Me.FieldAbovePropertyCheckBox.Checked Then
                declarationString = fieldDeclarationFirstName & vbCrLf
                declarationString = declarationString & propertyFirstName & vbCrLf
                declarationString = declarationString & fieldDeclarationLastName & vbCrLf
                declarationString = declarationString & propertyLastName
            Else
                declarationString = fieldDeclarationFirstName & vbCrLf
                declarationString = declarationString & fieldDeclarationLastName & vbCrLf
                declarationString = declarationString & propertyFirstName & vbCrLf
                declarationString = declarationString & propertyLastName
            End If

            ' Show example of properties
            myExampleNewPropertyEditor.RenderText(declarationString, Nothing, "", Definitions.CursorMode.None, Definitions.InsertScope.All)

        Catch ex As Exception
            theApplication.ShowException(ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Gets the type tags used by the examples, or Nothing when the type tags page refuses to save.
    ''' </summary>
    Private Function GetTypeTagsEditor() As TypeTagsEditor
        Dim cancel As Boolean = False
        Dim errorMessage As String

        ' Get type tags editor
        Dim typeTagsPage As IOptionsPage = GetOptionsPage(Of TypeTagsOptionsPage)()
        Dim tagsEditor As TypeTagsEditor
        ' Without a loaded type tags page the stored tags editor comes from the options manager.
        ' With one, a fresh editor is filled through that page's SaveOptions, so the examples use
        ' the values currently shown on that page.
        If typeTagsPage Is Nothing Then
            tagsEditor = theApplication.OptionsManager.GetPage(Of TypeTagsEditor)()
        Else

            tagsEditor = New TypeTagsEditor(theApplication, Definitions.ResourceProvider.Default)
            typeTagsPage.SaveOptions(tagsEditor, cancel, errorMessage)

            ' A cancelled save shows the page's error message and returns Nothing, so the caller
            ' renders no example.
            If cancel Then
                tagsEditor = Nothing
                theApplication.ShowMessage(errorMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        Return tagsEditor
    End Function

    ' Retrieve an options page of the given type among the loaded pages
    Private Function GetOptionsPage(Of PageType As IOptionsPage)() As IOptionsPage
        ' Nothing is returned before SetPages has stored the hosts, and also when no loaded page
        ' is of the requested type.
        If myOptionsPages Is Nothing Then Return Nothing

        For Each dictionaryEntry As PageHost In myOptionsPages.Values
            Dim optionsPage As IOptionsPage = CType(dictionaryEntry.PageControl, IOptionsPage)
            ' Returns the first matching page in the dictionary's enumeration order.
            If TypeOf optionsPage Is PageType Then
                Return optionsPage
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the field prefix insert list with member-name and type-tag entries; the
    ''' value-parameter binder below uses the same two groups.
    ''' </summary>
    Private Sub FieldInsertButtonAssistant_Building(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles FieldInsertButtonAssistant.Populating
        builder.Add(Definitions.ConditionFlags.MemberNames)
        builder.Add(Definitions.EditFlags.TypeTags)
    End Sub

    ''' <summary>
    ''' Offers local-name entries instead of member names, since the result variable is a local.
    ''' </summary>
    Private Sub ResultVariableInsertButtonAssistant_Building(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles ResultVariableInsertButtonAssistant.Populating
        builder.Add(Definitions.ConditionFlags.LocalNames)
        builder.Add(Definitions.EditFlags.TypeTags)
    End Sub

    Private Sub ValueParameterInsertButtonAssistant_Building(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles ValueParameterInsertButtonAssistant.Populating
        builder.Add(Definitions.ConditionFlags.MemberNames)
        builder.Add(Definitions.EditFlags.TypeTags)
    End Sub

    ''' <summary>
    ''' The tabs are drawn by the theme manager.
    ''' </summary>
    Private Sub OptionsTabControl_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles OptionsTabControl.DrawItem
        theApplication.ThemeManager.DrawTabItem(Me.OptionsTabControl, e)
    End Sub

    ''' <summary>
    ''' Refreshes the scroll bars of both example editors whenever the tab changes; skipped until
    ''' LoadSettings has set theApplication.
    ''' </summary>
    Private Sub OptionsTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionsTabControl.SelectedIndexChanged
        If theApplication IsNot Nothing Then
            theApplication.ThemeManager.RefreshScrollBars(myExampleNewMethodEditor)
            theApplication.ThemeManager.RefreshScrollBars(myExampleNewPropertyEditor)
        End If
    End Sub
End Class
