' Describes items that write themselves to XML and read themselves back, have a nesting level and
' can be tested for a match with another item.
Imports System.Xml

Friend Interface IExportable

    Sub WriteTo(writer As XmlTextWriter)
    Sub ReadNode(node As XmlNode)

    ReadOnly Property Level As Integer
    Function Matches(other As IExportable) As Boolean

End Interface
