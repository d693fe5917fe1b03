''' <summary>
''' Sort rules for one language, grouped by the kind of the container a member sits in. Within a
''' group the list order matters: the first rule that matches a member is the one used.
''' </summary>
Friend MustInherit Class SortOptionsBase
    Inherits OptionsPageBase

    Private m_Language As ExecutionFlags
    Private m_DeclarationsByLine As Dictionary(Of Definitions.ElementKind2, List(Of TextChildCodeElement))

    Friend Sub New( _
        ByVal Admin As AddInHost, _
        ByVal VsCompletion As Definitions.ResourceProvider, _
        ByVal Language As ExecutionFlags, _
        ByVal SerializationKey As String, _
        ByVal DialogKey As Integer)

        MyBase.New(Admin, SerializationKey, VsCompletion, "", "TextNone", DialogKey, Definitions.OptionsCategory.CodeElements)
        ' The keys added here are the only container kinds that can hold rules; LoadFromXml and
        ' SaveToXml walk these same keys, so a kind missing here is never read or written.
        Me.m_DeclarationsByLine = New Dictionary(Of Definitions.ElementKind2, List(Of TextChildCodeElement))

        Me.m_Language = Language
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Namespace, New List(Of TextChildCodeElement))
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Class, New List(Of TextChildCodeElement))
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Structure, New List(Of TextChildCodeElement))
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Interface, New List(Of TextChildCodeElement))
        ' Only options built with Option2 get a Module group; for other languages, members of a
        ' module find no group and so match no rule.
        If Language = ExecutionFlags.Option2 Then
            Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Module, New List(Of TextChildCodeElement))
        End If
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Property, New List(Of TextChildCodeElement))
        Me.m_DeclarationsByLine.Add(Definitions.ElementKind2.Event, New List(Of TextChildCodeElement))
    End Sub

    Friend Overrides ReadOnly Property Title() As String
        Get
            Return LanguageNameMap.GetDisplayName(Me.u, Me.m_Language, Definitions.DisplayScope.NoLink)
        End Get
    End Property

    Protected Overrides Function CreatePage() As System.Windows.Forms.UserControl
        Return New ChildrenOrderControl
    End Function

    Protected Overrides Sub LoadFromXml(ByVal M As System.Xml.XmlNode)
        Dim Key As Definitions.ElementKind2
        Dim UcKey As String

        ' Only the lists change inside this loop, never the dictionary, so enumerating Keys stays
        ' valid.
        For Each Key In Me.m_DeclarationsByLine.Keys
            UcKey = CodeModelItem.GetElementKindName(Key)
            ' Cleared first so that loading again replaces the rules instead of appending copies.
            Me.m_DeclarationsByLine(Key).Clear()
            ' Each group is read from the XML under its element kind name, the same name SaveToXml
            ' writes it under.
            FilterHelper.LoadChildItems(Me.u, Me.m_Language, M, CType(Me.m_DeclarationsByLine(Key), IList), UcKey, AddressOf TextChildCodeElement.CreateChild)
        Next
    End Sub

    Protected Overrides Sub SaveToXml(ByVal X As System.Xml.XmlTextWriter)
        Dim Key As Definitions.ElementKind2
        Dim UcKey As String

        For Each Key In Me.m_DeclarationsByLine.Keys
            UcKey = CodeModelItem.GetElementKindName(Key)
            FilterHelper.WriteItems(X, CType(Me.m_DeclarationsByLine(Key), IList), UcKey)
        Next
    End Sub

    Protected Overrides ReadOnly Property SupportsSorting() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property Kind() As ExecutionFlags
        Get
            Return Me.m_Language
        End Get
    End Property

    Friend ReadOnly Property GetElementGroups() As Dictionary(Of Definitions.ElementKind2, List(Of TextChildCodeElement))
        Get
            Me.t()
            Return Me.m_DeclarationsByLine
        End Get
    End Property

    ''' <summary>
    ''' A rule matches when its kind equals the member's kind, its access is NoModifier or shares at
    ''' least one flag with the member's access level, and every context flag set on the rule holds.
    ''' Res starts False, so a kind or access mismatch returns False.
    ''' </summary>
    Private Function MatchesRule(ByVal Var As CodeModelItem, ByVal Wrapper As TextChildCodeElement) As Boolean
        Dim Res As Boolean
        Dim V As Definitions.CodeElementKind
        Dim Flag As Definitions.ChildContextKind

        V = Me.GetCodeElementKind(Var)

        If Wrapper.Kind = V Then
            If Wrapper.Accesses = Definitions.AccessLevel.NoModifier OrElse (Wrapper.Accesses And Var.GetAccessLevel) <> 0 Then
                If Wrapper.Contexts = Definitions.ChildContextKind.NoCondition Then
                    Res = True

                Else
                    Res = True
                    ' Only the enum values whose bits are set in Contexts are tested, and the
                    ' first one that fails stops the loop.
                    For Each Flag In System.Enum.GetValues(GetType(Definitions.ChildContextKind))
                        If (Wrapper.Contexts And Flag) <> 0 Then
                            If Not Me.MatchesContext(Var, Flag) Then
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
    ''' Each flag is answered by one CodeModelItem predicate. A flag with no case here leaves Res
    ''' False, so a rule that requires it never matches.
    ''' </summary>
    Private Function MatchesContext(ByVal Var As CodeModelItem, ByVal Flag As Definitions.ChildContextKind) As Boolean
        Dim Res As Boolean

        Select Case Flag
            Case Definitions.ChildContextKind.IsPartial : Res = Var.IsSharedMember
            Case Definitions.ChildContextKind.IsNotPartial : Res = Not Var.IsSharedMember
            Case Definitions.ChildContextKind.IsGeneric : Res = Var.HasOverrideModifier
            Case Definitions.ChildContextKind.IsNotGeneric : Res = Not Var.HasOverrideModifier
            Case Definitions.ChildContextKind.IsPInvokeImport : Res = Var.HasConstModifier
            Case Definitions.ChildContextKind.IsNotPInvokeImport : Res = Not Var.HasConstModifier
            Case Definitions.ChildContextKind.IsReadOnly : Res = Var.HasInheritanceModifier
            Case Definitions.ChildContextKind.IsNotReadOnly : Res = Not Var.HasInheritanceModifier
            Case Definitions.ChildContextKind.IsConst : Res = Var.HasSpecifierKeyword
            Case Definitions.ChildContextKind.IsNotConst : Res = Not Var.HasSpecifierKeyword
            Case Definitions.ChildContextKind.IsVolatile : Res = Var.IsReadWriteProperty
            Case Definitions.ChildContextKind.IsWithEvents : Res = Var.IsWriteOnlyProperty
            ' False when the member is write-only or read-write.
            Case Definitions.ChildContextKind.IsNotWithEvents : Res = Not (Var.IsWriteOnlyProperty OrElse Var.IsReadWriteProperty)
            Case Definitions.ChildContextKind.IsStatic : Res = Var.IsEditableMember
            Case Definitions.ChildContextKind.IsNotStatic : Res = Not Var.IsEditableMember
            ' True only for the three returning member kinds; any other member kind leaves Res
            ' False.
            Case Definitions.ChildContextKind.HasReturnValue
                Select Case Var.GetMemberKind
                    Case Definitions.MemberKind.Function, Definitions.MemberKind.DelegateFunction, Definitions.MemberKind.DeclareFunction
                        Res = True
                End Select
            Case Definitions.ChildContextKind.HasNoReturnValue
                Select Case Var.GetMemberKind
                    Case Definitions.MemberKind.Sub, Definitions.MemberKind.DelegateSub, Definitions.MemberKind.DeclareSub
                        Res = True
                End Select
            Case Definitions.ChildContextKind.IsFunction : Res = Var.HasMatchingAttribute
            Case Definitions.ChildContextKind.IsNotFunction : Res = Not Var.HasMatchingAttribute
            Case Definitions.ChildContextKind.IsProperty : Res = Var.IsEventHandler
            Case Definitions.ChildContextKind.IsNotProperty : Res = Not Var.IsEventHandler
            Case Definitions.ChildContextKind.IsSub : Res = Var.IsGenericElement
            Case Definitions.ChildContextKind.IsNotSub : Res = Not Var.IsGenericElement
            Case Definitions.ChildContextKind.IsExtension : Res = Var.IsOverloadedMember
            Case Definitions.ChildContextKind.IsNotExtension : Res = Not Var.IsOverloadedMember
            Case Definitions.ChildContextKind.IsAbstract : Res = Var.HasDllImportAttribute
            Case Definitions.ChildContextKind.IsNotAbstract : Res = Not Var.HasDllImportAttribute
            Case Definitions.ChildContextKind.IsParameterArray : Res = Var.IsPropertyElement
            Case Definitions.ChildContextKind.IsNotParameterArray : Res = Not Var.IsPropertyElement
            Case Definitions.ChildContextKind.IsOptional : Res = Var.HasNewModifier
            Case Definitions.ChildContextKind.IsNotOptional : Res = Not Var.HasNewModifier
            Case Definitions.ChildContextKind.IsNew : Res = Var.IsAbstractMember
            Case Definitions.ChildContextKind.IsNotNew : Res = Not Var.IsAbstractMember
            Case Definitions.ChildContextKind.IsOverloads : Res = Var.HasPrimaryModifier
            Case Definitions.ChildContextKind.IsNotOverloads : Res = Not Var.HasPrimaryModifier
            Case Definitions.ChildContextKind.IsOverrides : Res = Var.IsAbstractMember
            Case Definitions.ChildContextKind.IsNotOverrides : Res = Not Var.IsAbstractMember
            Case Definitions.ChildContextKind.IsByVal : Res = Var.CanBeModified(Definitions.RefactorMode.IsByVal)
            Case Definitions.ChildContextKind.IsNotByVal : Res = Not Var.CanBeModified(Definitions.RefactorMode.IsByVal)
            Case Definitions.ChildContextKind.IsPrivate : Res = Var.HasAttributeModifier
            Case Definitions.ChildContextKind.IsNotPrivate : Res = Not Var.HasAttributeModifier
            Case Definitions.ChildContextKind.IsFriend : Res = Var.HasImplementationModifier
            Case Definitions.ChildContextKind.IsNotFriend : Res = Not Var.HasImplementationModifier
        End Select

        Return Res
    End Function

    ''' <summary>
    ''' Kinds not listed map to None, so such members match only a rule whose kind is None.
    ''' </summary>
    Private Function GetCodeElementKind(ByVal Var As CodeModelItem) As Definitions.CodeElementKind
        Dim Res As Definitions.CodeElementKind = Definitions.CodeElementKind.None

        Select Case Var.GetKind
            Case Definitions.ElementKind2.Namespace : Res = Definitions.CodeElementKind.Namespace
            Case Definitions.ElementKind2.Class : Res = Definitions.CodeElementKind.Class
            Case Definitions.ElementKind2.Structure : Res = Definitions.CodeElementKind.Structure
            Case Definitions.ElementKind2.Module : Res = Definitions.CodeElementKind.Module
            Case Definitions.ElementKind2.Interface : Res = Definitions.CodeElementKind.Interface
            Case Definitions.ElementKind2.Enumeration : Res = Definitions.CodeElementKind.Enumeration
            Case Definitions.ElementKind2.Delegate : Res = Definitions.CodeElementKind.Delegate
            Case Definitions.ElementKind2.Event : Res = Definitions.CodeElementKind.Event
            Case Definitions.ElementKind2.Property
                ' A property named like its parent type counts as DefaultProperty, so it can be
                ' ordered apart from other properties.
                If Var.IsNamedLikeParentType Then
                    Res = Definitions.CodeElementKind.DefaultProperty
                Else
                    Res = Definitions.CodeElementKind.Property
                End If
            Case Definitions.ElementKind2.Procedure
                Select Case Var.GetMemberKind
                    Case Definitions.MemberKind.Constructor : Res = Definitions.CodeElementKind.Constructor
                    Case Definitions.MemberKind.Destructor : Res = Definitions.CodeElementKind.Destructor
                    Case Definitions.MemberKind.StaticConstructor : Res = Definitions.CodeElementKind.StaticConstructor
                    Case Definitions.MemberKind.Operator : Res = Definitions.CodeElementKind.Operator
                    Case Definitions.MemberKind.ConversionOperator : Res = Definitions.CodeElementKind.ConversionOperator
                    Case Definitions.MemberKind.PropertyGetter : Res = Definitions.CodeElementKind.PropertyGetter
                    Case Definitions.MemberKind.PropertySetter : Res = Definitions.CodeElementKind.PropertySetter
                    Case Definitions.MemberKind.EventAccessor : Res = Definitions.CodeElementKind.EventAccessor
                    ' Any procedure kind not listed, such as a plain Sub or Function, is a Method.
                    Case Else : Res = Definitions.CodeElementKind.Method
                End Select
            ' Local variables and constants fall into the Field and Constant kinds, so the same
            ' rules cover them.
            Case Definitions.ElementKind2.Field, Definitions.ElementKind2.SharedField, Definitions.ElementKind2.LocalVariable
                Res = Definitions.CodeElementKind.Field
            Case Definitions.ElementKind2.Constant, Definitions.ElementKind2.SharedConstant, Definitions.ElementKind2.LocalConstant
                Res = Definitions.CodeElementKind.Constant
        End Select

        Return Res
    End Function

    ''' <summary>
    ''' Returns the first rule, in list order, that matches the item within its parent's group.
    ''' Returns Nothing for a Nothing item, an import range, any source that isn't a CodeModelItem,
    ''' a parent kind with no group, or when no rule matches.
    ''' </summary>
    Friend Function FindMatchingRule(ByVal Decl As SortItem) As TextChildCodeElement
        Dim Res As TextChildCodeElement = Nothing
        Dim Key As Definitions.ElementKind2
        Dim ObjBloc As List(Of TextChildCodeElement)
        Dim Var As CodeModelItem
        Dim W As TextChildCodeElement

        If Decl IsNot Nothing Then
            If TypeOf Decl.Source Is CodeElementRange Then
                '< c'est un import
            ElseIf TypeOf Decl.Source Is CodeModelItem Then
                Var = CType(Decl.Source, CodeModelItem)
                Dim Block As CodeModelItem = Var.GetParent
                If Block IsNot Nothing Then
                    Key = Block.GetKind
                Else
                    ' An element with no parent is looked up in the Namespace group.
                    Key = Definitions.ElementKind2.Namespace
                End If

                If Me.GetElementGroups.ContainsKey(Key) Then
                    ObjBloc = Me.GetElementGroups.Item(Key)
                    For I As Integer = 0 To ObjBloc.Count - 1
                        W = ObjBloc.Item(I)

                        If Me.MatchesRule(Var, W) Then
                            ' The rule's Index is overwritten with its list position on every
                            ' match; the rule object is shared by all members that match it.
                            W.Index = I
                            Res = W
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return Res
    End Function
End Class
