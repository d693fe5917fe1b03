Imports System.Xml

''' <summary>
''' Describes one member-ordering rule: which members it selects by kind, access, context and name,
''' and how they are sorted. The five categories listed here match the array from
''' GetDisplayableSettings item for item: kind, access, context, sorting, then name. Add or reorder
''' both together.
''' </summary>
<CategoryNames(New String() {"TextChildCodeElementKind", "TextChildCodeElementAccess", "TextChildCodeElementContext", "TextChildCodeElementSortingCriteria", "TextCodeRegion"})> _
Friend Class TextChildCodeElement
    Implements IItemProvider

    ''' <summary>
    ''' These strings are the Kind values stored in the XML. Renaming one stops rules saved under
    ''' the old text from loading their kind.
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

    ''' <summary>
    ''' Element and attribute names of the saved XML. Changing them makes earlier saved rules
    ''' unreadable here.
    ''' </summary>
    Private Const XmlNode_ChildCodeElement As String = "ChildCodeElement"
    Private Const XmlAttribute_Kind As String = "Kind"
    Private Const XmlAttribute_Accesses As String = "Accesses"
    Private Const XmlAttribute_Contexts As String = "Contexts"
    Private Const XmlAttribute_Name As String = "Name"
    Private Const XmlAttribute_SortingCriteria As String = "SortingCriteria"
    ''' <summary>
    ''' "Name" serves twice: as the attribute holding the member name, and as the SortingCriteria
    ''' value for sorting by name.
    ''' </summary>
    Private Const XmlAttribute_Name_Value As String = "Name"
    Private Const XmlAttribute_TypeRef_Value As String = "TypeRef"
    Private Const XmlAttribute_ExistingOrder_Value As String = "ExistingOrder"

    Private _addIn As AddInHost
    ''' <summary>
    ''' Used only to choose language-specific keywords and texts for display. It has no effect on
    ''' how the rule is saved or compared.
    ''' </summary>
    Private _language As ExecutionFlags
    Private _kind As Definitions.CodeElementKind
    Private _accesses As Definitions.AccessLevel
    Private _context As Definitions.ChildContextKind
    Private _name As String
    Private _sortingCriteria As Definitions.SortingCriteria
    Private _order As Integer

    Friend Sub New(ByVal addIn As AddInHost, ByVal language As ExecutionFlags)
        _addIn = addIn
        _language = language
    End Sub

#Region "Settings"
    Friend Property Kind() As Definitions.CodeElementKind
        Get
            Return _kind
        End Get
        Set(ByVal value As Definitions.CodeElementKind)
            _kind = value
        End Set
    End Property

    Friend Property Accesses() As Definitions.AccessLevel
        Get
            Return _accesses
        End Get
        Set(ByVal value As Definitions.AccessLevel)
            _accesses = value
        End Set
    End Property

    Friend Property Contexts() As Definitions.ChildContextKind
        Get
            Return _context
        End Get
        Set(ByVal value As Definitions.ChildContextKind)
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

    Friend Property SortingCriteria() As Definitions.SortingCriteria
        Get
            Return _sortingCriteria
        End Get
        Set(ByVal value As Definitions.SortingCriteria)
            _sortingCriteria = value
        End Set
    End Property

    ''' <summary>
    ''' The position of this rule in its list. It is not written to or read from XML, and neither
    ''' Equals nor AreEquals looks at it.
    ''' </summary>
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
    ''' The level is the glyph of the rule's kind, taken as a number. A TextNone kind gives
    ''' GlyphNone.
    ''' </summary>
    Private ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return CInt(GetKindGlyph(_addIn, Me.Kind))
        End Get
    End Property

    Private Sub ReadXml(ByVal node As XmlNode) Implements IExportable.WriteNode
        ' Read the settings from the Xml node and assign them to the member data
        Dim accessValue As Integer
        Dim contextValue As Long
        Dim kindText As String = OptionsPageBase.a(node, XmlAttribute_Kind, "")
        Me.Kind = StrToKind(kindText)
        ' A missing Accesses or Contexts attribute falls back to the value 1, cast straight to the
        ' enum. A missing or unknown Kind becomes TextNone through StrToKind.
        accessValue = OptionsPageBase.a(node, XmlAttribute_Accesses, 1)
        Me.Accesses = CType(accessValue, Definitions.AccessLevel)
        ' Contexts is read and written as a Long (CLng in WriteXml), so flag bits above the
        ' Integer range are kept. Reading it into an Integer would lose those bits.
        contextValue = OptionsPageBase.a(node, XmlAttribute_Contexts, 1L)
        Me.Contexts = CType(contextValue, Definitions.ChildContextKind)
        Me.Name = OptionsPageBase.a(node, XmlAttribute_Name, "")
        Dim sortText As String = OptionsPageBase.a(node, XmlAttribute_SortingCriteria, "")
        ' Only "TypeRef" and "ExistingOrder" are matched. Any other text selects sorting by name,
        ' including a missing attribute (read as "") and the "Name" value that WriteXml writes. So
        ' all three criteria survive a write and read back.
        Select Case sortText
            Case XmlAttribute_TypeRef_Value
                Me.SortingCriteria = Definitions.SortingCriteria.SortByTypeRef
            Case XmlAttribute_ExistingOrder_Value
                Me.SortingCriteria = Definitions.SortingCriteria.SortByExistingOrder
            Case Else
                Me.SortingCriteria = Definitions.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
        End Select
    End Sub

    ''' <summary>
    ''' Writes one ChildCodeElement element whose attributes hold kind, accesses, contexts, name and
    ''' sorting criteria. Index is not written.
    ''' </summary>
    Private Sub WriteXml(ByVal writer As XmlTextWriter) Implements IExportable.WriteTo
        ' Read the settings from member data and add them as attributes in the Xml node
        writer.WriteStartElement(XmlNode_ChildCodeElement)
        Dim kindText As String
        Dim sort As String
        kindText = KindToName(Me.Kind)
        OptionsPageBase.a(writer, XmlAttribute_Kind, kindText)
        OptionsPageBase.a(writer, XmlAttribute_Accesses, CInt(Me.Accesses))
        OptionsPageBase.a(writer, XmlAttribute_Contexts, CLng(Me.Contexts))
        OptionsPageBase.a(writer, XmlAttribute_Name, Me.Name)
        ' This mirrors the read side. SortByTypeRef, and any other value, is written as "TypeRef".
        ' Changing one of these strings also needs the matching Case in ReadXml, or saved rules
        ' load with a different criterion.
        Select Case Me.SortingCriteria
            Case Definitions.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                sort = XmlAttribute_Name_Value
            Case Definitions.SortingCriteria.SortByExistingOrder
                sort = XmlAttribute_ExistingOrder_Value
            Case Else
                sort = XmlAttribute_TypeRef_Value
        End Select
        OptionsPageBase.a(writer, XmlAttribute_SortingCriteria, sort)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Two rules match when kind, accesses and contexts are equal. Name and sorting criteria are
    ''' ignored here, unlike Equals, which compares all five settings.
    ''' </summary>
    Private Function AreEquals(ByVal element As IExportable) As Boolean Implements IExportable.Matches
        Dim c As Boolean = False
        Dim e As TextChildCodeElement
        ' element must be a TextChildCodeElement. Any other type makes CType throw
        ' InvalidCastException.
        e = CType(element, TextChildCodeElement)
        If e.Kind = Me.Kind AndAlso e.Accesses = Me.Accesses AndAlso e.Contexts = Me.Contexts Then
            c = True
        End If
        Return c
    End Function
#End Region

#Region "Properties"
    Private Function GetDisplayableSettings() As Object() Implements IItemProvider.IsEnabled
        Dim s As String = ""
        Dim s2 As String
        Dim c As String = ""
        Dim o As Definitions.ChildContextKind
        Dim x As String = ""

        ' Kind
        s = GetKindDisplayName(_addIn, Me.Kind, _language)

        ' Accesses
        If Me.Accesses = Definitions.AccessLevel.cafAny Then
            c = _addIn.k("TextChildCodeElementAccessAny")
        Else
            ' Each mask is paired with the label of its access level, and labels are appended in
            ' this order: public, friend, private, protected, protected friend. Example: Accesses
            ' = 20 (16 + 4) yields the public label followed by the private one. Keep the mask and
            ' the level in each call in step.
            c = LanguageSyntax.AppendWhenFlagSet(c, CInt(Me.Accesses), 16L, LanguageSyntax.ResolveContainerPrefix(Definitions.AccessLevel.cafPublic, _language))
            c = LanguageSyntax.AppendWhenFlagSet(c, CInt(Me.Accesses), 8L, LanguageSyntax.ResolveContainerPrefix(Definitions.AccessLevel.cafFriend, _language))
            c = LanguageSyntax.AppendWhenFlagSet(c, CInt(Me.Accesses), 4L, LanguageSyntax.ResolveContainerPrefix(Definitions.AccessLevel.cafPrivate, _language))
            c = LanguageSyntax.AppendWhenFlagSet(c, CInt(Me.Accesses), 32L, LanguageSyntax.ResolveContainerPrefix(Definitions.AccessLevel.cafProtected, _language))
            c = LanguageSyntax.AppendWhenFlagSet(c, CInt(Me.Accesses), 64L, LanguageSyntax.ResolveContainerPrefix(Definitions.AccessLevel.cafProtectedFriend, _language))
        End If

        ' Context
        If Me.Contexts = Definitions.ChildContextKind.ccfAny Then
            x = _addIn.k("TextChildCodeElementContextAny")
        Else
            ' Labels come out in the order System.Enum.GetValues returns them, which is ascending
            ' order of the underlying values. They do not follow declaration order.
            For Each o In System.Enum.GetValues(GetType(Definitions.ChildContextKind))
                x = LanguageSyntax.AppendWhenFlagSet(x, CLng(Me.Contexts), CLng(o), GetContextDescription(_addIn, o, _language))
            Next
        End If

        ' Name
        If Me.Name = "" Then
            s2 = ""
        Else
            s2 = """" & Me.Name & """"
        End If

        ' Sorting criteria
        Dim y As String
        ' A criterion other than these three leaves y as Nothing, and that Nothing is placed in
        ' the returned array.
        Select Case Me.SortingCriteria
            Case Definitions.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                y = _addIn.k("TextChildCodeElementSortByName")
            Case Definitions.SortingCriteria.SortByTypeRef
                y = _addIn.k("TextChildCodeElementSortByTypeRef")
            Case Definitions.SortingCriteria.SortByExistingOrder
                y = _addIn.k("TextChildCodeElementSortByExistingOrder")
        End Select

        ' Return an array containing the codeElements settings
        Dim settings(4) As Object
        settings(0) = s
        settings(1) = c
        settings(2) = x
        settings(3) = y
        settings(4) = s2
        Return settings
    End Function
#End Region

    ''' <summary>
    ''' Turns saved kind text into a kind. Text that matches none of the constants, including "",
    ''' gives TextNone. This must stay the inverse of KindToName.
    ''' </summary>
    Private Function StrToKind(ByVal kindName As String) As Definitions.CodeElementKind
        Dim c As Definitions.CodeElementKind
        c = Definitions.CodeElementKind.TextNone
        Select Case kindName
            Case Enum_Namespace
                c = Definitions.CodeElementKind.TextNamespace
            Case Enum_Class
                c = Definitions.CodeElementKind.TextClass
            Case Enum_Enum
                c = Definitions.CodeElementKind.TextEnum
            Case Enum_Struct
                c = Definitions.CodeElementKind.TextStruct
            Case Enum_Interface
                c = Definitions.CodeElementKind.TextInterface
            Case Enum_Delegate
                c = Definitions.CodeElementKind.TextDelegate
            Case Enum_Module
                c = Definitions.CodeElementKind.TextModule
            Case Enum_Event
                c = Definitions.CodeElementKind.TextEvent
            Case Enum_Property
                c = Definitions.CodeElementKind.TextProperty
            Case Enum_Indexer
                c = Definitions.CodeElementKind.TextIndexer
            Case Enum_Method
                c = Definitions.CodeElementKind.TextMethod
            Case Enum_Constructor
                c = Definitions.CodeElementKind.TextConstructor
            Case Enum_Destructor
                c = Definitions.CodeElementKind.TextDestructor
            Case Enum_Operator
                c = Definitions.CodeElementKind.TextOperator
            Case Enum_Constant
                c = Definitions.CodeElementKind.TextConstant
            Case Enum_Field
                c = Definitions.CodeElementKind.TextField
            Case Enum_PropertyGet
                c = Definitions.CodeElementKind.TextPropertyGet
            Case Enum_PropertySet
                c = Definitions.CodeElementKind.TextPropertySet
            Case Enum_EventAdd
                c = Definitions.CodeElementKind.TextEventAdd
            Case Enum_EventRemove
                c = Definitions.CodeElementKind.TextEventRemove
            Case Enum_EventRaiseEvent
                c = Definitions.CodeElementKind.TextEventRaiseEvent
        End Select
        Return c
    End Function

    ''' <summary>
    ''' node is not read here. The new instance holds only the host and the language, and its
    ''' settings keep their default values until ReadXml runs.
    ''' </summary>
    Friend Shared Function CreateChild(ByVal addIn As AddInHost, ByVal language As ExecutionFlags, ByVal node As XmlNode) As IExportable
        Return New TextChildCodeElement(addIn, language)
    End Function

    ''' <summary>
    ''' Gives the text saved for a kind. TextNone and any unlisted kind give "", which StrToKind
    ''' reads back as TextNone.
    ''' </summary>
    Friend Shared Function KindToName(ByVal elementKind As Definitions.CodeElementKind) As String
        Dim s As String = ""
        Select Case elementKind
            Case Definitions.CodeElementKind.TextNamespace
                s = Enum_Namespace
            Case Definitions.CodeElementKind.TextClass
                s = Enum_Class
            Case Definitions.CodeElementKind.TextEnum
                s = Enum_Enum
            Case Definitions.CodeElementKind.TextStruct
                s = Enum_Struct
            Case Definitions.CodeElementKind.TextInterface
                s = Enum_Interface
            Case Definitions.CodeElementKind.TextDelegate
                s = Enum_Delegate
            Case Definitions.CodeElementKind.TextModule
                s = Enum_Module
            Case Definitions.CodeElementKind.TextEvent
                s = Enum_Event
            Case Definitions.CodeElementKind.TextProperty
                s = Enum_Property
            Case Definitions.CodeElementKind.TextIndexer
                s = Enum_Indexer
            Case Definitions.CodeElementKind.TextMethod
                s = Enum_Method
            Case Definitions.CodeElementKind.TextConstructor
                s = Enum_Constructor
            Case Definitions.CodeElementKind.TextDestructor
                s = Enum_Destructor
            Case Definitions.CodeElementKind.TextOperator
                s = Enum_Operator
            Case Definitions.CodeElementKind.TextConstant
                s = Enum_Constant
            Case Definitions.CodeElementKind.TextField
                s = Enum_Field
            Case Definitions.CodeElementKind.TextPropertyGet
                s = Enum_PropertyGet
            Case Definitions.CodeElementKind.TextPropertySet
                s = Enum_PropertySet
            Case Definitions.CodeElementKind.TextEventAdd
                s = Enum_EventAdd
            Case Definitions.CodeElementKind.TextEventRemove
                s = Enum_EventRemove
            Case Definitions.CodeElementKind.TextEventRaiseEvent
                s = Enum_EventRaiseEvent
        End Select
        Return s
    End Function

    ' The resources are language dependant
    Friend Shared Function GetKindDisplayName(ByVal addIn As AddInHost, ByVal elementKind As Definitions.CodeElementKind, ByVal language As ExecutionFlags) As String
        Dim s As String = ""
        Select Case elementKind
            Case Definitions.CodeElementKind.TextNamespace
                s = addIn.n("TextCodeElementKindNamespace")
            Case Definitions.CodeElementKind.TextClass
                s = addIn.n("TextCodeElementKindClass")
            Case Definitions.CodeElementKind.TextEnum
                s = addIn.n("TextCodeElementKindEnum")
            Case Definitions.CodeElementKind.TextStruct
                s = addIn.n("TextCodeElementKindStruct")
            Case Definitions.CodeElementKind.TextInterface
                s = addIn.n("TextCodeElementKindInterface")
            Case Definitions.CodeElementKind.TextDelegate
                s = addIn.n("TextCodeElementKindDelegate")
            Case Definitions.CodeElementKind.TextModule
                s = addIn.n("TextCodeElementKindModule")
            Case Definitions.CodeElementKind.TextEvent
                s = addIn.n("TextCodeElementKindEvent")
            Case Definitions.CodeElementKind.TextProperty
                s = addIn.n("TextCodeElementKindProperty")
            Case Definitions.CodeElementKind.TextIndexer
                s = addIn.n("TextCodeElementKindIndexer")
            Case Definitions.CodeElementKind.TextMethod
                s = addIn.n("TextCodeElementKindMethod")
            Case Definitions.CodeElementKind.TextConstructor
                s = addIn.n("TextConstructorKind")
            Case Definitions.CodeElementKind.TextDestructor
                s = addIn.n("TextDestructorKind")
            Case Definitions.CodeElementKind.TextOperator
                s = addIn.n("TextOperatorKind")
            Case Definitions.CodeElementKind.TextConstant
                s = addIn.n("TextCodeElementKindConstant")
            Case Definitions.CodeElementKind.TextField
                s = addIn.n("TextCodeElementKindField")
            Case Definitions.CodeElementKind.TextPropertyGet
                s = LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.PropertyGet)
            Case Definitions.CodeElementKind.TextPropertySet
                s = LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.PropertySet)
            Case Definitions.CodeElementKind.TextEventAdd
                s = LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.EventAdd)
            Case Definitions.CodeElementKind.TextEventRemove
                s = LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.EventRemove)
            Case Definitions.CodeElementKind.TextEventRaiseEvent
                s = LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.EventRaise)
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Several kinds share a glyph: an indexer uses the property glyph, while constructors,
    ''' destructors and the property and event accessors use the method glyph. Level depends on this
    ''' mapping.
    ''' </summary>
    Friend Shared Function GetKindGlyph(ByVal addIn As AddInHost, ByVal elementKind As Definitions.CodeElementKind) As Definitions.GlyphKind
        Dim c As Definitions.GlyphKind = Definitions.GlyphKind.GlyphNone
        Select Case elementKind
            Case Definitions.CodeElementKind.TextNamespace
                c = Definitions.GlyphKind.GlyphNamespace
            Case Definitions.CodeElementKind.TextClass
                c = Definitions.GlyphKind.GlyphClass
            Case Definitions.CodeElementKind.TextEnum
                c = Definitions.GlyphKind.GlyphEnum
            Case Definitions.CodeElementKind.TextStruct
                c = Definitions.GlyphKind.GlyphStructure
            Case Definitions.CodeElementKind.TextInterface
                c = Definitions.GlyphKind.GlyphInterface
            Case Definitions.CodeElementKind.TextDelegate
                c = Definitions.GlyphKind.GlyphDelegate
            Case Definitions.CodeElementKind.TextModule
                c = Definitions.GlyphKind.GlyphModule
            Case Definitions.CodeElementKind.TextEvent
                c = Definitions.GlyphKind.GlyphEvent
            Case Definitions.CodeElementKind.TextProperty
                c = Definitions.GlyphKind.GlyphProperty
            Case Definitions.CodeElementKind.TextIndexer
                c = Definitions.GlyphKind.GlyphProperty
            Case Definitions.CodeElementKind.TextMethod
                c = Definitions.GlyphKind.GlyphMethod
            Case Definitions.CodeElementKind.TextConstructor
                c = Definitions.GlyphKind.GlyphMethod
            Case Definitions.CodeElementKind.TextDestructor
                c = Definitions.GlyphKind.GlyphMethod
            Case Definitions.CodeElementKind.TextOperator
                c = Definitions.GlyphKind.GlyphOperator
            Case Definitions.CodeElementKind.TextConstant
                c = Definitions.GlyphKind.GlyphConstant
            Case Definitions.CodeElementKind.TextField
                c = Definitions.GlyphKind.GlyphField
            Case Definitions.CodeElementKind.TextPropertyGet, Definitions.CodeElementKind.TextPropertySet
                c = Definitions.GlyphKind.GlyphMethod
            Case Definitions.CodeElementKind.TextEventAdd, Definitions.CodeElementKind.TextEventRemove, Definitions.CodeElementKind.TextEventRaiseEvent
                c = Definitions.GlyphKind.GlyphMethod
        End Select
        Return c
    End Function

    ' The resources are language dependant
    Friend Shared Function GetContextDescription(ByVal addIn As AddInHost, ByVal context As Definitions.ChildContextKind, ByVal language As ExecutionFlags) As String
        ' This default keeps the enum's own name for any value not listed below, such as a
        ' combination of several flags. It also covers the return-type contexts in languages other
        ' than Option4 and Option2.
        Dim s As String = context.ToString()
        Select Case context
            Case Definitions.ChildContextKind.ccfNone
                s = ""
            Case Definitions.ChildContextKind.ccfAny
                s = addIn.n("TextChildCodeElementAccessAny")
            Case Definitions.ChildContextKind.ccfShared
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetStaticModifier(language, Definitions.CasingMode.Normal)})
            Case Definitions.ChildContextKind.ccfNotShared
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetStaticModifier(language, Definitions.CasingMode.Normal)})
            Case Definitions.ChildContextKind.ccfReadOnly
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetReadOnlyModifier(language)})
            Case Definitions.ChildContextKind.ccfNotReadOnly
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetReadOnlyModifier(language)})
            Case Definitions.ChildContextKind.ccfVolatile
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetVolatileModifier(language)})
            Case Definitions.ChildContextKind.ccfNotVolatile
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetVolatileModifier(language)})
            Case Definitions.ChildContextKind.ccfWithEvents
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetWithEventsKeyword(language)})
            Case Definitions.ChildContextKind.ccfNotWithEvents
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetWithEventsKeyword(language)})
            Case Definitions.ChildContextKind.ccfDeclare
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetDeclareKeyword(language)})
            Case Definitions.ChildContextKind.ccfNotDeclare
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetDeclareKeyword(language)})
            Case Definitions.ChildContextKind.ccfPropertyWithOnlyGet
                s = addIn.a("TextChildCodeElementContextPropertyWithOnlyMember", New String() {LanguageSyntax.GetKeyword(language)})
            Case Definitions.ChildContextKind.ccfPropertyWithOnlySet
                s = addIn.a("TextChildCodeElementContextPropertyWithOnlyMember", New String() {LanguageSyntax.SetKeyword(language)})
            Case Definitions.ChildContextKind.ccfPropertyWithGetAndSet
                s = addIn.a("TextChildCodeElementContextPropertyWithGetAndSetMembers", New String() {LanguageSyntax.GetKeyword(language), LanguageSyntax.SetKeyword(language)})
            Case Definitions.ChildContextKind.ccfAutoProperty
                s = addIn.n("TextChildCodeElementContextAutoProperty")
            Case Definitions.ChildContextKind.ccfNotAutoProperty
                s = addIn.n("TextChildCodeElementContextNotAutoProperty")
            Case Definitions.ChildContextKind.ccfMethodWithReturnType
                ' Only Option4 and Option2 get a readable text here. Every other language keeps
                ' the enum name set above.
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.n("TextChildCodeElementContextWithReturnValue")
                    Case ExecutionFlags.Option2
                        s = addIn.n("TextChildCodeElementContextWithReturnValue") & " (" & LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.FunctionProcedure) & ")"
                End Select
            Case Definitions.ChildContextKind.ccfMethodWithoutReturnType
                Select Case language
                    Case ExecutionFlags.Option4
                        ' For Option4 the literal "(void)" is shown. Option2 shows its Sub
                        ' keyword, taken from DeclarationKeyword.
                        s = addIn.n("TextChildCodeElementContextWithoutReturnValue") & " (void)"
                    Case ExecutionFlags.Option2
                        s = addIn.n("TextChildCodeElementContextWithoutReturnValue") & " (" & LanguageSyntax.DeclarationKeyword(language, Definitions.ElementKind2.Procedure, Definitions.MemberKind.SubProcedure) & ")"
                End Select
            Case Definitions.ChildContextKind.ccfShadows
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.ShadowingKeyword(language)})
            Case Definitions.ChildContextKind.ccfNotShadows
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.ShadowingKeyword(language)})
            Case Definitions.ChildContextKind.ccfEventHandler
                s = addIn.n("TextChildCodeElementContextEventHandler")
            Case Definitions.ChildContextKind.ccfNotEventHandler
                s = addIn.n("TextChildCodeElementContextNotEventHandler")
            Case Definitions.ChildContextKind.ccfGeneric
                s = addIn.n("TextChildCodeElementContextGeneric")
            Case Definitions.ChildContextKind.ccfNotGeneric
                s = addIn.n("TextChildCodeElementContextNotGeneric")
            Case Definitions.ChildContextKind.ccfOverloaded
                ' Option4 shows a plain overload description. Every other language shows its
                ' overloads modifier inside the with-modifier text.
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.n("TextChildCodeElementContextOverloaded")
                    Case Else
                        s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetOverloadsModifier(language)})
                End Select
            Case Definitions.ChildContextKind.ccfNotOverloaded
                Select Case language
                    Case ExecutionFlags.Option4
                        s = addIn.n("TextChildCodeElementContextNotOverloaded")
                    Case Else
                        s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetOverloadsModifier(language)})
                End Select
            Case Definitions.ChildContextKind.ccfExtern
                ' The label names the DllImportAttribute type itself, so it reads the same in
                ' every language.
                s = addIn.a("TextChildCodeElementContextWithAttribute", New String() {GetType(System.Runtime.InteropServices.DllImportAttribute).Name})
            Case Definitions.ChildContextKind.ccfNotExtern
                s = addIn.a("TextChildCodeElementContextWithoutAttribute", New String() {GetType(System.Runtime.InteropServices.DllImportAttribute).Name})
            Case Definitions.ChildContextKind.ccfDefault
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetDefaultKeyword(language)})
            Case Definitions.ChildContextKind.ccfNotDefault
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetDefaultKeyword(language)})
            Case Definitions.ChildContextKind.ccfPartial
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.GetPartialModifier(language)})
            Case Definitions.ChildContextKind.ccfNotPartial
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.GetPartialModifier(language)})
            Case Definitions.ChildContextKind.ccfAbstractClass
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.AbstractClassModifier(language)})
            Case Definitions.ChildContextKind.ccfNotAbstractClass
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.AbstractClassModifier(language)})
            Case Definitions.ChildContextKind.ccfSealed
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.SealedModifier(language)})
            Case Definitions.ChildContextKind.ccfNotSealed
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.SealedModifier(language)})
            Case Definitions.ChildContextKind.ccfAbstract
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.AbstractModifier(language)})
            Case Definitions.ChildContextKind.ccfNotAbstract
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.AbstractModifier(language)})
            Case Definitions.ChildContextKind.ccfVirtual
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.VirtualModifier(language)})
            Case Definitions.ChildContextKind.ccfNotVirtual
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.VirtualModifier(language)})
            Case Definitions.ChildContextKind.ccfOverride
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.OverrideModifier(language)})
            Case Definitions.ChildContextKind.ccfNotOverride
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.OverrideModifier(language)})
            Case Definitions.ChildContextKind.ccfFinal
                s = addIn.a("TextChildCodeElementContextWithModifier", New String() {LanguageSyntax.FinalModifier(language)})
            Case Definitions.ChildContextKind.ccfNotFinal
                s = addIn.a("TextChildCodeElementContextWithoutModifier", New String() {LanguageSyntax.FinalModifier(language)})
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Compares kind, accesses, contexts, name and sorting criteria. Index is not compared, so two
    ''' rules at different positions are equal when their settings agree.
    ''' </summary>
    Public Overrides Function Equals(ByVal element As Object) As Boolean
        Dim c As Boolean = False
        Dim e As TextChildCodeElement
        e = CType(element, TextChildCodeElement)
        If e.Kind = Me.Kind AndAlso e.Accesses = Me.Accesses AndAlso _
            e.Contexts = Me.Contexts AndAlso e.Name = Me.Name AndAlso _
            e.SortingCriteria = Me.SortingCriteria Then
            c = True
        End If
        Return c
    End Function

    Public Overrides Function ToString() As String
        Dim s As String

        ' s starts as Nothing. In Visual Basic, & treats Nothing as "", so the first line is built
        ' without an explicit initial value.
        s = s & "Kind: " & Me.Kind.ToString & vbCrLf
        s = s & "Accesses: " & Me.Accesses.ToString & vbCrLf
        s = s & "Context: " & Me.Contexts.ToString & vbCrLf
        s = s & "CodeRegionName: " & Me.Name.ToString & vbCrLf
        s = s & "SortingCriteria: " & Me.SortingCriteria.ToString & vbCrLf
        Return s
    End Function
End Class
