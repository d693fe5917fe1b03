' Holds one code-element header template: the shared template data plus an active flag and the set
' of header kinds it applies to, persisted as XML. Saving writes a CodeElementHeader element with
' the base fields followed by Active and AppliesTo, and loading reads the same names, defaulting
' to active and zero. Matches identifies a stored item by name and language alone, while Equals
' also compares category, active state and text.
Imports System.Xml

''' <summary>
''' Code header model (documentation for code elements)
''' </summary>
<CategoryNames(New String() {"TextDescription", "TextLanguage"})> _
Partial Friend Class TemplateInfo
    Inherits TemplateBase
    Implements IItemProvider, IToggleable

    Private Const _nodeCodeElementHeader As String = "CodeElementHeader"
    Private Const _nodeActive As String = "Active"
    Private Const _nodeAppliesTo As String = "AppliesTo"

    Private _active As Boolean
    ''' <summary>
    ''' Starts at the enum's zero value until set or loaded.
    ''' </summary>
    Private _appliesTo As AddInSupport.HeaderKinds

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
        ' New headers start active, the same default LoadFromXml uses when the Active node is
        ' absent.
        Me.SetActive(True)
    End Sub

    Friend Function IsActive() As Boolean
        Return _active
    End Function

    Friend Sub SetActive(ByVal value As Boolean)
        _active = value
    End Sub

    Friend Function AppliesTo() As AddInSupport.HeaderKinds
        Return _appliesTo
    End Function

    Friend Sub SetAppliesTo(ByVal value As AddInSupport.HeaderKinds)
        _appliesTo = value
    End Sub

    Friend Sub LoadFromXml(ByVal node As XmlNode) Implements IExportable.ReadNode
        ' Base fields are read first, matching the order SaveToXml writes them.
        MyBase.Load(node)
        Me.SetActive(OptionsPageBase.ReadValue(node, _nodeActive, True))
        ' Stored as an integer, so it is cast back to the enum; a missing node gives zero.
        Me.SetAppliesTo(CType(OptionsPageBase.ReadValue(node, _nodeAppliesTo, 0), AddInSupport.HeaderKinds))
    End Sub

    Friend Sub SaveToXml(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        writer.WriteStartElement(_nodeCodeElementHeader)
        MyBase.Save(writer)
        OptionsPageBase.WriteValue(writer, _nodeActive, Me.IsActive())
        OptionsPageBase.WriteValue(writer, _nodeAppliesTo, CInt(Me.AppliesTo()))
        writer.WriteEndElement()
    End Sub

    Friend Function TemplateKind() As Integer
        Return 18
    End Function

    Private Function Matches(ByVal item As IExportable) As Boolean Implements IExportable.Matches
        Dim result As Boolean = False

        ' DirectCast throws if the item is not a TemplateBase, so callers must pass template items
        ' only.
        Dim template As TemplateBase = DirectCast(item, TemplateBase)
        If template.Name() = Me.Name() AndAlso template.Language() = Me.Language() Then
            result = True
        End If

        Return result
    End Function

    Private Function ToStringBinding() As Object() Implements IItemProvider.GetColumnValues
        ' Two values, the name and then the language's display name, one per list column.
        Dim result(1) As Object
        result(0) = Me.Name()
        result(1) = Me.LanguageName
        Return result
    End Function

    Friend Shared Function CreateFromXml(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' The node and language arguments are not read here; the new instance starts in the
        ' constructor's default state.
        Return New TemplateInfo(host)
    End Function

    ''' <summary>
    ''' Determine whether two headers items are equal (based on name, language, category, active state and text)
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = False

        Dim ce As TemplateInfo = TryCast(obj, TemplateInfo)

        ' The comparison uses ordinary string equality, so names and texts differing only in case
        ' are treated as different.
        If ce IsNot Nothing AndAlso ce.Name() = Me.Name() AndAlso ce.Language() = Me.Language() AndAlso ce.Category() = Me.Category() AndAlso ce.IsActive() = Me.IsActive() AndAlso ce.Text() = Me.Text() Then
            result = True
        End If

        Return result
    End Function

End Class
