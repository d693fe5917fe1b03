' Holds what the field refactoring commands share: fixed command requirements, a caption looked up
' from a text id, the settings object for the code element at the selection, and the refactoring
' dialog. A subclass calls CreateContext first, fills the returned settings, and then passes them
' to PromptName. PromptName returns DialogResult.None without showing anything when it is given
' Nothing.
Imports EnvDTE
Imports System.Windows.Forms

''' <summary>
''' Base class of the commands that refactor a field
''' </summary>
Friend MustInherit Class FieldRefactorCommand
    Inherits CommandBase

    Private _textId As String

    Protected Sub New(ByVal addIn As AddInHost, ByVal name As String, ByVal imageId As Integer, ByVal flags As AddInSupport.CommandFlags2, ByVal textId As String)
        ' Every field command requires a valid document, a selection and a code element; the
        ' subclass flags are passed separately and do not replace these.
        MyBase.New(addIn, name, imageId, AddInSupport.CommandFlags2.RequireValidDocument Or AddInSupport.CommandFlags2.RequiresSelection Or AddInSupport.CommandFlags2.RequiresCodeElement, _
                   flags, SearchOptions.Option1, AddInSupport.CommandCategory.General)
        _textId = textId
    End Sub

    Protected NotOverridable Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString(_textId)
        End Get
    End Property

    ''' <summary>
    ''' Show the dialog for the settings
    ''' </summary>
    Protected Function PromptName(ByVal settings As NewMethodSettings, ByVal caption As String, ByRef name As String) As DialogResult
        ' The result stays None when settings is Nothing, otherwise it is the dialog's own result;
        ' the Using block disposes the dialog on every path.
        Dim res As DialogResult = DialogResult.None

        If settings IsNot Nothing Then
            Dim editorSettings As TextEditorSettings = TextEditorSettings.Create(Host, settings._document.GetProjectKind())
            Using dialog As New RefactorDialog()
                res = dialog.Display(Host, settings, editorSettings, caption, name)
            End Using
        End If

        Return res
    End Function

    ''' <summary>
    ''' Create the settings for the code element at the selection
    ''' </summary>
    Friend Function CreateContext(ByVal flags As ExecutionFlags) As NewMethodSettings
        Dim point As EditPoint
        ' Under the ShowMessage policy, the user is told when the document cannot be obtained and
        ' when the selection start lies outside any class, module or structure.
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(Host, Definitions.ElementSource.ActiveDocument, flags, Definitions.ErrorPolicy.ShowMessage)
        Dim res As NewMethodSettings = Nothing

        If document IsNot Nothing Then
            point = EditHelper.GetSelectionStart(Host, document)
            If point IsNot Nothing Then
                Dim item As CodeModelItem
                item = CodeModelItem.FindElementInDocument(Host, point, Definitions.ErrorPolicy.ShowMessage, Definitions.ElementKind.Any, AddInSupport.SearchScope.Containing, _
                    New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Structure})
                If item IsNot Nothing Then
                    res = New NewMethodSettings()
                    res._document = document
                    res._sourceRange = item
                    res._startPoint = point
                    ' Each context starts with its own empty replacements dictionary.
                    res._replacements = New Dictionary(Of String, SymbolResolver)()
                End If
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' The name of the field behind property propertyName from the field nomenclature pattern: its PropertyName
    ''' (or PropertyNameLower) placeholder takes the property name; without one, pattern is a prefix. A
    ''' TypePrefix or VariablePrefix placeholder takes the type tag typeTag.
    ''' </summary>
    Friend Shared Function BuildFieldName(ByVal addIn As AddInHost, ByVal pattern As String, ByVal propertyName As String, ByVal typeTag As String) As String
        Dim nameMarker As String = addIn.Placeholders()(Definitions.ExpressionItemId.PropertyName).Name
        ' Example: a pattern "m" that has neither name marker becomes "m" followed by the
        ' PropertyName marker, so the property name lands after the prefix when the nomenclature
        ' is applied with typeTag.
        If Not pattern.Contains(nameMarker) AndAlso Not pattern.Contains(addIn.Placeholders()(Definitions.ExpressionItemId.PropertyNameLower).Name) Then
            pattern &= nameMarker
        End If
        Dim res As String = addIn.ApplyParameterNomenclature(pattern, propertyName, typeTag)
        Return res
    End Function

    Friend Shared Function GetLanguageOptions(ByVal addIn As AddInHost, ByVal language As ExecutionFlags) As NewMethodAssistantOptionsBase
        Dim res As NewMethodAssistantOptionsBase
        Dim page As NewMethodAssistantPage = addIn.OptionsManager.GetPage(Of NewMethodAssistantPage)()
        ' The options page is chosen by the project's language kind.
        res = page.GetPageForLanguage(language)
        Return res
    End Function

End Class
