Imports System.Globalization
Imports System.Xml

''' <summary>
''' One value of a condition: the value compared and the text shown for it.
''' </summary>
Friend Class PropertyValue
    Implements IExportable

    Private Const ValueElement As String = "PropertyValueItem"
    Private Const TextElement As String = "Text"
    ''' <summary>
    ''' The Type element holds the assembly-qualified name of the value's runtime type, which Load
    ''' passes to ParseValue to give the value back its type.
    ''' </summary>
    Private Const DataElement As String = "Value"
    Private Const TypeElement As String = "Type"

    Private ReadOnly _host As AddInHost
    Private _value As Object
    ''' <summary>
    ''' Text starts empty, so ToString shows the value until a text is set.
    ''' </summary>
    Private _text As String = ""

    Friend Sub New(ByVal host As AddInHost)
        _host = host
    End Sub

    Friend Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = value
        End Set
    End Property

    Friend Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    ''' <summary>
    ''' True when the value holds a predefined variable ($P[...]) that is expanded before the
    ''' comparison.
    ''' </summary>
    Friend Shared Function ContainsVariables(ByVal item As PropertyValue) As Boolean
        ' A missing item or a Nothing value counts as holding no variable.
        If item Is Nothing OrElse item.Value Is Nothing Then Return False
        ' Only the start marker is searched for, ordinally and so case-sensitively; the rest of
        ' the variable is not checked.
        Return item.Value.ToString().IndexOf(AppConstants.PStartMarker, StringComparison.Ordinal) <> -1
    End Function

    ''' <summary>
    ''' Reads the value written by Save. The value gets back its type: a .NET primitive, an enum,
    ''' a colour or a date; anything else stays text.
    ''' </summary>
    Friend Sub Load(ByVal node As XmlNode)
        _text = OptionsPageBase.ReadValue(node, TextElement, "")
        ' The default is Nothing, not "", so a value saved as Nothing (no Value element) loads
        ' back as Nothing through ParseValue's first check.
        Dim data As String = OptionsPageBase.ReadValue(node, DataElement, CStr(Nothing))
        Dim typeName As String = OptionsPageBase.ReadValue(node, TypeElement, "")
        _value = ParseValue(data, typeName)
    End Sub

    Friend Sub Save(ByVal writer As XmlTextWriter, ByVal elementName As String)
        writer.WriteStartElement(elementName)
        OptionsPageBase.WriteValue(writer, TextElement, _text)
        ' A Nothing value writes neither Type nor Value, so only the text is saved.
        If _value IsNot Nothing Then
            OptionsPageBase.WriteValue(writer, TypeElement, _value.GetType().AssemblyQualifiedName)
            OptionsPageBase.WriteValue(writer, DataElement, FormatValue(_value))
        End If
        writer.WriteEndElement()
    End Sub

    Private Shared Function FormatValue(ByVal value As Object) As String
        ' Colours are written as HTML colour text (Color.Red gives "Red"), which
        ' ColorTranslator.FromHtml in ParseValue reads back.
        If TypeOf value Is Drawing.Color Then
            Return Drawing.ColorTranslator.ToHtml(DirectCast(value, Drawing.Color))
        End If
        ' Enums are written by member name, which Enum.Parse in ParseValue turns back into the
        ' member.
        If TypeOf value Is [Enum] Then
            Return value.ToString()
        End If
        ' The invariant culture keeps the text the same on every machine: 1.5 is written "1.5",
        ' never "1,5", and ChangeType reads it with the same culture.
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ParseValue(ByVal data As String, ByVal typeName As String) As Object
        If data Is Nothing Then Return Nothing
        Dim valueType As Type = Nothing
        ' With False, an unknown or unloadable type gives Nothing instead of an exception, and the
        ' data then stays text.
        If typeName <> "" Then valueType = Type.GetType(typeName, False)
        Try
            If valueType Is Nothing OrElse valueType Is GetType(String) Then
                Return data
            ElseIf valueType Is GetType(Drawing.Color) Then
                Return Drawing.ColorTranslator.FromHtml(data)
            ElseIf valueType.IsEnum Then
                Return [Enum].Parse(valueType, data)
            Else
                ' Other types are converted from the text, so type Int32 with data "42" gives the
                ' integer 42.
                Return Convert.ChangeType(data, valueType, CultureInfo.InvariantCulture)
            End If
        Catch ex As Exception
            ' Fatal exceptions propagate; any other failed conversion keeps the raw text as the
            ' value.
            If FilterHelper.IsFatalException(ex) Then Throw
            Return data
        End Try
    End Function

    ''' <summary>
    ''' Creates a value from its element in a list of values.
    ''' </summary>
    Friend Shared Function CreateFromXml(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' Neither node nor flags is read here; the new value stays empty until Load fills it.
        Return New PropertyValue(host)
    End Function

    Private Sub ReadElement(ByVal node As XmlNode) Implements IExportable.ReadNode
        Load(node)
    End Sub

    Private Sub WriteElement(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        Save(writer, ValueElement)
    End Sub

    Private ReadOnly Property ListLevel() As Integer Implements IExportable.Level
        Get
            Return 0
        End Get
    End Property

    Private Function SameValue(ByVal other As IExportable) As Boolean Implements IExportable.Matches
        Dim otherValue As PropertyValue = TryCast(other, PropertyValue)
        ' Only the values are compared, the texts ignored; a boxed Integer 1 and Long 1 differ
        ' because Object.Equals compares their types too.
        Return otherValue IsNot Nothing AndAlso Object.Equals(otherValue.Value, _value)
    End Function

    Public Overrides Function ToString() As String
        ' With no text the value is shown; with neither, the empty text.
        If _text <> "" OrElse _value Is Nothing Then Return _text
        Return _value.ToString()
    End Function

End Class
