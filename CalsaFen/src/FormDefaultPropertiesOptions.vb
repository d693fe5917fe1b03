Imports System.Xml

''' <summary>
''' Form default properties: the property values given to every new form.
''' </summary>
Friend Class FormDefaultPropertiesOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Holds the items in the order they were read. LoadSettings replaces its contents, and the
    ''' Properties getter hands out this same list.
    ''' </summary>
    Private _properties As New List(Of FormDefaultPropertyItem)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "FormDefaultPropertiesAdminOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Forms)
    End Sub

    Friend ReadOnly Property Properties() As List(Of FormDefaultPropertyItem)
        Get
            ' EnsureLoaded runs before the list is returned, so callers see the stored items.
            EnsureLoaded()
            Return _properties
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Clearing first makes a reload replace the items instead of appending to them. A Nothing
        ' node leaves the list empty.
        _properties.Clear()
        If node IsNot Nothing Then
            ' Each Property child element becomes one item, in document order.
            For Each itemNode As XmlNode In node.SelectNodes("Property")
                Dim item As New FormDefaultPropertyItem()
                item.Name = ReadValue(itemNode, "Name", "")
                item.Value = ReadValue(itemNode, "Value", "")
                _properties.Add(item)
            Next
        End If
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        For Each item As FormDefaultPropertyItem In _properties
            ' The element and value names match what LoadSettings reads, so a save followed by a
            ' load gives back the same list.
            writer.WriteStartElement("Property")
            WriteValue(writer, "Name", item.Name)
            WriteValue(writer, "Value", item.Value)
            writer.WriteEndElement()
        Next
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
