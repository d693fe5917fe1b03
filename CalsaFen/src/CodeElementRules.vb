Imports CalsaFen.AddInSupport

''' <summary>
''' What each kind of container may hold in Visual Basic (Option2) and C# (Option4): the kinds of
''' child element, their access modifiers and the contexts a sort rule can test.
''' </summary>
Friend NotInheritable Class CodeElementRules

    ''' <summary>
    ''' The constructor is private; the class only offers shared lookups.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function IsVisualBasic(ByVal language As ExecutionFlags) As Boolean
        ' Any value with the Option2 bit counts as Visual Basic, even if Option4 is also set.
        Return (language And ExecutionFlags.Option2) <> 0
    End Function

    ''' <summary>
    ''' The kinds of element that a container of containerKind can hold.
    ''' </summary>
    Friend Shared Function GetChildKinds(ByVal language As ExecutionFlags, ByVal containerKind As DeclarationKind) As CodeElementKind()
        Dim result As New List(Of CodeElementKind)
        ' The nested type kinds offered under namespaces, classes, structures, modules and Visual
        ' Basic interfaces.
        Dim types As CodeElementKind() = {CodeElementKind.Class, CodeElementKind.Structure, CodeElementKind.Interface, CodeElementKind.Enum, CodeElementKind.Delegate}
        ' Any containerKind not listed gives an empty array, so the editor offers no kind and
        ' cannot save a rule.
        Select Case containerKind
            Case DeclarationKind.Namespace
                result.Add(CodeElementKind.Namespace)
                result.AddRange(types)
                If IsVisualBasic(language) Then
                    result.Add(CodeElementKind.Module)
                End If
            ' For a C# Structure this gives Field, Constant, Property, Method, Event,
            ' StaticConstructor, Constructor, Operator, ConversionOperator, Indexer, then the five
            ' type kinds: 15 in all.
            Case DeclarationKind.Class, DeclarationKind.Structure, DeclarationKind.Module
                result.AddRange(New CodeElementKind() {CodeElementKind.Field, CodeElementKind.Constant, CodeElementKind.Property, CodeElementKind.Method, CodeElementKind.Event, CodeElementKind.StaticConstructor})
                ' Modules get no instance constructor, operators, default property or indexer.
                If containerKind <> DeclarationKind.Module Then
                    result.AddRange(New CodeElementKind() {CodeElementKind.Constructor, CodeElementKind.Operator, CodeElementKind.ConversionOperator})
                    If IsVisualBasic(language) Then
                        result.Add(CodeElementKind.DefaultProperty)
                    Else
                        result.Add(CodeElementKind.Indexer)
                    End If
                End If
                If containerKind = DeclarationKind.Class Then
                    result.Add(CodeElementKind.Destructor)
                End If
                result.AddRange(types)
            Case DeclarationKind.Interface
                result.AddRange(New CodeElementKind() {CodeElementKind.Property, CodeElementKind.Method, CodeElementKind.Event})
                If IsVisualBasic(language) Then
                    result.Add(CodeElementKind.DefaultProperty)
                    ' Only Visual Basic interfaces may hold nested types here.
                    result.AddRange(types)
                Else
                    result.Add(CodeElementKind.Indexer)
                End If
            Case DeclarationKind.Property
                result.AddRange(New CodeElementKind() {CodeElementKind.PropertyGetter, CodeElementKind.PropertySetter})
            Case DeclarationKind.Event
                ' Both languages have add and remove accessors; RaiseEvent is added only for
                ' Visual Basic.
                result.AddRange(New CodeElementKind() {CodeElementKind.TextEventAdd, CodeElementKind.TextEventRemove})
                If IsVisualBasic(language) Then
                    result.Add(CodeElementKind.TextEventRaiseEvent)
                End If
        End Select
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' The access levels an element of elementKind can have in containerKind. NoModifier (any
    ''' access) is always allowed.
    ''' </summary>
    Friend Shared Function GetAllowedAccesses(ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind) As AccessLevel
        Dim result As AccessLevel = AccessLevel.NoModifier
        Select Case elementKind
            ' These kinds return only NoModifier, whatever the container, so the editor offers
            ' just the "any" entry.
            Case CodeElementKind.StaticConstructor, CodeElementKind.Destructor, CodeElementKind.TextEventAdd, CodeElementKind.TextEventRemove, CodeElementKind.TextEventRaiseEvent
                Return result
            Case CodeElementKind.PropertyGetter, CodeElementKind.PropertySetter
                ' Accessors may narrow access below the property's but are never offered Public,
                ' whatever the container.
                Return result Or AccessLevel.PrivateAccess Or AccessLevel.FriendAccess Or AccessLevel.ProtectedAccess Or AccessLevel.ProtectedFriendAccess
        End Select
        ' An Interface container, or any other not listed, adds nothing to NoModifier.
        Select Case containerKind
            Case DeclarationKind.Namespace
                result = result Or AccessLevel.PublicAccess Or AccessLevel.FriendAccess
            Case DeclarationKind.Structure, DeclarationKind.Module
                result = result Or AccessLevel.PublicAccess Or AccessLevel.FriendAccess Or AccessLevel.PrivateAccess
            Case DeclarationKind.Class
                result = result Or AccessLevel.PublicAccess Or AccessLevel.FriendAccess Or AccessLevel.PrivateAccess Or AccessLevel.ProtectedAccess Or AccessLevel.ProtectedFriendAccess
        End Select
        Return result
    End Function

    ''' <summary>
    ''' The contexts a sort rule can test for an element of elementKind in containerKind. Each
    ''' context comes with its negation; ccfAny (no condition) is always allowed.
    ''' </summary>
    Friend Shared Function GetAllowedContexts(ByVal language As ExecutionFlags, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind) As ChildContextKind
        Dim isBasic As Boolean = IsVisualBasic(language)
        Dim inInterface As Boolean = (containerKind = DeclarationKind.Interface)
        Dim result As ChildContextKind = ChildContextKind.ccfAny
        Dim inheritance As ChildContextKind = ChildContextKind.ccfAbstract Or ChildContextKind.ccfNotAbstract Or ChildContextKind.ccfVirtual Or ChildContextKind.ccfNotVirtual Or ChildContextKind.ccfOverride Or ChildContextKind.ccfNotOverride Or ChildContextKind.ccfFinal Or ChildContextKind.ccfNotFinal
        Dim isShared As ChildContextKind = ChildContextKind.ccfShared Or ChildContextKind.ccfNotShared
        ' Stays ccfNone in C#, so OR-ing it in adds no shadowing contexts there.
        Dim shadowing As ChildContextKind = ChildContextKind.ccfNone
        If isBasic Then
            shadowing = ChildContextKind.ccfShadows Or ChildContextKind.ccfNotShadows
        End If
        ' Members of modules and interfaces get no shared or inheritance contexts, and structure
        ' members get no inheritance contexts.
        If containerKind = DeclarationKind.Module OrElse inInterface Then
            isShared = ChildContextKind.ccfNone
            inheritance = ChildContextKind.ccfNone
        ElseIf containerKind = DeclarationKind.Structure Then
            inheritance = ChildContextKind.ccfNone
        End If

        ' Kinds not listed, such as StaticConstructor or the accessors, get only ccfAny.
        Select Case elementKind
            Case CodeElementKind.Variable, CodeElementKind.Field
                ' A C# Field in a Class gets ccfAny, Shared, ReadOnly and Volatile with their
                ' negations; a Module field loses the Shared pair.
                result = result Or isShared Or shadowing Or ChildContextKind.ccfReadOnly Or ChildContextKind.ccfNotReadOnly
                If isBasic Then
                    result = result Or ChildContextKind.ccfWithEvents Or ChildContextKind.ccfNotWithEvents
                Else
                    result = result Or ChildContextKind.ccfVolatile Or ChildContextKind.ccfNotVolatile
                End If
            Case CodeElementKind.Constant
                result = result Or shadowing
            Case CodeElementKind.Property, CodeElementKind.DefaultProperty, CodeElementKind.Indexer
                ' For a C# Indexer in an interface, this yields ccfAny plus the three get/set
                ' forms and the Overloaded pair; shadowing adds nothing in C#.
                result = result Or shadowing Or ChildContextKind.ccfPropertyWithOnlyGet Or ChildContextKind.ccfPropertyWithOnlySet Or ChildContextKind.ccfPropertyWithGetAndSet Or ChildContextKind.ccfOverloaded Or ChildContextKind.ccfNotOverloaded
                If Not inInterface Then
                    result = result Or isShared Or inheritance Or ChildContextKind.ccfAutoProperty Or ChildContextKind.ccfNotAutoProperty
                End If
                If isBasic Then
                    result = result Or ChildContextKind.ccfDefault Or ChildContextKind.ccfNotDefault
                End If
            Case CodeElementKind.Method
                result = result Or shadowing Or ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfGeneric Or ChildContextKind.ccfNotGeneric Or ChildContextKind.ccfOverloaded Or ChildContextKind.ccfNotOverloaded
                If Not inInterface Then
                    ' Shared, inheritance, Extern, event handler and Partial contexts need a body,
                    ' so interface methods never get them.
                    result = result Or isShared Or inheritance Or ChildContextKind.ccfExtern Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfEventHandler Or ChildContextKind.ccfNotEventHandler Or ChildContextKind.ccfPartial Or ChildContextKind.ccfNotPartial
                    If isBasic Then
                        result = result Or ChildContextKind.ccfDeclare Or ChildContextKind.ccfNotDeclare
                    End If
                End If
            Case CodeElementKind.Event
                result = result Or shadowing
                If Not inInterface Then
                    result = result Or isShared Or inheritance
                End If
            Case CodeElementKind.Constructor
                ' Constructors and operators get only the Overloaded pair, in any container and
                ' language.
                result = result Or ChildContextKind.ccfOverloaded Or ChildContextKind.ccfNotOverloaded
            Case CodeElementKind.Operator, CodeElementKind.ConversionOperator
                result = result Or ChildContextKind.ccfOverloaded Or ChildContextKind.ccfNotOverloaded
            Case CodeElementKind.Class
                ' Only classes get the abstract-class and sealed pairs; structures and interfaces
                ' get Partial and Generic but not these.
                result = result Or shadowing Or ChildContextKind.ccfAbstractClass Or ChildContextKind.ccfNotAbstractClass Or ChildContextKind.ccfSealed Or ChildContextKind.ccfNotSealed Or ChildContextKind.ccfPartial Or ChildContextKind.ccfNotPartial Or ChildContextKind.ccfGeneric Or ChildContextKind.ccfNotGeneric
            Case CodeElementKind.Structure, CodeElementKind.Interface
                result = result Or shadowing Or ChildContextKind.ccfPartial Or ChildContextKind.ccfNotPartial Or ChildContextKind.ccfGeneric Or ChildContextKind.ccfNotGeneric
            Case CodeElementKind.Delegate
                result = result Or shadowing Or ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfGeneric Or ChildContextKind.ccfNotGeneric
            Case CodeElementKind.Enum
                result = result Or shadowing
        End Select
        Return result
    End Function

End Class
