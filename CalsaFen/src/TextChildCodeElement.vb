' Holds one child-code-element rule (a code element kind, an access-level mask, a context mask, a
' name and a sorting criterion) and converts it both to XML attributes and to a five-column
' display row. ReadXml parses a ChildCodeElement node using StrToKind and fixed sort strings.
' WriteXml emits the same attributes using KindToName, so the two string tables must stay in step
' for a setting to survive a round trip. GetDisplayableSettings turns the stored values into
' localized text with the shared helpers GetKindDisplayName and GetContextDescription, which use
' the constructor's language flags to choose keywords. Matches compares only kind, access and
' context, while Equals also compares name and sorting criterion.
Imports System.Xml

<CategoryNames(New String() {"TextChildCodeElementKind", "TextChildCodeElementAccess", "TextChildCodeElementContext", "TextChildCodeElementSortingCriteria", "TextCodeRegion"})> _
Friend Class TextChildCodeElement
    Implements IItemProvider

    ''' <summary>
    ''' Serialized names of code element kinds, written to the Kind attribute by KindToName and
    ''' parsed back by StrToKind. Changing one of these strings means settings saved with the old
    ''' text no longer match any case and load as None.
    ''' </summary>
    Private Const Enum_Namespace As String = "Namespace"
    Private Const Enum_Class As String = "Class"
    Private Const Enum_Enum As String = "Enum"
    Private Const Enum_Struct As String = "Struct"
    Private Const Enum_Interface As String = "Interface"
    Private Const Enum_Delegate As String = "Delegate"
    Private Const Enum_Module As String = "Module"
    Private Const Enum_Event As String = "Event"
    Private Const Enum_Property As String = "Property"
    Private Const Enum_Indexer As String = "Indexer"
    Private Const Enum_Method As String = "Method"
    Private Const Enum_Constructor As String = "Constructor"
    Private Const Enum_Destructor As String = "Destructor"
    Private Const Enum_Operator As String = "Operator"
    Private Const Enum_Constant As String = "Constant"
    Private Const Enum_Field As String = "Field"
    Private Const Enum_PropertyGet As String = "PropertyGet"
    Private Const Enum_PropertySet As String = "PropertySet"
    Private Const Enum_EventAdd As String = "EventAdd"
    Private Const Enum_EventRemove As String = "EventRemove"
    Private Const Enum_EventRaiseEvent As String = "EventRaiseEvent"
    Private Const Enum_StaticConstructor As String = "StaticConstructor"
    Private Const Enum_ConversionOperator As String = "ConversionOperator"
    Private Const Enum_DefaultProperty As String = "DefaultProperty"

    ''' <summary>
    ''' Element and attribute names of the serialized form: a saved rule is one ChildCodeElement
    ''' element carrying Kind, Accesses, Contexts, Name and SortingCriteria attributes.
    ''' </summary>
    Private Const XmlNode_ChildCodeElement As String = "ChildCodeElement"
    Private Const XmlAttribute_Kind As String = "Kind"
    Private Const XmlAttribute_Accesses As String = "Accesses"
    Private Const XmlAttribute_Contexts As String = "Contexts"
    Private Const XmlAttribute_Name As String = "Name"
    Private Const XmlAttribute_SortingCriteria As String = "SortingCriteria"
    ''' <summary>
    ''' These three are values of the SortingCriteria attribute, not attribute names. This one
    ''' shares its text with XmlAttribute_Name but is compared against the attribute's content.
    ''' </summary>
    Private Const XmlAttribute_Name_Value As String = "Name"
    Private Const XmlAttribute_TypeRef_Value As String = "TypeRef"
    Private Const XmlAttribute_ExistingOrder_Value As String = "ExistingOrder"

    ''' <summary>
    ''' Host used for resource string lookups in the display code and passed on to the shared
    ''' helpers.
    ''' </summary>
    Private _addIn As AddInHost
    ''' <summary>
    ''' Language flags handed to the shared display helpers so keywords and labels follow the target
    ''' language; they are fixed at construction.
    ''' </summary>
    Private _language As ExecutionFlags
    ''' <summary>
    ''' Kind of code element the rule applies to. It drives the Kind column label, the glyph
    ''' returned as Level and the Kind attribute text.
    ''' </summary>
    Private _kind As AddInSupport.CodeElementKind
    ''' <summary>
    ''' Flag mask of access levels. NoModifier is shown as a single 'any' label, and other values
    ''' are split into one label per set flag.
    ''' </summary>
    Private _accesses As AddInSupport.AccessLevel
    ''' <summary>
    ''' Flag mask of child contexts, stored as a Long number in XML. Only the exact value ccfAny is
    ''' displayed as a single 'any' label.
    ''' </summary>
    Private _context As AddInSupport.ChildContextKind
    ''' <summary>
    ''' Shown quoted in the last display column and written to the Name attribute; it takes part in
    ''' Equals but not in Matches.
    ''' </summary>
    Private _name As String
    ''' <summary>
    ''' Only three criteria are named in XML and in the display; ReadXml restores sort by name for
    ''' any text it does not recognize.
    ''' </summary>
    Private _sortingCriteria As AddInSupport.SortingCriteria
    ''' <summary>
    ''' Ordering position exposed through Index. It is not written to XML and not compared by Equals
    ''' or Matches.
    ''' </summary>
    Private _order As Integer

    ''' <summary>
    ''' Only the host and language are set here; the other fields keep their type defaults (Nothing
    ''' for the name) until assigned or read from XML.
    ''' </summary>
    Friend Sub New(ByVal addIn As AddInHost, ByVal language As ExecutionFlags)
        _addIn = addIn
        _language = language
    End Sub

#Region "Settings"
    Friend Property Kind() As AddInSupport.CodeElementKind
        Get
            Return _kind
        End Get
        Set(ByVal value As AddInSupport.CodeElementKind)
            _kind = value
        End Set
    End Property

    Friend Property Accesses() As AddInSupport.AccessLevel
        Get
            Return _accesses
        End Get
        Set(ByVal value As AddInSupport.AccessLevel)
            _accesses = value
        End Set
    End Property

    Friend Property Contexts() As AddInSupport.ChildContextKind
        Get
            Return _context
        End Get
        Set(ByVal value As AddInSupport.ChildContextKind)
            _context = value
        End Set
    End Property

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Friend Property SortingCriteria() As AddInSupport.SortingCriteria
        Get
            Return _sortingCriteria
        End Get
        Set(ByVal value As AddInSupport.SortingCriteria)
            _sortingCriteria = value
        End Set
    End Property

    Friend Property Index() As Integer
        Get
            Return _order
        End Get
        Set(ByVal value As Integer)
            _order = value
        End Set
    End Property
#End Region

#Region "Initialization to and from Xml"
    ''' <summary>
    ''' The import level is the glyph of the current kind converted to Integer. Kinds that share a
    ''' glyph, such as Method, Constructor and all the accessors, therefore report the same level.
    ''' </summary>
    Private ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return CInt(GetKindGlyph(_addIn, Me.Kind))
        End Get
    End Property

    ''' <summary>
    ''' ReadValue's third argument is taken as the fallback for a missing attribute. A missing Kind
    ''' goes through StrToKind as empty text, Accesses and Contexts fall back to 1, and Name falls
    ''' back to an empty string. Any SortingCriteria text other than TypeRef or ExistingOrder
    ''' selects sort by name.
    ''' </summary>
    Private Sub ReadXml(ByVal node As XmlNode) Implements IExportable.ReadNode
        ' Read the settings from the Xml node and assign them to the member data
        Dim accessValue As Integer
        ' Contexts is read as Long, matching the CLng write in WriteXml, so the whole mask is kept
        ' before it is cast back to ChildContextKind.
        Dim contextValue As Long
        Dim kindText As String = OptionsPageBase.ReadValue(node, XmlAttribute_Kind, "")
        ' Unknown text, including an empty or missing Kind, becomes None through StrToKind.
        Me.Kind = StrToKind(kindText)
        ' Accesses is read as Integer, the same width WriteXml uses with CInt.
        accessValue = OptionsPageBase.ReadValue(node, XmlAttribute_Accesses, 1)
        Me.Accesses = CType(accessValue, AddInSupport.AccessLevel)
        contextValue = OptionsPageBase.ReadValue(node, XmlAttribute_Contexts, 1L)
        Me.Contexts = CType(contextValue, AddInSupport.ChildContextKind)
        Me.Name = OptionsPageBase.ReadValue(node, XmlAttribute_Name, "")
        Dim sortText As String = OptionsPageBase.ReadValue(node, XmlAttribute_SortingCriteria, "")
        ' The default branch covers both the literal Name value and a missing attribute. Example:
        ' SortingCriteria="ExistingOrder" selects SortByExistingOrder, while
        ' SortingCriteria="Alpha" or no attribute at all selects sort by name.
        Select Case sortText
            Case XmlAttribute_TypeRef_Value
                Me.SortingCriteria = AddInSupport.SortingCriteria.SortByTypeRef
            Case XmlAttribute_ExistingOrder_Value
                Me.SortingCriteria = AddInSupport.SortingCriteria.SortByExistingOrder
            Case Else
                Me.SortingCriteria = AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
        End Select
    End Sub

    ''' <summary>
    ''' Writes one ChildCodeElement element whose attributes come in the order Kind, Accesses,
    ''' Contexts, Name, SortingCriteria. The element is opened and closed within this call.
    ''' </summary>
    Private Sub WriteXml(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        ' Read the settings from member data and add them as attributes in the Xml node
        writer.WriteStartElement(XmlNode_ChildCodeElement)
        Dim kindText As String
        Dim sort As String
        ' KindToName returns an empty string for a kind it has no case for, and that empty Kind
        ' attribute reads back as None.
        kindText = KindToName(Me.Kind)
        OptionsPageBase.WriteValue(writer, XmlAttribute_Kind, kindText)
        ' Both masks are written as plain numbers, Accesses as Integer and Contexts as Long, the
        ' same widths ReadXml reads them with.
        OptionsPageBase.WriteValue(writer, XmlAttribute_Accesses, CInt(Me.Accesses))
        OptionsPageBase.WriteValue(writer, XmlAttribute_Contexts, CLng(Me.Contexts))
        OptionsPageBase.WriteValue(writer, XmlAttribute_Name, Me.Name)
        ' This mapping mirrors ReadXml's: sort by name is written as Name and SortByExistingOrder
        ' as ExistingOrder, and every other criterion is written as TypeRef. Example:
        ' SortByExistingOrder is stored as ExistingOrder and restored unchanged, while any
        ' unlisted criterion comes back as SortByTypeRef.
        Select Case Me.SortingCriteria
            Case AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                sort = XmlAttribute_Name_Value
            Case AddInSupport.SortingCriteria.SortByExistingOrder
                sort = XmlAttribute_ExistingOrder_Value
            Case Else
                sort = XmlAttribute_TypeRef_Value
        End Select
        OptionsPageBase.WriteValue(writer, XmlAttribute_SortingCriteria, sort)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Matching ignores Name and SortingCriteria, so two rules with the same kind, access mask and
    ''' context mask match even if their names or sort orders differ. The argument must be a
    ''' TextChildCodeElement, since CType raises InvalidCastException for any other type.
    ''' </summary>
    Private Function AreEquals(ByVal element As IExportable) As Boolean Implements IExportable.Matches
        Dim c As Boolean = False
        Dim e As TextChildCodeElement
        e = CType(element, TextChildCodeElement)
        If e.Kind = Me.Kind AndAlso e.Accesses = Me.Accesses AndAlso e.Contexts = Me.Contexts Then
            c = True
        End If
        Return c
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Builds the row shown for this rule, in column order kind, accesses, contexts, sorting
    ''' criterion, name. Every entry is a string except the sorting entry for a criterion outside
    ''' the three known ones.
    ''' </summary>
    Private Function GetDisplayableSettings() As Object() Implements IItemProvider.GetColumnValues
        Dim kindText As String = ""
        Dim nameText As String
        Dim accessText As String = ""
        Dim contextKind As AddInSupport.ChildContextKind
        Dim contextText As String = ""

        ' Kind
        kindText = GetKindDisplayName(_addIn, Me.Kind, _language)

        ' Accesses
        If Me.Accesses = AddInSupport.AccessLevel.NoModifier Then
            ' A NoModifier mask is shown as the single 'any' label rather than as an empty list of
            ' flags.
            accessText = _addIn.GetString("TextChildCodeElementAccessAny")
        Else
            ' Each mask is paired with the label of its access level, and labels are appended in
            ' this order: public, friend, private, protected, protected friend. Example: Accesses
            ' = 20 (16 + 4) yields the public label followed by the private one.
            accessText = LanguageSyntax.AppendWhenFlagSet(accessText, CInt(Me.Accesses), AddInSupport.AccessLevel.PublicAccess, LanguageSyntax.GetAccessModifier(AddInSupport.AccessLevel.PublicAccess, _language))
            accessText = LanguageSyntax.AppendWhenFlagSet(accessText, CInt(Me.Accesses), AddInSupport.AccessLevel.FriendAccess, LanguageSyntax.GetAccessModifier(AddInSupport.AccessLevel.FriendAccess, _language))
            accessText = LanguageSyntax.AppendWhenFlagSet(accessText, CInt(Me.Accesses), AddInSupport.AccessLevel.PrivateAccess, LanguageSyntax.GetAccessModifier(AddInSupport.AccessLevel.PrivateAccess, _language))
            accessText = LanguageSyntax.AppendWhenFlagSet(accessText, CInt(Me.Accesses), AddInSupport.AccessLevel.ProtectedAccess, LanguageSyntax.GetAccessModifier(AddInSupport.AccessLevel.ProtectedAccess, _language))
            accessText = LanguageSyntax.AppendWhenFlagSet(accessText, CInt(Me.Accesses), AddInSupport.AccessLevel.ProtectedFriendAccess, LanguageSyntax.GetAccessModifier(AddInSupport.AccessLevel.ProtectedFriendAccess, _language))
        End If

        ' Context
        If Me.Contexts = AddInSupport.ChildContextKind.ccfAny Then
            ' This branch is taken only when the mask equals ccfAny exactly; a mask combining
            ' ccfAny with other flags goes through the loop below.
            contextText = _addIn.GetString("TextChildCodeElementContextAny")
        Else
            ' Every member of ChildContextKind is tested against the mask, and the description of
            ' each matching flag is added. Enum.GetValues returns members in ascending value
            ' order, so the labels appear in that order.
            For Each contextKind In System.Enum.GetValues(GetType(AddInSupport.ChildContextKind))
                contextText = LanguageSyntax.AppendWhenFlagSet(contextText, CLng(Me.Contexts), CLng(contextKind), GetContextDescription(_addIn, contextKind, _language))
            Next
        End If

        ' Name
        If Me.Name = "" Then
            ' Me.Name = "" is also true when Name is Nothing, because VB string comparison treats
            ' Nothing as empty, so an unset name shows as a blank cell.
            nameText = ""
        Else
            ' Example: the name Init appears as "Init", with the quote characters included in the
            ' cell text.
            nameText = """" & Me.Name & """"
        End If

        ' Sorting criteria
        Dim sortingText As String
        ' A criterion other than these three leaves sortingText as Nothing, and that Nothing is placed in
        ' the returned array.
        Select Case Me.SortingCriteria
            ' Sort by name is also ReadXml's fallback, so rules loaded without a SortingCriteria
            ' attribute show this label.
            Case AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                sortingText = _addIn.GetString("TextChildCodeElementSortByName")
            ' A criterion not listed here shows Nothing. After WriteXml and ReadXml it comes back
            ' as SortByTypeRef and then shows this label.
            Case AddInSupport.SortingCriteria.SortByTypeRef
                sortingText = _addIn.GetString("TextChildCodeElementSortByTypeRef")
            Case AddInSupport.SortingCriteria.SortByExistingOrder
                sortingText = _addIn.GetString("TextChildCodeElementSortByExistingOrder")
        End Select

        ' Return an array containing the codeElements settings
        Dim settings(4) As Object
        ' The index positions fix the column order, with sorting before name, so reordering these
        ' assignments changes which value lands in which column.
        settings(0) = kindText
        settings(1) = accessText
        settings(2) = contextText
        settings(3) = sortingText
        settings(4) = nameText
        Return settings
    End Function
#End Region

    ''' <summary>
    ''' Parses the Kind attribute text by exact match against the constants above; any text not
    ''' listed, including an empty string, returns None.
    ''' </summary>
    Private Function StrToKind(ByVal kindName As String) As AddInSupport.CodeElementKind
        Dim c As AddInSupport.CodeElementKind
        c = AddInSupport.CodeElementKind.None
        Select Case kindName
            Case Enum_Namespace
                c = AddInSupport.CodeElementKind.Namespace
            Case Enum_Class
                c = AddInSupport.CodeElementKind.Class
            Case Enum_Enum
                c = AddInSupport.CodeElementKind.Enum
            Case Enum_Struct
                c = AddInSupport.CodeElementKind.Structure
            Case Enum_Interface
                c = AddInSupport.CodeElementKind.Interface
            Case Enum_Delegate
                c = AddInSupport.CodeElementKind.Delegate
            Case Enum_Module
                c = AddInSupport.CodeElementKind.Module
            Case Enum_Event
                c = AddInSupport.CodeElementKind.Event
            Case Enum_Property
                c = AddInSupport.CodeElementKind.Property
            Case Enum_Indexer
                c = AddInSupport.CodeElementKind.Indexer
            Case Enum_Method
                c = AddInSupport.CodeElementKind.Method
            Case Enum_Constructor
                c = AddInSupport.CodeElementKind.Constructor
            Case Enum_Destructor
                c = AddInSupport.CodeElementKind.Destructor
            Case Enum_Operator
                c = AddInSupport.CodeElementKind.Operator
            Case Enum_Constant
                c = AddInSupport.CodeElementKind.Constant
            Case Enum_Field
                c = AddInSupport.CodeElementKind.Field
            Case Enum_PropertyGet
                ' Accessor names map to differently named members, PropertyGet to PropertyGetter
                ' and EventAdd to TextEventAdd, so the stored text need not equal the enum member
                ' name.
                c = AddInSupport.CodeElementKind.PropertyGetter
            Case Enum_PropertySet
                c = AddInSupport.CodeElementKind.PropertySetter
            Case Enum_EventAdd
                c = AddInSupport.CodeElementKind.TextEventAdd
            Case Enum_EventRemove
                c = AddInSupport.CodeElementKind.TextEventRemove
            Case Enum_EventRaiseEvent
                c = AddInSupport.CodeElementKind.TextEventRaiseEvent
            Case Enum_StaticConstructor
                c = AddInSupport.CodeElementKind.StaticConstructor
            Case Enum_ConversionOperator
                c = AddInSupport.CodeElementKind.ConversionOperator
            Case Enum_DefaultProperty
                c = AddInSupport.CodeElementKind.DefaultProperty
        End Select
        Return c
    End Function

    ''' <summary>
    ''' Factory for a blank rule: only addIn and language are passed on, and the node is not read
    ''' here. The returned object's kind, masks, name and criterion are filled only when ReadXml
    ''' runs on it.
    ''' </summary>
    Friend Shared Function CreateChild(ByVal addIn As AddInHost, ByVal language As ExecutionFlags, ByVal node As XmlNode) As IExportable
        Return New TextChildCodeElement(addIn, language)
    End Function

    ''' <summary>
    ''' Reverse of StrToKind, used when writing. A kind with no case here returns an empty string,
    ''' which StrToKind turns into None on the next read.
    ''' </summary>
    Friend Shared Function KindToName(ByVal elementKind As AddInSupport.CodeElementKind) As String
        Dim s As String = ""
        Select Case elementKind
            Case AddInSupport.CodeElementKind.Namespace
                s = Enum_Namespace
            Case AddInSupport.CodeElementKind.Class
                s = Enum_Class
            Case AddInSupport.CodeElementKind.Enum
                s = Enum_Enum
            Case AddInSupport.CodeElementKind.Structure
                s = Enum_Struct
            Case AddInSupport.CodeElementKind.Interface
                s = Enum_Interface
            Case AddInSupport.CodeElementKind.Delegate
                s = Enum_Delegate
            Case AddInSupport.CodeElementKind.Module
                s = Enum_Module
            Case AddInSupport.CodeElementKind.Event
                s = Enum_Event
            Case AddInSupport.CodeElementKind.Property
                s = Enum_Property
            Case AddInSupport.CodeElementKind.Indexer
                s = Enum_Indexer
            Case AddInSupport.CodeElementKind.Method
                s = Enum_Method
            Case AddInSupport.CodeElementKind.Constructor
                s = Enum_Constructor
            Case AddInSupport.CodeElementKind.Destructor
                s = Enum_Destructor
            Case AddInSupport.CodeElementKind.Operator
                s = Enum_Operator
            Case AddInSupport.CodeElementKind.Constant
                s = Enum_Constant
            Case AddInSupport.CodeElementKind.Field
                s = Enum_Field
            Case AddInSupport.CodeElementKind.PropertyGetter
                s = Enum_PropertyGet
            Case AddInSupport.CodeElementKind.PropertySetter
                s = Enum_PropertySet
            Case AddInSupport.CodeElementKind.TextEventAdd
                s = Enum_EventAdd
            Case AddInSupport.CodeElementKind.TextEventRemove
                s = Enum_EventRemove
            Case AddInSupport.CodeElementKind.TextEventRaiseEvent
                s = Enum_EventRaiseEvent
            Case AddInSupport.CodeElementKind.StaticConstructor
                s = Enum_StaticConstructor
            Case AddInSupport.CodeElementKind.ConversionOperator
                s = Enum_ConversionOperator
        End Select
        Return s
    End Function

    ' The resources are language dependant
    Friend Shared Function GetKindDisplayName(ByVal addIn As AddInHost, ByVal elementKind As AddInSupport.CodeElementKind, ByVal language As ExecutionFlags) As String
        ' Looks up a localized label for the kind. The accessor kinds instead use the keyword
        ' DeclarationKeyword gives for the language and member role, and a kind with no case, such
        ' as None, yields an empty string.
        Dim s As String = ""
        Select Case elementKind
            Case AddInSupport.CodeElementKind.Namespace
                s = addIn.GetString("TextCodeElementKindNamespace")
            Case AddInSupport.CodeElementKind.Class
                s = addIn.GetString("TextCodeElementKindClass")
            Case AddInSupport.CodeElementKind.Enum
                s = addIn.GetString("TextCodeElementKindEnum")
            Case AddInSupport.CodeElementKind.Structure
                s = addIn.GetString("TextCodeElementKindStruct")
            Case AddInSupport.CodeElementKind.Interface
                s = addIn.GetString("TextCodeElementKindInterface")
            Case AddInSupport.CodeElementKind.Delegate
                s = addIn.GetString("TextCodeElementKindDelegate")
            Case AddInSupport.CodeElementKind.Module
                s = addIn.GetString("TextCodeElementKindModule")
            Case AddInSupport.CodeElementKind.Event
                s = addIn.GetString("TextCodeElementKindEvent")
            Case AddInSupport.CodeElementKind.Property
                s = addIn.GetString("TextCodeElementKindProperty")
            Case AddInSupport.CodeElementKind.Indexer
                ' Indexer has two labels: the indexer resource when the language flags are C#, and
                ' the default-property resource for any other language.
                s = addIn.GetString(If(LanguageSyntax.IsCSharpLanguage(language), "TextCodeElementKindIndexer", "TextCodeElementKindDefaultProperty"))
            Case AddInSupport.CodeElementKind.Method
                s = addIn.GetString("TextCodeElementKindMethod")
            Case AddInSupport.CodeElementKind.Constructor
                s = addIn.GetString("TextConstructorKind")
            Case AddInSupport.CodeElementKind.Destructor
                s = addIn.GetString("TextDestructorKind")
            Case AddInSupport.CodeElementKind.Operator
                s = addIn.GetString("TextOperatorKind")
            Case AddInSupport.CodeElementKind.Constant
                s = addIn.GetString("TextCodeElementKindConstant")
            Case AddInSupport.CodeElementKind.Field
                s = addIn.GetString("TextCodeElementKindField")
            Case AddInSupport.CodeElementKind.StaticConstructor
                s = addIn.GetString("TextCodeElementKindStaticConstructor")
            Case AddInSupport.CodeElementKind.ConversionOperator
                s = addIn.GetString("TextCodeElementKindConversionOperator")
            Case AddInSupport.CodeElementKind.PropertyGetter
                ' Accessor labels are source keywords rather than resource strings, so they change
                ' with the language flags passed in.
                s = LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.PropertyGet)
            Case AddInSupport.CodeElementKind.PropertySetter
                s = LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.PropertySet)
            Case AddInSupport.CodeElementKind.TextEventAdd
                s = LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.EventAdd)
            Case AddInSupport.CodeElementKind.TextEventRemove
                s = LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.EventRemove)
            Case AddInSupport.CodeElementKind.TextEventRaiseEvent
                s = LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.EventRaise)
        End Select
        ' An empty result for an unhandled kind leaves the Kind column blank in
        ' GetDisplayableSettings.
        Return s
    End Function

    ''' <summary>
    ''' Maps a kind to an icon kind; unlisted kinds return None. Indexer uses the Property glyph,
    ''' and Constructor and Destructor use the Method glyph. The result also serves as the rule's
    ''' Level.
    ''' </summary>
    Friend Shared Function GetKindGlyph(ByVal addIn As AddInHost, ByVal elementKind As AddInSupport.CodeElementKind) As AddInSupport.GlyphKind
        Dim c As AddInSupport.GlyphKind = AddInSupport.GlyphKind.None
        Select Case elementKind
            Case AddInSupport.CodeElementKind.Namespace
                c = AddInSupport.GlyphKind.Namespace
            Case AddInSupport.CodeElementKind.Class
                c = AddInSupport.GlyphKind.Class
            Case AddInSupport.CodeElementKind.Enum
                c = AddInSupport.GlyphKind.Enum
            Case AddInSupport.CodeElementKind.Structure
                c = AddInSupport.GlyphKind.Structure
            Case AddInSupport.CodeElementKind.Interface
                c = AddInSupport.GlyphKind.Interface
            Case AddInSupport.CodeElementKind.Delegate
                c = AddInSupport.GlyphKind.Delegate
            Case AddInSupport.CodeElementKind.Module
                c = AddInSupport.GlyphKind.Module
            Case AddInSupport.CodeElementKind.Event
                c = AddInSupport.GlyphKind.Event
            Case AddInSupport.CodeElementKind.Property
                c = AddInSupport.GlyphKind.Property
            Case AddInSupport.CodeElementKind.Indexer
                c = AddInSupport.GlyphKind.Property
            Case AddInSupport.CodeElementKind.Method
                c = AddInSupport.GlyphKind.Method
            Case AddInSupport.CodeElementKind.Constructor
                c = AddInSupport.GlyphKind.Method
            Case AddInSupport.CodeElementKind.Destructor
                c = AddInSupport.GlyphKind.Method
            Case AddInSupport.CodeElementKind.Operator
                c = AddInSupport.GlyphKind.Operator
            Case AddInSupport.CodeElementKind.Constant
                c = AddInSupport.GlyphKind.Constant
            Case AddInSupport.CodeElementKind.Field
                c = AddInSupport.GlyphKind.Field
            ' Property and event accessors all share the method glyph, so Level does not
            ' distinguish them from ordinary methods.
            Case AddInSupport.CodeElementKind.PropertyGetter, AddInSupport.CodeElementKind.PropertySetter
                c = AddInSupport.GlyphKind.Method
            Case AddInSupport.CodeElementKind.TextEventAdd, AddInSupport.CodeElementKind.TextEventRemove, AddInSupport.CodeElementKind.TextEventRaiseEvent
                c = AddInSupport.GlyphKind.Method
        End Select
        Return c
    End Function

    ' The resources are language dependant
    Friend Shared Function GetContextDescription(ByVal addIn As AddInHost, ByVal context As AddInSupport.ChildContextKind, ByVal language As ExecutionFlags) As String
        ' Builds the label of one context flag, starting from the enum member's name. A context
        ' with no case, or a return-type context under language flags other than Option4 and
        ' Option2, therefore shows that raw name. Most flags come in pairs that fill the same With
        ' and Without templates with a language keyword.
        Dim s As String = context.ToString()
        Select Case context
            Case AddInSupport.ChildContextKind.ccfNone
                ' ccfNone yields an empty string rather than its enum name.
                s = ""
            Case AddInSupport.ChildContextKind.ccfAny
                ' ccfAny reuses the same 'any' resource key as the access column.
                s = addIn.GetString("TextChildCodeElementAccessAny")
            Case AddInSupport.ChildContextKind.ccfShared
                ' The keyword is passed as the template's single argument; the paired Not flag
                ' passes the same keyword to the Without template.
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetStaticModifier(language, Definitions.CasingMode.Normal)})
            Case AddInSupport.ChildContextKind.ccfNotShared
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetStaticModifier(language, Definitions.CasingMode.Normal)})
            Case AddInSupport.ChildContextKind.ccfReadOnly
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetReadOnlyModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotReadOnly
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetReadOnlyModifier(language)})
            Case AddInSupport.ChildContextKind.ccfVolatile
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetVolatileModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotVolatile
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetVolatileModifier(language)})
            Case AddInSupport.ChildContextKind.ccfWithEvents
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetWithEventsKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfNotWithEvents
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetWithEventsKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfDeclare
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetDeclareKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfNotDeclare
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetDeclareKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfPropertyWithOnlyGet
                ' Property accessor contexts pass the Get and Set keywords as arguments; the
                ' get-and-set template takes both, Get first.
                s = addIn.GetString("TextChildCodeElementContextPropertyWithOnlyMember", New String() {LanguageSyntax.GetKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfPropertyWithOnlySet
                s = addIn.GetString("TextChildCodeElementContextPropertyWithOnlyMember", New String() {LanguageSyntax.SetKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfPropertyWithGetAndSet
                s = addIn.GetString("TextChildCodeElementContextPropertyWithGetAndSetMembers", New String() {LanguageSyntax.GetKeyword(language), LanguageSyntax.SetKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfAutoProperty
                s = addIn.GetString("TextChildCodeElementContextAutoProperty")
            Case AddInSupport.ChildContextKind.ccfNotAutoProperty
                s = addIn.GetString("TextChildCodeElementContextNotAutoProperty")
            Case AddInSupport.ChildContextKind.ccfMethodWithReturnType
                ' Only Option4 and Option2 have a case here; under other flags s keeps the enum
                ' name set above. Option4 uses the plain resource, while Option2 appends the
                ' function declaration keyword in parentheses.
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.GetString("TextChildCodeElementContextWithReturnValue")
                    Case ExecutionFlags.Option2
                        s = addIn.GetString("TextChildCodeElementContextWithReturnValue") & " (" & LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.Function) & ")"
                End Select
            Case AddInSupport.ChildContextKind.ccfMethodWithoutReturnType
                Select Case language
                    Case ExecutionFlags.Option4
                        ' Option4 appends the literal (void) in parentheses. Option2 appends, also
                        ' in parentheses, the keyword DeclarationKeyword gives for MemberRole.Sub.
                        s = addIn.GetString("TextChildCodeElementContextWithoutReturnValue") & " (void)"
                    Case ExecutionFlags.Option2
                        s = addIn.GetString("TextChildCodeElementContextWithoutReturnValue") & " (" & LanguageSyntax.DeclarationKeyword(language, AddInSupport.DeclarationKind.Method, AddInSupport.MemberRole.Sub) & ")"
                End Select
            Case AddInSupport.ChildContextKind.ccfShadows
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.ShadowingKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfNotShadows
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.ShadowingKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfEventHandler
                s = addIn.GetString("TextChildCodeElementContextEventHandler")
            Case AddInSupport.ChildContextKind.ccfNotEventHandler
                s = addIn.GetString("TextChildCodeElementContextNotEventHandler")
            Case AddInSupport.ChildContextKind.ccfGeneric
                s = addIn.GetString("TextChildCodeElementContextGeneric")
            Case AddInSupport.ChildContextKind.ccfNotGeneric
                s = addIn.GetString("TextChildCodeElementContextNotGeneric")
            Case AddInSupport.ChildContextKind.ccfOverloaded
                ' Option4 has its own overloaded and not-overloaded resources; every other
                ' language value falls to the modifier template with the overloads keyword.
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.GetString("TextChildCodeElementContextOverloaded")
                    Case Else
                        s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetOverloadsModifier(language)})
                End Select
            Case AddInSupport.ChildContextKind.ccfNotOverloaded
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.GetString("TextChildCodeElementContextNotOverloaded")
                    Case Else
                        s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetOverloadsModifier(language)})
                End Select
            Case AddInSupport.ChildContextKind.ccfExtern
                ' Extern contexts name an attribute rather than a keyword. Type.Name gives the
                ' class name DllImportAttribute, which fills the attribute template.
                s = addIn.GetString("TextChildCodeElementContextWithAttribute", New String() {GetType(System.Runtime.InteropServices.DllImportAttribute).Name})
            Case AddInSupport.ChildContextKind.ccfNotExtern
                s = addIn.GetString("TextChildCodeElementContextWithoutAttribute", New String() {GetType(System.Runtime.InteropServices.DllImportAttribute).Name})
            Case AddInSupport.ChildContextKind.ccfDefault
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetDefaultKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfNotDefault
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetDefaultKeyword(language)})
            Case AddInSupport.ChildContextKind.ccfPartial
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetPartialModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotPartial
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetPartialModifier(language)})
            Case AddInSupport.ChildContextKind.ccfAbstractClass
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.AbstractClassModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotAbstractClass
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.AbstractClassModifier(language)})
            Case AddInSupport.ChildContextKind.ccfSealed
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.SealedModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotSealed
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.SealedModifier(language)})
            Case AddInSupport.ChildContextKind.ccfAbstract
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.AbstractModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotAbstract
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.AbstractModifier(language)})
            Case AddInSupport.ChildContextKind.ccfVirtual
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.VirtualModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotVirtual
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.VirtualModifier(language)})
            Case AddInSupport.ChildContextKind.ccfOverride
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.OverrideModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotOverride
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.OverrideModifier(language)})
            Case AddInSupport.ChildContextKind.ccfFinal
                s = addIn.GetString("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.FinalModifier(language)})
            Case AddInSupport.ChildContextKind.ccfNotFinal
                s = addIn.GetString("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.FinalModifier(language)})
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Full equality compares all five settings, unlike Matches, which ignores Name and
    ''' SortingCriteria; Index is not compared. A Nothing argument or one of another type returns
    ''' False through TryCast.
    ''' </summary>
    Public Overrides Function Equals(ByVal element As Object) As Boolean
        Dim c As Boolean = False
        Dim e As TextChildCodeElement
        e = TryCast(element, TextChildCodeElement)
        ' Names are compared with the VB = operator, so a Nothing name and an empty name count as
        ' equal.
        If e IsNot Nothing AndAlso e.Kind = Me.Kind AndAlso e.Accesses = Me.Accesses AndAlso _
            e.Contexts = Me.Contexts AndAlso e.Name = Me.Name AndAlso _
            e.SortingCriteria = Me.SortingCriteria Then
            c = True
        End If
        Return c
    End Function

    ''' <summary>
    ''' Debug text with one line per setting, each ended by vbCrLf; the Name value appears under the
    ''' label CodeRegionName.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String

        ' s starts as Nothing, which the & operator treats as an empty string, so the first line
        ' needs no initialization.
        s = s & "Kind: " & Me.Kind.ToString & vbCrLf
        s = s & "Accesses: " & Me.Accesses.ToString & vbCrLf
        s = s & "Context: " & Me.Contexts.ToString & vbCrLf
        s = s & "CodeRegionName: " & Me.Name.ToString & vbCrLf
        s = s & "SortingCriteria: " & Me.SortingCriteria.ToString & vbCrLf
        Return s
    End Function
End Class
