Imports System.Xml

''' <summary>
''' Type tags used by the nomenclature: one tag per kind of type, and specific tags for named
''' types, which win over the kind tags.
''' </summary>
Friend Class TypeTagsEditor
    Inherits OptionsPageBase

    Private _classTypeTag As String = ""
    Private _enumTypeTag As String = ""
    Private _structTypeTag As String = ""
    Private _interfaceTypeTag As String = ""
    Private _delegateTypeTag As String = ""
    Private _useComponentsTags As Boolean
    Private _typeTags As New List(Of ItemTypeTag)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "TypeTagsAdminOptions", resources, "", "TextTypeTags", 16, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend Property ClassTypeTag() As String
        Get
            EnsureLoaded()
            Return _classTypeTag
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _classTypeTag = value
        End Set
    End Property

    Friend Property EnumTypeTag() As String
        Get
            EnsureLoaded()
            Return _enumTypeTag
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _enumTypeTag = value
        End Set
    End Property

    Friend Property StructTypeTag() As String
        Get
            EnsureLoaded()
            Return _structTypeTag
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _structTypeTag = value
        End Set
    End Property

    Friend Property InterfaceTypeTag() As String
        Get
            EnsureLoaded()
            Return _interfaceTypeTag
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _interfaceTypeTag = value
        End Set
    End Property

    Friend Property DelegateTypeTag() As String
        Get
            EnsureLoaded()
            Return _delegateTypeTag
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _delegateTypeTag = value
        End Set
    End Property

    ''' <summary>
    ''' When True, a code element's type also takes a control tag found for it before the type
    ''' tags; a control always does.
    ''' </summary>
    Friend Property UseComponentsTags() As Boolean
        Get
            EnsureLoaded()
            Return _useComponentsTags
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _useComponentsTags = value
        End Set
    End Property

    Friend ReadOnly Property TypeTags() As List(Of ItemTypeTag)
        Get
            EnsureLoaded()
            Return _typeTags
        End Get
    End Property

    ''' <summary>
    ''' The tag for a type: its specific tag, else its control tag (when control tags are given),
    ''' else the tag of its kind. "" when none applies.
    ''' </summary>
    Friend Function GetTypeTag(ByVal typeName As String, ByVal kind As Definitions.NameSource, ByVal componentTags As ComponentTagsEditor) As String
        For Each item As ItemTypeTag In TypeTags
            If item.TypeName = typeName Then
                Return item.Tag
            End If
        Next
        If componentTags IsNot Nothing Then
            Dim componentTag As String = componentTags.GetTag(typeName)
            If componentTag <> "" Then
                Return componentTag
            End If
        End If
        Select Case kind
            Case Definitions.NameSource.Class, Definitions.NameSource.ClassType
                Return ClassTypeTag
            Case Definitions.NameSource.Enumeration, Definitions.NameSource.EnumType
                Return EnumTypeTag
            Case Definitions.NameSource.ValueType
                Return StructTypeTag
            Case Definitions.NameSource.InterfaceType
                Return InterfaceTypeTag
            Case Definitions.NameSource.DelegateType
                Return DelegateTypeTag
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The tag for a resolved symbol. For a reflected type without a tag of its own, the base
    ''' types are tried in turn, so a tag given to a base class also names its derived classes.
    ''' A control takes its control tag whatever UseComponentsTags says.
    ''' </summary>
    Friend Function GetTags(ByVal symbol As ResolvedSymbol, ByVal componentTags As ComponentTagsEditor, ByVal project As ProjectInfo, ByVal memberCache As Object, Optional ByVal isControl As Boolean = False) As String
        If Not isControl AndAlso Not UseComponentsTags Then componentTags = Nothing
        Dim result As String = GetTypeTag(symbol.FullName, symbol.Kind, componentTags)
        Dim baseType As Type = Nothing
        If symbol.SymbolType IsNot Nothing Then
            baseType = symbol.SymbolType.BaseType
        End If
        Do While result = "" AndAlso baseType IsNot Nothing
            Dim baseSymbol As New ResolvedSymbol(baseType)
            result = GetTypeTag(baseSymbol.FullName, Definitions.NameSource.None, componentTags)
            baseType = baseType.BaseType
        Loop
        Return result
    End Function

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New TypeTagsOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _classTypeTag = ReadValue(node, "ClassTypeTag", "")
        _enumTypeTag = ReadValue(node, "EnumTypeTag", "")
        _structTypeTag = ReadValue(node, "StructTypeTag", "")
        _interfaceTypeTag = ReadValue(node, "InterfaceTypeTag", "")
        _delegateTypeTag = ReadValue(node, "DelegateTypeTag", "")
        _useComponentsTags = ReadValue(node, "UseComponentsTags", False)
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _typeTags, "TypeTags", AddressOf ItemTypeTag.Create)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "ClassTypeTag", _classTypeTag)
        WriteValue(writer, "EnumTypeTag", _enumTypeTag)
        WriteValue(writer, "StructTypeTag", _structTypeTag)
        WriteValue(writer, "InterfaceTypeTag", _interfaceTypeTag)
        WriteValue(writer, "DelegateTypeTag", _delegateTypeTag)
        WriteValue(writer, "UseComponentsTags", _useComponentsTags)
        FilterHelper.WriteItems(writer, _typeTags, "TypeTags")
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
