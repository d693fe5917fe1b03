''' <summary>
''' Holds one PropertyValue plus a list of further PropertyValue items, and reads or writes them
''' under a single PropertyValue XML element. Load and Save use the same element names, so Load can
''' read what Save wrote.
''' </summary>
Friend Class PropertyValueSet

    Const PROPERTY_VALUE = "PropertyValue"
    Const SINGLE_VALUE = "SingleValue"
    Const MULTIPLE_VALUES = "MultipleValues"

    Private mApp As AddInHost
    Private mSingleValue As PropertyValue
    Private mMultiValues As New List(Of PropertyValue)

    Friend Sub New(ByVal host As AddInHost)
        mApp = host
        mSingleValue = New PropertyValue(host)
    End Sub

    Friend ReadOnly Property SingleValue() As PropertyValue
        Get
            Return mSingleValue
        End Get
    End Property

    Friend ReadOnly Property MultipleValues() As List(Of PropertyValue)
        Get
            Return mMultiValues
        End Get
    End Property

    Friend Sub Load(ByVal node As Xml.XmlNode)
        ' If node has no PropertyValue child this returns Nothing, and the SelectSingleNode call
        ' made on it next throws.
        Dim xmlPropertyValue As Xml.XmlNode = node.SelectSingleNode(PROPERTY_VALUE)

        ' Read single value
        Dim xmlSingleValue As Xml.XmlNode = xmlPropertyValue.SelectSingleNode(SINGLE_VALUE)
        Me.SingleValue.Load(xmlSingleValue)

        ' Read multiple values
        Me.MultipleValues.Clear()
        ' The list is cleared first so that loading again replaces the items instead of appending
        ' to them; PropertyValue.CreateFromXml builds each item from the MultipleValues part.
        FilterHelper.LoadChildItems(mApp, ExecutionFlags.Option1, xmlPropertyValue, mMultiValues, MULTIPLE_VALUES, AddressOf PropertyValue.CreateFromXml)
    End Sub

    Friend Sub Save(ByVal writer As Xml.XmlTextWriter)
        writer.WriteStartElement(PROPERTY_VALUE)

        ' Write single value
        Me.SingleValue.Save(writer, SINGLE_VALUE)

        ' Write multiple values
        FilterHelper.WriteItems(writer, mMultiValues, MULTIPLE_VALUES)
        ' Closes the element opened at the start, so the single value and the list stay nested
        ' inside it, matching what Load expects.
        writer.WriteEndElement() ' PROPERTY_VALUE
    End Sub

End Class
