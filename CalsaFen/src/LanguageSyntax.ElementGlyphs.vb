Partial Friend Class LanguageSyntax
    ''' <summary>
    ''' Token text for C# source, kept as plain strings. Some names hold the same text:
    ''' ColonOperator and ColonOperatorAlt are both ":", and CloseBracket2 and CloseBracketAlt2 are
    ''' both "]".
    ''' </summary>
    Private Const AtSignAlt As String = "@"
    Private Const NewKeyword3 As String = "new"
    Private Const CsRegionStart As String = "#region"
    Private Const CsRegionEnd As String = "#endregion"
    Private Const ColonOperator As String = ":"
    Private Const ColonOperatorAlt As String = ":"
    Private Const CloseBracket2 As String = "]"
    Private Const VirtualKeyword As String = "virtual"
    Private Const AbstractKeyword As String = "abstract"
    Private Const OpenBracketAlt2 As String = "["
    Private Const CloseBracketAlt2 As String = "]"
    ''' <summary>
    ''' Semicolon is declared As Char, not As String like its neighbours, so it compares directly
    ''' against single characters, and any use with string methods needs the Char overloads or a
    ''' conversion.
    ''' </summary>
    Private Const Semicolon As Char = ";"c
    Private Const LineComment As String = "//"
    ''' <summary>
    ''' DocComment "///" begins with LineComment "//", so any text starting with "///" also passes a
    ''' starts-with test for "//". Check DocComment first when the two must be told apart.
    ''' </summary>
    Private Const DocComment As String = "///"

    ''' <summary>
    ''' Declaration and statement keywords in lowercase, as C# spells them.
    ''' </summary>
    Private Const CsNamespaceKeyword As String = "namespace"
    Private Const ClassKeyword As String = "class"
    Private Const StructKeyword As String = "struct"
    Private Const CsInterfaceKeyword As String = "interface"
    Private Const CsDelegateKeyword As String = "delegate"
    Private Const CsEnumKeyword As String = "enum"
    Private Const CaseKeyword2 As String = "case"
    Private Const SwitchKeyword2 As String = "switch"
    ''' <summary>
    ''' BreakStatement2 includes the semicolon, so as written it equals only the exact text
    ''' "break;". Spaced forms such as "break ;" do not equal it.
    ''' </summary>
    Private Const BreakStatement2 As String = "break;"
    Private Const ColonSeparator As String = ":"
    Private Const OpenBrace3 As String = "{"
    Private Const CloseBrace3 As String = "}"
    ''' <summary>
    ''' This is the four-character text "\n" including its double quotes, as a C# string literal
    ''' appears in source. It is not a newline character.
    ''' </summary>
    Private Const NewlineLiteral As String = """\n"""
    ''' <summary>
    ''' PlusOperator is the "+" that joins string pieces in C# source, such as NewlineLiteral joined
    ''' to another literal.
    ''' </summary>
    Private Const PlusOperator As String = "+"

    ''' <summary>
    ''' Member and accessor keywords, again lowercase C# spellings. CsValueKeyword is the implicit
    ''' parameter name inside a C# set accessor.
    ''' </summary>
    Private Const ConstKeyword2 As String = "const"
    Private Const VoidKeyword As String = "void"
    Private Const CsReturnKeyword As String = "return"
    Private Const CsGetKeyword As String = "get"
    Private Const CsSetKeyword As String = "set"
    Private Const CsPrivateKeyword As String = "private"
    Private Const CsPublicKeyword As String = "public"
    Private Const CsProtectedKeyword As String = "protected"
    Private Const CsValueKeyword As String = "value"
    Private Const OpenBracketSixth As String = "["
    Private Const CloseBracketFifth As String = "]"
    ''' <summary>
    ''' ThisKeyword and ThisKeywordAlt hold identical text, so either name compares the same way.
    ''' </summary>
    Private Const ThisKeyword As String = "this"
    Private Const ThisKeywordAlt As String = "this"


    ''' <summary>
    ''' Picks the glyph for an element from its kind and access, and for methods also from its
    ''' member kind. Kinds not listed below return GlyphKind.None. Within each kind, an access value
    ''' not matched explicitly falls back to that kind's private glyph.
    ''' </summary>
    Friend Shared Function GetGlyph(ByVal Host As AddInHost, ByVal eLanguage As ExecutionFlags, _
                                           ByVal eKind As AddInSupport.DeclarationKind, _
                                           ByVal eAccess As AddInSupport.AccessLevel, _
                                           ByVal eMemberKind As AddInSupport.MemberRole) As AddInSupport.GlyphKind
        ' Starts as None. The outer Select has no Case Else, so any declaration kind without its
        ' own Case reaches the Return with this value. The Host argument is not read anywhere in
        ' the method.
        Dim eGlyph As AddInSupport.GlyphKind = AddInSupport.GlyphKind.None

        ' Only eKind picks the branch. Most branches then look at eAccess, some also at eLanguage,
        ' and only the Method branch looks at eMemberKind.
        Select Case eKind
            Case AddInSupport.DeclarationKind.Namespace
                eGlyph = AddInSupport.GlyphKind.Namespace

            Case AddInSupport.DeclarationKind.ImportStatement
                eGlyph = AddInSupport.GlyphKind.ImportGlyph

            Case AddInSupport.DeclarationKind.Field
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.FieldPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.FieldProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.FieldPrivate
                    ' ProtectedFriend shares the Friend glyph and has no icon of its own. The
                    ' language only chooses between the Friend and Internal variants: Option2 gets
                    ' Friend and every other language gets Internal. The same pattern repeats for
                    ' the kinds below.
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        ' Worked example: a Field with ProtectedFriendAccess under any language
                        ' other than Option2 fails this test and gets FieldInternal. With Option2
                        ' it gets FieldFriend.
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.FieldFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.FieldInternal
                        End If
                    ' Any access value other than the four named above, for example one added to
                    ' AccessLevel later, lands here and shows the private field glyph.
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.FieldPrivate
                End Select

            ' Interfaces follow the same four-way access split and Friend/Internal language choice
            ' as fields.
            Case AddInSupport.DeclarationKind.Interface
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.InterfacePublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.InterfaceProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.InterfacePrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.InterfaceFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.InterfaceInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.InterfacePrivate
                End Select

            ' Modules have no public, protected or private icons. Only Friend and ProtectedFriend
            ' get ModuleFriend, and every other access, including public, gets ModuleGlyph. Unlike
            ' the other kinds, language plays no part here.
            Case AddInSupport.DeclarationKind.Module
                Select Case eAccess
                    ' PrivateAccess and the Case Else below both give Module, so removing this
                    ' case would not change any result.
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.Module
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        eGlyph = AddInSupport.GlyphKind.ModuleFriend
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.Module
                End Select

            ' Classes use the same access mapping, so Class + PublicAccess gives ClassPublic under
            ' every language.
            Case AddInSupport.DeclarationKind.Class
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.ClassPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.ClassProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.ClassPrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.ClassFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.ClassInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.ClassPrivate
                End Select

            Case AddInSupport.DeclarationKind.Method
                ' Operators are methods told apart only by eMemberKind. Any other member kind,
                ' including the default value, uses the method glyphs.
                If eMemberKind = AddInSupport.MemberRole.Operator Then
                    ' Operator glyph mapping, for example Method + Operator + PrivateAccess gives
                    ' OperatorPrivate. eMemberKind decides between operator and method glyphs
                    ' before eAccess is looked at.
                    Select Case eAccess
                        Case AddInSupport.AccessLevel.PublicAccess
                            eGlyph = AddInSupport.GlyphKind.OperatorPublic
                        Case AddInSupport.AccessLevel.ProtectedAccess
                            eGlyph = AddInSupport.GlyphKind.OperatorProtected
                        Case AddInSupport.AccessLevel.PrivateAccess
                            eGlyph = AddInSupport.GlyphKind.OperatorPrivate
                        Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                            If eLanguage = ExecutionFlags.Option2 Then
                                eGlyph = AddInSupport.GlyphKind.OperatorFriend
                            Else
                                eGlyph = AddInSupport.GlyphKind.OperatorInternal
                            End If
                        Case Else
                            eGlyph = AddInSupport.GlyphKind.OperatorPrivate
                    End Select
                Else
                    ' Plain method glyphs. Constructors, functions, subs and any other
                    ' non-operator role all end up here, so they cannot be told apart by glyph.
                    Select Case eAccess
                        Case AddInSupport.AccessLevel.PublicAccess
                            eGlyph = AddInSupport.GlyphKind.MethodPublic
                        Case AddInSupport.AccessLevel.ProtectedAccess
                            eGlyph = AddInSupport.GlyphKind.MethodProtected
                        Case AddInSupport.AccessLevel.PrivateAccess
                            eGlyph = AddInSupport.GlyphKind.MethodPrivate
                        Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                            If eLanguage = ExecutionFlags.Option2 Then
                                eGlyph = AddInSupport.GlyphKind.MethodFriend
                            Else
                                eGlyph = AddInSupport.GlyphKind.MethodInternal
                            End If
                        Case Else
                            eGlyph = AddInSupport.GlyphKind.MethodPrivate
                    End Select
                End If

            ' Constants get their own glyph family, separate from Field, even though both hold
            ' values.
            Case AddInSupport.DeclarationKind.Constant
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.ConstantPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.ConstantProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.ConstantPrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.ConstantFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.ConstantInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.ConstantPrivate
                End Select

            ' Structures follow the same pattern as classes. With Option2, StructureFriend
            ' replaces StructureInternal for Friend and ProtectedFriend access.
            Case AddInSupport.DeclarationKind.Structure
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.StructurePublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.StructureProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.StructurePrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.StructureFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.StructureInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.StructurePrivate
                End Select

            ' Access is ignored for locals. Outside Option2 a local shows the private property
            ' glyph.
            Case AddInSupport.DeclarationKind.LocalVariable
                ' Only the language decides this branch: eAccess and eMemberKind have no effect.
                ' Option2 gets the dedicated LocalVariable glyph.
                If eLanguage = ExecutionFlags.Option2 Then
                    eGlyph = AddInSupport.GlyphKind.LocalVariable
                Else
                    eGlyph = AddInSupport.GlyphKind.PropertyPrivate
                End If

            ' Getters, setters and indexers share the property glyphs. An accessor passed with its
            ' own access level shows that level on the property icon.
            Case AddInSupport.DeclarationKind.Property, AddInSupport.DeclarationKind.PropertyGetter, _
                 AddInSupport.DeclarationKind.PropertySetter, AddInSupport.DeclarationKind.Indexer
                ' Worked example: a PropertySetter passed with ProtectedAccess gives
                ' PropertyProtected, whatever the access of the property that owns it.
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.PropertyPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.PropertyProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.PropertyPrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.PropertyFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.PropertyInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.PropertyPrivate
                End Select

            ' Add, remove and raise accessors share the event glyphs in the same way.
            Case AddInSupport.DeclarationKind.Event, AddInSupport.DeclarationKind.EventAddElement, _
                 AddInSupport.DeclarationKind.EventRemoveElement, AddInSupport.DeclarationKind.EventRaiseElement
                ' Event mapping: Event + FriendAccess gives EventFriend with Option2 and
                ' EventInternal otherwise.
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.EventPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.EventProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.EventPrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.EventFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.EventInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.EventPrivate
                End Select

            ' Enums use the same access mapping. The items inside an enum are a separate kind,
            ' EnumMember, handled near the end.
            Case AddInSupport.DeclarationKind.Enum
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.EnumPublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.EnumProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.EnumPrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.EnumFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.EnumInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.EnumPrivate
                End Select

            ' Delegates use the same access mapping, for example Delegate + ProtectedFriendAccess
            ' with Option2 gives DelegateFriend.
            Case AddInSupport.DeclarationKind.Delegate
                Select Case eAccess
                    Case AddInSupport.AccessLevel.PublicAccess
                        eGlyph = AddInSupport.GlyphKind.DelegatePublic
                    Case AddInSupport.AccessLevel.ProtectedAccess
                        eGlyph = AddInSupport.GlyphKind.DelegateProtected
                    Case AddInSupport.AccessLevel.PrivateAccess
                        eGlyph = AddInSupport.GlyphKind.DelegatePrivate
                    Case AddInSupport.AccessLevel.FriendAccess, AddInSupport.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = AddInSupport.GlyphKind.DelegateFriend
                        Else
                            eGlyph = AddInSupport.GlyphKind.DelegateInternal
                        End If
                    Case Else
                        eGlyph = AddInSupport.GlyphKind.DelegatePrivate
                End Select

            ' Enum members and parameters get one glyph regardless of access or language.
            Case AddInSupport.DeclarationKind.EnumMember
                ' EnumItem is returned for every enum member, so two members can never differ in
                ' icon.
                eGlyph = AddInSupport.GlyphKind.EnumItem

            Case AddInSupport.DeclarationKind.Parameter
                eGlyph = AddInSupport.GlyphKind.Parameter

        End Select

        ' The method has a single exit, so every path, including an unmatched kind, returns
        ' through this line.
        Return eGlyph

    End Function

    ''' <summary>
    ''' Returns the RootNamespace project property. It returns "" when Project is Nothing, when
    ''' Language is not Option2, or when the project kind is MiscellaneousFiles, so callers get
    ''' "" rather than Nothing in those cases.
    ''' </summary>
    Friend Shared Function GetRootNamespace(ByVal Project As ProjectInfo) As String
        ' eKind and eLanguage are only given values inside the Nothing check, so they are read
        ' only when Project exists.
        Dim eKind As Definitions.ProjectKind
        Dim eLanguage As ExecutionFlags
        ' Value starts as "", so every path that skips the property lookup returns "" without
        ' further work.
        Dim Value As String = ""

        If Project IsNot Nothing Then
            eKind = Project.ProjectKind
            eLanguage = Project.Language
            ' Both checks come before GetProjectPropertyValue, so a MiscellaneousFiles project is
            ' never asked for the property.
            If eLanguage = ExecutionFlags.Option2 AndAlso eKind <> Definitions.ProjectKind.MiscellaneousFiles Then
                ' The property is looked up by the literal name "RootNamespace", and the result is
                ' converted to a String by StringHelpers.ToStringOrEmpty before it is stored.
                Value = StringHelpers.ToStringOrEmpty(Project.GetProjectPropertyValue("RootNamespace"))
            End If
        End If
        ' Worked example: a project whose Language is Option4 fails the test above, skips the
        ' lookup and returns "".
        Return Value
    End Function

    ''' <summary>
    ''' Never gives False. Conditional gives True only when the language is Option4. Every other
    ''' request value, including any not listed, gives True.
    ''' </summary>
    Friend Shared Function IsRegionVisible(ByVal eRequest As PageKindRequest, ByVal eLanguage As ExecutionFlags) As Boolean
        ' Starts as False, but every Case below assigns bVisible, so this default is overwritten
        ' on each path.
        Dim bVisible As Boolean = False

        Select Case eRequest
            ' Two paths give False: the Never request, and a Conditional request whose language is
            ' not Option4.
            Case PageKindRequest.Never
                bVisible = False

            Case PageKindRequest.Conditional
                ' Worked example: Conditional with Option4 gives True. Conditional with Option2
                ' takes the Else branch and gives False.
                If eLanguage = ExecutionFlags.Option4 Then
                    bVisible = True
                Else
                    bVisible = False
                End If

            Case Else
                ' Any request other than Never or Conditional is visible whatever the language, so
                ' a value added to PageKindRequest later shows by default.
                bVisible = True
        End Select

        Return bVisible
    End Function

    ''' <summary>
    ''' Numbering starts at 1, so a default or zero AccessorKind value matches neither Primary nor
    ''' Secondary.
    ''' </summary>
    Private Enum AccessorKind As Integer
        Primary = 1
        Secondary = 2
    End Enum
End Class
