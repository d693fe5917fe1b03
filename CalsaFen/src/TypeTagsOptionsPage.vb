' Options page for type tags. LoadControls takes a TypeTagsEditor, keeps its host in _addinModel
' for localized strings, and fills the five per-kind tag boxes, the component-tags check box and a
' collection editor bound to editor.TypeTags. SaveOptions copies the boxes and check box back into
' the same editor, then passes that TypeTags collection to the collection editor's
' FilterCollectionItems. Header and SetReadOnly both read the _addinModel set by LoadControls. The
' collection editor gets each row's value through ItemAction, which the page answers with the
' tag's assembly name.
Imports System.IO

Imports EnvDTE
Imports EnvDTE80
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Friend Class TypeTagsOptionsPage
    Implements IOptionsPage

    Private _addinModel As AddInHost

    ''' <summary>
    ''' Created with the page, so Assemblies never returns Nothing.
    ''' </summary>
    Private _assemblies As New List(Of LoadedAssembly)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only pushes pending edits from the collection editor into its items. SaveOptions writes
    ''' the values back to the editor object.
    ''' </summary>
    Private Sub DisposePage() Implements IOptionsPage.DisposePage
        ' The page's own fields, including _addinModel, are left as they are.
        CollectionEditor.ClearCollection()
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Type_Tags_Options"
        End Get
    End Property

    Private ReadOnly Property Header() As String Implements IOptionsPage.Description
        Get
            ' TextTypeTagsExplanation is formatted with the captions of two other commands, after
            ' RemoveAccelerators, so the explanation can name them in plain text.
            Return _addinModel.GetString("TextTypeTagsExplanation", StringHelpers.RemoveAccelerators(_addinModel.GetString("TextCommandNewMethodAssistant")), StringHelpers.RemoveAccelerators(_addinModel.GetString("TextNomenclatureRulesReview")))
        End Get
    End Property

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            ' The same value is returned whatever request is passed.
            Return Definitions.ConditionTypes.NotApplicable
        End Get
    End Property

    Private Sub LoadControls(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' Throws InvalidCastException if options is not a TypeTagsEditor.
        Dim editor As TypeTagsEditor = DirectCast(options, TypeTagsEditor)
        ' Must be assigned before any localized string lookup below. SetReadOnly does nothing until
        ' it is set.
        _addinModel = editor.Host

        GeneralGroupBox.Text = _addinModel.GetString("TextGeneralTypeTags")
        FormLayout.SetLocalizedCaption(_addinModel, ClassLabel, "TextClass")
        FormLayout.SetLocalizedCaption(_addinModel, EnumLabel, "TextEnum")
        FormLayout.SetLocalizedCaption(_addinModel, StructLabel, "TextStruct")
        FormLayout.SetLocalizedCaption(_addinModel, InterfaceLabel, "TextInterface")
        FormLayout.SetLocalizedCaption(_addinModel, DelegateLabel, "TextDelegate")

        SpecificGroupBox.Text = _addinModel.GetString("TextSpecificTypeTags")

        ' The boxes show the editor's current values; edits reach the editor only in SaveOptions.
        ClassTextBox.Text = editor.ClassTypeTag
        EnumTextBox.Text = editor.EnumTypeTag
        StructTextBox.Text = editor.StructTypeTag
        InterfaceTextBox.Text = editor.InterfaceTypeTag
        DelegateTextBox.Text = editor.DelegateTypeTag

        ' Binds editor.TypeTags to the collection editor. This is the same collection object that
        ' SaveOptions hands to FilterCollectionItems. ItemTypeTag.Create is passed as a delegate
        ' for making new items.
        CollectionEditor.DisplayCollection( _
            editor.Host, _
            ExecutionFlags.Option1, _
            Me, _
            "FormTypeTag", _
            _addinModel.GetString("TextTypeTag"), _
            _addinModel.GetString("TextTypeTagExplanation"), _
            GetType(ItemTypeTag), _
            "TypeTags", "TypeTags", _
            Definitions.EditorStyle.List, _
            editor.TypeTags, _
            Definitions.ConditionTypes.NotApplicable, _
            editor.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList, _
            GetType(ItemTypeTagEditorForm), _
            GetType(FileFilterControl), _
            GetType(FileFilterControl), _
            AddressOf ItemTypeTag.Create)

        ' Both names are lowercased to fit inside a sentence; for example, "Control Tags" becomes
        ' "control tags" before it is formatted into TextUseControlTags.
        Dim msg1 As String = StringHelpers.RemoveAccelerators(_addinModel.GetString("TextControlTags")).ToLower()
        Dim msg2 As String = StringHelpers.RemoveAccelerators(_addinModel.GetString("TextTypeTags")).ToLower()
        FormLayout.SetCaption(ComponentTagsCheckBox, _addinModel.GetString("TextUseControlTags", msg1, msg2))
        ComponentTagsCheckBox.Checked = editor.UseComponentsTags
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' SetReadOnly can arrive before LoadControls. Without the model there is nothing to switch.
        If _addinModel Is Nothing Then Return
        ' Read-only disables every control on the page; otherwise they are enabled.
        _addinModel.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
    End Sub

    Private Sub SaveOptions(ByVal options As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        ' Throws InvalidCastException for any other options type. This method never sets cancel or
        ' errorMessage, so it never rejects a save.
        Dim editor As TypeTagsEditor = DirectCast(options, TypeTagsEditor)

        editor.ClassTypeTag = ClassTextBox.Text
        editor.EnumTypeTag = EnumTextBox.Text
        editor.StructTypeTag = StructTextBox.Text
        editor.InterfaceTypeTag = InterfaceTextBox.Text
        editor.DelegateTypeTag = DelegateTextBox.Text
        editor.UseComponentsTags = ComponentTagsCheckBox.Checked

        ' ItemRemoval.None is passed, so this call is not asked to remove any items.
        CollectionEditor.FilterCollectionItems(editor.TypeTags, Definitions.ItemRemoval.None)
    End Sub

    ''' <summary>
    ''' Empty: the page hosts passed in are ignored.
    ''' </summary>
    Private Sub SetPages(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    ''' <summary>
    ''' Empty: navigation data is ignored.
    ''' </summary>
    Private Sub Navigate(ByVal data As Object) Implements IOptionsPage.Navigate
    End Sub

    Friend ReadOnly Property Assemblies() As List(Of LoadedAssembly)
        Get
            Return _assemblies
        End Get
    End Property

    Private Sub CollectionEditor_ItemAction(ByVal sender As Object, ByVal action As Definitions.ItemActionKind, ByRef result As Object) Handles CollectionEditor.ItemAction
        ' Only a GetValue request from an IListCursor whose current item is an ItemTypeTag is
        ' answered. For any other action or item, result is left as it came in.
        If action = Definitions.ItemActionKind.GetValue AndAlso TypeOf sender Is IListCursor Then
            Dim cursor As IListCursor = DirectCast(sender, IListCursor)
            If TypeOf cursor.Current Is ItemTypeTag Then
                Dim tag As ItemTypeTag = DirectCast(cursor.Current, ItemTypeTag)
                result = tag.AssemblyName
            End If
        End If
    End Sub
End Class
