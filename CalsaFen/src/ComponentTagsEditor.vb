Imports System.Xml

''' <summary>
''' Control tags: the tag given to the name of each control type, and whether it is put after the
''' name instead of before it.
''' </summary>
Friend Class ComponentTagsEditor
    Inherits OptionsPageBase

    Private _prefixAfterName As Boolean
    Private _tags As New List(Of ItemTypeTag)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "ComponentTagsAdminOptions", resources, "", "TextControlTags", 17, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend Property PrefixAfterName() As Boolean
        Get
            EnsureLoaded()
            Return _prefixAfterName
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _prefixAfterName = value
        End Set
    End Property

    Friend ReadOnly Property Tags() As List(Of ItemTypeTag)
        Get
            EnsureLoaded()
            Return _tags
        End Get
    End Property

    ''' <summary>
    ''' The tag of a control type by its full name, or "" when it has none.
    ''' </summary>
    Friend Function GetTag(ByVal typeName As String) As String
        For Each item As ItemTypeTag In Tags
            If item.TypeName = typeName Then
                Return item.Tag
            End If
        Next
        Return ""
    End Function

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New ComponentTagsOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _prefixAfterName = ReadValue(node, "PrefixAfterName", False)
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _tags, "ComponentTags", AddressOf ItemTypeTag.Create)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "PrefixAfterName", _prefixAfterName)
        FilterHelper.WriteItems(writer, _tags, "ComponentTags")
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
