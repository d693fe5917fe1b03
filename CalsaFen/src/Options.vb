' Defines the per-language settings pages for the new-method assistant. Two small subclasses each
' pass an XML root name, a language flag and a page id to a shared base class, which holds four
' naming and layout settings. The base sets defaults in its constructor, LoadSettings overwrites
' them from stored XML, and SaveSettings writes them back under the same element names. The public
' getters call EnsureLoaded before returning a value. The page's UI is a
' NewMethodAssistantOptionsControl, and the page reports itself as not enabled.
Imports System.Windows.Forms

Friend Class VbNetNewMethodAssistantOptions
    Inherits NewMethodAssistantOptionsBase

    Private Const XML_ROOT As String = "VBNETNewMethodAssistantAdminOptions"

    Friend Sub New(ByVal addin As AddInHost, ByVal config As Definitions.ResourceProvider)
        ' Passes the VB root element name, the Option2 flag and page id 67 to the base. The flag
        ' later selects the default value-parameter name and the page title.
        MyBase.New(addin, XML_ROOT, config, ExecutionFlags.Option2, 67)
    End Sub
End Class

Friend MustInherit Class NewMethodAssistantOptionsBase
    Inherits OptionsPageBase


    ' General options
    Private Const XML_FIELD_DECLARATION_ABOVE_PROPERTY_DECLARATION As String = "FieldDeclarationAbovePropertyDeclaration"
    Private Const XML_PROPERTY_VALUE_PARAMETER_NOMENCLATURE As String = "PropertyValueParameterNomenclature"
    Private Const XML_PROPERTY_FIELD_NOMENCLATURE As String = "PropertyFieldNomenclature"
    Private Const XML_RESULT_VARIABLE_NOMENCLATURE As String = "ResultVariableNomenclature"

    ''' <summary>
    ''' Fixed at construction. It drives Title and the fallback name used when a stored
    ''' value-parameter name is empty.
    ''' </summary>
    Private m_language As ExecutionFlags
    Private m_fieldDeclarationAbovePropertyDeclaration As Boolean = False
    Private m_propertyValueParameterNomenclature As String
    Private m_propertyFieldNomenclature As String
    Private m_resultVariableNomenclature As String

    Friend Sub New(ByVal addin As AddInHost, ByVal xmlRoot As String, ByVal config As Definitions.ResourceProvider, ByVal languageFlag As ExecutionFlags, ByVal id As Integer)
        MyBase.New(addin, xmlRoot, config, "", "TextNone", id, AddInSupport.OptionsCategory.Assistants)

        m_language = languageFlag
        ' These defaults survive whenever the stored XML lacks an element, because LoadSettings
        ' passes each current field as the fallback.
        m_propertyValueParameterNomenclature = LanguageSyntax.ValueKeyword(languageFlag)
        ' The default prefix is an underscore followed by the Initials placeholder's value, read
        ' once when the page is built.
        m_propertyFieldNomenclature = "_" & addin.Placeholders()(Definitions.ExpressionItemId.Initials).GetValue()
        m_resultVariableNomenclature = "result"
    End Sub

    Friend Overrides ReadOnly Property Title() As String
        Get
            ' The title is the host's display name for this page's language flag, not a stored
            ' setting.
            Return LanguageNameMap.GetDisplayName(Me.Host, m_language, AddInSupport.DisplayScope.Default)
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New NewMethodAssistantOptionsControl()
    End Function

    Protected Overrides Sub LoadSettings(ByVal xmlElement As System.Xml.XmlNode)
        ' Each ReadValue receives the field's current value as its default, so a missing element
        ' leaves the constructor default in place.
        m_fieldDeclarationAbovePropertyDeclaration = OptionsPageBase.ReadValue(xmlElement, XML_FIELD_DECLARATION_ABOVE_PROPERTY_DECLARATION, m_fieldDeclarationAbovePropertyDeclaration)
        m_propertyValueParameterNomenclature = OptionsPageBase.ReadValue(xmlElement, XML_PROPERTY_VALUE_PARAMETER_NOMENCLATURE, m_propertyValueParameterNomenclature)
        ' Only this setting is restored when stored empty: a saved "" becomes
        ' LanguageSyntax.ValueKeyword for the language again. An empty prefix or result name is
        ' kept exactly as stored.
        If m_propertyValueParameterNomenclature = "" Then m_propertyValueParameterNomenclature = LanguageSyntax.ValueKeyword(m_language)
        m_propertyFieldNomenclature = OptionsPageBase.ReadValue(xmlElement, XML_PROPERTY_FIELD_NOMENCLATURE, m_propertyFieldNomenclature)
        m_resultVariableNomenclature = OptionsPageBase.ReadValue(xmlElement, XML_RESULT_VARIABLE_NOMENCLATURE, m_resultVariableNomenclature)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As System.Xml.XmlTextWriter)
        ' Uses the same four element names that LoadSettings reads, so saved values load back into
        ' the same fields.
        OptionsPageBase.WriteValue(writer, XML_FIELD_DECLARATION_ABOVE_PROPERTY_DECLARATION, m_fieldDeclarationAbovePropertyDeclaration)
        OptionsPageBase.WriteValue(writer, XML_PROPERTY_VALUE_PARAMETER_NOMENCLATURE, m_propertyValueParameterNomenclature)
        OptionsPageBase.WriteValue(writer, XML_PROPERTY_FIELD_NOMENCLATURE, m_propertyFieldNomenclature)
        OptionsPageBase.WriteValue(writer, XML_RESULT_VARIABLE_NOMENCLATURE, m_resultVariableNomenclature)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property Language() As ExecutionFlags
        Get
            Return m_language
        End Get
    End Property

    Friend Property DeclareFieldAboveProperty() As Boolean
        Get
            ' Each getter loads stored settings before reading its field, while the setters assign
            ' the field directly without loading.
            Me.EnsureLoaded()
            Return m_fieldDeclarationAbovePropertyDeclaration
        End Get
        Set(ByVal declareFieldsAbove As Boolean)
            m_fieldDeclarationAbovePropertyDeclaration = declareFieldsAbove
        End Set
    End Property

    Friend Property PropertyValueParameterName() As String
        Get
            Me.EnsureLoaded()
            Return m_propertyValueParameterNomenclature
        End Get
        Set(ByVal nomenclature As String)
            m_propertyValueParameterNomenclature = nomenclature
        End Set
    End Property

    Friend Property PropertyFieldPrefix() As String
        Get
            Me.EnsureLoaded()
            Return m_propertyFieldNomenclature
        End Get
        Set(ByVal nomenclature As String)
            m_propertyFieldNomenclature = nomenclature
        End Set
    End Property

    Friend Property ResultVariableName() As String
        Get
            Me.EnsureLoaded()
            Return m_resultVariableNomenclature
        End Get
        Set(ByVal nomenclature As String)
            m_resultVariableNomenclature = nomenclature
        End Set
    End Property

End Class

Friend Class CSharpNewMethodAssistantOptions
    Inherits NewMethodAssistantOptionsBase

    Private Const XML_ROOT As String = "CSharpNewMethodAssistantAdminOptions"

    Friend Sub New(ByVal addin As AddInHost, ByVal config As Definitions.ResourceProvider)
        ' Same wiring as the VB page, but with the C# root name, the Option4 flag and id 68. All
        ' behaviour lives in the base class.
        MyBase.New(addin, XML_ROOT, config, ExecutionFlags.Option4, 68)
    End Sub
End Class
