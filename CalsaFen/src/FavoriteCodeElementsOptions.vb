''' <summary>
''' Persists the favourite code elements as XML settings. Each favourite is one CodeElement node
''' whose children hold the fields of a FavoriteItem. In memory they are kept in a dictionary keyed
''' by FavoriteItem.GetUniqueKey. The page supplies no editing control and no header, and does not
''' offer a reset to defaults.
''' </summary>
Friend Class FavoriteCodeElementsOptions
    Inherits OptionsPageBase

#Region "Constantes"

    ''' <summary>
    ''' Passed as the second argument of the base constructor in New, and it has no other use in
    ''' this class.
    ''' </summary>
    Private Const m_NodeAppName As String = "FavoriteCodeElementsAdminOptions"

    ''' <summary>
    ''' Element names of the saved XML. LoadElements and SaveElements both use these constants, so
    ''' renaming one changes the file format. Files written before the rename then no longer supply
    ''' that field under the new name.
    ''' </summary>
    Private Const m_NodeCodeElement As String = "CodeElement"
    ''' <summary>
    ''' Read with a default of "", so a CodeElement node without this child loads with an empty
    ''' project name. The panel's IsFavorite then returns False for that favourite, because it
    ''' requires a non-empty project name.
    ''' </summary>
    Private Const m_NodeProjectUniqueName As String = "ProjectUniqueName"
    ''' <summary>
    ''' XML element names are case-sensitive, so the file must use the string value
    ''' "ProjectItemFileName" exactly, whatever the constant is called. As with the project name, an
    ''' absent child loads as "" and IsFavorite then rejects the favourite.
    ''' </summary>
    Private Const m_NodeProjectItemFilename As String = "ProjectItemFileName"
    ''' <summary>
    ''' Written from FavoriteItem.Name. In LoadSettings it becomes the fifth argument of the
    ''' FavoriteItem constructor, after the full name.
    ''' </summary>
    Private Const m_NodeCodeElementName As String = "CodeElementName"
    ''' <summary>
    ''' LoadSettings reads this with the integer default 0, so a node without it loads with a
    ''' relative line of 0 instead of failing.
    ''' </summary>
    Private Const m_NodeCodeElementRelativeLine As String = "CodeElementRelativeLine"
    ''' <summary>
    ''' Unlike the other fields, this element name lacks the CodeElement prefix. Only the string
    ''' value counts when reading and writing.
    ''' </summary>
    Private Const m_NodeCodeElementLineText As String = "LineText"
    ''' <summary>
    ''' Read into CodeElementDeclaration and passed as the last constructor argument, after the
    ''' kind.
    ''' </summary>
    Private Const m_NodeCodeElementDeclaration As String = "CodeElementDeclaration"
    ''' <summary>
    ''' Despite its name, this element stores the kind code from KindToString ("0" to "60"), not
    ''' image data.
    ''' </summary>
    Private Const m_NodeCodeElementImage As String = "CodeElementImage"
    ''' <summary>
    ''' Stored as its own text and never derived from the kind code. A loaded favourite therefore
    ''' shows whatever description was saved, even if it does not fit the code in
    ''' m_NodeCodeElementImage.
    ''' </summary>
    Private Const m_NodeCodeElementKindDescription As String = "CodeElementKindDescription"
    ''' <summary>
    ''' SaveSettings writes this field last, but LoadSettings reads it third and passes it as the
    ''' fourth constructor argument. Order within a CodeElement node is different from the order of
    ''' the constructor call.
    ''' </summary>
    Private Const m_NodeCodeElementFullName As String = "CodeElementFullName"

    ''' <summary>
    ''' Kind codes written to the file. Because the file holds these codes and not the numeric
    ''' GlyphKind value, saved favourites do not depend on the enum's numbering. Renumbering or
    ''' reusing a code changes the meaning of favourites already saved, so new kinds may only take
    ''' new codes.
    ''' </summary>
    Private Const m_NodeNoneValue As String = "0"

    ''' <summary>
    ''' Each element kind owns a block of five codes in the order Public, Friend, Protected,
    ''' ProtectedFriend, Private. Block n (Class = 1, Structure = 2, and so on) starts at 5 × (n −
    ''' 1) + 1. For example, Method is block 8, so MethodPublic is 36 and MethodPrivate is 40.
    ''' </summary>
    Private Const m_NodeClassPublicValue As String = "1"
    Private Const m_NodeClassFriendValue As String = "2"
    Private Const m_NodeClassProtectedValue As String = "3"
    Private Const m_NodeClassProtectedFriendValue As String = "4"
    ''' <summary>
    ''' Private is always the fifth code of its block, 5 × n. For Class, block 1, that gives 5.
    ''' </summary>
    Private Const m_NodeClassPrivateValue As String = "5"

    ''' <summary>
    ''' Block 2 starts at 5 × (2 − 1) + 1 = 6, so Structure covers codes 6 to 10.
    ''' </summary>
    Private Const m_NodeStructurePublicValue As String = "6"
    Private Const m_NodeStructureFriendValue As String = "7"
    Private Const m_NodeStructureProtectedValue As String = "8"
    Private Const m_NodeStructureProtectedFriendValue As String = "9"
    Private Const m_NodeStructurePrivateValue As String = "10"

    Private Const m_NodeModulePublicValue As String = "11"
    Private Const m_NodeModuleFriendValue As String = "12"
    Private Const m_NodeModuleProtectedValue As String = "13"
    Private Const m_NodeModuleProtectedFriendValue As String = "14"
    Private Const m_NodeModulePrivateValue As String = "15"

    Private Const m_NodeInterfacePublicValue As String = "16"
    Private Const m_NodeInterfaceFriendValue As String = "17"
    Private Const m_NodeInterfaceProtectedValue As String = "18"
    Private Const m_NodeInterfaceProtectedFriendValue As String = "19"
    Private Const m_NodeInterfacePrivateValue As String = "20"

    ''' <summary>
    ''' Block 5 starts at 5 × 4 + 1 = 21. EnumProtected is offset 2 in that block, so it is 23.
    ''' </summary>
    Private Const m_NodeEnumPublicValue As String = "21"
    Private Const m_NodeEnumFriendValue As String = "22"
    Private Const m_NodeEnumProtectedValue As String = "23"
    Private Const m_NodeEnumProtectedFriendValue As String = "24"
    Private Const m_NodeEnumPrivateValue As String = "25"

    Private Const m_NodeDelegatePublicValue As String = "26"
    Private Const m_NodeDelegateFriendValue As String = "27"
    Private Const m_NodeDelegateProtectedValue As String = "28"
    Private Const m_NodeDelegateProtectedFriendValue As String = "29"
    Private Const m_NodeDelegatePrivateValue As String = "30"

    Private Const m_NodeEventPublicValue As String = "31"
    Private Const m_NodeEventFriendValue As String = "32"
    Private Const m_NodeEventProtectedValue As String = "33"
    Private Const m_NodeEventProtectedFriendValue As String = "34"
    Private Const m_NodeEventPrivateValue As String = "35"

    ''' <summary>
    ''' Block 8 gives 5 × 7 + 1 = 36. These five codes are used in the worked example of the block
    ''' rule.
    ''' </summary>
    Private Const m_NodeMethodPublicValue As String = "36"
    Private Const m_NodeMethodFriendValue As String = "37"
    Private Const m_NodeMethodProtectedValue As String = "38"
    Private Const m_NodeMethodProtectedFriendValue As String = "39"
    Private Const m_NodeMethodPrivateValue As String = "40"

    Private Const m_NodePropertyPublicValue As String = "41"
    Private Const m_NodePropertyFriendValue As String = "42"
    Private Const m_NodePropertyProtectedValue As String = "43"
    Private Const m_NodePropertyProtectedFriendValue As String = "44"
    Private Const m_NodePropertyPrivateValue As String = "45"

    Private Const m_NodeFieldPublicValue As String = "46"
    Private Const m_NodeFieldFriendValue As String = "47"
    Private Const m_NodeFieldProtectedValue As String = "48"
    Private Const m_NodeFieldProtectedFriendValue As String = "49"
    Private Const m_NodeFieldPrivateValue As String = "50"

    Private Const m_NodeConstantPublicValue As String = "51"
    Private Const m_NodeConstantFriendValue As String = "52"
    Private Const m_NodeConstantProtectedValue As String = "53"
    Private Const m_NodeConstantProtectedFriendValue As String = "54"
    Private Const m_NodeConstantPrivateValue As String = "55"

    ''' <summary>
    ''' Operator is block 12: 5 × 11 + 1 = 56 up to 60. That makes 60 the highest code in use, so a
    ''' new kind would take 61 or above.
    ''' </summary>
    Private Const m_NodeOperatorPublicValue As String = "56"
    Private Const m_NodeOperatorFriendValue As String = "57"
    Private Const m_NodeOperatorProtectedValue As String = "58"
    Private Const m_NodeOperatorProtectedFriendValue As String = "59"
    Private Const m_NodeOperatorPrivateValue As String = "60"

#End Region

#Region "Variables"

    ''' <summary>
    ''' Favourites keyed by FavoriteItem.GetUniqueKey. The panel builds each list item from that key
    ''' and later looks the entry up by the item's FilePath, so both must give the same string for
    ''' navigation to find the element.
    ''' </summary>
    Private m_CodeElements As New Dictionary(Of String, FavoriteItem)

#End Region

    ''' <summary>
    ''' FileType is passed to the base unchanged. All other base arguments are fixed here, so two
    ''' instances differ only in FileType.
    ''' </summary>
    Friend Sub New(ByVal AddinContext As AddInHost, ByVal FileType As Definitions.ResourceProvider)
        ' The empty string, "TextNone", -1 and eLanguage_None are the same for every instance.
        ' m_NodeAppName supplies the page name.
        MyBase.New(AddinContext, m_NodeAppName, FileType, "", "TextNone", -1, AddInSupport.OptionsCategory.eLanguage_None)
    End Sub


#Region "Properties"

    ''' <summary>
    ''' Loads the saved favourites on first use, then returns the dictionary itself, not a copy.
    ''' Adding or removing through it changes what SaveElements writes.
    ''' </summary>
    Friend ReadOnly Property Elements() As Dictionary(Of String, FavoriteItem)
        Get
            ' Placed before the return, so the dictionary handed out has already gone through the
            ' base's loading step.
            EnsureLoaded()
            ' The live instance is returned. The panel's GetElementDictionary passes it on as an
            ' IDictionary, and GotoDocumentAndSelectCodeElement indexes it by Item.FilePath, so
            ' both see additions and removals at once.
            Return m_CodeElements
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Maps a kind to its stored code. Any kind without a case here, including one added to
    ''' GlyphKind later, is saved as "0" and reloads as None. Every case here needs a mirror case in
    ''' KindFromString, or that kind will not survive a save and reload.
    ''' </summary>
    Private Function KindToString(ByVal Kind As AddInSupport.GlyphKind) As String

        ' Starting from None's code means a kind that matches no case below still returns a valid
        ' code, "0", and not Nothing.
        Dim KindString As String = m_NodeNoneValue
        ' The cases compare against GlyphKind members by name, so the string produced does not
        ' depend on the enum's numeric values. For example, GlyphKind.MethodFriend gives "37".
        Select Case Kind

            ' Gives the same result as the initial value above, so this case does not change the
            ' output.
            Case AddInSupport.GlyphKind.None
                KindString = m_NodeNoneValue

            Case AddInSupport.GlyphKind.ClassPublic
                KindString = m_NodeClassPublicValue

            Case AddInSupport.GlyphKind.ClassFriend
                KindString = m_NodeClassFriendValue

            Case AddInSupport.GlyphKind.ClassProtected
                KindString = m_NodeClassProtectedValue

            Case AddInSupport.GlyphKind.ClassProtectedFriend
                KindString = m_NodeClassProtectedFriendValue

            Case AddInSupport.GlyphKind.ClassPrivate
                KindString = m_NodeClassPrivateValue

            Case AddInSupport.GlyphKind.StructurePublic
                KindString = m_NodeStructurePublicValue

            Case AddInSupport.GlyphKind.StructureFriend
                KindString = m_NodeStructureFriendValue

            Case AddInSupport.GlyphKind.StructureProtected
                KindString = m_NodeStructureProtectedValue

            Case AddInSupport.GlyphKind.StructureProtectedFriend
                KindString = m_NodeStructureProtectedFriendValue

            Case AddInSupport.GlyphKind.StructurePrivate
                KindString = m_NodeStructurePrivateValue

            Case AddInSupport.GlyphKind.ModulePublic
                KindString = m_NodeModulePublicValue

            Case AddInSupport.GlyphKind.ModuleFriend
                KindString = m_NodeModuleFriendValue

            Case AddInSupport.GlyphKind.ModuleProtected
                KindString = m_NodeModuleProtectedValue

            Case AddInSupport.GlyphKind.ModuleProtectedFriend
                KindString = m_NodeModuleProtectedFriendValue

            Case AddInSupport.GlyphKind.ModulePrivate
                KindString = m_NodeModulePrivateValue

            Case AddInSupport.GlyphKind.InterfacePublic
                KindString = m_NodeInterfacePublicValue

            Case AddInSupport.GlyphKind.InterfaceFriend
                KindString = m_NodeInterfaceFriendValue

            Case AddInSupport.GlyphKind.InterfaceProtected
                KindString = m_NodeInterfaceProtectedValue

            Case AddInSupport.GlyphKind.InterfaceProtectedFriend
                KindString = m_NodeInterfaceProtectedFriendValue

            Case AddInSupport.GlyphKind.InterfacePrivate
                KindString = m_NodeInterfacePrivateValue

            Case AddInSupport.GlyphKind.EnumPublic
                KindString = m_NodeEnumPublicValue

            Case AddInSupport.GlyphKind.EnumFriend
                KindString = m_NodeEnumFriendValue

            Case AddInSupport.GlyphKind.EnumProtected
                KindString = m_NodeEnumProtectedValue

            Case AddInSupport.GlyphKind.EnumProtectedFriend
                KindString = m_NodeEnumProtectedFriendValue

            Case AddInSupport.GlyphKind.EnumPrivate
                KindString = m_NodeEnumPrivateValue

            Case AddInSupport.GlyphKind.DelegatePublic
                KindString = m_NodeDelegatePublicValue

            Case AddInSupport.GlyphKind.DelegateFriend
                KindString = m_NodeDelegateFriendValue

            Case AddInSupport.GlyphKind.DelegateProtected
                KindString = m_NodeDelegateProtectedValue

            Case AddInSupport.GlyphKind.DelegateProtectedFriend
                KindString = m_NodeDelegateProtectedFriendValue

            Case AddInSupport.GlyphKind.DelegatePrivate
                KindString = m_NodeDelegatePrivateValue

            Case AddInSupport.GlyphKind.EventPublic
                KindString = m_NodeEventPublicValue

            Case AddInSupport.GlyphKind.EventFriend
                KindString = m_NodeEventFriendValue

            Case AddInSupport.GlyphKind.EventProtected
                KindString = m_NodeEventProtectedValue

            Case AddInSupport.GlyphKind.EventProtectedFriend
                KindString = m_NodeEventProtectedFriendValue

            Case AddInSupport.GlyphKind.EventPrivate
                KindString = m_NodeEventPrivateValue

            ' Trace for MethodPublic: block 8, offset 0, giving 5 × 7 + 1 + 0 = 36, the value of
            ' m_NodeMethodPublicValue.
            Case AddInSupport.GlyphKind.MethodPublic
                KindString = m_NodeMethodPublicValue

            Case AddInSupport.GlyphKind.MethodFriend
                KindString = m_NodeMethodFriendValue

            Case AddInSupport.GlyphKind.MethodProtected
                KindString = m_NodeMethodProtectedValue

            Case AddInSupport.GlyphKind.MethodProtectedFriend
                KindString = m_NodeMethodProtectedFriendValue

            Case AddInSupport.GlyphKind.MethodPrivate
                KindString = m_NodeMethodPrivateValue

            Case AddInSupport.GlyphKind.PropertyPublic
                KindString = m_NodePropertyPublicValue

            Case AddInSupport.GlyphKind.PropertyFriend
                KindString = m_NodePropertyFriendValue

            Case AddInSupport.GlyphKind.PropertyProtected
                KindString = m_NodePropertyProtectedValue

            Case AddInSupport.GlyphKind.PropertyProtectedFriend
                KindString = m_NodePropertyProtectedFriendValue

            Case AddInSupport.GlyphKind.PropertyPrivate
                KindString = m_NodePropertyPrivateValue

            Case AddInSupport.GlyphKind.FieldPublic
                KindString = m_NodeFieldPublicValue

            Case AddInSupport.GlyphKind.FieldFriend
                KindString = m_NodeFieldFriendValue

            Case AddInSupport.GlyphKind.FieldProtected
                KindString = m_NodeFieldProtectedValue

            ' FieldProtectedFriend is block 10 at offset 3, so 5 × 9 + 1 + 3 = 49.
            Case AddInSupport.GlyphKind.FieldProtectedFriend
                KindString = m_NodeFieldProtectedFriendValue

            Case AddInSupport.GlyphKind.FieldPrivate
                KindString = m_NodeFieldPrivateValue

            Case AddInSupport.GlyphKind.ConstantPublic
                KindString = m_NodeConstantPublicValue

            Case AddInSupport.GlyphKind.ConstantFriend
                KindString = m_NodeConstantFriendValue

            Case AddInSupport.GlyphKind.ConstantProtected
                KindString = m_NodeConstantProtectedValue

            Case AddInSupport.GlyphKind.ConstantProtectedFriend
                KindString = m_NodeConstantProtectedFriendValue

            Case AddInSupport.GlyphKind.ConstantPrivate
                KindString = m_NodeConstantPrivateValue

            ' This block holds the highest codes. A GlyphKind member without a case here falls
            ' back to "0", not to the next free number.
            Case AddInSupport.GlyphKind.OperatorPublic
                KindString = m_NodeOperatorPublicValue

            Case AddInSupport.GlyphKind.OperatorFriend
                KindString = m_NodeOperatorFriendValue

            Case AddInSupport.GlyphKind.OperatorProtected
                KindString = m_NodeOperatorProtectedValue

            Case AddInSupport.GlyphKind.OperatorProtectedFriend
                KindString = m_NodeOperatorProtectedFriendValue

            Case AddInSupport.GlyphKind.OperatorPrivate
                KindString = m_NodeOperatorPrivateValue

        End Select

        ' The result is always one of the 61 strings from "0" to "60", because every branch
        ' assigns one of those constants and the initial value is "0".
        Return KindString
    End Function


    ''' <summary>
    ''' Inverse of KindToString. Matching is an exact string comparison, so an empty value (absent
    ''' node), an unknown code, or text such as "05" or " 5" all yield None rather than failing the
    ''' load.
    ''' </summary>
    Private Function KindFromString(ByVal KindString As String) As AddInSupport.GlyphKind

        ' Starting from None means any string that matches no case, including the "" default from
        ' LoadSettings, returns None and raises no exception.
        Dim Kind As AddInSupport.GlyphKind = AddInSupport.GlyphKind.None

        ' Each case tests against the same constant that KindToString returns. For example,
        ' PropertyFriend saves as "42" and "42" reloads as PropertyFriend.
        Select Case KindString

            Case m_NodeNoneValue
                Kind = AddInSupport.GlyphKind.None

            Case m_NodeClassPublicValue
                Kind = AddInSupport.GlyphKind.ClassPublic

            Case m_NodeClassFriendValue
                Kind = AddInSupport.GlyphKind.ClassFriend

            Case m_NodeClassProtectedValue
                Kind = AddInSupport.GlyphKind.ClassProtected

            Case m_NodeClassProtectedFriendValue
                Kind = AddInSupport.GlyphKind.ClassProtectedFriend

            Case m_NodeClassPrivateValue
                Kind = AddInSupport.GlyphKind.ClassPrivate

            Case m_NodeStructurePublicValue
                Kind = AddInSupport.GlyphKind.StructurePublic

            Case m_NodeStructureFriendValue
                Kind = AddInSupport.GlyphKind.StructureFriend

            Case m_NodeStructureProtectedValue
                Kind = AddInSupport.GlyphKind.StructureProtected

            Case m_NodeStructureProtectedFriendValue
                Kind = AddInSupport.GlyphKind.StructureProtectedFriend

            Case m_NodeStructurePrivateValue
                Kind = AddInSupport.GlyphKind.StructurePrivate

            Case m_NodeModulePublicValue
                Kind = AddInSupport.GlyphKind.ModulePublic

            Case m_NodeModuleFriendValue
                Kind = AddInSupport.GlyphKind.ModuleFriend

            Case m_NodeModuleProtectedValue
                Kind = AddInSupport.GlyphKind.ModuleProtected

            Case m_NodeModuleProtectedFriendValue
                Kind = AddInSupport.GlyphKind.ModuleProtectedFriend

            Case m_NodeModulePrivateValue
                Kind = AddInSupport.GlyphKind.ModulePrivate

            Case m_NodeInterfacePublicValue
                Kind = AddInSupport.GlyphKind.InterfacePublic

            Case m_NodeInterfaceFriendValue
                Kind = AddInSupport.GlyphKind.InterfaceFriend

            Case m_NodeInterfaceProtectedValue
                Kind = AddInSupport.GlyphKind.InterfaceProtected

            Case m_NodeInterfaceProtectedFriendValue
                Kind = AddInSupport.GlyphKind.InterfaceProtectedFriend

            Case m_NodeInterfacePrivateValue
                Kind = AddInSupport.GlyphKind.InterfacePrivate

            Case m_NodeEnumPublicValue
                Kind = AddInSupport.GlyphKind.EnumPublic

            Case m_NodeEnumFriendValue
                Kind = AddInSupport.GlyphKind.EnumFriend

            Case m_NodeEnumProtectedValue
                Kind = AddInSupport.GlyphKind.EnumProtected

            Case m_NodeEnumProtectedFriendValue
                Kind = AddInSupport.GlyphKind.EnumProtectedFriend

            Case m_NodeEnumPrivateValue
                Kind = AddInSupport.GlyphKind.EnumPrivate

            Case m_NodeDelegatePublicValue
                Kind = AddInSupport.GlyphKind.DelegatePublic

            Case m_NodeDelegateFriendValue
                Kind = AddInSupport.GlyphKind.DelegateFriend

            Case m_NodeDelegateProtectedValue
                Kind = AddInSupport.GlyphKind.DelegateProtected

            Case m_NodeDelegateProtectedFriendValue
                Kind = AddInSupport.GlyphKind.DelegateProtectedFriend

            Case m_NodeDelegatePrivateValue
                Kind = AddInSupport.GlyphKind.DelegatePrivate

            Case m_NodeEventPublicValue
                Kind = AddInSupport.GlyphKind.EventPublic

            Case m_NodeEventFriendValue
                Kind = AddInSupport.GlyphKind.EventFriend

            Case m_NodeEventProtectedValue
                Kind = AddInSupport.GlyphKind.EventProtected

            Case m_NodeEventProtectedFriendValue
                Kind = AddInSupport.GlyphKind.EventProtectedFriend

            Case m_NodeEventPrivateValue
                Kind = AddInSupport.GlyphKind.EventPrivate

            ' "36" to "40" map back to the Method kinds in the Public, Friend, Protected,
            ' ProtectedFriend, Private order of their block.
            Case m_NodeMethodPublicValue
                Kind = AddInSupport.GlyphKind.MethodPublic

            Case m_NodeMethodFriendValue
                Kind = AddInSupport.GlyphKind.MethodFriend

            Case m_NodeMethodProtectedValue
                Kind = AddInSupport.GlyphKind.MethodProtected

            Case m_NodeMethodProtectedFriendValue
                Kind = AddInSupport.GlyphKind.MethodProtectedFriend

            Case m_NodeMethodPrivateValue
                Kind = AddInSupport.GlyphKind.MethodPrivate

            Case m_NodePropertyPublicValue
                Kind = AddInSupport.GlyphKind.PropertyPublic

            Case m_NodePropertyFriendValue
                Kind = AddInSupport.GlyphKind.PropertyFriend

            Case m_NodePropertyProtectedValue
                Kind = AddInSupport.GlyphKind.PropertyProtected

            Case m_NodePropertyProtectedFriendValue
                Kind = AddInSupport.GlyphKind.PropertyProtectedFriend

            Case m_NodePropertyPrivateValue
                Kind = AddInSupport.GlyphKind.PropertyPrivate

            Case m_NodeFieldPublicValue
                Kind = AddInSupport.GlyphKind.FieldPublic

            Case m_NodeFieldFriendValue
                Kind = AddInSupport.GlyphKind.FieldFriend

            Case m_NodeFieldProtectedValue
                Kind = AddInSupport.GlyphKind.FieldProtected

            Case m_NodeFieldProtectedFriendValue
                Kind = AddInSupport.GlyphKind.FieldProtectedFriend

            Case m_NodeFieldPrivateValue
                Kind = AddInSupport.GlyphKind.FieldPrivate

            Case m_NodeConstantPublicValue
                Kind = AddInSupport.GlyphKind.ConstantPublic

            Case m_NodeConstantFriendValue
                Kind = AddInSupport.GlyphKind.ConstantFriend

            Case m_NodeConstantProtectedValue
                Kind = AddInSupport.GlyphKind.ConstantProtected

            Case m_NodeConstantProtectedFriendValue
                Kind = AddInSupport.GlyphKind.ConstantProtectedFriend

            Case m_NodeConstantPrivateValue
                Kind = AddInSupport.GlyphKind.ConstantPrivate

            Case m_NodeOperatorPublicValue
                Kind = AddInSupport.GlyphKind.OperatorPublic

            Case m_NodeOperatorFriendValue
                Kind = AddInSupport.GlyphKind.OperatorFriend

            Case m_NodeOperatorProtectedValue
                Kind = AddInSupport.GlyphKind.OperatorProtected

            Case m_NodeOperatorProtectedFriendValue
                Kind = AddInSupport.GlyphKind.OperatorProtectedFriend

            Case m_NodeOperatorPrivateValue
                ' Codes above 60, such as "61", match no case and reach the return with None.
                Kind = AddInSupport.GlyphKind.OperatorPrivate
        End Select

        ' Whatever None is used for, a favourite whose code was unknown keeps its other fields and
        ' still enters the dictionary.
        Return Kind
    End Function

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the dictionary from the saved XML. It clears first, so a reload replaces the
    ''' favourites instead of merging them. A Nothing node leaves the dictionary empty.
    ''' </summary>
    Protected Overrides Sub LoadSettings(ByVal Node As System.Xml.XmlNode)

        ' Each of these locals is reassigned on every pass of the loop below, so a value from one
        ' CodeElement node cannot carry into the next, provided every field is read again.
        Dim CodeElementKind As AddInSupport.GlyphKind
        Dim CodeElementRelativeLine As Integer
        Dim Nodes As System.Xml.XmlNodeList
        Dim CodeElementNode As System.Xml.XmlNode
        ' A new FavoriteItem is constructed on each pass, so no two dictionary entries share an
        ' instance.
        Dim FavoriteCodeElement As FavoriteItem
        Dim KindString As String
        Dim ProjectUniqueName As String
        Dim ProjectItemFilename As String
        Dim CodeElementFullName As String
        Dim CodeElementName As String
        Dim CodeElementLineText As String
        Dim CodeElementDeclaration As String
        Dim KindDescription As String

        m_CodeElements.Clear()

        If Not Node Is Nothing Then

            ' Selects only direct children named CodeElement; nodes at other depths are ignored.
            Nodes = Node.SelectNodes(m_NodeCodeElement)
            ' When there are no CodeElement children, the loop runs zero times and the dictionary
            ' stays empty after the Clear above.
            If Not Nodes Is Nothing Then
                ' Each CodeElement node yields exactly one FavoriteItem, unless Add throws for a
                ' duplicate key.
                For Each CodeElementNode In Nodes
                    ' Every string field defaults to "", so a node with missing children still
                    ' loads instead of throwing here.
                    ProjectUniqueName = ReadValue(CodeElementNode, m_NodeProjectUniqueName, "")
                    ProjectItemFilename = ReadValue(CodeElementNode, m_NodeProjectItemFilename, "")
                    CodeElementFullName = ReadValue(CodeElementNode, m_NodeCodeElementFullName, "")
                    CodeElementName = ReadValue(CodeElementNode, m_NodeCodeElementName, "")
                    ' The integer default gives 0 for an absent relative line. A present value is
                    ' returned as the Integer stored in CodeElementRelativeLine.
                    CodeElementRelativeLine = ReadValue(CodeElementNode, m_NodeCodeElementRelativeLine, 0)
                    CodeElementLineText = ReadValue(CodeElementNode, m_NodeCodeElementLineText, "")
                    CodeElementDeclaration = ReadValue(CodeElementNode, m_NodeCodeElementDeclaration, "")
                    ' The kind is read as text and converted by KindFromString, because the file
                    ' stores the code string and not the enum value.
                    KindString = ReadValue(CodeElementNode, m_NodeCodeElementImage, "")
                    CodeElementKind = KindFromString(KindString)
                    ' Read after the kind, but independent of it. Nothing here checks that the
                    ' description matches CodeElementKind.
                    KindDescription = ReadValue(CodeElementNode, m_NodeCodeElementKindDescription, "")

                    ' The constructor takes the full name before the name, and the kind
                    ' description before the kind, with the declaration last. A new field must be
                    ' placed by position in this call, not by the order of the ReadValue calls
                    ' above.
                    FavoriteCodeElement = New FavoriteItem(Host, ProjectUniqueName, ProjectItemFilename, CodeElementFullName, _
                                                 CodeElementName, CodeElementRelativeLine, CodeElementLineText, KindDescription, _
                                                 CodeElementKind, CodeElementDeclaration)
                    ' The key is not read from the file; it is recomputed from the loaded fields.
                    ' Dictionary.Add throws ArgumentException when two saved entries produce the
                    ' same key, which ends the loop with the remaining entries unread.
                    m_CodeElements.Add(FavoriteCodeElement.GetUniqueKey(), FavoriteCodeElement)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one CodeElement node per favourite, in dictionary enumeration order. The dictionary
    ''' key itself is not written, because LoadElements recomputes it with GetUniqueKey. Every field
    ''' that key depends on must therefore be saved here.
    ''' </summary>
    Protected Overrides Sub SaveSettings(ByVal XmlWriter As System.Xml.XmlTextWriter)

        ' One variable is reused for each favourite, and KindString holds that favourite's code
        ' until it is written.
        Dim FavoriteCodeElement As FavoriteItem
        Dim KindString As String

        ' Only the values are walked. The dictionary keys are not saved because LoadSettings
        ' rebuilds them.
        For Each FavoriteCodeElement In m_CodeElements.Values
            ' Each favourite gets its own CodeElement element, which WriteEndElement below closes.
            XmlWriter.WriteStartElement(m_NodeCodeElement)
            WriteValue(XmlWriter, m_NodeProjectUniqueName, FavoriteCodeElement.ProjectUniqueName)
            WriteValue(XmlWriter, m_NodeProjectItemFilename, FavoriteCodeElement.ProjectItemFileName)
            WriteValue(XmlWriter, m_NodeCodeElementName, FavoriteCodeElement.Name)
            ' Written from the Integer RelativeLine, which LoadSettings reads back with the
            ' integer default 0.
            WriteValue(XmlWriter, m_NodeCodeElementRelativeLine, FavoriteCodeElement.RelativeLine)
            WriteValue(XmlWriter, m_NodeCodeElementLineText, FavoriteCodeElement.LineText)
            WriteValue(XmlWriter, m_NodeCodeElementDeclaration, FavoriteCodeElement.Declaration)
            ' The kind is written as its fixed code, not as the enum value.
            KindString = KindToString(FavoriteCodeElement.ImageKind)
            ' For example, a FieldProtected favourite writes "48" into this element.
            WriteValue(XmlWriter, m_NodeCodeElementImage, KindString)
            ' The description is saved as its own text and not regenerated from the kind, matching
            ' how LoadSettings reads it.
            WriteValue(XmlWriter, m_NodeCodeElementKindDescription, FavoriteCodeElement.KindDescription)
            ' Written last, though LoadSettings reads it third. The two sides only need to agree
            ' on the element name.
            WriteValue(XmlWriter, m_NodeCodeElementFullName, FavoriteCodeElement.FullName)
            ' Closes this favourite's CodeElement before the next one starts. Without it, later
            ' favourites would nest inside this node and would not be direct children for
            ' SelectNodes in LoadSettings.
            XmlWriter.WriteEndElement()
        Next
    End Sub

    Friend Overrides ReadOnly Property ShowsHeader() As Boolean
        Get
            ' Always False. No state of this class changes it.
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Always False for every instance, whatever favourites are stored.
            Return False
        End Get
    End Property

#End Region

End Class
