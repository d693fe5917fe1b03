' Represents one configured default: the assembly and full type name a component must have, plus
' the name and string value of the property to set on it. It reads and writes itself as a Property
' element with four attributes, and shows itself to the collection editor with the type name as
' title and "name = value" as key. Matches treats two items as the same entry when assembly, type
' and property name agree, while Equals also compares the value.
Partial Friend Class DefaultPropertyItem
    Implements IDataItem

    Private Const strXmlProperty As String = "Property"
    Private Const cstrXmlAttributAssemblyName As String = "AssemblyName"
    Private Const cstrXmlAttributComponentTypeFullName As String = "ComponentTypeFullName"
    Private Const strXmlAttributName As String = "Name"
    Private Const strXmlAttributValue As String = "Value"

    Private m_assemblyName As String
    Private m_componentTypeFullName As String
    Private m_name As String
    Private m_value As String

    Public Sub New()
    End Sub

    Friend Property Assembly() As String
        Get
            Return m_assemblyName
        End Get
        Set(ByVal value As String)
            m_assemblyName = value
        End Set
    End Property

    Friend Property ComponentType() As String
        Get
            Return m_componentTypeFullName
        End Get
        Set(ByVal value As String)
            m_componentTypeFullName = value
        End Set
    End Property

    Friend Property ItemName() As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property

    Friend Property ItemValue() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            m_value = value
        End Set
    End Property

    Friend ReadOnly Property Kind() As Integer
        Get
            Return 4
        End Get
    End Property

    Private Function IExportable_Level() As Integer
        Return Kind
    End Function

    Private ReadOnly Property IDataItem_Key() As String Implements IDataItem.Key
        Get
            ' For example, ItemName Size.Width with ItemValue 100 gives the key "Size.Width =
            ' 100".
            Return ItemName & " = " & ItemValue
        End Get
    End Property

    Private ReadOnly Property IDataItem_Title() As String Implements IDataItem.Title
        Get
            Return ComponentType
        End Get
    End Property

    Private Property IDataItem_Value() As Object
        Get
            ' Builds a new ComponentEditorArgs from Assembly and ComponentType on each read;
            ' assigned values are ignored.
            Return New ComponentEditorArgs(Assembly, ComponentType)
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Private ReadOnly Property IDataItem_Order() As Integer Implements IDataItem.Order
        Get
            Return -1
        End Get
    End Property

    Private ReadOnly Property ItemType() As Integer
        Get
            Return 136
        End Get
    End Property

    Private Function IExportable_Matches(ByVal other As IExportable) As Boolean Implements IExportable.Matches
        Dim result As Boolean = False
        ' ItemValue is not compared, so two entries for the same property of the same type and
        ' assembly match even with different values; CType throws when other is of another type.
        Dim item As DefaultPropertyItem = CType(other, DefaultPropertyItem)
        If item.Assembly = Assembly AndAlso _
            item.ComponentType = ComponentType AndAlso item.ItemName = ItemName Then
            result = True
        End If
        Return result
    End Function

    Friend Sub ReadNode(ByVal node As System.Xml.XmlNode)
        ' Each missing attribute falls back to an empty string instead of Nothing.
        Assembly = OptionsPageBase.ReadValue(node, cstrXmlAttributAssemblyName, "")
        ComponentType = OptionsPageBase.ReadValue(node, cstrXmlAttributComponentTypeFullName, "")
        ItemName = OptionsPageBase.ReadValue(node, strXmlAttributName, "")
        ItemValue = OptionsPageBase.ReadValue(node, strXmlAttributValue, "")
    End Sub

    Private Sub IExportable_ReadNode(ByVal node As System.Xml.XmlNode) Implements IExportable.ReadNode
        ReadNode(node)
    End Sub

    ''' <summary>
    ''' Writes one Property element whose attribute names match those ReadNode reads back.
    ''' </summary>
    Friend Sub WriteTo(ByVal writer As System.Xml.XmlTextWriter)
        ' Attribute names are the same constants ReadNode uses, so an item written here reads back
        ' with the same four values.
        writer.WriteStartElement(strXmlProperty)

        OptionsPageBase.WriteValue(writer, cstrXmlAttributAssemblyName, Assembly)
        OptionsPageBase.WriteValue(writer, cstrXmlAttributComponentTypeFullName, ComponentType)
        OptionsPageBase.WriteValue(writer, strXmlAttributName, ItemName)
        OptionsPageBase.WriteValue(writer, strXmlAttributValue, ItemValue)

        writer.WriteEndElement()
    End Sub

    Private Sub IExportable_WriteTo(ByVal writer As System.Xml.XmlTextWriter) Implements IExportable.WriteTo
        WriteTo(writer)
    End Sub

    Friend Shared Function CreateItem(ByVal addInHost As AddInHost, ByVal flags As ExecutionFlags, ByVal node As System.Xml.XmlNode) As IExportable
        ' Ignores the host, the flags and the node, and returns a blank item whose four strings
        ' are Nothing until ReadNode or the setters fill them.
        Return New DefaultPropertyItem
    End Function

    ''' <summary>
    ''' Check if the item is the same property with the same value
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = False
        ' Unlike Matches, Nothing or an object of another type gives False.
        Dim item As DefaultPropertyItem = TryCast(obj, DefaultPropertyItem)

        ' VB string equality treats Nothing and an empty string as equal, so an unread item and
        ' one read from empty attributes compare equal field by field.
        If item IsNot Nothing AndAlso _
           item.Assembly = Assembly AndAlso _
           item.ComponentType = ComponentType AndAlso _
           item.ItemName = ItemName AndAlso _
           item.ItemValue = ItemValue Then
            result = True
        End If

        Return result
    End Function
End Class
