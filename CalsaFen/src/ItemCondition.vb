Imports System.Xml

''' <summary>
''' A condition on one property of an item: the property, the comparison operator and the values
''' compared with (FilterHelper.EvaluateCondition tests it).
''' </summary>
Friend Class ItemCondition
    Implements IExportable

    ''' <summary>
    ''' Used only by IExportable.WriteTo. Direct SaveToXml callers pass their own element name.
    ''' </summary>
    Private Const ConditionElement As String = "Condition"
    Private Const PropertyNameElement As String = "PropertyName"
    Private Const PropertyPathElement As String = "PropertyPath"
    Private Const DisplayNameElement As String = "DisplayName"
    Private Const PropertyKindElement As String = "PropertyKind"
    Private Const OperatorElement As String = "Operator"

    Private ReadOnly _host As AddInHost
    Private _propertyName As String = ""
    Private _propertyPath As String = ""
    Private _displayName As String = ""
    ''' <summary>
    ''' Unknown and OperatorNone are the starting values. ReadFields also falls back to them when
    ''' the matching element is absent.
    ''' </summary>
    Private _propertyKind As AddInSupport.PropertyKind = AddInSupport.PropertyKind.Unknown
    Private _comparisonOperator As AddInSupport.CountOperatorKind = AddInSupport.CountOperatorKind.OperatorNone
    ''' <summary>
    ''' Created once, with the same host, and never replaced. Load fills this same instance, so
    ''' references taken from Values stay current.
    ''' </summary>
    Private ReadOnly _values As PropertyValueSet

    Friend Sub New(ByVal host As AddInHost)
        _host = host
        _values = New PropertyValueSet(host)
    End Sub

    Protected ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property

    Friend Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(ByVal value As String)
            _propertyName = value
        End Set
    End Property

    ''' <summary>
    ''' The path the value is read by, e.g. "Properties.Item(""Name"")".
    ''' </summary>
    Friend Property PropertyPath() As String
        Get
            Return _propertyPath
        End Get
        Set(ByVal value As String)
            _propertyPath = value
        End Set
    End Property

    Friend Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property

    Friend Property PropertyKind() As AddInSupport.PropertyKind
        Get
            Return _propertyKind
        End Get
        Set(ByVal value As AddInSupport.PropertyKind)
            _propertyKind = value
        End Set
    End Property

    Friend Property ComparisonOperator() As AddInSupport.CountOperatorKind
        Get
            Return _comparisonOperator
        End Get
        Set(ByVal value As AddInSupport.CountOperatorKind)
            _comparisonOperator = value
        End Set
    End Property

    ''' <summary>
    ''' The value compared with, or the list of values for the operators on several values.
    ''' </summary>
    Friend ReadOnly Property Values() As PropertyValueSet
        Get
            Return _values
        End Get
    End Property

    ''' <summary>
    ''' Reads the condition from its element. A missing element keeps the current values.
    ''' </summary>
    Friend Sub LoadFromXml(ByVal node As XmlNode)
        ' When node is Nothing, every field keeps its current value.
        If node IsNot Nothing Then
            ReadFields(node)
        End If
    End Sub

    Friend Sub SaveToXml(ByVal writer As XmlTextWriter, ByVal elementName As String)
        writer.WriteStartElement(elementName)
        WriteFields(writer)
        writer.WriteEndElement()
    End Sub

    Protected Overridable Sub ReadFields(ByVal node As XmlNode)
        ' A present node resets every field. A missing child element gives "" for the text fields
        ' and Unknown or OperatorNone for the enums, unlike the Nothing case in LoadFromXml. The
        ' enums are stored as integers and cast back with CType, which does not check that the
        ' integer names a defined member.
        _propertyName = OptionsPageBase.ReadValue(node, PropertyNameElement, "")
        _propertyPath = OptionsPageBase.ReadValue(node, PropertyPathElement, "")
        _displayName = OptionsPageBase.ReadValue(node, DisplayNameElement, "")
        _propertyKind = CType(OptionsPageBase.ReadValue(node, PropertyKindElement, CInt(AddInSupport.PropertyKind.Unknown)), AddInSupport.PropertyKind)
        _comparisonOperator = CType(OptionsPageBase.ReadValue(node, OperatorElement, CInt(AddInSupport.CountOperatorKind.OperatorNone)), AddInSupport.CountOperatorKind)
        ' The values are reloaded only when the node has at least one direct PropertyValue child.
        ' Otherwise the previous values stay in place.
        If node.SelectSingleNode("PropertyValue") IsNot Nothing Then
            _values.Load(node)
        End If
    End Sub

    Protected Overridable Sub WriteFields(ByVal writer As XmlTextWriter)
        OptionsPageBase.WriteValue(writer, PropertyNameElement, _propertyName)
        OptionsPageBase.WriteValue(writer, PropertyPathElement, _propertyPath)
        OptionsPageBase.WriteValue(writer, DisplayNameElement, _displayName)
        ' The enums are written as integers, matching the integer reads in ReadFields.
        OptionsPageBase.WriteValue(writer, PropertyKindElement, CInt(_propertyKind))
        OptionsPageBase.WriteValue(writer, OperatorElement, CInt(_comparisonOperator))
        _values.Save(writer)
    End Sub

    ''' <summary>
    ''' Creates a condition from its element in a list of conditions.
    ''' </summary>
    Friend Shared Function Create(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' flags and node are not used, so the new condition holds default values. Its content has
        ' to come from IExportable.ReadNode.
        Return New ItemCondition(host)
    End Function

    Private Sub ReadElement(ByVal node As XmlNode) Implements IExportable.ReadNode
        LoadFromXml(node)
    End Sub

    Private Sub WriteElement(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        SaveToXml(writer, ConditionElement)
    End Sub

    Private ReadOnly Property ListLevel() As Integer Implements IExportable.Level
        Get
            ' Conditions are always at level 0.
            Return 0
        End Get
    End Property

    Private Function SameCondition(ByVal other As IExportable) As Boolean Implements IExportable.Matches
        Dim otherCondition As ItemCondition = TryCast(other, ItemCondition)
        ' The runtime types must be exactly equal, so an instance of a derived class never matches
        ' a base ItemCondition. DisplayName, PropertyKind and the values are ignored, so two
        ' conditions that differ only in their compared values still match.
        Return otherCondition IsNot Nothing AndAlso otherCondition.GetType() Is Me.GetType() _
            AndAlso otherCondition.PropertyPath = _propertyPath AndAlso otherCondition.PropertyName = _propertyName _
            AndAlso otherCondition.ComparisonOperator = _comparisonOperator
    End Function

    Public Overrides Function ToString() As String
        ' The display name is used when set, otherwise the property name.
        Dim name As String = _displayName
        If name = "" Then name = _propertyName
        Dim valueText As String
        ' A non-empty list of multiple values takes priority over the single value. For example,
        ' property "Size" with multiple values 1 and 2 gives "Size", the operator label and "1,
        ' 2".
        If _values.MultipleValues.Count > 0 Then
            Dim texts As New List(Of String)
            For Each item As PropertyValue In _values.MultipleValues
                texts.Add(item.ToString())
            Next
            valueText = String.Join(", ", texts.ToArray())
        Else
            valueText = _values.SingleValue.ToString()
        End If
        ' The operator text comes from FilterHelper.GetOperatorLabel with this condition's host,
        ' and single spaces join the three parts.
        Return name & " " & FilterHelper.GetOperatorLabel(_host, _comparisonOperator) & " " & valueText
    End Function

End Class
