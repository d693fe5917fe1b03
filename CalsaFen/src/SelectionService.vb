Imports System.Xml

''' <summary>
''' Control Explorer: the favorite properties shown first for each control type.
''' </summary>
Friend Class SelectionService
    Inherits OptionsPageBase

    ''' <summary>
    ''' LoadSettings clears and refills this same instance, and FavoriteProperties returns it, so
    ''' edits made by callers are what SaveSettings writes.
    ''' </summary>
    Private _favoriteProperties As New List(Of FavoriteProperty)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "ControlExplorerOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Forms)
    End Sub

    Friend ReadOnly Property FavoriteProperties() As List(Of FavoriteProperty)
        Get
            ' Stored settings are read before the list is first handed out.
            EnsureLoaded()
            Return _favoriteProperties
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Clearing first keeps a reload from duplicating entries; a Nothing node leaves the list
        ' empty.
        _favoriteProperties.Clear()
        If node IsNot Nothing Then
            For Each itemNode As XmlNode In node.SelectNodes("Property")
                Dim item As New FavoriteProperty()
                ' Each missing child value falls back to "".
                item.AssemblyName = ReadValue(itemNode, "AssemblyName", "")
                item.ComponentTypeFullName = ReadValue(itemNode, "ComponentTypeFullName", "")
                item.Name = ReadValue(itemNode, "Name", "")
                _favoriteProperties.Add(item)
            Next
        End If
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        For Each item As FavoriteProperty In _favoriteProperties
            ' One Property element per entry, holding the same three values that LoadSettings
            ' reads back.
            writer.WriteStartElement("Property")
            WriteValue(writer, "AssemblyName", item.AssemblyName)
            WriteValue(writer, "ComponentTypeFullName", item.ComponentTypeFullName)
            WriteValue(writer, "Name", item.Name)
            writer.WriteEndElement()
        Next
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
