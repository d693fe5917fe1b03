''' <summary>
''' Holds one language's sort rules, grouped by the kind of block that contains a member, persists
''' them as page settings, and picks the rule a declaration matches. FindMatchingRule takes the
''' parent's kind as the key and walks that group's rules in stored order. It stops at the first
''' rule that MatchesRule accepts; MatchesRule checks the code element kind, then the access level,
''' then every context flag through MatchesContext. The matched rule's Index is set to its position,
''' and SortItemComparer uses it as the priority, with lower positions sorting first. LoadSettings
''' and SaveSettings iterate the same keys, so each group round-trips by its element-kind name.
''' </summary>
Friend MustInherit Class SortOptionsBase
    Inherits OptionsPageBase

    ''' <summary>
    ''' Language flag given by the subclass; it decides whether a Module group exists and is passed
    ''' to Title and to rule loading.
    ''' </summary>
    Private m_Language As ExecutionFlags
    ''' <summary>
    ''' One ordered rule list per container kind. A list's order is the sort priority of its rules,
    ''' and a container kind with no entry gives its members no rule at all.
    ''' </summary>
    Private m_RulesByContainerKind As Dictionary(Of AddInSupport.DeclarationKind, List(Of TextChildCodeElement))

    Friend Sub New( _
        ByVal Host As AddInHost, _
        ByVal Resources As Definitions.ResourceProvider, _
        ByVal Language As ExecutionFlags, _
        ByVal SerializationKey As String, _
        ByVal Order As Integer)

        MyBase.New(Host, SerializationKey, Resources, "", "TextNone", Order, AddInSupport.OptionsCategory.CodeElements)
        Me.m_RulesByContainerKind = New Dictionary(Of AddInSupport.DeclarationKind, List(Of TextChildCodeElement))

        Me.m_Language = Language
        ' Only these container kinds get groups; members of an enum, a method or any other block
        ' find no list and fall back to the comparer's unmatched handling.
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Namespace, New List(Of TextChildCodeElement))
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Class, New List(Of TextChildCodeElement))
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Structure, New List(Of TextChildCodeElement))
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Interface, New List(Of TextChildCodeElement))
        ' Module blocks get a group only for the Option2 flag, so under any other flag the members
        ' of a module match no rule.
        If Language = ExecutionFlags.Option2 Then
            Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Module, New List(Of TextChildCodeElement))
        End If
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Property, New List(Of TextChildCodeElement))
        Me.m_RulesByContainerKind.Add(AddInSupport.DeclarationKind.Event, New List(Of TextChildCodeElement))
    End Sub

    Friend Overrides ReadOnly Property Title() As String
        Get
            ' The page title is the display name of this instance's language flag.
            Return LanguageNameMap.GetDisplayName(Me.Host, Me.m_Language, AddInSupport.DisplayScope.NoLink)
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New ChildrenOrderControl
    End Function

    Protected Overrides Sub LoadSettings(ByVal Node As System.Xml.XmlNode)
        Dim Key As AddInSupport.DeclarationKind
        Dim ElementName As String

        ' Keys are fixed by the constructor, so loading fills the existing lists and never adds a
        ' group.
        For Each Key In Me.m_RulesByContainerKind.Keys
            ElementName = CodeModelItem.GetElementKindName(Key)
            ' Cleared first so each list holds only what this load adds, even if settings are
            ' loaded again.
            Me.m_RulesByContainerKind(Key).Clear()
            FilterHelper.LoadChildItems(Me.Host, Me.m_Language, Node, Me.m_RulesByContainerKind(Key), ElementName, AddressOf TextChildCodeElement.CreateChild)
        Next
    End Sub

    Protected Overrides Sub SaveSettings(ByVal Writer As System.Xml.XmlTextWriter)
        Dim Key As AddInSupport.DeclarationKind
        Dim ElementName As String

        ' Each group is written under its element-kind name, the same name LoadSettings reads it
        ' back by, so both methods must derive names the same way.
        For Each Key In Me.m_RulesByContainerKind.Keys
            ElementName = CodeModelItem.GetElementKindName(Key)
            FilterHelper.WriteItems(Writer, Me.m_RulesByContainerKind(Key), ElementName)
        Next
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property Kind() As ExecutionFlags
        Get
            Return Me.m_Language
        End Get
    End Property

    Friend ReadOnly Property GetElementGroups() As Dictionary(Of AddInSupport.DeclarationKind, List(Of TextChildCodeElement))
        Get
            ' Each read goes through EnsureLoaded first; FindMatchingRule reaches the rules only
            ' through this property.
            Me.EnsureLoaded()
            Return Me.m_RulesByContainerKind
        End Get
    End Property

    ''' <summary>
    ''' Tests one member against one rule through three gates: the mapped code element kind must
    ''' equal the rule's Kind, the access level must pass, and every context flag set in the rule
    ''' must hold. Res starts False, so failing either of the first two gates returns False without
    ''' looking at contexts.
    ''' </summary>
    Private Function MatchesRule(ByVal Member As CodeModelItem, ByVal Rule As TextChildCodeElement) As Boolean
        Dim Res As Boolean
        Dim MemberKind As AddInSupport.CodeElementKind
        Dim Flag As AddInSupport.ChildContextKind

        MemberKind = Me.GetCodeElementKind(Member)

        If Rule.Kind = MemberKind Then
            ' NoModifier in the rule accepts any access. Otherwise the rule's access bits and the
            ' member's must share at least one bit, so a rule combining two levels matches a
            ' member at either.
            If Rule.Accesses = AddInSupport.AccessLevel.NoModifier OrElse (Rule.Accesses And Member.GetAccessLevel) <> 0 Then
                ' A rule whose Contexts equals ccfAny exactly skips all context checks.
                If Rule.Contexts = AddInSupport.ChildContextKind.ccfAny Then
                    Res = True

                Else
                    ' Contexts are combined with AND: Res starts True and drops to False at the
                    ' first set flag the member fails. For example, a rule with both a shared flag
                    ' and an overloaded flag needs both to hold.
                    Res = True
                    For Each Flag In System.Enum.GetValues(GetType(AddInSupport.ChildContextKind))
                        ' Only enum values that share a bit with the rule's Contexts are tested; a
                        ' zero-valued member of the enum never is.
                        If (Rule.Contexts And Flag) <> 0 Then
                            If Not Me.MatchesContext(Member, Flag) Then
                                Res = False
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return Res
    End Function

    ''' <summary>
    ''' Answers one context flag for a member, and each Not flag is the exact negation of its
    ''' partner's check. A flag not listed below leaves Res at False, so a rule carrying it never
    ''' matches.
    ''' </summary>
    Private Function MatchesContext(ByVal Var As CodeModelItem, ByVal Flag As AddInSupport.ChildContextKind) As Boolean
        Dim Res As Boolean

        Select Case Flag
            Case AddInSupport.ChildContextKind.ccfShared : Res = Var.IsSharedMember
            Case AddInSupport.ChildContextKind.ccfNotShared : Res = Not Var.IsSharedMember
            Case AddInSupport.ChildContextKind.ccfOverride : Res = Var.HasOverrideModifier
            Case AddInSupport.ChildContextKind.ccfNotOverride : Res = Not Var.HasOverrideModifier
            Case AddInSupport.ChildContextKind.ccfReadOnly : Res = Var.HasConstModifier
            Case AddInSupport.ChildContextKind.ccfNotReadOnly : Res = Not Var.HasConstModifier
            Case AddInSupport.ChildContextKind.ccfVirtual : Res = Var.HasInheritanceModifier
            Case AddInSupport.ChildContextKind.ccfNotVirtual : Res = Not Var.HasInheritanceModifier
            Case AddInSupport.ChildContextKind.ccfVolatile : Res = Var.HasDefaultOrVolatileModifier
            Case AddInSupport.ChildContextKind.ccfNotVolatile : Res = Not Var.HasDefaultOrVolatileModifier
            Case AddInSupport.ChildContextKind.ccfPropertyWithGetAndSet : Res = Var.IsReadWriteProperty
            Case AddInSupport.ChildContextKind.ccfPropertyWithOnlySet : Res = Var.IsWriteOnlyProperty
            ' Get-only is not checked directly; it is derived as neither write-only nor
            ' read-write.
            Case AddInSupport.ChildContextKind.ccfPropertyWithOnlyGet : Res = Not (Var.IsWriteOnlyProperty OrElse Var.IsReadWriteProperty)
            Case AddInSupport.ChildContextKind.ccfWithEvents : Res = Var.IsWithEventsField
            Case AddInSupport.ChildContextKind.ccfNotWithEvents : Res = Not Var.IsWithEventsField
            ' Only the three function-like roles give True, and any other role leaves Res False;
            ' the sub-like roles below work the same way.
            Case AddInSupport.ChildContextKind.ccfMethodWithReturnType
                Select Case Var.GetMemberKind
                    Case AddInSupport.MemberRole.Function, AddInSupport.MemberRole.DelegateFunction, AddInSupport.MemberRole.DeclareFunction
                        Res = True
                End Select
            Case AddInSupport.ChildContextKind.ccfMethodWithoutReturnType
                Select Case Var.GetMemberKind
                    Case AddInSupport.MemberRole.Sub, AddInSupport.MemberRole.DelegateSub, AddInSupport.MemberRole.DeclareSub
                        Res = True
                End Select
            Case AddInSupport.ChildContextKind.ccfPartial : Res = Var.IsShadows
            Case AddInSupport.ChildContextKind.ccfNotPartial : Res = Not Var.IsShadows
            Case AddInSupport.ChildContextKind.ccfEventHandler : Res = Var.IsEventHandler
            Case AddInSupport.ChildContextKind.ccfNotEventHandler : Res = Not Var.IsEventHandler
            Case AddInSupport.ChildContextKind.ccfGeneric : Res = Var.IsGenericElement
            Case AddInSupport.ChildContextKind.ccfNotGeneric : Res = Not Var.IsGenericElement
            Case AddInSupport.ChildContextKind.ccfOverloaded : Res = Var.IsOverloadedMember
            Case AddInSupport.ChildContextKind.ccfNotOverloaded : Res = Not Var.IsOverloadedMember
            Case AddInSupport.ChildContextKind.ccfExtern : Res = Var.HasDllImportAttribute
            Case AddInSupport.ChildContextKind.ccfNotExtern : Res = Not Var.HasDllImportAttribute
            Case AddInSupport.ChildContextKind.ccfAutoProperty : Res = Var.IsAutoProperty
            Case AddInSupport.ChildContextKind.ccfNotAutoProperty : Res = Not Var.IsAutoProperty
            Case AddInSupport.ChildContextKind.ccfShadows : Res = Var.HasNewModifier
            Case AddInSupport.ChildContextKind.ccfNotShadows : Res = Not Var.HasNewModifier
            Case AddInSupport.ChildContextKind.ccfAbstract : Res = Var.IsAbstractMember
            Case AddInSupport.ChildContextKind.ccfNotAbstract : Res = Not Var.IsAbstractMember
            Case AddInSupport.ChildContextKind.ccfDefault : Res = Var.IsDefaultProperty
            Case AddInSupport.ChildContextKind.ccfNotDefault : Res = Not Var.IsDefaultProperty
            Case AddInSupport.ChildContextKind.ccfAbstractClass : Res = Var.IsAbstractMember
            Case AddInSupport.ChildContextKind.ccfNotAbstractClass : Res = Not Var.IsAbstractMember
            Case AddInSupport.ChildContextKind.ccfFinal : Res = Var.CanBeModified(Definitions.RefactorMode.IsByVal)
            Case AddInSupport.ChildContextKind.ccfNotFinal : Res = Not Var.CanBeModified(Definitions.RefactorMode.IsByVal)
            Case AddInSupport.ChildContextKind.ccfDeclare : Res = Var.IsOverrides
            Case AddInSupport.ChildContextKind.ccfNotDeclare : Res = Not Var.IsOverrides
            Case AddInSupport.ChildContextKind.ccfSealed : Res = Var.IsNotOverridable
            Case AddInSupport.ChildContextKind.ccfNotSealed : Res = Not Var.IsNotOverridable
        End Select

        Return Res
    End Function

    ''' <summary>
    ''' Maps a member's declaration kind to the code element kind that rules are written against.
    ''' Kinds not listed, such as the Option, imports and attribute kinds, stay None, so they match
    ''' only a rule whose Kind is None.
    ''' </summary>
    Private Function GetCodeElementKind(ByVal Var As CodeModelItem) As AddInSupport.CodeElementKind
        Dim Res As AddInSupport.CodeElementKind = AddInSupport.CodeElementKind.None

        Select Case Var.GetKind
            Case AddInSupport.DeclarationKind.Namespace : Res = AddInSupport.CodeElementKind.Namespace
            Case AddInSupport.DeclarationKind.Class : Res = AddInSupport.CodeElementKind.Class
            Case AddInSupport.DeclarationKind.Structure : Res = AddInSupport.CodeElementKind.Structure
            Case AddInSupport.DeclarationKind.Module : Res = AddInSupport.CodeElementKind.Module
            Case AddInSupport.DeclarationKind.Interface : Res = AddInSupport.CodeElementKind.Interface
            Case AddInSupport.DeclarationKind.Enum : Res = AddInSupport.CodeElementKind.Enum
            Case AddInSupport.DeclarationKind.Delegate : Res = AddInSupport.CodeElementKind.Delegate
            Case AddInSupport.DeclarationKind.Event : Res = AddInSupport.CodeElementKind.Event
            Case AddInSupport.DeclarationKind.Property
                ' Indexers get their own DefaultProperty kind, so a Property rule does not catch
                ' them.
                If Var.IsIndexer Then
                    Res = AddInSupport.CodeElementKind.DefaultProperty
                Else
                    Res = AddInSupport.CodeElementKind.Property
                End If
            ' Methods and external declarations are split by member role. Every role not listed,
            ' such as ordinary subs and functions, maps to Method.
            Case AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration
                Select Case Var.GetMemberKind
                    Case AddInSupport.MemberRole.Constructor : Res = AddInSupport.CodeElementKind.Constructor
                    Case AddInSupport.MemberRole.Destructor : Res = AddInSupport.CodeElementKind.Destructor
                    Case AddInSupport.MemberRole.SharedConstructor : Res = AddInSupport.CodeElementKind.StaticConstructor
                    Case AddInSupport.MemberRole.Operator : Res = AddInSupport.CodeElementKind.Operator
                    Case AddInSupport.MemberRole.ConversionOperator : Res = AddInSupport.CodeElementKind.ConversionOperator
                    Case AddInSupport.MemberRole.PropertyGet : Res = AddInSupport.CodeElementKind.PropertyGetter
                    Case AddInSupport.MemberRole.PropertySet : Res = AddInSupport.CodeElementKind.PropertySetter
                    Case AddInSupport.MemberRole.EventAccessor : Res = AddInSupport.CodeElementKind.EventAccessor
                    Case Else : Res = AddInSupport.CodeElementKind.Method
                End Select
            ' Instance, shared, structure and local fields all become Field, so one Field rule
            ' covers them all, and sharedness is left to context flags such as ccfShared.
            Case AddInSupport.DeclarationKind.Field, AddInSupport.DeclarationKind.SharedField, AddInSupport.DeclarationKind.StructField, AddInSupport.DeclarationKind.LocalVariable
                Res = AddInSupport.CodeElementKind.Field
            Case AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.SharedConstant, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.LocalConstant
                Res = AddInSupport.CodeElementKind.Constant
        End Select

        Return Res
    End Function

    ''' <summary>
    ''' Returns the first rule, in list order, from the group keyed by the declaration's parent kind
    ''' that the member satisfies. It returns Nothing when Decl is Nothing, when its source is a
    ''' range or anything other than a code model member, when the container kind has no group, or
    ''' when no rule matches.
    ''' </summary>
    Friend Function FindMatchingRule(ByVal Decl As SortItem) As TextChildCodeElement
        Dim Res As TextChildCodeElement = Nothing
        Dim Key As AddInSupport.DeclarationKind
        Dim Rules As List(Of TextChildCodeElement)
        Dim Member As CodeModelItem
        Dim Rule As TextChildCodeElement

        If Decl IsNot Nothing Then
            If TypeOf Decl.Source Is CodeElementRange Then
                '< c'est un import
            ElseIf TypeOf Decl.Source Is CodeModelItem Then
                Member = CType(Decl.Source, CodeModelItem)
                ' The group is chosen by the containing block, not by the member itself, so a
                ' field inside a Class uses the Class list. A member with no parent uses the
                ' Namespace group.
                Dim Block As CodeModelItem = Member.GetParent
                If Block IsNot Nothing Then
                    Key = Block.GetKind
                Else
                    Key = AddInSupport.DeclarationKind.Namespace
                End If

                ' ContainsKey guards container kinds without a group, such as Enum, or Module
                ' under any flag but Option2.
                If Me.GetElementGroups.ContainsKey(Key) Then
                    Rules = Me.GetElementGroups.Item(Key)
                    ' An index-based loop keeps the rule's position known. The first match wins,
                    ' so an earlier, broader rule hides later ones.
                    For I As Integer = 0 To Rules.Count - 1
                        Rule = Rules.Item(I)

                        If Me.MatchesRule(Member, Rule) Then
                            ' The position is stored on the rule object and read back by
                            ' SortItemComparer as the priority; e.g. a member matching the rule at
                            ' position 2 sorts before one matching the rule at position 5.
                            Rule.Index = I
                            Res = Rule
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return Res
    End Function
End Class
