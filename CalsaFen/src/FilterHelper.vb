' Holds shared helpers for the add-in's filter and criteria features. These cover XML
' round-tripping of exportable items, string encryption, mapping operator, case-style and
' access-level enums to and from text or framework forms, and evaluating filter conditions.
' Evaluation starts at EvaluateCondition. It splits flag-enum values into single-bit items for the
' collection checks, or else hands off to EvaluateFilter, which picks between list checks through
' ApplyInValuesCondition and the single-value CompareValues. WriteOperator and ReadOperator share
' the private key constants, so whatever one writes the other reads back. The remaining members
' wrap clipboard, registry, process, resource and exception handling, and none of them share
' state.
Imports Microsoft.Win32
Imports System.Xml
Imports EnvDTE
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.CodeDom
Imports System.Text.RegularExpressions

''' <summary>
''' Has only Shared members and constants and no instance state, so every helper can be called
''' directly without any setup or call order.
''' </summary>
Friend Class FilterHelper

    ''' <summary>
    ''' Text keys stored in XML for each operator; WriteOperator and ReadOperator both map through
    ''' these constants, so changing one string changes the saved format, and files holding the old
    ''' text would read back as OperatorNone.
    ''' </summary>
    Private Const keyEqual As String = "Equal"
    Private Const keyNotEqual As String = "NotEqual"
    Private Const keyMustExist As String = "MustExist"
    Private Const keyGreaterOrEqualThan As String = "GreaterOrEqualThan"
    Private Const keyGreaterThan As String = "GreaterThan"
    Private Const keyLessOrEqualThan As String = "LessOrEqualThan"
    Private Const keyLessThan As String = "LessThan"
    Private Const keyStartingWith As String = "StartingWith"
    Private Const keyNotStartingWith As String = "NotStartingWith"
    Private Const keyEndingWith As String = "EndingWith"
    Private Const keyNotEndingWith As String = "NotEndingWith"
    Private Const keyContaining As String = "Containing"
    Private Const keyNotContaining As String = "NotContaining"
    Private Const keyMatching As String = "Matching"
    Private Const keyNotMatching As String = "NotMatching"
    Private Const keyOneOfSelectedValues As String = "OneOfSelectedValues"
    Private Const keyNoneOfSelectedValues As String = "NoneOfSelectedValues"
    Private Const keyAllSelectedValues As String = "AllSelectedValues"
    Private Const keyOneOrMoreOfSelectedValues As String = "OneOrMoreOfSelectedValues"
    Private Const keyNotInSelectedValues As String = "NotInSelectedValues"

    Private Sub New()
        ' this class cannot be instantiated
    End Sub

#Region "Xml Serialization"
    ''' <summary>
    ''' Clones an exportable object by serializing it to XML and then
    ''' deserializing it as a new object of the same type.
    ''' </summary>
    ''' <param name="addinObject">The add-in host</param>
    ''' <param name="source">The object to clone</param>
    ''' <param name="flags">The flags passed to the constructor of the clone</param>
    ''' <returns>A clone of the source object</returns>
    Friend Shared Function CloneViaXml(ByVal addinObject As AddInHost, ByVal source As IExportable, ByVal flags As ExecutionFlags) As IExportable
        ' The source is written inside a wrapping Item element so that, after reloading, whatever
        ' root the source wrote is the first child of Item.
        Dim memStream As New MemoryStream()
        Dim writer As New XmlTextWriter(memStream, System.Text.Encoding.UTF8)
        writer.WriteStartDocument()
        writer.WriteStartElement("Item")
        source.WriteTo(writer)
        writer.WriteEndElement()
        ' Flush pushes the writer's buffered output into the memory stream before it is rewound
        ' and loaded; without it the stream could hold an incomplete document and Load would fail.
        writer.Flush()
        Dim xml As New XmlDocument()
        ' Rewinding puts the position back at the start so XmlDocument.Load reads everything that
        ' was just written.
        memStream.Seek(0, SeekOrigin.Begin)

        Dim obj As Object
        ' This is the runtime type, so an instance of a derived class is cloned as that derived
        ' class and not as the declared IExportable type.
        Dim objectAsType As System.Type = source.GetType
        ' Only non-public instance constructors are searched, so a public constructor taking
        ' AddInHost would not be found by the two checks below.
        Dim bindingFlag As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' Tries an (AddInHost) constructor first, then (AddInHost, ExecutionFlags); flags reaches
        ' the clone only in the second case. When neither exists, Activator.CreateInstance(Type)
        ' needs a public parameterless constructor and throws without one.
        If objectAsType.GetConstructor(bindingFlag, Nothing, New System.Type() {GetType(AddInHost)}, Nothing) IsNot Nothing Then
            obj = Activator.CreateInstance(objectAsType, bindingFlag, Nothing, New System.Object() {addinObject}, Nothing)
        ElseIf objectAsType.GetConstructor(bindingFlag, Nothing, New System.Type() {GetType(AddInHost), GetType(ExecutionFlags)}, Nothing) IsNot Nothing Then
            obj = Activator.CreateInstance(objectAsType, bindingFlag, Nothing, New System.Object() {addinObject, flags}, Nothing)
        Else
            obj = Activator.CreateInstance(objectAsType)
        End If

        ' The created object has the source's own type, which implements IExportable, so this cast
        ' holds for any source passed in.
        Dim newObject As IExportable = CType(obj, IExportable)
        xml.Load(memStream)
        ' The XPath "Item" from the document selects the root element; its FirstChild is the
        ' element written by the source, which ReadNode uses to fill the new object. If WriteTo
        ' wrote no nodes, ReadNode receives Nothing.
        Dim itemNode As XmlNode = xml.SelectSingleNode("Item")
        newObject.ReadNode(itemNode.FirstChild)
        Return newObject

    End Function

    ''' <summary>
    ''' Gives the filter and sort tabs their icons from the theme's general image list and renders
    ''' each format string into its highlighting text box.
    ''' </summary>
    Friend Shared Sub ConfigureTabs(ByVal addinObject As AddInHost, ByVal tcCriteriaTabs As TabControl, ByVal tpFilters As TabPage, ByVal tpSorts As TabPage, ByVal ucFiltersFormatting As HighlightingRichTextBox, ByVal ucSortsFormatting As HighlightingRichTextBox, ByVal filtersStringFormat As String, ByVal sortStringFormat As String)
        tcCriteriaTabs.ImageList = addinObject.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList

        ' Set the image for the tabs
        tpFilters.ImageIndex = 68
        ' The image indices are positions in the image list assigned above, so a change to that
        ' list's contents changes which icons these tabs show.
        tpSorts.ImageIndex = 67

        ucFiltersFormatting.RenderText(filtersStringFormat, Nothing, "", Definitions.CursorMode.Internal, Definitions.InsertScope.Braces)
        ucSortsFormatting.RenderText(sortStringFormat, Nothing, "", Definitions.CursorMode.Internal, Definitions.InsertScope.Braces)

    End Sub

    ''' <summary>
    ''' Maps a property kind to type name text: full System names for the numeric kinds and Color,
    ''' the VB keywords Boolean and Date, localized descriptive text from the host for the two enum
    ''' kinds, and an empty string for None.
    ''' </summary>
    Friend Shared Function GetTypeName(ByVal addinObject As AddInHost, ByVal kind As AddInSupport.PropertyKind) As String
        Select Case kind
            Case AddInSupport.PropertyKind.String
                Return "System.String"
            Case AddInSupport.PropertyKind.Byte
                Return "System.Byte"
            Case AddInSupport.PropertyKind.SByte
                Return "System.SByte"
            Case AddInSupport.PropertyKind.Int16
                Return "System.Int16"
            Case AddInSupport.PropertyKind.UInt16
                Return "System.UInt16"
            Case AddInSupport.PropertyKind.Int32
                Return "System.Int32"
            Case AddInSupport.PropertyKind.UInt32
                Return "System.UInt32"
            Case AddInSupport.PropertyKind.Int64
                Return "System.Int64"
            Case AddInSupport.PropertyKind.UInt64
                Return "System.UInt64"
            Case AddInSupport.PropertyKind.Single
                Return "System.Single"
            Case AddInSupport.PropertyKind.Double
                Return "System.Double"
            Case AddInSupport.PropertyKind.Decimal
                Return "System.Decimal"
            Case AddInSupport.PropertyKind.Boolean
                Return "Boolean"
            Case AddInSupport.PropertyKind.DateTime
                Return "Date"
            Case AddInSupport.PropertyKind.Enum
                Return addinObject.GetString("TextUniqueValue")
            Case AddInSupport.PropertyKind.FlagsEnum
                Return addinObject.GetString("TextCombinationOfValues")
            Case AddInSupport.PropertyKind.Color
                Return "System.Drawing.Color"
            Case AddInSupport.PropertyKind.None
                Return ""
        End Select
        ' Reached only by kinds outside the Select, so callers can tell an unlisted kind (Nothing)
        ' apart from None (empty string).
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the contents of items with objects built from each child of the named collection
    ''' element under node. The factory picks and creates the object for each item node, and a
    ''' Nothing result skips that node. The list is cleared first, so a Nothing node or a missing
    ''' collection element leaves it empty rather than unchanged.
    ''' </summary>
    Friend Shared Sub LoadChildItems(ByVal addinObject As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode, ByVal items As IList, ByVal collectionName As String, ByVal readingMethod As CollectionEditorControl.NodeItemFactory)
        items.Clear()
        If node IsNot Nothing Then
            Dim collectionNode As XmlNode = node.SelectSingleNode(collectionName)
            If collectionNode IsNot Nothing Then
                Dim itemNodes As XmlNodeList = collectionNode.ChildNodes
                If itemNodes IsNot Nothing Then
                    ' ChildNodes includes every child node type, comments among them, so the
                    ' factory must return Nothing for nodes it does not recognise.
                    For Each itemNode As XmlNode In itemNodes
                        Dim obj As IExportable = readingMethod(addinObject, flags, itemNode)
                        If obj IsNot Nothing Then
                            ' The factory only creates the object; its contents are loaded here
                            ' from the same node, so each factory result is read before it is
                            ' added.
                            obj.ReadNode(itemNode)
                            items.Add(obj)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of LoadChildItems: writes one element named collectionName holding each item's
    ''' own output. A Nothing list still writes the empty element, which LoadChildItems reads back
    ''' as zero items.
    ''' </summary>
    Friend Shared Sub WriteItems(ByVal writer As XmlTextWriter, ByVal items As IList, ByVal collectionName As String)
        writer.WriteStartElement(collectionName)
        If items IsNot Nothing Then
            ' Each entry is cast to IExportable by the loop, so a list holding any other type
            ' throws InvalidCastException here.
            For Each obj As IExportable In items
                obj.WriteTo(writer)
            Next
        End If
        writer.WriteEndElement()
    End Sub
#End Region

#Region "Encryption"
    ''' <summary>
    ''' Builds a TripleDES provider whose key and IV are the ASCII bytes of the two strings, so each
    ''' string's character count is its byte count and non-ASCII characters become question-mark
    ''' bytes. TripleDES takes 16 or 24 key bytes and an 8-byte IV, so a 24-character password and
    ''' an 8-character vector are accepted, while other lengths make the setters throw.
    ''' </summary>
    Private Shared Function CreateKey(ByVal strPassword As String, ByVal strAlgVector As String) As SymmetricAlgorithm
        Dim descsp As New TripleDESCryptoServiceProvider
        descsp.Key = Encoding.ASCII.GetBytes(strPassword)
        descsp.IV = Encoding.ASCII.GetBytes(strAlgVector)
        Return descsp
    End Function

    ''' <summary>
    ''' EnCrypts a string.
    ''' </summary>
    ''' <param name="strToEncrypt">The string to be encrypted.</param>
    ''' <param name="strPassword">The encryption password.</param>
    ''' <param name="strAlgVector">The encryption Vector.</param>
    ''' <returns>The encrypted string.</returns>
    ''' <remarks>Return value will be a base64 encoded string.</remarks>
    Friend Shared Function Encrypt(ByVal strToEncrypt As String, ByVal strPassword As String, ByVal strAlgVector As String) As String

        Dim bytIn() As Byte
        Dim objMemIn As MemoryStream = Nothing
        Dim objCS As CryptoStream = Nothing
        Dim objEnc As ICryptoTransform = Nothing
        Dim mystring As String = Nothing
        Dim objCSP As SymmetricAlgorithm
        Dim objMem As MemoryStream
        Dim bytOut() As Byte
        ' objMem keeps a second reference to the same stream so the Finally block can dispose it
        ' whether encryption succeeds or throws part way.
        objMemIn = New MemoryStream
        objMem = objMemIn
        Try
            objCSP = CreateKey(strPassword, strAlgVector)
            ' Encryptor and CryptoStream are each disposed by their Using blocks in reverse order
            ' of creation, even when Write throws.
            objEnc = objCSP.CreateEncryptor
            Using objEnc
                objCS = New CryptoStream(objMemIn, objEnc, CryptoStreamMode.Write)
                Using objCS
                    ' Encoding.Default is the system ANSI code page, so characters it cannot
                    ' represent are replaced before encryption, and Decrypt must use the same
                    ' encoding to get the text back.
                    bytIn = Encoding.Default.GetBytes(strToEncrypt)
                    objCS.Write(bytIn, 0, bytIn.Length)
                    ' FlushFinalBlock pads and writes the last block; without it the output would
                    ' lack its final block and could not be decrypted.
                    objCS.FlushFinalBlock()
                End Using
            End Using
            ' Disposing the CryptoStream above also closes the memory stream, but
            ' MemoryStream.ToArray still returns the bytes after it is closed, which is why this
            ' read comes after the Using blocks.
            bytOut = objMemIn.ToArray
        Finally
            If objMem IsNot Nothing Then CType(objMem, IDisposable).Dispose()
        End Try

        ' Base64 turns the cipher bytes into text that can be stored in settings or XML; with the
        ' default padding even an empty input produces one full block, so the result is never an
        ' empty string.
        mystring = Convert.ToBase64String(bytOut)

        Return mystring

    End Function

    ''' <summary>
    ''' DeCrypts a string.
    ''' </summary>
    ''' <param name="strToDecrypt">The string to be decrypted.</param>
    ''' <param name="strPassword">The decryption password.</param>
    ''' <param name="strAlgVector">The decryption Vector.</param>
    ''' <returns>The decrypted string.</returns>
    ''' <remarks>The input string must be base64 encoded.</remarks>
    Friend Shared Function Decrypt(ByVal strToDecrypt As String, ByVal strPassword As String, ByVal strAlgVector As String) As String

        Dim bytDes() As Byte
        Dim bytIn() As Byte
        Dim objMemIn As MemoryStream = Nothing
        Dim objCSDes As CryptoStream = Nothing
        Dim objEnc As ICryptoTransform = Nothing
        Dim mystring As String = Nothing
        Dim objCSP As SymmetricAlgorithm
        Dim count As Integer
        Try
            'to de-encrypt it reverse the process
            'convert string to byte array
            bytIn = Convert.FromBase64String(strToDecrypt)
            ' The cipher bytes are read through a CryptoStream in read mode, which decrypts and
            ' removes the padding as bytes are pulled from it.
            objMemIn = New MemoryStream(bytIn)
            objCSP = CreateKey(strPassword, strAlgVector)
            objEnc = objCSP.CreateDecryptor

            objCSDes = New CryptoStream(objMemIn, objEnc, CryptoStreamMode.Read)

            'set length of output array, one byte longer than the input
            ReDim bytDes(bytIn.Length)

            'read data from stream and put in byte array
            count = objCSDes.Read(bytDes, 0, bytDes.Length)

            ' Only the first count bytes returned by the Read call are decoded, so the unused tail
            ' of the buffer does not become characters; decryption never yields more bytes than
            ' the cipher input, so the buffer size is enough.
            mystring = Encoding.Default.GetString(bytDes, 0, count)
        Finally
            ' Released in reverse order of creation; each is checked for Nothing because bad
            ' Base64 input or a wrong key length can throw before the later ones are assigned.
            If objCSDes IsNot Nothing Then objCSDes.Close()
            If objEnc IsNot Nothing Then objEnc.Dispose()
            If objMemIn IsNot Nothing Then objMemIn.Close()
        End Try
        ' With no Catch, any failure propagates to the caller after cleanup, so this line is
        ' reached only after a successful decryption.
        Return mystring
    End Function
#End Region

    ''' <summary>
    ''' Inverse of ParseCaseStyle for the four named styles; any other style gives an empty string,
    ''' which ParseCaseStyle reads back as PascalCase, so such a style does not survive a round
    ''' trip.
    ''' </summary>
    Friend Shared Function CaseStyleToString(ByVal style As AddInSupport.CaseStyle) As String
        Select Case style
            Case AddInSupport.CaseStyle.CamelCase
                Return "Camel"
            Case AddInSupport.CaseStyle.PascalCase
                Return "Pascal"
            Case AddInSupport.CaseStyle.UpperCase
                Return "Upper"
            Case AddInSupport.CaseStyle.LowerCase
                Return "Lower"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unrecognised text, including an empty string, falls back to PascalCase instead of failing,
    ''' so a missing or damaged setting still yields a usable style.
    ''' </summary>
    Friend Shared Function ParseCaseStyle(ByVal styleText As String) As AddInSupport.CaseStyle
        Select Case styleText
            Case "Camel"
                Return AddInSupport.CaseStyle.CamelCase
            Case "Pascal"
                Return AddInSupport.CaseStyle.PascalCase
            Case "Upper"
                Return AddInSupport.CaseStyle.UpperCase
            Case "Lower"
                Return AddInSupport.CaseStyle.LowerCase
            Case Else
                Return AddInSupport.CaseStyle.PascalCase
        End Select
    End Function

    ''' <summary>
    ''' Builds the label shown to users: plain symbols for the six comparison operators and
    ''' localized host strings for the text, list and MustExist operators; OperatorNone and any
    ''' other value give an empty label.
    ''' </summary>
    Friend Shared Function GetOperatorLabel(ByVal addinObject As AddInHost, ByVal op As AddInSupport.CountOperatorKind) As String
        Select Case op
            Case AddInSupport.CountOperatorKind.OperatorEqual
                Return "="
            Case AddInSupport.CountOperatorKind.OperatorNotEqual
                Return "<>"
            Case AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan
                Return ">="
            Case AddInSupport.CountOperatorKind.OperatorGreaterThan
                Return ">"
            Case AddInSupport.CountOperatorKind.OperatorLessOrEqualThan
                Return "<="
            Case AddInSupport.CountOperatorKind.OperatorLessThan
                Return "<"
            Case AddInSupport.CountOperatorKind.OperatorStartingWith
                Return addinObject.GetString("TextOperatorStartingWith")
            Case AddInSupport.CountOperatorKind.OperatorNotStartingWith
                Return addinObject.GetString("TextOperatorNotStartingWith")
            Case AddInSupport.CountOperatorKind.OperatorEndingWith
                Return addinObject.GetString("TextOperatorEndingWith")
            Case AddInSupport.CountOperatorKind.OperatorNotEndingWith
                Return addinObject.GetString("TextOperatorNotEndingWith")
            Case AddInSupport.CountOperatorKind.OperatorContaining
                Return addinObject.GetString("TextOperatorContaining")
            Case AddInSupport.CountOperatorKind.OperatorNotContaining
                Return addinObject.GetString("TextOperatorNotContaining")
            Case AddInSupport.CountOperatorKind.OperatorMatching
                Return addinObject.GetString("TextOperatorMatching")
            Case AddInSupport.CountOperatorKind.OperatorNotMatching
                Return addinObject.GetString("TextOperatorNotMatching")
            Case AddInSupport.CountOperatorKind.OperatorOneOfSelectedValues
                Return addinObject.GetString("TextOperatorOneOfSelectedValues")
            Case AddInSupport.CountOperatorKind.OperatorNoneOfSelectedValues
                Return addinObject.GetString("TextOperatorNoneOfSelectedValues")
            Case AddInSupport.CountOperatorKind.OperatorAllSelectedValues
                Return addinObject.GetString("TextOperatorAllSelectedValues")
            Case AddInSupport.CountOperatorKind.OperatorOneOrMoreOfSelectedValues
                Return addinObject.GetString("TextOperatorOneOrMoreOfSelectedValues")
            Case AddInSupport.CountOperatorKind.OperatorNotInSelectedValues
                Return addinObject.GetString("TextOperatorNotInSelectedValues")
            Case AddInSupport.CountOperatorKind.OperatorMustExist
                Return addinObject.GetString("TextOperatorMustExist")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Stores the operator as its key constant under propertyName; operators not listed,
    ''' OperatorNone among them, are stored as an empty value, which ReadOperator maps back to
    ''' OperatorNone.
    ''' </summary>
    Friend Shared Sub WriteOperator(ByVal writer As XmlTextWriter, ByVal propertyName As String, ByVal op As AddInSupport.CountOperatorKind)
        Dim value As String
        Select Case op
            Case AddInSupport.CountOperatorKind.OperatorEqual
                value = keyEqual
            Case AddInSupport.CountOperatorKind.OperatorNotEqual
                value = keyNotEqual
            Case AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan
                value = keyGreaterOrEqualThan
            Case AddInSupport.CountOperatorKind.OperatorGreaterThan
                value = keyGreaterThan
            Case AddInSupport.CountOperatorKind.OperatorLessOrEqualThan
                value = keyLessOrEqualThan
            Case AddInSupport.CountOperatorKind.OperatorLessThan
                value = keyLessThan
            Case AddInSupport.CountOperatorKind.OperatorStartingWith
                value = keyStartingWith
            Case AddInSupport.CountOperatorKind.OperatorNotStartingWith
                value = keyNotStartingWith
            Case AddInSupport.CountOperatorKind.OperatorEndingWith
                value = keyEndingWith
            Case AddInSupport.CountOperatorKind.OperatorNotEndingWith
                value = keyNotEndingWith
            Case AddInSupport.CountOperatorKind.OperatorContaining
                value = keyContaining
            Case AddInSupport.CountOperatorKind.OperatorNotContaining
                value = keyNotContaining
            Case AddInSupport.CountOperatorKind.OperatorMatching
                value = keyMatching
            Case AddInSupport.CountOperatorKind.OperatorNotMatching
                value = keyNotMatching
            Case AddInSupport.CountOperatorKind.OperatorOneOfSelectedValues
                value = keyOneOfSelectedValues
            Case AddInSupport.CountOperatorKind.OperatorNoneOfSelectedValues
                value = keyNoneOfSelectedValues
            Case AddInSupport.CountOperatorKind.OperatorAllSelectedValues
                value = keyAllSelectedValues
            Case AddInSupport.CountOperatorKind.OperatorOneOrMoreOfSelectedValues
                value = keyOneOrMoreOfSelectedValues
            Case AddInSupport.CountOperatorKind.OperatorNotInSelectedValues
                value = keyNotInSelectedValues
            Case AddInSupport.CountOperatorKind.OperatorMustExist
                value = keyMustExist
            Case Else
                value = ""
        End Select
        OptionsPageBase.WriteValue(writer, propertyName, value)
    End Sub

    ''' <summary>
    ''' Reads the stored key with an empty default, so a missing property and an unknown key both
    ''' come back as OperatorNone.
    ''' </summary>
    Friend Shared Function ReadOperator(ByVal node As XmlNode, ByVal propertyName As String) As AddInSupport.CountOperatorKind
        Dim value As String = OptionsPageBase.ReadValue(node, propertyName, "")
        Select Case value
            Case keyEqual
                Return AddInSupport.CountOperatorKind.OperatorEqual
            Case keyNotEqual
                Return AddInSupport.CountOperatorKind.OperatorNotEqual
            Case keyGreaterOrEqualThan
                Return AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan
            Case keyGreaterThan
                Return AddInSupport.CountOperatorKind.OperatorGreaterThan
            Case keyLessOrEqualThan
                Return AddInSupport.CountOperatorKind.OperatorLessOrEqualThan
            Case keyLessThan
                Return AddInSupport.CountOperatorKind.OperatorLessThan
            Case keyStartingWith
                Return AddInSupport.CountOperatorKind.OperatorStartingWith
            Case keyNotStartingWith
                Return AddInSupport.CountOperatorKind.OperatorNotStartingWith
            Case keyEndingWith
                Return AddInSupport.CountOperatorKind.OperatorEndingWith
            Case keyNotEndingWith
                Return AddInSupport.CountOperatorKind.OperatorNotEndingWith
            Case keyContaining
                Return AddInSupport.CountOperatorKind.OperatorContaining
            Case keyNotContaining
                Return AddInSupport.CountOperatorKind.OperatorNotContaining
            Case keyMatching
                Return AddInSupport.CountOperatorKind.OperatorMatching
            Case keyNotMatching
                Return AddInSupport.CountOperatorKind.OperatorNotMatching
            Case keyOneOfSelectedValues
                Return AddInSupport.CountOperatorKind.OperatorOneOfSelectedValues
            Case keyNoneOfSelectedValues
                Return AddInSupport.CountOperatorKind.OperatorNoneOfSelectedValues
            Case keyAllSelectedValues
                Return AddInSupport.CountOperatorKind.OperatorAllSelectedValues
            Case keyOneOrMoreOfSelectedValues
                Return AddInSupport.CountOperatorKind.OperatorOneOrMoreOfSelectedValues
            Case keyNotInSelectedValues
                Return AddInSupport.CountOperatorKind.OperatorNotInSelectedValues
            Case keyMustExist
                Return AddInSupport.CountOperatorKind.OperatorMustExist
            Case Else
                Return AddInSupport.CountOperatorKind.OperatorNone
        End Select
    End Function

    ''' <summary>
    ''' Turns a CompareTo-style sign (-1, 0 or 1) into pass or fail for an ordering operator.
    ''' Example: 5 against 3 gives 1, which passes GreaterThan and GreaterOrEqualThan and fails
    ''' everything else. NotEqual is not listed, so it never passes here; CompareValues handles it
    ''' before this path. Any sign other than -1, 0 or 1 falls through to False.
    ''' </summary>
    Private Shared Function ApplyCondition(ByVal op As AddInSupport.CountOperatorKind, ByVal comparisonValue As Integer) As Boolean
        Select Case comparisonValue
            Case 0
                Select Case op
                    Case AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan, AddInSupport.CountOperatorKind.OperatorLessOrEqualThan
                        Return True
                    Case Else
                        Return False
                End Select
            Case 1
                Select Case op
                    Case AddInSupport.CountOperatorKind.OperatorGreaterThan, AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan
                        Return True
                    Case Else
                        Return False
                End Select
            Case -1
                Select Case op
                    Case AddInSupport.CountOperatorKind.OperatorLessThan, AddInSupport.CountOperatorKind.OperatorLessOrEqualThan
                        Return True
                    Case Else
                        Return False
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as one listed value satisfies CompareValues with the given operator; a
    ''' Nothing or empty list gives False. Example: "abc" with StartingWith against {"x", "ab"}
    ''' fails on "x", passes on "ab" and stops there.
    ''' </summary>
    Private Shared Function ApplyInValuesCondition(ByVal value As Object, ByVal operatorValue As AddInSupport.CountOperatorKind, ByVal values As List(Of PropertyValue)) As Boolean
        Dim found As Boolean = False
        If values IsNot Nothing Then
            For Each myValue As PropertyValue In values
                Dim comparisonResult As ParseResult = CompareValues(value, operatorValue, myValue.Value)
                If comparisonResult.IsValid = True Then
                    found = True
                    Exit For
                End If
            Next
        End If
        Return found
    End Function

    ''' <summary>
    ''' Checks a collection of values, such as split flag bits, against the condition's selected
    ''' values. Example with selection {1, 4} and items {1, 4, 8}: AllSelectedValues fails on the
    ''' count, OneOrMoreOfSelectedValues fails because 8 is not selected, and NotInSelectedValues
    ''' fails because 1 is. Any other operator, or a Nothing collection, leaves the result True.
    ''' </summary>
    Private Shared Function ApplyInCollectionCondition(ByVal items As ICollection, ByVal condition As ItemCondition) As Boolean
        Dim allFound As Boolean = True
        If items IsNot Nothing Then
            Select Case condition.ComparisonOperator
                Case AddInSupport.CountOperatorKind.OperatorAllSelectedValues
                    ' MultipleValues must not be Nothing for this branch, since
                    ' ApplyInVariablesCondition reads its Count; the other two branches tolerate
                    ' Nothing through ApplyInValuesCondition.
                    allFound = ApplyInVariablesCondition(condition.Values.MultipleValues, items)
                Case AddInSupport.CountOperatorKind.OperatorOneOrMoreOfSelectedValues
                    For Each value As Object In items
                        ' Equality goes through CompareValues, which uses Object.Equals, so boxed
                        ' types must match: an Integer 4 item does not equal a Long 4 selection
                        ' value.
                        Dim found As Boolean = ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEqual, condition.Values.MultipleValues)
                        If found = False Then
                            allFound = False
                            Exit For
                        End If
                    Next
                Case AddInSupport.CountOperatorKind.OperatorNotInSelectedValues
                    For Each value As Object In items
                        Dim found As Boolean = ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEqual, condition.Values.MultipleValues)
                        If found = True Then
                            allFound = False
                            Exit For
                        End If
                    Next
            End Select
        End If
        Return allFound
    End Function

    ''' <summary>
    ''' Treats both sides as equal-sized sets: counts must match, then each selected value must
    ''' equal some item by Object.Equals. Duplicates are not paired one to one, so selection {1, 1}
    ''' against items {1, 2} passes. Both arguments must be non-Nothing because their counts are
    ''' read first.
    ''' </summary>
    Private Shared Function ApplyInVariablesCondition(ByVal values As List(Of PropertyValue), ByVal items As ICollection) As Boolean
        Dim allFound As Boolean = True
        If values.Count <> items.Count Then
            allFound = False
        Else
            For Each myValue As PropertyValue In values
                Dim value As Object = myValue.Value
                Dim found As Boolean = False
                For Each collectionItem As Object In items
                    If Object.Equals(collectionItem, value) Then
                        found = True
                        Exit For
                    End If
                Next
                If found = False Then
                    allFound = False
                    Exit For
                End If
            Next
        End If
        Return allFound
    End Function

    ''' <summary>
    ''' Evaluates one value against an operator and its value set. OneOf and NoneOfSelectedValues
    ''' always test equality against the list. For other operators a non-empty list means passing
    ''' when any entry matches the positive form, or for negated operators when no entry does; an
    ''' empty list compares against the single value through CompareValues.
    ''' </summary>
    Friend Shared Function EvaluateFilter(ByVal value As Object, ByVal op As AddInSupport.CountOperatorKind, ByVal values As PropertyValueSet) As ParseResult
        Dim result As New ParseResult()
        Select Case op
            Case AddInSupport.CountOperatorKind.OperatorOneOfSelectedValues
                result.IsValid = ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEqual, values.MultipleValues)
            Case AddInSupport.CountOperatorKind.OperatorNoneOfSelectedValues
                result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEqual, values.MultipleValues)
            Case Else
                ' MultipleValues must be non-Nothing here; its Count chooses list mode over
                ' single-value mode.
                If values.MultipleValues.Count > 0 Then
                    ' Operators outside this inner Select, such as the ordering comparisons and
                    ' MustExist, leave result as newly constructed when the list has entries.
                    Select Case op
                        Case AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorStartingWith, AddInSupport.CountOperatorKind.OperatorEndingWith, AddInSupport.CountOperatorKind.OperatorContaining, AddInSupport.CountOperatorKind.OperatorMatching
                            result.IsValid = ApplyInValuesCondition(value, op, values.MultipleValues)
                        Case AddInSupport.CountOperatorKind.OperatorNotEqual
                            ' Negated operators are evaluated as Not of the positive form over the
                            ' whole list: NotEqual for value 2 against {1, 2} fails because 2
                            ' equals an entry. Results from the list path carry no Text or Code,
                            ' unlike the single-value path.
                            result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEqual, values.MultipleValues)
                        Case AddInSupport.CountOperatorKind.OperatorNotStartingWith
                            result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorStartingWith, values.MultipleValues)
                        Case AddInSupport.CountOperatorKind.OperatorNotEndingWith
                            result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorEndingWith, values.MultipleValues)
                        Case AddInSupport.CountOperatorKind.OperatorNotContaining
                            result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorContaining, values.MultipleValues)
                        Case AddInSupport.CountOperatorKind.OperatorNotMatching
                            result.IsValid = Not ApplyInValuesCondition(value, AddInSupport.CountOperatorKind.OperatorMatching, values.MultipleValues)
                    End Select
                Else
                    ' Replaces result wholesale, so the Text and Code that CompareValues sets for
                    ' a failed negated match reach the caller.
                    result = CompareValues(value, op, values.SingleValue.Value)
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Flag-enum properties are tested as collections of set flags; all other kinds go to
    ''' EvaluateFilter. A flag value may arrive as a collection, used as it is, or as a packed
    ''' Integer, which is split into one power-of-two value per set bit. Any other value type leaves
    ''' result as newly constructed.
    ''' </summary>
    Friend Shared Function EvaluateCondition(ByVal value As Object, ByVal condition As ItemCondition) As ParseResult
        Dim dataType As AddInSupport.PropertyKind = condition.PropertyKind
        Dim result As New ParseResult()
        If dataType = AddInSupport.PropertyKind.FlagsEnum Then
            If TypeOf value Is ICollection Then
                Dim items As ICollection = CType(value, ICollection)
                result.IsValid = ApplyInCollectionCondition(items, condition)
            ElseIf TypeOf value Is Integer Then
                Dim integerValue As Integer = CInt(value)
                Dim integerValues As New List(Of Integer)
                ' Zero has no set bits, so it is kept as a single 0 entry; a selection holding 0
                ' can then match an empty flags value instead of seeing an empty collection.
                If integerValue = 0 Then
                    integerValues.Add(0)
                Else
                    ' Example: 5 sets bits 0 and 2, giving the list {1, 4} of boxed Integers,
                    ' which passes OneOrMoreOfSelectedValues only when the selection holds Integer
                    ' 1 and Integer 4.
                    Dim bits As New BitArray(New Integer() {integerValue})
                    For i As Integer = 0 To bits.Length - 1
                        If bits.Get(i) = True Then
                            ' Bit 31 is set only for negative values; the shift gives
                            ' Integer.MinValue for it, which holds that single bit.
                            Dim newValue As Integer = 1 << i
                            integerValues.Add(newValue)
                        End If
                    Next
                End If
                result.IsValid = ApplyInCollectionCondition(integerValues, condition)
            End If
        Else
            result = EvaluateFilter(value, condition.ComparisonOperator, condition.Values)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the sign of the difference by comparison, without subtracting, so extreme values
    ''' such as Integer.MinValue cannot overflow; the -1, 0 or 1 result suits ApplyCondition.
    ''' </summary>
    Friend Shared Function CompareInts(ByVal firstValue As Integer, ByVal secondValue As Integer) As Integer
        If firstValue = secondValue Then
            Return 0
        ElseIf firstValue > secondValue Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Compares one value with one comparison value under an operator, starting from a failed
    ''' result. Equal and NotEqual accept Nothing; the text operators work on ToString forms; the
    ''' ordering operators convert both sides to a shared numeric or date type. A Nothing on either
    ''' side fails every other operator. A failed negated text operator also reports the offending
    ''' text in Text and its position in Code.
    ''' </summary>
    Friend Shared Function CompareValues(ByVal value As Object, ByVal op As AddInSupport.CountOperatorKind, ByVal comparisonValue As Object) As ParseResult
        Dim result As New ParseResult()
        result.IsValid = False

        Select Case op
            Case AddInSupport.CountOperatorKind.OperatorEqual
                ' Nothing equals Nothing and also equals any value whose ToString is empty, in
                ' either direction; otherwise Object.Equals decides, so type matters: Integer 1
                ' and the string "1" are not equal.
                If value Is Nothing Then
                    If comparisonValue Is Nothing Then
                        result.IsValid = True
                    Else
                        If comparisonValue.ToString = "" Then result.IsValid = True
                    End If
                Else
                    If comparisonValue Is Nothing Then
                        If value.ToString = "" Then result.IsValid = True
                    Else
                        result.IsValid = Object.Equals(value, comparisonValue)
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorNotEqual
                ' Exactly the negation of Equal, including its Nothing and empty-text rules, so
                ' Nothing against "x" passes NotEqual and Nothing against "" fails it.
                result.IsValid = Not CompareValues(value, AddInSupport.CountOperatorKind.OperatorEqual, comparisonValue).IsValid
            Case AddInSupport.CountOperatorKind.OperatorStartingWith
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    ' String.StartsWith(String) compares using the current culture, and an empty
                    ' comparison text always matches.
                    result.IsValid = string_value.StartsWith(string_comparisonValue)
                End If
            Case AddInSupport.CountOperatorKind.OperatorNotStartingWith
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    result.IsValid = Not string_value.StartsWith(string_comparisonValue)
                    ' On failure Text is the prefix that was found and Code its position, which is
                    ' always 0 because a prefix starts the string.
                    If Not result.IsValid Then
                        result.Text = string_comparisonValue
                        result.Code = CompareResult(0, string_value)
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorEndingWith
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    result.IsValid = string_value.EndsWith(string_comparisonValue)
                End If
            Case AddInSupport.CountOperatorKind.OperatorNotEndingWith
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    result.IsValid = Not string_value.EndsWith(string_comparisonValue)
                    If Not result.IsValid Then
                        result.Text = string_comparisonValue
                        ' The suffix position is the length difference; example: "abcdef" ending
                        ' with "def" gives 6 - 3 = 3, which CompareResult then reduces by any CR
                        ' characters before it.
                        result.Code = CompareResult(string_value.Length - string_comparisonValue.Length, string_value)
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorContaining
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    ' IndexOf returns -1 when the text is absent and 0 for an empty search text,
                    ' so Containing with an empty comparison value passes.
                    Dim index As Integer = string_value.IndexOf(string_comparisonValue)
                    If index >= 0 Then
                        result.IsValid = True
                    Else
                        result.IsValid = False
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorNotContaining
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_comparisonValue As String = comparisonValue.ToString
                    Dim index As Integer = string_value.IndexOf(string_comparisonValue)
                    If index = -1 Then
                        result.IsValid = True
                    Else
                        result.IsValid = False
                        result.Text = string_comparisonValue
                        ' Code is the first occurrence's index after CR adjustment; example: "ab"
                        ' CRLF "xy" containing "xy" finds it at 4, one CR precedes it, so Code is
                        ' 3.
                        result.Code = CompareResult(index, string_value)
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorMatching
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_pattern As String = comparisonValue.ToString
                    ' The comparison value is used as a regular expression pattern; a match
                    ' anywhere in the text passes, and an invalid pattern throws ArgumentException
                    ' out of this method.
                    Dim regexMatch As Match = Regex.Match(string_value, string_pattern)
                    If regexMatch.Success = True Then
                        result.IsValid = True
                    Else
                        result.IsValid = False
                    End If
                End If
            Case AddInSupport.CountOperatorKind.OperatorNotMatching
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    Dim string_value As String = value.ToString
                    Dim string_pattern As String = comparisonValue.ToString
                    Dim regexMatch As Match = Regex.Match(string_value, string_pattern)
                    If regexMatch.Success = False Then
                        result.IsValid = True
                    Else
                        result.IsValid = False
                        ' On failure Text is the substring the pattern matched, not the pattern
                        ' itself, and Code is that match's adjusted start.
                        result.Text = regexMatch.Value
                        result.Code = CompareResult(regexMatch.Index, string_value)
                    End If
                End If
            Case Else
                If Not (value Is Nothing Or comparisonValue Is Nothing) Then
                    ' The shared type is chosen by testing type groups in order, where one operand
                    ' in the group is enough: signed integers as Long, then unsigned as ULong,
                    ' then Single, Double, Decimal, Date. Example: Integer 5 against Double 2.5
                    ' takes the Long branch; converting 2.5 to Long rounds to even, giving 2, so 5
                    ' passes GreaterThan. Operands matching no group, such as two strings, leave
                    ' the result failed.
                    If TypeOf value Is Integer OrElse TypeOf comparisonValue Is Integer OrElse TypeOf value Is SByte OrElse TypeOf comparisonValue Is SByte OrElse TypeOf value Is Short OrElse TypeOf comparisonValue Is Short OrElse TypeOf value Is Long OrElse TypeOf comparisonValue Is Long Then
                        Dim int_value As Long = CType(value, Long)
                        Dim int_comparisonValue As Long = CType(comparisonValue, Long)
                        Dim comparisonValue1 As Integer = int_value.CompareTo(int_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    ElseIf TypeOf value Is UInteger OrElse TypeOf comparisonValue Is UInteger OrElse TypeOf value Is Byte OrElse TypeOf comparisonValue Is Byte OrElse TypeOf value Is UShort OrElse TypeOf comparisonValue Is UShort OrElse TypeOf value Is ULong OrElse TypeOf comparisonValue Is ULong Then
                        ' A negative value reaching this conversion, such as a negative Single
                        ' compared with a UInteger, throws OverflowException instead of failing
                        ' the comparison.
                        Dim int_value As ULong = CType(value, ULong)
                        Dim int_comparisonValue As ULong = CType(comparisonValue, ULong)
                        Dim comparisonValue1 As Integer = int_value.CompareTo(int_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    ElseIf TypeOf value Is Single OrElse TypeOf comparisonValue Is Single Then
                        ' Single is tested before Double, so a Single compared with a Double is
                        ' compared in Single precision.
                        Dim single_value As Single = CType(value, Single)
                        Dim single_comparisonValue As Single = CType(comparisonValue, Single)
                        Dim comparisonValue1 As Integer = single_value.CompareTo(single_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    ElseIf TypeOf value Is Double OrElse TypeOf comparisonValue Is Double Then
                        Dim double_value As Double = CType(value, Double)
                        Dim double_comparisonValue As Double = CType(comparisonValue, Double)
                        Dim comparisonValue1 As Integer = double_value.CompareTo(double_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    ElseIf TypeOf value Is Decimal OrElse TypeOf comparisonValue Is Decimal Then
                        Dim decimal_value As Decimal = CType(value, Decimal)
                        Dim decimal_comparisonValue As Decimal = CType(comparisonValue, Decimal)
                        Dim comparisonValue1 As Integer = decimal_value.CompareTo(decimal_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    ElseIf TypeOf value Is Date OrElse TypeOf comparisonValue Is Date Then
                        Dim date_value As Date = CType(value, Date)
                        Dim date_comparisonValue As Date = CType(comparisonValue, Date)
                        ' Date.Compare gives the ordering sign for ApplyCondition; the other
                        ' operand must convert to Date, as a parseable date string does, or CType
                        ' throws.
                        Dim comparisonValue1 As Integer = Date.Compare(date_value, date_comparisonValue)
                        Dim conditionResult As Boolean = ApplyCondition(op, comparisonValue1)
                        result.IsValid = conditionResult
                    End If
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Turns a character index into a position that counts each CRLF as one character, by
    ''' subtracting the CRs before the index. The count is taken only when the text contains a CRLF,
    ''' and position 0 needs no adjustment because nothing precedes it.
    ''' </summary>
    Private Shared Function CompareResult(ByVal position As Integer, ByVal value As String) As Integer
        If position = 0 Then
            Return 0
        ElseIf value.IndexOf(vbCrLf) <> -1 Then
            Return position - StringHelpers.CountOccurrences(value.Substring(0, position), vbCr)
        Else
            Return position
        End If
    End Function

    ''' <summary>
    ''' Lets the UI process pending window messages during long work; any exception raised while
    ''' processing them is discarded.
    ''' </summary>
    Friend Shared Sub PumpMessages()
        Try
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns an enumerator for the given IEnumerable taking into account errors.
    ''' </summary>
    Friend Shared Function GetEnumeratorSafe(ByVal addinObject As AddInHost, ByVal enumerable As IEnumerable, ByVal errorPolicy As Definitions.ErrorPolicy) As IEnumerator
        ' Returns Nothing for a Nothing enumerable or when GetEnumerator throws a non-fatal
        ' exception, so callers must test for Nothing before calling MoveNext; the message is
        ' shown only under the ShowMessage policy, and fatal exceptions are rethrown.
        If enumerable IsNot Nothing Then
            Try
                Return enumerable.GetEnumerator
            Catch ex As Exception
                If IsFatalException(ex) Then Throw
                If errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
                    addinObject.ShowException(ex, "")
                End If
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns whether an exception can't be handled and must be thrown to the caller.
    ''' </summary>
    Friend Shared Function IsFatalException(ByVal ex As Exception) As Boolean
        ' The fatal set is exactly what IsOutOfMemoryOrComError reports; every other exception is
        ' left for callers to handle.
        If IsOutOfMemoryOrComError(ex) Then Return True
        Return False
    End Function

    Friend Shared Function IsOutOfMemoryOrComError(ByVal ex As Exception) As Boolean
        If TypeOf ex Is OutOfMemoryException Then Return True
        If TypeOf ex Is System.Runtime.InteropServices.COMException Then
            ' Apart from OutOfMemoryException, only a COMException with this one error code counts
            ' as fatal; any other COM error code returns False.
            If CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = &H80070008 Then Return True
        End If

        Return False
    End Function

    Friend Shared Function GetRuntimeDirectory() As String
        Dim runtimePath As String = ""
        runtimePath = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        ' The separator is added only to a non-empty path, so an empty runtime directory stays
        ' empty instead of becoming a bare separator.
        If runtimePath <> "" Then runtimePath = FileHelper.AddDirectorySeparator(runtimePath)
        Return runtimePath
    End Function

    Friend Shared Sub OpenPath(ByVal addinObject As AddInHost, ByVal targetPath As String)
        ' Passes the open verb with a normal window, the Failed open option and the ShowMessage
        ' error policy to FileHelper; the call's result is discarded.
        Call FileHelper.StartProcess(addinObject, targetPath, "open", "", ProcessWindowStyle.Normal, Definitions.OpenOptions.Failed, Definitions.ErrorPolicy.ShowMessage)
    End Sub

    Friend Shared Sub ShowDialogForm(ByVal addinObject As AddInHost)
        ' The Using block disposes the modal form after it closes, because ShowDialog leaves a
        ' closed form undisposed; addinObject is passed as the owner window.
        Dim dialog As New CFSettingsLogFile()
        Using dialog
            dialog.ShowDialog(addinObject)
        End Using
    End Sub

    ' Returns the innermost exception in an exception tree structure
    Friend Shared Function GetInnermostException(ByVal ex As Exception) As Exception
        ' Follows InnerException links down to the deepest one; an exception without an inner one
        ' is returned itself, and ex must not be Nothing.
        Do While ex.InnerException IsNot Nothing
            ex = ex.InnerException
        Loop
        Return ex
    End Function

    ''' <summary>
    ''' Shows the element-visibility flags in the check box and combo: public wins when both flags
    ''' are set, selecting index 1 for public and 0 for private; with neither flag the box is
    ''' cleared and nothing is selected. ReadControlFlags uses the same index meaning in reverse.
    ''' </summary>
    Friend Shared Sub ApplyFlagsToControls(ByVal chkInclusionCriterias As CheckBox, ByVal cboInclusionCondition As ComboBox, ByVal defaultFilter As AddInSupport.FindOption)
        If (defaultFilter And AddInSupport.FindOption.InclusionCriteriaPublicElement) <> 0 Then
            chkInclusionCriterias.Checked = True
            cboInclusionCondition.SelectedIndex = 1
        ElseIf (defaultFilter And AddInSupport.FindOption.InclusionCriteriaPrivateElement) <> 0 Then
            chkInclusionCriterias.Checked = True
            cboInclusionCondition.SelectedIndex = 0
        Else
            chkInclusionCriterias.Checked = False
            cboInclusionCondition.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds defaultFilter from None, so flags that have no control here are dropped. Example:
    ''' boxes 1 and 3 checked with index 0 give DeclaredWithEvents Or PrivateElement; with index -1
    ''' the third box adds nothing. Each exclusion box chooses between two values of its ByRef
    ''' output, so both outputs are always assigned.
    ''' </summary>
    Friend Shared Sub ReadControlFlags(ByVal chkInclusionCriterias1 As CheckBox, ByVal chkInclusionCriterias2 As CheckBox, ByVal chkInclusionCriterias3 As CheckBox, ByVal cboInclusionCondition As ComboBox, ByVal chkExclusionCriterias1 As CheckBox, ByVal chkExclusionCriterias2 As CheckBox, ByRef defaultFilter As AddInSupport.FindOption, ByRef customFilterAction As AddInSupport.CommentHandling, ByRef customFilterMemberSorting As AddInSupport.ContentFilter)
        defaultFilter = AddInSupport.FindOption.None
        If chkInclusionCriterias1.Checked Then defaultFilter = defaultFilter Or AddInSupport.FindOption.InclusionCriteriaDeclaredWithEvents
        If chkInclusionCriterias2.Checked Then defaultFilter = defaultFilter Or AddInSupport.FindOption.InclusionCriteriaExport
        If chkInclusionCriterias3.Checked Then
            Select Case cboInclusionCondition.SelectedIndex
                Case 1
                    defaultFilter = defaultFilter Or AddInSupport.FindOption.InclusionCriteriaPublicElement
                Case 0
                    defaultFilter = defaultFilter Or AddInSupport.FindOption.InclusionCriteriaPrivateElement
            End Select
        End If
        If chkExclusionCriterias1.Checked Then customFilterAction = AddInSupport.CommentHandling.CompleteApproachCustom Else customFilterAction = AddInSupport.CommentHandling.CompleteApproachDefault
        If chkExclusionCriterias2.Checked Then customFilterMemberSorting = AddInSupport.ContentFilter.SortingAlphabeticallyByCategory Else customFilterMemberSorting = AddInSupport.ContentFilter.SortingDeclarationOrder
    End Sub

    ''' <summary>
    ''' A Nothing text leaves the clipboard unchanged and still returns True. Passing True keeps the
    ''' data on the clipboard after the application exits. On a non-fatal failure, for example when
    ''' another process holds the clipboard, the user sees the localized message with the exception
    ''' text after a blank line, and False is returned.
    ''' </summary>
    Friend Shared Function CopyToClipboard(ByVal addinObject As AddInHost, ByVal clipboardText As String) As Boolean
        Dim result As Boolean = True
        If clipboardText IsNot Nothing Then
            Try
                Clipboard.SetDataObject(clipboardText, True)
            Catch ex As Exception
                Dim message As String
                result = False
                If IsFatalException(ex) Then Throw
                message = addinObject.GetString("MsgClipboardNotAvailable")
                message &= vbCrLf
                message &= vbCrLf
                message = message & "(" & ex.Message & ")"
                addinObject.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Maps the close mode to the automation save option; an unlisted mode returns the default zero
    ''' value of vsSaveChanges.
    ''' </summary>
    Friend Shared Function ToSaveChanges(ByVal mode As AddInSupport.CloseMode) As vsSaveChanges
        Dim result As vsSaveChanges
        Select Case mode
            Case AddInSupport.CloseMode.DoNotSave
                result = vsSaveChanges.vsSaveChangesNo
            Case AddInSupport.CloseMode.Save
                result = vsSaveChanges.vsSaveChangesYes
            Case AddInSupport.CloseMode.Prompt
                result = vsSaveChanges.vsSaveChangesPrompt
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Matches the whole attributes value, not only its access bits, so a value that combines an
    ''' access level with other flags such as Static returns NotSet.
    ''' </summary>
    Friend Shared Function ToAccessModifier(ByVal attributes As MemberAttributes) As AddInSupport.AccessLevel
        Select Case attributes
            Case MemberAttributes.Private
                Return AddInSupport.AccessLevel.PrivateAccess
            Case MemberAttributes.Assembly
                Return AddInSupport.AccessLevel.FriendAccess
            Case MemberAttributes.Public
                Return AddInSupport.AccessLevel.PublicAccess
            Case MemberAttributes.Family
                Return AddInSupport.AccessLevel.ProtectedAccess
            Case MemberAttributes.FamilyOrAssembly
                Return AddInSupport.AccessLevel.ProtectedFriendAccess
            Case Else
                Return AddInSupport.AccessLevel.NotSet
        End Select
    End Function

    ''' <summary>
    ''' NotSet and any other unlisted level return the default zero value of MemberAttributes.
    ''' </summary>
    Friend Shared Function ToMemberAttributes(ByVal kind As AddInSupport.AccessLevel) As MemberAttributes
        Dim result As MemberAttributes
        Select Case kind
            Case AddInSupport.AccessLevel.PrivateAccess
                result = MemberAttributes.Private
            Case AddInSupport.AccessLevel.FriendAccess
                result = MemberAttributes.Assembly
            Case AddInSupport.AccessLevel.PublicAccess
                result = MemberAttributes.Public
            Case AddInSupport.AccessLevel.ProtectedAccess
                result = MemberAttributes.Family
            Case AddInSupport.AccessLevel.ProtectedFriendAccess
                result = MemberAttributes.FamilyOrAssembly
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Reads the SDK tools folder for the running IDE version from LocalMachine registry values.
    ''' For the first two listed versions the value names an SDK root and bin is appended; for the
    ''' last two it names the tools folder directly. Any other version returns Nothing.
    ''' </summary>
    Friend Shared Function GetSdkBinPath(ByVal addinObject As AddInHost) As String
        Dim result As String = Nothing
        Dim folder As String
        Dim valueName As String
        Dim keyName As String
        Select Case addinObject.Ide.Version
            Case PageKindRequest.VS2005
                keyName = "SOFTWARE\Microsoft\.NETFramework"
                valueName = "sdkInstallRootv2.0"
                folder = RegistryHelper.ReadStringValue(addinObject, RegistryHive.LocalMachine, keyName, valueName, "")
                result = Path.Combine(folder, "bin")
            Case PageKindRequest.VS2008
                keyName = "SOFTWARE\Microsoft\Microsoft SDKs\Windows\v6.0A"
                valueName = "InstallationFolder"
                folder = RegistryHelper.ReadStringValue(addinObject, RegistryHive.LocalMachine, keyName, valueName, "")
                result = Path.Combine(folder, "bin")
            Case PageKindRequest.VS2010
                keyName = "SOFTWARE\Microsoft\Microsoft SDKs\Windows\v7.0A\WinSDK-NetFx40Tools"
                valueName = "InstallationFolder"
                folder = RegistryHelper.ReadStringValue(addinObject, RegistryHive.LocalMachine, keyName, valueName, "")
                result = folder
            Case PageKindRequest.VS2012
                keyName = "SOFTWARE\Microsoft\Microsoft SDKs\Windows\v8.0A\WinSDK-NetFx40Tools"
                valueName = "InstallationFolder"
                folder = RegistryHelper.ReadStringValue(addinObject, RegistryHive.LocalMachine, keyName, valueName, "")
                result = folder
        End Select
        Return result
    End Function

    Friend Shared Function GetIldasmPath(ByVal addinObject As AddInHost) As String
        Dim sdkFolder As String = GetSdkBinPath(addinObject)

        ' In VB a Nothing string compares equal to "", so an unlisted IDE version, for which
        ' GetSdkBinPath returns Nothing, also throws here.
        If sdkFolder = "" Then Throw New ApplicationException("Couldn't get SDK folder")

        Dim ildasmPath As String = Path.Combine(sdkFolder, "ildasm.exe")
        ' A missing executable gives an empty string rather than an exception, so callers must
        ' check for empty before starting it.
        If Not FileHelper.FileExists(addinObject, ildasmPath, Definitions.FileOptions.Internal) Then ildasmPath = ""
        Return ildasmPath
    End Function

    Friend Shared Function GetEmbeddedResource(ByVal addinObject As AddInHost, ByVal defaultNamespace As String, ByVal fileName As String, ByVal errorPolicy As Definitions.ErrorPolicy) As Stream
        Dim result As Stream
        Dim resource As String
        ' Manifest resource names join the default namespace and the file name with a dot;
        ' example: namespace "Root" and file "a.xml" look up "Root.a.xml", while an empty
        ' namespace uses the file name alone.
        If defaultNamespace = "" Then
            resource = fileName
        Else
            resource = defaultNamespace & "." & fileName
        End If
        result = addinObject.Assembly.GetManifestResourceStream(resource)
        ' A missing resource returns Nothing under every policy; only the ShowMessage policy also
        ' tells the user.
        If result Is Nothing AndAlso errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
            addinObject.ShowMessage("The assembly has not embedded the resource file '" & fileName & "'.", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
        Return result
    End Function

End Class
