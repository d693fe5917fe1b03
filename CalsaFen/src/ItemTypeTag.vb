' Holds one assembly name, type name and tag, and moves them to and from XML as a TypeTag element
' whose three child values pass through the OptionsPageBase helpers. Create returns an empty
' instance, so ReadNode must run before the properties hold anything. GetColumnValues supplies the
' type name and tag for display. Matches treats two instances as the same entry on type name
' alone, while Equals needs all three values to agree.
Imports System.Xml

''' <summary>
''' These two keys are in the same order as the values returned by GetColumnValues.
''' </summary>
<CategoryNames(New String() {"TextTypeName", "TextTag"})> _
Partial Friend Class ItemTypeTag
    Implements IItemProvider

    Private Const TypeTagElement As String = "TypeTag"
    Private Const AssemblyNameElement As String = "AssemblyName"
    Private Const TypeNameElement As String = "TypeName"
    Private Const TagElement As String = "Tag"

    Private _assemblyName As String
    Private _typeName As String
    Private _tag As String

    Public Sub New()
    End Sub

    Friend Property AssemblyName() As String
        Get
            Return _assemblyName
        End Get
        Set(ByVal value As String)
            _assemblyName = value
        End Set
    End Property

    Friend Property TypeName() As String
        Get
            Return _typeName
        End Get
        Set(ByVal value As String)
            _typeName = value
        End Set
    End Property

    Friend Property Tag() As String
        Get
            Return _tag
        End Get
        Set(ByVal value As String)
            _tag = value
        End Set
    End Property

    Friend ReadOnly Property TypeCode() As Integer
        Get
            Return 16
        End Get
    End Property

    Private Function Level() As Integer
        Return Me.TypeCode
    End Function

    Private Function Matches(ByVal other As IExportable) As Boolean Implements IExportable.Matches
        Dim result As Boolean = False
        ' The argument must be an ItemTypeTag, because CType throws InvalidCastException for any
        ' other type. Assembly name and tag are ignored, so two tags with the same type name in
        ' different assemblies match.
        Dim otherTag As ItemTypeTag = CType(other, ItemTypeTag)
        If otherTag.TypeName = Me.TypeName Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the node into the properties. Missing elements become "".
    ''' </summary>
    Friend Sub ReadNode(ByVal node As XmlNode)
        Me.AssemblyName = OptionsPageBase.ReadValue(node, AssemblyNameElement, "")
        TypeName = OptionsPageBase.ReadValue(node, TypeNameElement, "")
        Me.Tag = OptionsPageBase.ReadValue(node, TagElement, "")
    End Sub

    Private Sub IExportable_ReadNode(ByVal node As XmlNode) Implements IExportable.ReadNode
        Me.ReadNode(node)
    End Sub

    Friend Sub WriteTo(ByVal writer As XmlTextWriter)
        ' The three values are written as children of one TypeTag element, using the same element
        ' names that ReadNode looks up.
        writer.WriteStartElement(TypeTagElement)
        OptionsPageBase.WriteValue(writer, AssemblyNameElement, Me.AssemblyName)
        OptionsPageBase.WriteValue(writer, TypeNameElement, Me.TypeName)
        OptionsPageBase.WriteValue(writer, TagElement, Me.Tag)
        writer.WriteEndElement()
    End Sub

    Private Sub IExportable_WriteTo(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        Me.WriteTo(writer)
    End Sub

    Private Function GetColumnValues() As Object() Implements IItemProvider.GetColumnValues
        ' Dim values(1) declares an upper bound of 1, which gives exactly two slots.
        Dim values(1) As Object
        values(0) = Me.TypeName
        values(1) = Me.Tag
        Return values
    End Function

    Friend Shared Function Create(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' The arguments are ignored, and the properties stay Nothing until ReadNode fills them.
        Return New ItemTypeTag()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = False
        Dim other As ItemTypeTag = TryCast(obj, ItemTypeTag)
        ' TryCast gives Nothing for a null or foreign object, so such an object compares unequal
        ' instead of throwing. VB string equality treats Nothing and "" as equal, so a fresh
        ' instance from Create equals one read from a node with all three elements missing.
        If other IsNot Nothing AndAlso other.AssemblyName = Me.AssemblyName AndAlso other.TypeName = Me.TypeName AndAlso other.Tag = Me.Tag Then
            result = True
        End If
        Return result
    End Function

End Class
