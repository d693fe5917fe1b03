Partial Friend Class LanguageSyntax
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
    Private Const Semicolon As Char = ";"c
    Private Const LineComment As String = "//"
    Private Const DocComment As String = "///"

    Private Const CsNamespaceKeyword As String = "namespace"
    Private Const ClassKeyword As String = "class"
    Private Const StructKeyword As String = "struct"
    Private Const CsInterfaceKeyword As String = "interface"
    Private Const CsDelegateKeyword As String = "delegate"
    Private Const CsEnumKeyword As String = "enum"
    Private Const CaseKeyword2 As String = "case"
    Private Const SwitchKeyword2 As String = "switch"
    Private Const BreakStatement2 As String = "break;"
    Private Const ColonSeparator As String = ":"
    Private Const OpenBrace3 As String = "{"
    Private Const CloseBrace3 As String = "}"
    ''' <summary>
    ''' This is the four-character text "\n" including its double quotes, as a C# string literal
    ''' appears in source. It is not a newline character.
    ''' </summary>
    Private Const NewlineLiteral As String = """\n"""
    Private Const PlusOperator As String = "+"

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
    Private Const ThisKeyword As String = "this"
    Private Const ThisKeywordAlt As String = "this"


    ''' <summary>
    ''' Picks the glyph for an element from its kind and access, and for methods also from its
    ''' member kind. Kinds not listed below return GlyphKind.None. Within each kind, an access value
    ''' not matched explicitly falls back to that kind's private glyph.
    ''' </summary>
    Friend Shared Function ResolveModifier(ByVal Host As AddInHost, ByVal eLanguage As ExecutionFlags, _
                                           ByVal eKind As Definitions.ElementKind2, _
                                           ByVal eAccess As Definitions.AccessLevel, _
                                           ByVal eMemberKind As Definitions.MemberKind) As Definitions.GlyphKind
        Dim eGlyph As Definitions.GlyphKind = Definitions.GlyphKind.None

        Select Case eKind
            Case Definitions.ElementKind2.NamespaceBlock
                eGlyph = Definitions.GlyphKind.NamespaceGlyph

            Case Definitions.ElementKind2.ImportStatement
                eGlyph = Definitions.GlyphKind.ImportGlyph

            Case Definitions.ElementKind2.Field
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.FieldPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.FieldProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.FieldPrivate
                    ' ProtectedFriend shares the Friend glyph and has no icon of its own. The
                    ' language only chooses between the Friend and Internal variants: Option2 gets
                    ' Friend and every other language gets Internal. The same pattern repeats for
                    ' the kinds below.
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.FieldFriend
                        Else
                            eGlyph = Definitions.GlyphKind.FieldInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.FieldPrivate
                End Select

            Case Definitions.ElementKind2.InterfaceType
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.InterfacePublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.InterfaceProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.InterfacePrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.InterfaceFriend
                        Else
                            eGlyph = Definitions.GlyphKind.InterfaceInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.InterfacePrivate
                End Select

            ' Modules have no public, protected or private icons. Only Friend and ProtectedFriend
            ' get ModuleFriend, and every other access, including public, gets ModuleGlyph. Unlike
            ' the other kinds, language plays no part here.
            Case Definitions.ElementKind2.ModuleType
                Select Case eAccess
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.ModuleGlyph
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        eGlyph = Definitions.GlyphKind.ModuleFriend
                    Case Else
                        eGlyph = Definitions.GlyphKind.ModuleGlyph
                End Select

            Case Definitions.ElementKind2.ClassType
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.ClassPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.ClassProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.ClassPrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.ClassFriend
                        Else
                            eGlyph = Definitions.GlyphKind.ClassInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.ClassPrivate
                End Select

            Case Definitions.ElementKind2.Method
                ' Operators are methods told apart only by eMemberKind. Any other member kind,
                ' including the default value, uses the method glyphs.
                If eMemberKind = Definitions.MemberKind.UserOperator Then
                    Select Case eAccess
                        Case Definitions.AccessLevel.PublicAccess
                            eGlyph = Definitions.GlyphKind.OperatorPublic
                        Case Definitions.AccessLevel.ProtectedAccess
                            eGlyph = Definitions.GlyphKind.OperatorProtected
                        Case Definitions.AccessLevel.PrivateAccess
                            eGlyph = Definitions.GlyphKind.OperatorPrivate
                        Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                            If eLanguage = ExecutionFlags.Option2 Then
                                eGlyph = Definitions.GlyphKind.OperatorFriend
                            Else
                                eGlyph = Definitions.GlyphKind.OperatorInternal
                            End If
                        Case Else
                            eGlyph = Definitions.GlyphKind.OperatorPrivate
                    End Select
                Else
                    Select Case eAccess
                        Case Definitions.AccessLevel.PublicAccess
                            eGlyph = Definitions.GlyphKind.MethodPublic
                        Case Definitions.AccessLevel.ProtectedAccess
                            eGlyph = Definitions.GlyphKind.MethodProtected
                        Case Definitions.AccessLevel.PrivateAccess
                            eGlyph = Definitions.GlyphKind.MethodPrivate
                        Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                            If eLanguage = ExecutionFlags.Option2 Then
                                eGlyph = Definitions.GlyphKind.MethodFriend
                            Else
                                eGlyph = Definitions.GlyphKind.MethodInternal
                            End If
                        Case Else
                            eGlyph = Definitions.GlyphKind.MethodPrivate
                    End Select
                End If

            Case Definitions.ElementKind2.Constant
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.ConstantPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.ConstantProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.ConstantPrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.ConstantFriend
                        Else
                            eGlyph = Definitions.GlyphKind.ConstantInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.ConstantPrivate
                End Select

            Case Definitions.ElementKind2.StructureType
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.StructurePublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.StructureProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.StructurePrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.StructureFriend
                        Else
                            eGlyph = Definitions.GlyphKind.StructureInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.StructurePrivate
                End Select

            ' Access is ignored for locals. Outside Option2 a local shows the private property
            ' glyph.
            Case Definitions.ElementKind2.LocalVariable
                If eLanguage = ExecutionFlags.Option2 Then
                    eGlyph = Definitions.GlyphKind.LocalVariableGlyph
                Else
                    eGlyph = Definitions.GlyphKind.PropertyPrivate
                End If

            ' Getters, setters and indexers share the property glyphs. An accessor passed with its
            ' own access level shows that level on the property icon.
            Case Definitions.ElementKind2.PropertyMember, Definitions.ElementKind2.PropertyGetter, _
                 Definitions.ElementKind2.PropertySetter, Definitions.ElementKind2.Indexer
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.PropertyPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.PropertyProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.PropertyPrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.PropertyFriend
                        Else
                            eGlyph = Definitions.GlyphKind.PropertyInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.PropertyPrivate
                End Select

            ' Add, remove and raise accessors share the event glyphs in the same way.
            Case Definitions.ElementKind2.EventMember, Definitions.ElementKind2.EventAddAccessor, _
                 Definitions.ElementKind2.EventRemoveAccessor, Definitions.ElementKind2.EventRaiseAccessor
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.EventPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.EventProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.EventPrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.EventFriend
                        Else
                            eGlyph = Definitions.GlyphKind.EventInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.EventPrivate
                End Select

            Case Definitions.ElementKind2.EnumType
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.EnumPublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.EnumProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.EnumPrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.EnumFriend
                        Else
                            eGlyph = Definitions.GlyphKind.EnumInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.EnumPrivate
                End Select

            Case Definitions.ElementKind2.DelegateType
                Select Case eAccess
                    Case Definitions.AccessLevel.PublicAccess
                        eGlyph = Definitions.GlyphKind.DelegatePublic
                    Case Definitions.AccessLevel.ProtectedAccess
                        eGlyph = Definitions.GlyphKind.DelegateProtected
                    Case Definitions.AccessLevel.PrivateAccess
                        eGlyph = Definitions.GlyphKind.DelegatePrivate
                    Case Definitions.AccessLevel.FriendAccess, Definitions.AccessLevel.ProtectedFriendAccess
                        If eLanguage = ExecutionFlags.Option2 Then
                            eGlyph = Definitions.GlyphKind.DelegateFriend
                        Else
                            eGlyph = Definitions.GlyphKind.DelegateInternal
                        End If
                    Case Else
                        eGlyph = Definitions.GlyphKind.DelegatePrivate
                End Select

            ' Enum members and parameters get one glyph regardless of access or language.
            Case Definitions.ElementKind2.EnumMember
                eGlyph = Definitions.GlyphKind.EnumMemberGlyph

            Case Definitions.ElementKind2.Parameter
                eGlyph = Definitions.GlyphKind.ParameterGlyph

        End Select

        Return eGlyph

    End Function

    ''' <summary>
    ''' Returns the RootNamespace project property. It returns "" when Project is Nothing, when
    ''' BuildTarget is not Option2, or when the project kind is MiscellaneousFiles, so callers get
    ''' "" rather than Nothing in those cases.
    ''' </summary>
    Friend Shared Function GetRootNamespace(ByVal Project As ProjectInfo) As String
        Dim eKind As Definitions.ProjectKind
        Dim eLanguage As ExecutionFlags
        Dim Value As String = ""

        If Project IsNot Nothing Then
            eKind = Project.ProjectKind
            eLanguage = Project.BuildTarget
            ' Both checks come before GetProjectPropertyValue, so a MiscellaneousFiles project is
            ' never asked for the property.
            If eLanguage = ExecutionFlags.Option2 AndAlso eKind <> Definitions.ProjectKind.MiscellaneousFiles Then
                Value = StringHelpers.ToStringOrEmpty(Project.GetProjectPropertyValue("RootNamespace"))
            End If
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Never gives False. Conditional gives True only when the language is Option4. Every other
    ''' request value, including any not listed, gives True.
    ''' </summary>
    Friend Shared Function IsRegionVisible(ByVal eRequest As PageKindRequest, ByVal eLanguage As ExecutionFlags) As Boolean
        Dim bVisible As Boolean = False

        Select Case eRequest
            Case PageKindRequest.Never
                bVisible = False

            Case PageKindRequest.Conditional
                If eLanguage = ExecutionFlags.Option4 Then
                    bVisible = True
                Else
                    bVisible = False
                End If

            Case Else
                bVisible = True
        End Select

        Return bVisible
    End Function

    Private Enum AccessorKind As Integer
        Primary = 1
        Secondary = 2
    End Enum
End Class
