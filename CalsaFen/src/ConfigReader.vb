Imports System.Xml

''' <summary>
''' Code element headers: the header templates and where a header is put.
''' </summary>
Friend Class ConfigReader
    Inherits OptionsPageBase

    Private _headerBelowDeclaration As Boolean = False
    Private _keepModifiedDocumentOpen As Boolean = True
    Private _templates As New List(Of TemplateInfo)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "CodeElementHeadersAdminOptions", resources, "", "TextCodeElementHeaders", 18, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend Property HeaderBelowDeclaration() As Boolean
        Get
            ' EnsureLoaded runs before the field is read, so callers get the loaded value rather
            ' than the field's initial one.
            EnsureLoaded()
            Return _headerBelowDeclaration
        End Get
        Set(ByVal value As Boolean)
            ' EnsureLoaded runs before the assignment, so any loading it does happens first and
            ' not after the new value is set.
            EnsureLoaded()
            _headerBelowDeclaration = value
        End Set
    End Property

    Friend Property KeepModifiedDocumentOpen() As Boolean
        Get
            EnsureLoaded()
            Return _keepModifiedDocumentOpen
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _keepModifiedDocumentOpen = value
        End Set
    End Property

    Friend ReadOnly Property Templates() As List(Of TemplateInfo)
        Get
            EnsureLoaded()
            ' The live list is returned, not a copy, so callers' changes to it are what
            ' SaveSettings later writes.
            Return _templates
        End Get
    End Property

    ''' <summary>
    ''' The active templates that apply to one of the header kinds in kinds and to language.
    ''' </summary>
    Friend Function RetrieveTemplates(ByVal kinds As AddInSupport.HeaderKinds, ByVal language As ExecutionFlags) As List(Of TemplateInfo)
        ' Reads through the Templates property so loading happens first. When nothing matches, the
        ' result is an empty list, never Nothing.
        Dim result As New List(Of TemplateInfo)
        For Each template As TemplateInfo In Templates
            ' A template passes when its AppliesTo flags share at least one bit with kinds. For
            ' example, AppliesTo 5 And kinds 4 gives 4, so it is kept, while kinds 2 gives 0, so
            ' it is dropped. The language must match exactly.
            If template.IsActive() AndAlso (template.AppliesTo() And kinds) <> 0 AndAlso template.Language = language Then
                result.Add(template)
            End If
        Next
        Return result
    End Function

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New TemplatesOptionsPage(True)
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' The values passed here equal the fields' initial values.
        _headerBelowDeclaration = ReadValue(node, "HeaderBelowDeclaration", False)
        _keepModifiedDocumentOpen = ReadValue(node, "KeepModifiedDocumentOpen", True)
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _templates, "CodeElementHeaders", AddressOf TemplateInfo.CreateFromXml)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "HeaderBelowDeclaration", _headerBelowDeclaration)
        WriteValue(writer, "KeepModifiedDocumentOpen", _keepModifiedDocumentOpen)
        ' The element name must stay equal to the one LoadSettings reads, or saved templates are
        ' not read back.
        FilterHelper.WriteItems(writer, _templates, "CodeElementHeaders")
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
