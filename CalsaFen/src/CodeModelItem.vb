Imports EnvDTE
Imports EnvDTE80

''' <summary>
''' A code element of a file. It wraps either an element of the host's code model, or a local
''' declaration (variable or constant of a method) found by the add-in's own text scan; the
''' latter keeps its lines, names and resolved type itself.
''' </summary>
Friend Class CodeModelItem

    ''' <summary>
    ''' Host the add-in runs in. Every wrapper this item creates (Wrap, the parts of a partial
    ''' class) gets it too, and it is also used for resolvers, options, resource strings and
    ''' messages.
    ''' </summary>
    Private _host As AddInHost
    ''' <summary>
    ''' Nothing for a local declaration. Most members branch on TypeOf _element, which is False for
    ''' Nothing, so for a local they fall through to their default result unless they test _isLocal
    ''' first.
    ''' </summary>
    Private _element As CodeElement
    ''' <summary>
    ''' Filled lazily by GetContext when the constructor got Nothing. Wrap hands it to every child,
    ''' so children are taken to live in the same file as this element.
    ''' </summary>
    Private _context As ProjectItemWrapper

    ' Local declarations from the text scan.
    Private _isLocal As Boolean
    ''' <summary>
    ''' Simple name of a local declaration, returned by Name and appended to the method's full name
    ''' by FullName.
    ''' </summary>
    Private _name As String
    ''' <summary>
    ''' Kind given by the text scan; GetKind returns it unchanged for a local, with no mapping from
    ''' the host's element kinds.
    ''' </summary>
    Private _kind As AddInSupport.DeclarationKind
    ''' <summary>
    ''' Access level returned as is by GetAccessLevel for a local, skipping the host's access flags
    ''' and the language defaults.
    ''' </summary>
    Private _access As AddInSupport.AccessLevel
    ''' <summary>
    ''' Enclosing method of a local. GetParent, FullName, GetLanguage and GetEditPoint of a local
    ''' all go through it, so a local built with Nothing here fails in each of them.
    ''' </summary>
    Private _method As CodeModelItem
    ''' <summary>
    ''' Absolute line number in the document where the local starts. GetEditPoint moves to it
    ''' directly, not relative to the method.
    ''' </summary>
    Private _startLine As Integer
    ''' <summary>
    ''' Last line of the local. GetEditPoint places the end point at the end of this line, so a
    ''' local always covers whole lines.
    ''' </summary>
    Private _endLine As Integer
    ''' <summary>
    ''' Symbol returned by ResolveTypeSymbol for the Property_Get role, which skips resolving the
    ''' type name again.
    ''' </summary>
    Private _getSymbol As ResolvedSymbol
    ''' <summary>
    ''' Symbol returned by ResolveTypeSymbol for the Property_Set role; when Nothing, resolution
    ''' falls through to the type-name path.
    ''' </summary>
    Private _setSymbol As ResolvedSymbol
    ''' <summary>
    ''' Resolved type name. GetTypeName prefers it over _typeName whenever it is not empty.
    ''' </summary>
    Private _resolvedType As String
    ''' <summary>
    ''' Type as written in the local's declaration, returned by GetTypeSignature and
    ''' GetRawTypeString, and by GetTypeName when no resolved type was stored.
    ''' </summary>
    Private _typeName As String
    ''' <summary>
    ''' Only the local constructor sets it; GetArrayKind returns it, so a host element yields the
    ''' enum's default value.
    ''' </summary>
    Private _arrayKind As Definitions.ArrayKind
    Private _arrayRank As Integer
    ''' <summary>
    ''' Returned by GetTypeCategory for a local instead of the category derived from the element
    ''' kind.
    ''' </summary>
    Private _nameSource As Definitions.NameSource
    ''' <summary>
    ''' Declaration text of the local. GetDeclarationText collapses it to one line, and
    ''' GetInitializerText takes what follows its first "=".
    ''' </summary>
    Private _text As String
    ''' <summary>
    ''' Returned by IsConstantVariable for a local, and the fallback of HasConstModifier when the
    ''' element is not a CodeVariable2.
    ''' </summary>
    Private _isConst As Boolean

    ''' <summary>
    ''' Wraps an element of the host's code model. context is the file of the element; when
    ''' Nothing it is found from the element.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal element As CodeElement, ByVal context As ProjectItemWrapper)
        ' _isLocal stays False here, so every member takes its code-model path for an item built
        ' by this constructor.
        _host = host
        _element = element
        _context = context
    End Sub

    ''' <summary>
    ''' A local declaration of method, on lines startLine to endLine, with the text it was
    ''' declared with.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal name As String, ByVal kind As AddInSupport.DeclarationKind, ByVal access As AddInSupport.AccessLevel, ByVal method As CodeModelItem, ByVal startLine As Integer, ByVal endLine As Integer, ByVal getSymbol As ResolvedSymbol, ByVal setSymbol As ResolvedSymbol, ByVal resolvedType As String, ByVal typeName As String, ByVal arrayKind As Definitions.ArrayKind, ByVal arrayRank As Integer, ByVal nameSource As Definitions.NameSource, ByVal text As String, ByVal isConst As Boolean, ByVal context As ProjectItemWrapper)
        _host = host
        ' The flag most members test first to choose between the stored local values and the
        ' host's code model.
        _isLocal = True
        _name = name
        _kind = kind
        _access = access
        _method = method
        _startLine = startLine
        _endLine = endLine
        _getSymbol = getSymbol
        _setSymbol = setSymbol
        _resolvedType = resolvedType
        _typeName = typeName
        _arrayKind = arrayKind
        _arrayRank = arrayRank
        _nameSource = nameSource
        _text = text
        _isConst = isConst
        _context = context
    End Sub

    ''' <summary>
    ''' The host's code element, Nothing for a local declaration.
    ''' </summary>
    Friend Function UnderlyingElement() As Object
        ' The element is returned as Object, so callers must cast before using any EnvDTE
        ' interface on it.
        Return _element
    End Function

    ''' <summary>
    ''' Children keep this item's context. GetPartialClassParts does not use Wrap, because each part
    ''' can sit in a different file.
    ''' </summary>
    Private Function Wrap(ByVal element As CodeElement) As CodeModelItem
        Return New CodeModelItem(_host, element, _context)
    End Function

    ''' <summary>
    ''' A Nothing collection gives an empty list. If enumeration fails part way with a non-fatal
    ''' exception, the elements wrapped so far are still returned.
    ''' </summary>
    Private Function WrapAll(ByVal elements As CodeElements) As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        If elements IsNot Nothing Then
            Try
                For Each element As CodeElement In elements
                    result.Add(Me.Wrap(element))
                Next
            Catch ex As Exception
                ' Only exceptions FilterHelper rates as fatal escape. Any other failure of the
                ' host's code model is swallowed, and the member falls back to its default value.
                ' The same pattern guards every host call below.
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' vsCMElementOther stands for both a local (no element) and a Kind that could not be read;
    ''' GetKind maps it to Other.
    ''' </summary>
    Private Function HostKind() As vsCMElement
        Dim result As vsCMElement = vsCMElement.vsCMElementOther
        If _element IsNot Nothing Then
            Try
                result = _element.Kind
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

#Region "Identity"

    ''' <summary>
    ''' A local returns its stored kind. A host element is mapped from its vsCMElement, and a
    ''' variable is refined further by its parent below.
    ''' </summary>
    Friend Function GetKind() As AddInSupport.DeclarationKind
        If _isLocal Then Return _kind
        Select Case Me.HostKind()
            Case vsCMElement.vsCMElementNamespace
                Return AddInSupport.DeclarationKind.Namespace
            Case vsCMElement.vsCMElementClass
                Return AddInSupport.DeclarationKind.Class
            Case vsCMElement.vsCMElementModule
                Return AddInSupport.DeclarationKind.Module
            Case vsCMElement.vsCMElementStruct
                Return AddInSupport.DeclarationKind.Structure
            Case vsCMElement.vsCMElementInterface
                Return AddInSupport.DeclarationKind.Interface
            Case vsCMElement.vsCMElementEnum
                Return AddInSupport.DeclarationKind.Enum
            Case vsCMElement.vsCMElementDelegate
                Return AddInSupport.DeclarationKind.Delegate
            Case vsCMElement.vsCMElementFunction
                Return AddInSupport.DeclarationKind.Method
            Case vsCMElement.vsCMElementDeclareDecl
                Return AddInSupport.DeclarationKind.ExternalDeclaration
            Case vsCMElement.vsCMElementProperty
                Return AddInSupport.DeclarationKind.Property
            Case vsCMElement.vsCMElementEvent
                Return AddInSupport.DeclarationKind.Event
            ' Fields are refined by parent kind and constancy. A Const in a Module gives
            ' ModuleConstant, a plain field in a Structure gives StructField, and a constant or
            ' field in a class, interface or with no parent gives Constant or Field.
            Case vsCMElement.vsCMElementVariable
                ' The Enum test comes before the constant test, so a member of an Enum is always
                ' EnumMember, whatever IsConstant reports for it.
                Dim parent As CodeModelItem = Me.GetParent()
                If parent IsNot Nothing AndAlso parent.GetKind() = AddInSupport.DeclarationKind.Enum Then
                    Return AddInSupport.DeclarationKind.EnumMember
                ElseIf Me.IsConstantVariable() Then
                    If parent IsNot Nothing AndAlso parent.GetKind() = AddInSupport.DeclarationKind.Module Then
                        Return AddInSupport.DeclarationKind.ModuleConstant
                    ElseIf parent IsNot Nothing AndAlso parent.GetKind() = AddInSupport.DeclarationKind.Structure Then
                        Return AddInSupport.DeclarationKind.StructConstant
                    End If
                    Return AddInSupport.DeclarationKind.Constant
                ElseIf parent IsNot Nothing AndAlso parent.GetKind() = AddInSupport.DeclarationKind.Module Then
                    Return AddInSupport.DeclarationKind.ModuleField
                ElseIf parent IsNot Nothing AndAlso parent.GetKind() = AddInSupport.DeclarationKind.Structure Then
                    Return AddInSupport.DeclarationKind.StructField
                End If
                Return AddInSupport.DeclarationKind.Field
            Case vsCMElement.vsCMElementAttribute
                Return AddInSupport.DeclarationKind.Attribute
            Case vsCMElement.vsCMElementParameter
                Return AddInSupport.DeclarationKind.Parameter
            ' VB Imports and C# using both map to ImportStatement.
            ' CodeMethod.FindActiveCodeElement drops such a result, so a caret on the file head
            ' finds no element.
            Case vsCMElement.vsCMElementImportStmt, vsCMElement.vsCMElementUsingStmt
                Return AddInSupport.DeclarationKind.ImportStatement
        End Select
        ' Every kind not listed, including the vsCMElementOther from HostKind, ends here.
        Return AddInSupport.DeclarationKind.Other
    End Function

    ''' <summary>
    ''' Only host elements get a role here. A local has no element, so it gets None, and GetKindText
    ''' then shows it by its kind alone.
    ''' </summary>
    Friend Function GetMemberKind() As AddInSupport.MemberRole
        Dim result As AddInSupport.MemberRole = AddInSupport.MemberRole.None
        If TypeOf _element Is CodeFunction Then
            Dim method As CodeFunction = DirectCast(_element, CodeFunction)
            Select Case method.FunctionKind
                Case vsCMFunction.vsCMFunctionConstructor
                    ' Constructors are split by IsShared, so a VB Shared Sub New or a C# static
                    ' constructor gives SharedConstructor.
                    If method.IsShared Then
                        result = AddInSupport.MemberRole.SharedConstructor
                    Else
                        result = AddInSupport.MemberRole.Constructor
                    End If
                Case vsCMFunction.vsCMFunctionDestructor
                    result = AddInSupport.MemberRole.Destructor
                Case vsCMFunction.vsCMFunctionOperator
                    ' Case-insensitive search anywhere in the name: an operator named CType, or
                    ' one whose name contains Implicit or Explicit, is a conversion operator. Any
                    ' other operator, such as "+", is an Operator.
                    If System.Text.RegularExpressions.Regex.IsMatch(method.Name, "Implicit|Explicit|CType", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                        result = AddInSupport.MemberRole.ConversionOperator
                    Else
                        result = AddInSupport.MemberRole.Operator
                    End If
                Case vsCMFunction.vsCMFunctionPropertyGet
                    result = AddInSupport.MemberRole.PropertyGet
                ' Let accessors are folded into PropertySet, so this method never returns the
                ' PropertyLet role.
                Case vsCMFunction.vsCMFunctionPropertySet, vsCMFunction.vsCMFunctionPropertyLet
                    result = AddInSupport.MemberRole.PropertySet
                Case Else
                    ' A function whose parent is an event is a custom event accessor, and only its
                    ' header text tells add, remove and raise apart.
                    If TypeOf method.Parent Is CodeEvent Then
                        ' A custom event's accessor: the role whose keyword starts its header.
                        Dim header As String = Me.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
                        ' Roles are tried in the order Add, Remove, Raise. The None test keeps the
                        ' first header match, and a header matching no keyword leaves the role
                        ' None.
                        For Each role As AddInSupport.MemberRole In New AddInSupport.MemberRole() {AddInSupport.MemberRole.EventAdd, AddInSupport.MemberRole.EventRemove, AddInSupport.MemberRole.EventRaise}
                            If result = AddInSupport.MemberRole.None AndAlso header.StartsWith(LanguageSyntax.DeclarationKeyword(Me.GetLanguage(), AddInSupport.DeclarationKind.Method, role)) Then result = role
                        Next
                    ElseIf Me.IsDeclareMethod() Then
                        ' A Declare statement or a DllImport/extern method is sorted by its return
                        ' type into DeclareFunction or DeclareSub.
                        result = If(Me.HasReturnValue(), AddInSupport.MemberRole.DeclareFunction, AddInSupport.MemberRole.DeclareSub)
                    Else
                        result = If(Me.HasReturnValue(), AddInSupport.MemberRole.Function, AddInSupport.MemberRole.Sub)
                    End If
            End Select
        ElseIf TypeOf _element Is CodeDelegate Then
            ' A delegate gets the plain Function or Sub role from its return type, not
            ' DelegateFunction or DelegateSub.
            result = If(Me.HasReturnValue(), AddInSupport.MemberRole.Function, AddInSupport.MemberRole.Sub)
        ElseIf TypeOf _element Is CodeProperty Then
            result = AddInSupport.MemberRole.Property
        ElseIf TypeOf _element Is CodeEvent Then
            result = AddInSupport.MemberRole.Event
        End If
        Return result
    End Function

    ''' <summary>
    ''' False when there is no type reference or reading it throws. A C# "void" method or
    ''' "System.Void" gives False, and a VB Function As Integer gives True.
    ''' </summary>
    Private Function HasReturnValue() As Boolean
        Dim typeRef As CodeTypeRef = Me.GetTypeRef()
        Dim result As Boolean = False
        If typeRef IsNot Nothing Then
            Try
                result = typeRef.TypeKind <> vsCMTypeRef.vsCMTypeRefVoid AndAlso typeRef.AsString <> "" AndAlso typeRef.AsString <> "void" AndAlso typeRef.AsString <> "System.Void"
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' A local returns its stored level. A host element reads Access from whichever EnvDTE
    ''' interface it implements; anything else keeps vsCMAccessDefault.
    ''' </summary>
    Friend Function GetAccessLevel() As AddInSupport.AccessLevel
        If _isLocal Then Return _access
        Dim access As vsCMAccess = vsCMAccess.vsCMAccessDefault
        Try
            If TypeOf _element Is CodeType Then
                access = DirectCast(_element, CodeType).Access
            ElseIf TypeOf _element Is CodeFunction Then
                access = DirectCast(_element, CodeFunction).Access
            ElseIf TypeOf _element Is CodeProperty Then
                access = DirectCast(_element, CodeProperty).Access
            ElseIf TypeOf _element Is CodeVariable Then
                access = DirectCast(_element, CodeVariable).Access
            ElseIf TypeOf _element Is CodeEvent Then
                access = DirectCast(_element, CodeEvent).Access
            ElseIf TypeOf _element Is CodeDelegate Then
                access = DirectCast(_element, CodeDelegate).Access
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        ' The WithEvents flag is masked off, so a "Private WithEvents" field (private access
        ' combined with the WithEvents bit) still matches the Private case.
        Select Case access And Not vsCMAccess.vsCMAccessWithEvents
            Case vsCMAccess.vsCMAccessPublic
                Return AddInSupport.AccessLevel.PublicAccess
            Case vsCMAccess.vsCMAccessPrivate
                Return AddInSupport.AccessLevel.PrivateAccess
            Case vsCMAccess.vsCMAccessProtected
                Return AddInSupport.AccessLevel.ProtectedAccess
            Case vsCMAccess.vsCMAccessProject
                Return AddInSupport.AccessLevel.FriendAccess
            Case vsCMAccess.vsCMAccessProjectOrProtected
                Return AddInSupport.AccessLevel.ProtectedFriendAccess
            Case vsCMAccess.vsCMAccessDefault
                ' Written without a modifier: the language's default access applies.
                If TypeOf _element Is CodeVariable Then
                    Return AddInSupport.AccessLevel.PrivateAccess
                ElseIf TypeOf _element Is CodeType OrElse TypeOf _element Is CodeDelegate Then
                    Return AddInSupport.AccessLevel.FriendAccess
                ElseIf TypeOf _element Is CodeNamespace Then
                    Return AddInSupport.AccessLevel.NoModifier
                ElseIf LanguageSyntax.IsCSharpLanguage(Me.GetLanguage()) Then
                    Return AddInSupport.AccessLevel.PrivateAccess
                ElseIf TypeOf _element Is CodeFunction OrElse TypeOf _element Is CodeProperty OrElse TypeOf _element Is CodeEvent Then
                    Return AddInSupport.AccessLevel.PublicAccess
                End If
        End Select
        ' Any access value not listed, and a default on an element none of the tests above
        ' matched, yields NoModifier.
        Return AddInSupport.AccessLevel.NoModifier
    End Function

    ''' <summary>
    ''' The simple name; FullText gives the whole declaration, DisplayName the name with the
    ''' parameter types of a method.
    ''' </summary>
    Friend Function Name(Optional ByVal kind As AddInSupport.AttributeNameKind = AddInSupport.AttributeNameKind.Simple) As String
        ' Nothing from the host or the scan becomes "", so callers can compare and concatenate the
        ' name without null checks.
        Dim result As String = ""
        If _isLocal Then
            result = _name
        Else
            Try
                result = _element.Name
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing Then result = ""
        ' FullText and DisplayName replace the simple name completely; the name read above only
        ' matters for the Simple kind.
        If kind = AddInSupport.AttributeNameKind.FullText Then
            result = Me.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
        ElseIf kind = AddInSupport.AttributeNameKind.DisplayName Then
            result = Me.GetDeclarationText(AddInSupport.DeclarationKind.Signature)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A local builds its name from its method. Method "NS.C.Run" with local "count" gives
    ''' "NS.C.Run.count".
    ''' </summary>
    Friend Function FullName() As String
        Dim result As String = ""
        If _isLocal Then
            result = _method.FullName() & "." & _name
        Else
            Try
                result = _element.FullName
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing Then result = ""
        Return result
    End Function

    ''' <summary>
    ''' The full name of the namespace the element is declared in, "" at the top level.
    ''' </summary>
    Friend Function FullNamespaceName() As String
        ' Starts at the parent and walks up. The nearest namespace wins, and its FullName already
        ' includes the outer namespaces, so nested namespaces give their dotted path.
        Dim current As CodeModelItem = Me.GetParent()
        Do While current IsNot Nothing
            If current.GetKind() = AddInSupport.DeclarationKind.Namespace Then
                Return current.FullName()
            End If
            current = current.GetParent()
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' The element's language GUID is upper-cased before the lookup. When LanguageSyntax does not
    ''' recognise it (None), the language of the element's file is used instead.
    ''' </summary>
    Friend Function GetLanguage() As ExecutionFlags
        If _isLocal Then Return _method.GetLanguage()
        Dim result As ExecutionFlags = ExecutionFlags.None
        Try
            result = LanguageSyntax.GetLanguageFromGuid(_element.Language.ToUpperInvariant())
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        If result = ExecutionFlags.None AndAlso Me.GetContext() IsNot Nothing Then
            result = Me.GetContext().Language
        End If
        Return result
    End Function

    ''' <summary>
    ''' The file the element is declared in.
    ''' </summary>
    Friend Function GetContext() As ProjectItemWrapper
        ' Computed once: the first call wraps the element's ProjectItem, and later calls return
        ' the cached wrapper. It stays Nothing for an element without a project item.
        If _context Is Nothing AndAlso _element IsNot Nothing Then
            Try
                Dim item As ProjectItem = _element.ProjectItem
                If item IsNot Nothing Then
                    _context = New ProjectItemWrapper(_host, item, Nothing, Nothing, Nothing)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return _context
    End Function

    ''' <summary>
    ''' The display glyph of the element.
    ''' </summary>
    Friend Function GetGlyph() As AddInSupport.GlyphKind
        ' The glyph choice is left to LanguageSyntax, which receives this item.
        Return LanguageSyntax.GetImageIndex(_host, Me)
    End Function

    ''' <summary>
    ''' For a type the category of .NET type it declares; for a local declaration where its
    ''' type name came from.
    ''' </summary>
    Friend Function GetTypeCategory() As Definitions.NameSource
        ' Only the type kinds are mapped, and a Module counts as a class. Members, fields and
        ' other elements give UnknownType.
        If _isLocal Then Return _nameSource
        Select Case Me.GetKind()
            Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module
                Return Definitions.NameSource.ClassType
            Case AddInSupport.DeclarationKind.Interface
                Return Definitions.NameSource.InterfaceType
            Case AddInSupport.DeclarationKind.Enum
                Return Definitions.NameSource.EnumType
            Case AddInSupport.DeclarationKind.Delegate
                Return Definitions.NameSource.DelegateType
            Case AddInSupport.DeclarationKind.Structure
                Return Definitions.NameSource.ValueType
        End Select
        Return Definitions.NameSource.UnknownType
    End Function

    ''' <summary>
    ''' Only the FullName format gives the dotted full name; every other format gives the simple
    ''' name.
    ''' </summary>
    Friend Function GetDisplayText(ByVal format As Definitions.TypeFormat) As String
        If format = Definitions.TypeFormat.FullName Then
            Return Me.FullName()
        End If
        Return Me.Name()
    End Function

#End Region

#Region "Tree"

    ''' <summary>
    ''' A local's parent is its method. A host element reads Parent through the interface it
    ''' implements.
    ''' </summary>
    Friend Function GetParent() As CodeModelItem
        If _isLocal Then Return _method
        Dim parent As Object = Nothing
        Try
            If TypeOf _element Is CodeType Then
                parent = DirectCast(_element, CodeType).Parent
            ElseIf TypeOf _element Is CodeFunction Then
                parent = DirectCast(_element, CodeFunction).Parent
            ElseIf TypeOf _element Is CodeProperty Then
                ' CodeProperty.Parent is a class; Parent2 is also an interface or a structure.
                parent = DirectCast(_element, CodeProperty2).Parent2
            ElseIf TypeOf _element Is CodeVariable Then
                parent = DirectCast(_element, CodeVariable).Parent
            ElseIf TypeOf _element Is CodeEvent Then
                parent = DirectCast(_element, CodeEvent).Parent
            ElseIf TypeOf _element Is CodeParameter Then
                parent = DirectCast(_element, CodeParameter).Parent
            ElseIf TypeOf _element Is CodeAttribute Then
                parent = DirectCast(_element, CodeAttribute).Parent
            ElseIf TypeOf _element Is CodeNamespace Then
                parent = DirectCast(_element, CodeNamespace).Parent
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        ' A parent that is not a CodeElement gives Nothing. That is what ends the upward walks in
        ' FullNamespaceName, FindEnclosingType and the kind tests that look at the parent.
        If TypeOf parent Is CodeElement Then
            Return Me.Wrap(DirectCast(parent, CodeElement))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The nearest enclosing class, module, structure or interface.
    ''' </summary>
    Friend Function FindEnclosingType() As CodeModelItem
        ' Starts at the parent, so a nested class returns its containing type and never itself.
        ' Enums and delegates are code types too, so they are skipped explicitly.
        Dim current As CodeModelItem = Me.GetParent()
        Do While current IsNot Nothing
            If current.IsCodeTypeElement() AndAlso current.GetKind() <> AddInSupport.DeclarationKind.Enum AndAlso current.GetKind() <> AddInSupport.DeclarationKind.Delegate Then
                Return current
            End If
            current = current.GetParent()
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Parameters and attributes are left out, so they never show up as members. Parameters() and
    ''' GetAttributes reach them instead. A local has no host children and gets an empty list.
    ''' </summary>
    Private Function DirectChildren() As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        If Not _isLocal Then
            Try
                For Each child As CodeElement In _element.Children
                    Select Case child.Kind
                        Case vsCMElement.vsCMElementParameter, vsCMElement.vsCMElementAttribute
                        Case Else
                            result.Add(Me.Wrap(child))
                    End Select
                Next
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Children of the element (parameters and attributes excepted). Scope All walks the
    ''' whole subtree; any other scope gives the direct children. Query Types keeps types and
    ''' namespaces, Members (nested types included) and All keep every child, Inherited adds the
    ''' members of the base types.
    ''' </summary>
    Friend Function GetChildren(ByVal scope As AddInSupport.SearchScope, ByVal query As Definitions.ChildQuery) As List(Of CodeModelItem)
        ' Inherited adds only the direct children of the immediate base types, not those of their
        ' bases. The recursion under scope All passes All instead of Inherited, so base members
        ' are not added again at each level.
        Dim result As New List(Of CodeModelItem)
        Dim candidates As List(Of CodeModelItem) = Me.DirectChildren()
        If query = Definitions.ChildQuery.Inherited Then
            For Each baseType As CodeModelItem In Me.GetBaseTypes(Definitions.ChildQuery.All)
                candidates.AddRange(baseType.DirectChildren())
            Next
        End If
        For Each child As CodeModelItem In candidates
            ' Under scope All a child that is not kept (a field under the Types query) is still
            ' searched, so types found below it are kept.
            Dim isType As Boolean = child.IsCodeTypeElement() OrElse child.GetKind() = AddInSupport.DeclarationKind.Namespace
            If query = Definitions.ChildQuery.Types Then
                If isType Then result.Add(child)
            Else
                result.Add(child)
            End If
            If scope = AddInSupport.SearchScope.All Then
                result.AddRange(child.GetChildren(scope, If(query = Definitions.ChildQuery.Inherited, Definitions.ChildQuery.All, query)))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The parameters of a function, a property or a delegate; Nothing for an element that has
    ''' no parameter list.
    ''' </summary>
    Friend Function Parameters() As List(Of CodeModelItem)
        ' Nothing means "no parameter list", unlike an empty list for "()". Callers that do not
        ' care use If(Parameters(), New List) to treat both the same.
        Dim result As List(Of CodeModelItem) = Nothing
        Try
            If TypeOf _element Is CodeFunction Then
                result = Me.WrapAll(DirectCast(_element, CodeFunction).Parameters)
            ElseIf TypeOf _element Is CodeProperty2 Then
                result = Me.WrapAll(DirectCast(_element, CodeProperty2).Parameters)
            ElseIf TypeOf _element Is CodeDelegate Then
                result = Me.WrapAll(DirectCast(_element, CodeDelegate).Parameters)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The names of the member's Implements clause ("IRunner.Run"), none without one.
    ''' </summary>
    Friend Function GetImplementsClauseNames() As List(Of String)
        Dim result As New List(Of String)
        ' Matches from the whitespace before "Implements" to the end of the one-line declaration,
        ' case-insensitively. A declaration without the word yields an empty list.
        Dim clause As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Me.GetDeclarationText(AddInSupport.DeclarationKind.Complete), "\sImplements\s+(.+)$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If clause.Success Then
            ' Splits only on commas outside parentheses. "IA.Run, IB.Run" gives two names, while
            ' "IDictionary(Of K, V).Item" stays whole, because its comma is followed by ")" before
            ' any "(".
            For Each implementedName As String In System.Text.RegularExpressions.Regex.Split(clause.Groups(1).Value, ",(?![^(]*\))")
                result.Add(implementedName.Trim())
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' None for anything that is not a CodeParameter2, and when the kind cannot be read.
    ''' </summary>
    Friend Function GetParameterKind() As vsCMParameterKind
        Dim result As vsCMParameterKind = vsCMParameterKind.vsCMParameterKindNone
        If TypeOf _element Is CodeParameter2 Then
            Try
                result = DirectCast(_element, CodeParameter2).ParameterKind
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Empty for locals and for namespaces and other elements whose interface is not listed; the
    ''' attributes are wrapped with this item's context.
    ''' </summary>
    Friend Function GetAttributes() As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        Try
            If TypeOf _element Is CodeType Then
                result = Me.WrapAll(DirectCast(_element, CodeType).Attributes)
            ElseIf TypeOf _element Is CodeFunction Then
                result = Me.WrapAll(DirectCast(_element, CodeFunction).Attributes)
            ElseIf TypeOf _element Is CodeProperty Then
                result = Me.WrapAll(DirectCast(_element, CodeProperty).Attributes)
            ElseIf TypeOf _element Is CodeVariable Then
                result = Me.WrapAll(DirectCast(_element, CodeVariable).Attributes)
            ElseIf TypeOf _element Is CodeParameter Then
                result = Me.WrapAll(DirectCast(_element, CodeParameter).Attributes)
            ElseIf TypeOf _element Is CodeEvent Then
                result = Me.WrapAll(DirectCast(_element, CodeEvent).Attributes)
            ElseIf TypeOf _element Is CodeDelegate Then
                result = Me.WrapAll(DirectCast(_element, CodeDelegate).Attributes)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The value (argument text) of an attribute.
    ''' </summary>
    Friend Function GetAttributeValue() As String
        ' Nothing from the host becomes "", and a non-attribute element also gives "".
        Dim result As String = ""
        If TypeOf _element Is CodeAttribute Then
            Try
                result = DirectCast(_element, CodeAttribute).Value
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing Then result = ""
        Return result
    End Function

    ''' <summary>
    ''' The comparison is case-sensitive. For "DllImport" it accepts "DllImport",
    ''' "DllImportAttribute", and either form after a namespace, such as
    ''' "System.Runtime.InteropServices.DllImport".
    ''' </summary>
    Private Function HasAttributeNamed(ByVal attributeName As String) As Boolean
        For Each attribute As CodeModelItem In Me.GetAttributes()
            Dim shortName As String = attribute.Name()
            If shortName = attributeName OrElse shortName = attributeName & "Attribute" OrElse shortName.EndsWith("." & attributeName) OrElse shortName.EndsWith("." & attributeName & "Attribute") Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only classes, structures and interfaces read Bases; every other element gives an empty list.
    ''' For an interface these are the interfaces it inherits.
    ''' </summary>
    Friend Function GetBaseTypes(ByVal query As Definitions.ChildQuery) As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        Try
            If TypeOf _element Is CodeClass OrElse TypeOf _element Is CodeStruct OrElse TypeOf _element Is CodeInterface Then
                result = Me.WrapAll(DirectCast(_element, CodeType).Bases)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The interfaces a class or structure implements (an interface: the interfaces it
    ''' inherits); with BaseTypes the base classes come first.
    ''' </summary>
    Friend Function GetImplementedInterfaces(ByVal query As Definitions.ChildQuery) As List(Of CodeModelItem)
        ' An interface's Bases are already its inherited interfaces, so they are not added a
        ' second time as base types. For a class the base class comes before the interfaces.
        Dim result As New List(Of CodeModelItem)
        If query = Definitions.ChildQuery.BaseTypes AndAlso Not TypeOf _element Is CodeInterface Then
            result.AddRange(Me.GetBaseTypes(query))
        End If
        Try
            If TypeOf _element Is CodeClass Then
                result.AddRange(Me.WrapAll(DirectCast(_element, CodeClass).ImplementedInterfaces))
            ElseIf TypeOf _element Is CodeStruct Then
                result.AddRange(Me.WrapAll(DirectCast(_element, CodeStruct).ImplementedInterfaces))
            ElseIf TypeOf _element Is CodeInterface Then
                result.AddRange(Me.WrapAll(DirectCast(_element, CodeInterface).Bases))
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The parts of a partial class; the element alone for any other element.
    ''' </summary>
    Friend Function GetPartialClassParts() As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        ' Only a CodeClass2 has parts to read. When the host lists none, or reading fails, the
        ' element alone is returned, so callers always get at least one item.
        If TypeOf _element Is CodeClass2 Then
            Try
                ' Each part in its own file: its context is found from it.
                For Each part As CodeElement In DirectCast(_element, CodeClass2).Parts
                    result.Add(New CodeModelItem(_host, part, Nothing))
                Next
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result.Count = 0 Then result.Add(Me)
        Return result
    End Function

    ''' <summary>
    ''' Nothing for a property without a getter and for any element that is not a property. The
    ''' getter keeps this item's context.
    ''' </summary>
    Friend Function GetGetterMember() As CodeModelItem
        If TypeOf _element Is CodeProperty Then
            Try
                Dim getter As CodeFunction = DirectCast(_element, CodeProperty).Getter
                If getter IsNot Nothing Then Return Me.Wrap(DirectCast(getter, CodeElement))
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing for a read-only property and for non-properties. GetReadWrite uses this to tell a
    ''' write-only property.
    ''' </summary>
    Friend Function GetSetterMember() As CodeModelItem
        If TypeOf _element Is CodeProperty Then
            Try
                Dim setter As CodeFunction = DirectCast(_element, CodeProperty).Setter
                If setter IsNot Nothing Then Return Me.Wrap(DirectCast(setter, CodeElement))
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The Imports / using declarations written inside a namespace (C#).
    ''' </summary>
    Friend Function GetImportedItems() As List(Of AttributeDeclaration)
        ' Only direct children are looked at, so only imports written in this element itself are
        ' returned, not those in nested namespaces.
        Dim result As New List(Of AttributeDeclaration)
        For Each child As CodeModelItem In Me.DirectChildren()
            If child.GetKind() = AddInSupport.DeclarationKind.ImportStatement Then
                result.Add(child.GetCodeImport())
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' A non-import element, or a failed read, gives a declaration with an empty target and alias.
    ''' </summary>
    Friend Function GetCodeImport() As AttributeDeclaration
        Dim target As String = ""
        Dim aliasName As String = ""
        If TypeOf _element Is CodeImport Then
            Try
                target = DirectCast(_element, CodeImport).Namespace
                aliasName = DirectCast(_element, CodeImport).Alias
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return New AttributeDeclaration(target, aliasName)
    End Function

    ''' <summary>
    ''' The first indexer (default property) among the members, Nothing when there is none.
    ''' </summary>
    Friend Function FindFirstIndexer() As Object
        ' Direct children in declaration order; the first property that IsIndexer accepts wins.
        ' The CodeModelItem is returned as Object.
        For Each child As CodeModelItem In Me.DirectChildren()
            If child.GetKind() = AddInSupport.DeclarationKind.Property AndAlso child.IsIndexer() Then
                Return child
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The member named name, looked for in this element and (Recursive) in its base types.
    ''' </summary>
    Friend Function ResolveChild(ByVal state As AddInSupport.ReviewState, ByVal childName As String, ByVal resolver As SymbolResolver, ByVal role As Definitions.DeclarationRole, ByVal point As EditPoint) As CodeModelItem
        ' The Recursive state widens the search to the immediate base types' members through the
        ' Inherited query.
        Dim query As Definitions.ChildQuery = Definitions.ChildQuery.All
        If state = AddInSupport.ReviewState.Recursive Then query = Definitions.ChildQuery.Inherited
        For Each child As CodeModelItem In Me.GetChildren(AddInSupport.SearchScope.DirectChildren, query)
            ' The third argument of String.Compare is ignoreCase. It is True for Basic files, so
            ' VB finds "Count" for "count", while C# needs the exact case.
            If String.Compare(child.Name(), childName, LanguageSyntax.IsBasicFileType(Me.GetLanguage())) = 0 Then
                Return child
            End If
        Next
        ' A method's children are also its local declarations (found with the resolver).
        If resolver IsNot Nothing Then Return LanguageSyntax.FindFirstDeclaration(_host, Me, Definitions.SearchMode.Detailed, childName, resolver, role, point)
        Return Nothing
    End Function

#End Region

#Region "Text"

    ''' <summary>
    ''' Maps the add-in's parts to EnvDTE parts. Declaration is the header with attributes, and
    ''' Arguments the attribute part. IncludeLeadingWhiteSpaceAsInner is the body, adjusted later in
    ''' GetEditPoint. Whole and any unlisted part give the whole element with attributes.
    ''' </summary>
    Private Shared Function ToPart(ByVal part As AddInSupport.ElementPart) As vsCMPart
        Select Case part
            Case AddInSupport.ElementPart.Body
                Return vsCMPart.vsCMPartBody
            Case AddInSupport.ElementPart.Header
                Return vsCMPart.vsCMPartHeader
            Case AddInSupport.ElementPart.Declaration
                Return vsCMPart.vsCMPartHeaderWithAttributes
            Case AddInSupport.ElementPart.Name
                Return vsCMPart.vsCMPartName
            Case AddInSupport.ElementPart.Arguments
                Return vsCMPart.vsCMPartAttributes
            Case AddInSupport.ElementPart.IncludeLeadingWhiteSpaceAsInner
                Return vsCMPart.vsCMPartBody
        End Select
        Return vsCMPart.vsCMPartWholeWithAttributes
    End Function

    ''' <summary>
    ''' An edit point at the start (BoundaryKind.Start) or the end (any other boundary) of the
    ''' part. A part the element does not have (the body of a field) falls back to the whole
    ''' element. A local declaration spans whole lines.
    ''' </summary>
    Friend Function GetEditPoint(ByVal boundary As Definitions.BoundaryKind, ByVal part As AddInSupport.ElementPart) As EditPoint
        ' Only StartPoint means the start; every other boundary value is treated as the end.
        Dim atStart As Boolean = (boundary = Definitions.BoundaryKind.StartPoint)
        Dim result As EditPoint = Nothing
        If _isLocal Then
            ' The method's start point only supplies an edit point in the right document; the copy
            ' is then moved to the local's absolute lines. Nothing comes back when the method has
            ' no point.
            Dim methodPoint As EditPoint = _method.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
            If methodPoint IsNot Nothing Then
                result = methodPoint.CreateEditPoint()
                If atStart Then
                    result.MoveToLineAndOffset(_startLine, 1)
                Else
                    result.MoveToLineAndOffset(_endLine, 1)
                    result.EndOfLine()
                End If
            End If
            Return result
        End If
        Dim point As TextPoint = Nothing
        ' The requested part is tried first, then the whole element. A part the host throws on,
        ' such as the body of a field, counts as missing, and so does a Nothing point.
        For Each vsPart As vsCMPart In New vsCMPart() {ToPart(part), vsCMPart.vsCMPartWholeWithAttributes}
            Try
                If atStart Then
                    point = _element.GetStartPoint(vsPart)
                Else
                    point = _element.GetEndPoint(vsPart)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                point = Nothing
            End Try
            If point IsNot Nothing Then Exit For
        Next
        If point IsNot Nothing Then
            result = point.CreateEditPoint()
            ' The inner part is whole lines: a body that begins within a line (a one-line method) has none.
            If atStart AndAlso part = AddInSupport.ElementPart.IncludeLeadingWhiteSpaceAsInner AndAlso result.LineCharOffset > 1 Then
                result.LineDown(1)
                result.StartOfLine()
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' The start of the line the declaration (attributes included) begins on. WithDocumentation
    ''' also takes in the documentation comment lines directly above it (the first item of a file:
    ''' a file header stays where it is); WithoutAttributes takes in every comment and blank line
    ''' above it, so that consecutive members of the sort tree cover every line between them.
    ''' </summary>
    Friend Function FindDeclarationStart(ByVal kind As Definitions.ElementKind) As EditPoint
        ' The Declaration kind and every other kind stop at the start of the element's first line;
        ' only the two kinds below pull in lines above it.
        Dim start As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        If start IsNot Nothing Then
            start.StartOfLine()
            If kind = Definitions.ElementKind.WithDocumentation OrElse kind = Definitions.ElementKind.WithoutAttributes Then
                Dim language As ExecutionFlags = Me.GetLanguage()
                Dim above As EditPoint = start.CreateEditPoint()
                Dim inBlock As Boolean = False
                Do While above.Line > 1
                    above.LineUp(1)
                    Dim lineText As String = above.GetLines(above.Line, above.Line + 1).Trim()
                    ' The last line of a block comment over several lines: up to its first line, it is the element's too.
                    If kind = Definitions.ElementKind.WithoutAttributes AndAlso lineText.EndsWith("*/") AndAlso Not lineText.Contains("/*") AndAlso Not LanguageSyntax.IsCommentLine(language, lineText) Then inBlock = True
                    ' WithDocumentation takes only doc-comment lines, so a blank line stops it and
                    ' a file header separated by one stays put. WithoutAttributes also takes blank
                    ' lines and ordinary comment lines.
                    If inBlock OrElse lineText.StartsWith(LanguageSyntax.GetDocCommentPrefix(language)) OrElse (kind = Definitions.ElementKind.WithoutAttributes AndAlso (lineText = "" OrElse LanguageSyntax.IsCommentLine(language, lineText))) Then
                        start.MoveToLineAndOffset(above.Line, 1)
                        inBlock = inBlock AndAlso Not lineText.StartsWith("/*")
                    Else
                        Exit Do
                    End If
                Loop
            End If
        End If
        Return start
    End Function

    ''' <summary>
    ''' 0 means the element has no text position.
    ''' </summary>
    Friend Function GetStartLine() As Integer
        Dim point As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        If point Is Nothing Then Return 0
        Return point.Line
    End Function

    ''' <summary>
    ''' Header checks only the declaration header. Every other kind uses the whole element with its
    ''' attributes, so a caret inside the body or on an attribute counts as inside.
    ''' </summary>
    Friend Function ContainsPoint(ByVal point As TextPoint, ByVal kind As Definitions.ElementKind) As Boolean
        Dim part As AddInSupport.ElementPart = AddInSupport.ElementPart.Whole
        If kind = Definitions.ElementKind.Header Then part = AddInSupport.ElementPart.Header
        Dim startPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, part)
        Dim endPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.EndPoint, part)
        ' Each bound is tested with ComparePoints at most zero, so a caret at the start or the end
        ' of the range counts as inside. A missing point on either side gives False.
        Return point IsNot Nothing AndAlso startPoint IsNot Nothing AndAlso endPoint IsNot Nothing AndAlso EditHelper.ComparePoints(startPoint, point) <= 0 AndAlso EditHelper.ComparePoints(point, endPoint) <= 0
    End Function

    ''' <summary>
    ''' True when the element spans more than one line.
    ''' </summary>
    Friend Function IsMultiLineRange(ByVal policy As Definitions.ErrorPolicy) As Boolean
        ' False when either point is missing, and for an element on a single line.
        Dim startPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole)
        Dim endPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
        Return startPoint IsNot Nothing AndAlso endPoint IsNot Nothing AndAlso endPoint.Line > startPoint.Line
    End Function

    ''' <summary>
    ''' Because GetEditPoint falls back to the whole element, asking for the header of an element
    ''' without one gives the whole text. "" only comes back when no point is found at all.
    ''' </summary>
    Private Function GetPartText(ByVal part As AddInSupport.ElementPart) As String
        Dim startPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, part)
        Dim endPoint As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.EndPoint, part)
        Dim result As String = ""
        If startPoint IsNot Nothing AndAlso endPoint IsNot Nothing Then
            result = startPoint.GetText(endPoint)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The declaration on one line: Signature gives the name with the parameter types,
    ''' FullAnchorName the full name with them, any other kind the declaration text (the
    ''' header of a member with a body, else the whole element) with its blanks collapsed.
    ''' </summary>
    Friend Function GetDeclarationText(ByVal kind As AddInSupport.DeclarationKind) As String
        ' Parameter types come from the parameters' signatures. Sub Run(a As Integer, b As String)
        ' gives "Run(Integer, String)". Functions and delegates always get parentheses, so a
        ' parameterless Sub gives "Run()". A property only gets them when it has parameters.
        If kind = AddInSupport.DeclarationKind.Signature OrElse kind = AddInSupport.DeclarationKind.FullAnchorName Then
            Dim parameterTypes As New List(Of String)
            For Each parameter As CodeModelItem In If(Me.Parameters(), New List(Of CodeModelItem))
                parameterTypes.Add(parameter.GetTypeSignature())
            Next
            Dim baseName As String = If(kind = AddInSupport.DeclarationKind.Signature, Me.Name(), Me.FullName())
            If TypeOf _element Is CodeFunction OrElse TypeOf _element Is CodeDelegate OrElse parameterTypes.Count > 0 Then
                baseName &= "(" & String.Join(", ", parameterTypes.ToArray()) & ")"
            End If
            Return baseName
        End If
        Dim text As String
        If _isLocal Then
            text = _text
        Else
            text = Me.GetPartText(AddInSupport.ElementPart.Header)
            ' The whole element is the fallback when the header text is empty.
            If text = "" Then text = Me.GetPartText(AddInSupport.ElementPart.Whole)
        End If
        If text Is Nothing Then text = ""
        ' Joins continued lines: whitespace around each line break, plus a VB " _" before it,
        ' becomes one space. "Run(a As Integer, _" then "    b As String)" becomes "Run(a As
        ' Integer, b As String)".
        text = System.Text.RegularExpressions.Regex.Replace(text, "\s*(_\s*)?\r?\n\s*", " ")
        ' Runs of spaces and tabs are collapsed. Collapsed text is what FindByNameAndType compares
        ' against and what the header-keyword tests read.
        Return System.Text.RegularExpressions.Regex.Replace(text, "[ \t]+", " ").Trim()
    End Function

    ''' <summary>
    ''' The kind of method as written in the declaration ("Sub", "Function", "Property"...); an
    ''' external declaration is a method declared with "Declare Function" or "Declare Sub".
    ''' </summary>
    Friend Function GetDeclarationKeyword() As String
        ' An external declaration is looked up as a method together with its member role
        ' (DeclareSub or DeclareFunction), so LanguageSyntax can give the Declare form.
        Dim kind As AddInSupport.DeclarationKind = Me.GetKind()
        If kind = AddInSupport.DeclarationKind.ExternalDeclaration Then kind = AddInSupport.DeclarationKind.Method
        Return LanguageSyntax.DeclarationKeyword(Me.GetLanguage(), kind, Me.GetMemberKind())
    End Function

    ''' <summary>
    ''' Nothing for types, namespaces, attributes, imports and locals, because none of the listed
    ''' interfaces matches them.
    ''' </summary>
    Private Function GetTypeRef() As CodeTypeRef
        Dim result As CodeTypeRef = Nothing
        Try
            If TypeOf _element Is CodeFunction Then
                result = DirectCast(_element, CodeFunction).Type
            ElseIf TypeOf _element Is CodeProperty Then
                result = DirectCast(_element, CodeProperty).Type
            ElseIf TypeOf _element Is CodeVariable Then
                result = DirectCast(_element, CodeVariable).Type
            ElseIf TypeOf _element Is CodeParameter Then
                result = DirectCast(_element, CodeParameter).Type
            ElseIf TypeOf _element Is CodeDelegate Then
                result = DirectCast(_element, CodeDelegate).Type
            ElseIf TypeOf _element Is CodeEvent Then
                result = DirectCast(_element, CodeEvent).Type
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The type as written in the declaration.
    ''' </summary>
    Friend Function GetTypeSignature() As String
        ' A local returns the name written in its declaration. A host element returns
        ' CodeTypeRef.AsString, or "" when there is no type reference.
        If _isLocal Then Return _typeName
        Dim result As String = ""
        Dim typeRef As CodeTypeRef = Me.GetTypeRef()
        If typeRef IsNot Nothing Then
            Try
                result = typeRef.AsString
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing Then result = ""
        Return result
    End Function

    ''' <summary>
    ''' The type name as the declaration gives it, before any resolution.
    ''' </summary>
    Friend Function GetRawTypeString() As String
        Return Me.GetTypeSignature()
    End Function

    ''' <summary>
    ''' The full name of the type; for a local declaration the resolved type when there is one.
    ''' </summary>
    Friend Function GetTypeName(ByVal format As Definitions.TypeFormat) As String
        ' A local prefers its resolved type and falls back to the written name, which may be "".
        If _isLocal Then
            If _resolvedType <> "" Then Return _resolvedType
            Return _typeName
        End If
        Dim result As String = ""
        Dim typeRef As CodeTypeRef = Me.GetTypeRef()
        If typeRef IsNot Nothing Then
            Try
                ' A type declared in the solution takes the CodeType's full name; any other type
                ' takes AsFullName. An empty or failed result falls back to the written signature.
                If typeRef.TypeKind = vsCMTypeRef.vsCMTypeRefCodeType AndAlso typeRef.CodeType IsNot Nothing Then
                    result = typeRef.CodeType.FullName
                Else
                    result = typeRef.AsFullName
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing OrElse result = "" Then result = Me.GetTypeSignature()
        Return result
    End Function

    Friend Function GetArrayKind() As Definitions.ArrayKind
        Return _arrayKind
    End Function

    ''' <summary>
    ''' The initial value of a field or constant, "" without one.
    ''' </summary>
    Friend Function GetInitializerText() As String
        ' A host field reads InitExpression. A local takes everything after its first "=": "Dim n
        ' As Integer = 5" gives "5", and "Dim x As New Foo()" gives "".
        Dim result As String = ""
        If TypeOf _element Is CodeVariable Then
            Try
                Dim value As Object = DirectCast(_element, CodeVariable).InitExpression
                If value IsNot Nothing Then result = value.ToString()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        ElseIf _isLocal AndAlso _text IsNot Nothing AndAlso _text.Contains("=") Then
            result = _text.Substring(_text.IndexOf("=") + 1).Trim()
        End If
        Return result
    End Function

    ''' <summary>
    ''' The comment lines written directly above the element (attributes included); with
    ''' ClearMode.Extended, when there are none and the options put headers below the
    ''' declaration, those at the start of its body.
    ''' </summary>
    Friend Function GetTextLines(ByVal query As Definitions.ElementQuery, Optional ByVal mode As Definitions.ClearMode = Definitions.ClearMode.Standard, Optional ByVal lastCount As Integer = -1) As List(Of String)
        ' Lines are collected above the line start of the declaration itself, so comments above it
        ' are read rather than included.
        Dim start As EditPoint = Me.FindDeclarationStart(Definitions.ElementKind.Declaration)
        If start Is Nothing Then Return New List(Of String)
        Dim result As List(Of String) = EditHelper.CollectLinesAbove(_host, start.CreateEditPoint(), Me.GetLanguage(), query, lastCount)
        Dim body As EditPoint = Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
        ' The body fallback needs an empty result, the Extended mode, a body starting on a later
        ' line than the declaration, and the HeaderBelowDeclaration option. Each of the four must
        ' hold, so a one-line member never looks into its body.
        If result.Count = 0 AndAlso mode = Definitions.ClearMode.Extended AndAlso body IsNot Nothing AndAlso body.Line > start.Line AndAlso _host.OptionsManager.GetPage(Of ConfigReader)().HeaderBelowDeclaration Then
            result = EditHelper.CollectBlockLines(_host, body, Me.GetLanguage(), query, mode, lastCount)
        End If
        Return result
    End Function

    Friend Function GetComment() As String
        ' Lines are joined with CRLF, using the Standard query and mode, and with no limit on the
        ' count.
        Return String.Join(vbCrLf, Me.GetTextLines(Definitions.ElementQuery.Standard).ToArray())
    End Function

    ''' <summary>
    ''' Locals, parameters, delegates and other elements without a DocComment property give "", as
    ''' does a Nothing from the host.
    ''' </summary>
    Friend Function GetDocComment() As String
        Dim result As String = ""
        If Not _isLocal Then
            Try
                If TypeOf _element Is CodeType Then
                    result = DirectCast(_element, CodeType).DocComment
                ElseIf TypeOf _element Is CodeFunction Then
                    result = DirectCast(_element, CodeFunction).DocComment
                ElseIf TypeOf _element Is CodeProperty Then
                    result = DirectCast(_element, CodeProperty).DocComment
                ElseIf TypeOf _element Is CodeVariable Then
                    result = DirectCast(_element, CodeVariable).DocComment
                ElseIf TypeOf _element Is CodeEvent Then
                    result = DirectCast(_element, CodeEvent).DocComment
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If result Is Nothing Then result = ""
        Return result
    End Function

    ''' <summary>
    ''' The modifiers of the declaration, as written before its keyword.
    ''' </summary>
    Friend ReadOnly Property Modifiers() As String
        Get
            ' Parameter modifiers are whatever stands before the name. "ByVal count As Integer"
            ' gives "ByVal". C# "ref int count" gives "ref int", and the trailing type is then
            ' stripped to leave "ref".
            Dim text As String = Me.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
            Dim keyword As String = Me.GetDeclarationKeyword()
            If TypeOf _element Is CodeParameter Then
                ' A parameter's modifiers stand before its name, and in C# before its type.
                text = System.Text.RegularExpressions.Regex.Match(text, "^(.*?)\b" & Me.Name() & "\b").Groups(1).Value.Trim()
                If text.EndsWith(Me.GetTypeSignature()) Then text = text.Substring(0, text.Length - Me.GetTypeSignature().Length)
                Return text.Trim()
            End If
            Dim index As Integer = -1
            ' The search is case-insensitive for the keyword and a space. "Public Shared Function
            ' Load()" gives "Public Shared". A keyword at index 0, or no keyword found, gives "".
            If keyword <> "" Then index = text.IndexOf(keyword & " ", StringComparison.OrdinalIgnoreCase)
            If index > 0 Then Return text.Substring(0, index).Trim()
            Return ""
        End Get
    End Property

#End Region

#Region "Modifiers"

    ''' <summary>
    ''' These are flag values and may combine, which is why the tests below mask single bits.
    ''' Elements other than these three, and failed reads, give None.
    ''' </summary>
    Private Function GetOverrideKind() As vsCMOverrideKind
        Dim result As vsCMOverrideKind = vsCMOverrideKind.vsCMOverrideKindNone
        Try
            If TypeOf _element Is CodeFunction2 Then
                result = DirectCast(_element, CodeFunction2).OverrideKind
            ElseIf TypeOf _element Is CodeProperty2 Then
                result = DirectCast(_element, CodeProperty2).OverrideKind
            ElseIf TypeOf _element Is CodeEvent Then
                result = DirectCast(_element, CodeEvent).OverrideKind
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Only classes carry an inheritance kind here; structures, interfaces and members give None.
    ''' </summary>
    Private Function GetInheritanceKind() As vsCMInheritanceKind
        Dim result As vsCMInheritanceKind = vsCMInheritanceKind.vsCMInheritanceKindNone
        If TypeOf _element Is CodeClass2 Then
            Try
                result = DirectCast(_element, CodeClass2).InheritanceKind
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The text is padded with a space at both ends, so the first and last words are found too. The
    ''' word only matches between spaces, case-insensitively: "Declare" is found in "Public Declare
    ''' Function", but not in a word with punctuation attached.
    ''' </summary>
    Private Function DeclarationHasWord(ByVal word As String) As Boolean
        Dim text As String = " " & Me.GetDeclarationText(AddInSupport.DeclarationKind.Complete) & " "
        Return text.IndexOf(" " & word & " ", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Host elements read IsShared from their interface. A local is shared when its declaration
    ''' contains the word Static; a host element that fits no listed interface gives False.
    ''' </summary>
    Friend Function IsSharedMember() As Boolean
        Dim result As Boolean = False
        Try
            If TypeOf _element Is CodeFunction Then
                result = DirectCast(_element, CodeFunction).IsShared
            ElseIf TypeOf _element Is CodeProperty2 Then
                result = DirectCast(_element, CodeProperty2).IsShared
            ElseIf TypeOf _element Is CodeVariable Then
                result = DirectCast(_element, CodeVariable).IsShared
            ElseIf TypeOf _element Is CodeEvent Then
                result = DirectCast(_element, CodeEvent).IsShared
            ElseIf TypeOf _element Is CodeClass2 Then
                result = DirectCast(_element, CodeClass2).IsShared
            ElseIf _isLocal Then
                result = Me.DeclarationHasWord("Static") OrElse Me.DeclarationHasWord("static")
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Tests only the Override bit, so a member that is both sealed and overriding still counts.
    ''' </summary>
    Friend Function HasOverrideModifier() As Boolean
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindOverride) <> 0
    End Function

    ''' <summary>
    ''' Tests the Virtual bit, the same bit CanBeModified reads.
    ''' </summary>
    Friend Function HasInheritanceModifier() As Boolean
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindVirtual) <> 0
    End Function

    ''' <summary>
    ''' Shadows / new.
    ''' </summary>
    Friend Function HasNewModifier() As Boolean
        ' Members use the New override bit and classes the New inheritance bit; either one is
        ' enough.
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindNew) <> 0 OrElse (Me.GetInheritanceKind() And vsCMInheritanceKind.vsCMInheritanceKindNew) <> 0
    End Function

    ''' <summary>
    ''' MustOverride members and MustInherit classes.
    ''' </summary>
    Friend Function IsAbstractMember() As Boolean
        ' Besides the abstract flags, MustImplement counts outside an interface only: every
        ' interface member must be implemented, and none of them is taken as abstract here.
        Dim result As Boolean = (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindAbstract) <> 0 OrElse (Me.GetInheritanceKind() And vsCMInheritanceKind.vsCMInheritanceKindAbstract) <> 0
        If Not result AndAlso TypeOf _element Is CodeFunction Then
            Try
                result = DirectCast(_element, CodeFunction).MustImplement AndAlso Me.GetParent() IsNot Nothing AndAlso Me.GetParent().GetKind() <> AddInSupport.DeclarationKind.Interface
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' NotOverridable / sealed members and NotInheritable classes.
    ''' </summary>
    Friend Function IsNotOverridable() As Boolean
        ' Sealed on either the override kind (members) or the inheritance kind (classes).
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindSealed) <> 0 OrElse (Me.GetInheritanceKind() And vsCMInheritanceKind.vsCMInheritanceKindSealed) <> 0
    End Function

    ''' <summary>
    ''' Overridable / virtual members (the override kind the options list as 2).
    ''' </summary>
    Friend Function CanBeModified(ByVal mode As Definitions.RefactorMode) As Boolean
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindVirtual) <> 0
    End Function

    ''' <summary>
    ''' Overrides / override members (the override kind the options list as 4).
    ''' </summary>
    Friend Function IsOverrides() As Boolean
        Return (Me.GetOverrideKind() And vsCMOverrideKind.vsCMOverrideKindOverride) <> 0
    End Function

    ''' <summary>
    ''' Declare statements and methods carrying DllImport.
    ''' </summary>
    Private Function IsDeclareMethod() As Boolean
        ' A function counts when it carries DllImport, has "extern", or has the word "Declare" in
        ' its declaration. CanHaveBody and GetMemberKind rely on this.
        Return TypeOf _element Is CodeFunction AndAlso (Me.HasDllImportAttribute() OrElse Me.DeclarationHasWord("Declare"))
    End Function

    ''' <summary>
    ''' The attribute name match follows HasAttributeNamed; the extern test is a whole-word text
    ''' search.
    ''' </summary>
    Friend Function HasDllImportAttribute() As Boolean
        Return Me.HasAttributeNamed("DllImport") OrElse Me.DeclarationHasWord("extern")
    End Function

    ''' <summary>
    ''' Const for constants, ReadOnly / readonly for fields.
    ''' </summary>
    Friend Function HasConstModifier() As Boolean
        ' ConstKind covers both const and readonly, so a ReadOnly field is true here even though
        ' IsConstantVariable is False for it.
        If TypeOf _element Is CodeVariable2 Then
            Try
                Return DirectCast(_element, CodeVariable2).ConstKind <> vsCMConstKind.vsCMConstKindNone
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return _isConst
    End Function

    ''' <summary>
    ''' A local uses its stored flag; a host element answers only when it is a CodeVariable.
    ''' </summary>
    Friend Function IsConstantVariable() As Boolean
        If _isLocal Then Return _isConst
        If TypeOf _element Is CodeVariable Then
            Try
                Return DirectCast(_element, CodeVariable).IsConstant
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Default properties (VB) and volatile fields (C#).
    ''' </summary>
    Friend Function HasDefaultOrVolatileModifier() As Boolean
        ' A field is tested for the word volatile, case-insensitively. Any other element is tested
        ' as a default property, so a field never reaches IsDefaultProperty.
        If TypeOf _element Is CodeVariable Then
            Return Me.DeclarationHasWord("volatile")
        End If
        Return Me.IsDefaultProperty()
    End Function

    ''' <summary>
    ''' Default properties (VB).
    ''' </summary>
    Friend Function IsDefaultProperty() As Boolean
        ' Only CodeProperty2 exposes IsDefault. Other properties, and failed reads, give False.
        If TypeOf _element Is CodeProperty2 Then
            Try
                Return DirectCast(_element, CodeProperty2).IsDefault
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' WithEvents fields (VB).
    ''' </summary>
    Friend Function IsWithEventsField() As Boolean
        ' A text test only; the WithEvents access flag masked off in GetAccessLevel is not read
        ' here.
        Return TypeOf _element Is CodeVariable AndAlso Me.DeclarationHasWord("WithEvents")
    End Function

    ''' <summary>
    ''' Shadows / new members and types (the override kind the options list as 8).
    ''' </summary>
    Friend Function IsShadows() As Boolean
        ' Same answer as HasNewModifier, kept as a separate name.
        Return Me.HasNewModifier()
    End Function

    ''' <summary>
    ''' The first interface the element implements decides. Elements other than classes, functions,
    ''' interfaces, structures and delegates give False.
    ''' </summary>
    Friend Function IsGenericElement() As Boolean
        Try
            If TypeOf _element Is CodeClass2 Then Return DirectCast(_element, CodeClass2).IsGeneric
            If TypeOf _element Is CodeFunction2 Then Return DirectCast(_element, CodeFunction2).IsGeneric
            If TypeOf _element Is CodeInterface2 Then Return DirectCast(_element, CodeInterface2).IsGeneric
            If TypeOf _element Is CodeStruct2 Then Return DirectCast(_element, CodeStruct2).IsGeneric
            If TypeOf _element Is CodeDelegate2 Then Return DirectCast(_element, CodeDelegate2).IsGeneric
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return False
    End Function

    ''' <summary>
    ''' False for every non-function, including overloaded properties.
    ''' </summary>
    Friend Function IsOverloadedMember() As Boolean
        If TypeOf _element Is CodeFunction Then
            Try
                Return DirectCast(_element, CodeFunction).IsOverloaded
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Properties declared without accessor bodies (auto-implemented).
    ''' </summary>
    Friend Function IsAutoProperty() As Boolean
        ' C# needs accessors that end in ";" directly. "{ get; private set; }" matches, while "{
        ' get { return x; } }" does not. In VB a property without "End Property" in its whole text
        ' counts as auto-implemented.
        If TypeOf _element Is CodeProperty Then
            Dim body As String = Me.GetPartText(AddInSupport.ElementPart.Whole)
            If LanguageSyntax.IsCSharpLanguage(Me.GetLanguage()) Then
                Return System.Text.RegularExpressions.Regex.IsMatch(body, "\{\s*(\w+\s+)?get\s*;\s*((\w+\s+)?set\s*;\s*)?\}")
            End If
            Return body.IndexOf("End Property", StringComparison.OrdinalIgnoreCase) < 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' ReadWrite is the starting value. A plain CodeProperty gets ReadOnly or WriteOnly only when
    ''' exactly one of its getter and setter is present; having both or neither keeps ReadWrite.
    ''' </summary>
    Private Function GetReadWrite() As vsCMPropertyKind
        Dim result As vsCMPropertyKind = vsCMPropertyKind.vsCMPropertyKindReadWrite
        If TypeOf _element Is CodeProperty2 Then
            Try
                result = DirectCast(_element, CodeProperty2).ReadWrite
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        ElseIf TypeOf _element Is CodeProperty Then
            Dim hasGetter As Boolean = Me.GetGetterMember() IsNot Nothing
            Dim hasSetter As Boolean = Me.GetSetterMember() IsNot Nothing
            If hasGetter AndAlso Not hasSetter Then
                result = vsCMPropertyKind.vsCMPropertyKindReadOnly
            ElseIf hasSetter AndAlso Not hasGetter Then
                result = vsCMPropertyKind.vsCMPropertyKindWriteOnly
            End If
        End If
        Return result
    End Function

    Friend Function IsReadWriteProperty() As Boolean
        Return TypeOf _element Is CodeProperty AndAlso Me.GetReadWrite() = vsCMPropertyKind.vsCMPropertyKindReadWrite
    End Function

    Friend Function IsReadOnlyProperty() As Boolean
        Return TypeOf _element Is CodeProperty AndAlso Me.GetReadWrite() = vsCMPropertyKind.vsCMPropertyKindReadOnly
    End Function

    Friend Function IsWriteOnlyProperty() As Boolean
        Return TypeOf _element Is CodeProperty AndAlso Me.GetReadWrite() = vsCMPropertyKind.vsCMPropertyKindWriteOnly
    End Function

    ''' <summary>
    ''' True for an indexer: a C# this[] property, or a property with parameters.
    ''' </summary>
    Friend Function IsIndexer() As Boolean
        ' Any one of three signs is enough: the C# name "this", a VB Default property, or at least
        ' one parameter.
        If TypeOf _element Is CodeProperty Then
            Return Me.Name() = "this" OrElse Me.IsDefaultProperty() OrElse If(Me.Parameters(), New List(Of CodeModelItem)).Count > 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' Methods with the (sender, e) signature of an event handler, or wired with Handles.
    ''' </summary>
    Friend Function HasSenderEventArgs() As Boolean
        ' Needs exactly two parameters. The first must be Object written as "Object", "object" or
        ' "System.Object", and the second a type whose name ends with "EventArgs". (Object,
        ' System.EventArgs) and (object, MouseEventArgs) both match.
        Dim parameters As List(Of CodeModelItem) = If(Me.Parameters(), New List(Of CodeModelItem))
        If parameters.Count = 2 Then
            Dim firstType As String = parameters(0).GetTypeSignature()
            Dim secondType As String = parameters(1).GetTypeSignature()
            Return (firstType = "Object" OrElse firstType = "object" OrElse firstType = "System.Object") AndAlso secondType.EndsWith("EventArgs")
        End If
        Return False
    End Function

    Friend Function IsEventHandler() As Boolean
        ' A function with the (sender, e) shape, or one wired with a Handles clause, counts.
        Return TypeOf _element Is CodeFunction AndAlso (Me.HasSenderEventArgs() OrElse Me.DeclarationHasWord("Handles"))
    End Function

    ''' <summary>
    ''' True when the member's name is one of the members of the given interfaces or base types
    ''' (an implementation or an override).
    ''' </summary>
    Friend Function ImplementsMemberOf(ByVal baseTypes As List(Of ResolvedSymbol)) As Boolean
        ' A symbol with a SymbolType is checked with GetMember by name, any member kind. Otherwise
        ' its code item's direct children are compared by name, case-sensitively. Nothing entries
        ' are skipped.
        If baseTypes IsNot Nothing Then
            Dim memberName As String = Me.Name()
            For Each baseType As ResolvedSymbol In baseTypes
                If baseType Is Nothing Then Continue For
                If baseType.SymbolType IsNot Nothing Then
                    If baseType.SymbolType.GetMember(memberName).Length > 0 Then Return True
                ElseIf baseType.CodeItem IsNot Nothing Then
                    For Each member As CodeModelItem In baseType.CodeItem.DirectChildren()
                        If member.Name() = memberName Then Return True
                    Next
                End If
            Next
        End If
        ' An Implements clause also counts, even when no base type matched or the list was
        ' Nothing.
        Return Me.DeclarationHasWord("Implements")
    End Function

    ''' <summary>
    ''' False for locals. The host's IsCodeType covers enums and delegates too, which is why
    ''' FindEnclosingType excludes them explicitly.
    ''' </summary>
    Friend Function IsCodeTypeElement() As Boolean
        If _element Is Nothing Then Return False
        Try
            Return _element.IsCodeType
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Methods, properties, events and their accessors: elements with a body of code.
    ''' </summary>
    Friend Function IsMemberLike() As Boolean
        ' Accessors are CodeFunction elements and so are included; fields, types and locals are
        ' not.
        Return TypeOf _element Is CodeFunction OrElse TypeOf _element Is CodeProperty OrElse TypeOf _element Is CodeEvent
    End Function

    ''' <summary>
    ''' A function qualifies only when it is not abstract, not a Declare/DllImport method, and has a
    ''' parent that is not an interface. Properties and events always qualify, everything else never
    ''' does.
    ''' </summary>
    Friend Function CanHaveBody(ByVal policy As Definitions.ErrorPolicy) As Boolean
        If TypeOf _element Is CodeFunction Then
            Return Not Me.IsAbstractMember() AndAlso Not Me.IsDeclareMethod() AndAlso Me.GetParent() IsNot Nothing AndAlso Me.GetParent().GetKind() <> AddInSupport.DeclarationKind.Interface
        End If
        Return TypeOf _element Is CodeProperty OrElse TypeOf _element Is CodeEvent
    End Function

    ''' <summary>
    ''' Depth-first over the base types with exact full-name comparison. A class whose base's base
    ''' is named baseName gives True.
    ''' </summary>
    Friend Function DerivesFrom(ByVal baseName As String) As Boolean
        For Each baseType As CodeModelItem In Me.GetBaseTypes(Definitions.ChildQuery.All)
            Dim fullName As String = baseType.FullName()
            If fullName = baseName OrElse baseType.DerivesFrom(baseName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The full name must match exactly.
    ''' </summary>
    Friend Function IsComponentType() As Boolean
        Return Me.DerivesFrom("System.ComponentModel.Component")
    End Function

    ''' <summary>
    ''' The full name must match exactly.
    ''' </summary>
    Friend Function IsUserControlType() As Boolean
        Return Me.DerivesFrom("System.Windows.Forms.UserControl")
    End Function

#End Region

#Region "Symbols"

    ''' <summary>
    ''' The type of the element (or of the accessor the role names, for a local declaration)
    ''' as a symbol, resolved in its enclosing type with the resolver of its project taken from
    ''' resolvers (made and kept there when missing).
    ''' </summary>
    Friend Function ResolveTypeSymbol(ByVal resolvers As Dictionary(Of String, SymbolResolver), ByVal role As Definitions.DeclarationRole) As ResolvedSymbol
        ' For a local, the stored accessor symbols answer their role first; any other role goes on
        ' to the paths below.
        If _isLocal Then
            If role = Definitions.DeclarationRole.Property_Get AndAlso _getSymbol IsNot Nothing Then Return _getSymbol
            If role = Definitions.DeclarationRole.Property_Set AndAlso _setSymbol IsNot Nothing Then Return _setSymbol
        End If
        ' A type element is its own type, wrapped as a symbol without any resolver.
        If Me.IsCodeTypeElement() Then
            Return New ResolvedSymbol(Me)
        End If
        Dim typeName As String = Me.GetTypeName(Definitions.TypeFormat.FullName)
        Dim context As ProjectItemWrapper = Me.GetContext()
        ' Without a type name or a file to resolve it in, there is nothing to look up, and Nothing
        ' is returned.
        If typeName = "" OrElse context Is Nothing Then
            Return Nothing
        End If
        ' Resolvers are shared per project through the dictionary the caller passes, so several
        ' lookups in one command reuse one resolver.
        Dim resolver As SymbolResolver = SymbolResolver.GetOrCreateResolver(_host, resolvers, context.Project)
        If resolver Is Nothing Then
            Return Nothing
        End If
        ' The type is resolved in the enclosing type at the element's start point, silently, so a
        ' failure returns whatever the resolver gives without a message.
        Return resolver.ResolveType(typeName, role, context, Me.FindEnclosingType(), Me.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Whole), Definitions.ErrorPolicy.Silent)
    End Function

    ''' <summary>
    ''' The local variables and constants declared in a method's body, with their types
    ''' resolved through the resolver of the method's project.
    ''' </summary>
    Friend Function GetLocalDeclarations(ByVal state As AddInSupport.ReviewState, ByVal resolvers As Dictionary(Of String, SymbolResolver), ByVal role As Definitions.DeclarationRole) As List(Of CodeModelItem)
        ' Without a context no resolver is made, and Nothing is passed to the scan.
        Dim resolver As SymbolResolver = Nothing
        Dim context As ProjectItemWrapper = Me.GetContext()
        If context IsNot Nothing Then
            resolver = SymbolResolver.GetOrCreateResolver(_host, resolvers, context.Project)
        End If
        Return LanguageSyntax.FindDeclarations(_host, Me, Definitions.SearchMode.Detailed, "", resolver, role)
    End Function

#End Region

#Region "Lookup"

    ''' <summary>
    ''' Nothing, an empty array, or one containing All accepts every item; otherwise the item's kind
    ''' must be in the array.
    ''' </summary>
    Private Shared Function MatchesKinds(ByVal item As CodeModelItem, ByVal kinds() As AddInSupport.DeclarationKind) As Boolean
        If kinds Is Nothing OrElse kinds.Length = 0 OrElse Array.IndexOf(kinds, AddInSupport.DeclarationKind.All) >= 0 Then Return True
        Return Array.IndexOf(kinds, item.GetKind()) >= 0
    End Function

    ''' <summary>
    ''' Only ShowMessage shows a message; every other policy stays silent.
    ''' </summary>
    Private Shared Function ShowsMessage(ByVal policy As Definitions.ErrorPolicy) As Boolean
        Return policy = Definitions.ErrorPolicy.ShowMessage
    End Function

    ''' <summary>
    ''' The innermost element of the list (children searched too) that contains point and is of
    ''' one of kinds (any kind when kinds is empty).
    ''' </summary>
    Friend Shared Function FindElementInList(ByVal items As List(Of CodeModelItem), ByVal point As TextPoint, ByVal kind As Definitions.ElementKind, ByVal scope As AddInSupport.SearchScope, ByVal kinds() As AddInSupport.DeclarationKind) As CodeModelItem
        ' Depth-first in list order. The first item containing the point is searched further
        ' before its siblings, so the innermost match wins. With kinds {Class} and a caret in a
        ' method, the method fails the kind test and its class is returned.
        If items Is Nothing OrElse point Is Nothing Then Return Nothing
        For Each item As CodeModelItem In items
            If item IsNot Nothing AndAlso item.ContainsPoint(point, kind) Then
                Dim inner As CodeModelItem = FindElementInList(item.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.All), point, kind, scope, kinds)
                If inner IsNot Nothing Then Return inner
                If MatchesKinds(item, kinds) Then Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The element of the point's document found as FindElementInList finds it; the code's
    ''' message is shown under a showing policy when there is none.
    ''' </summary>
    Friend Shared Function FindElementInDocument(ByVal host As AddInHost, ByVal point As TextPoint, ByVal policy As Definitions.ErrorPolicy, ByVal kind As Definitions.ElementKind, ByVal scope As AddInSupport.SearchScope, ByVal kinds() As AddInSupport.DeclarationKind) As CodeModelItem
        ' TextPoint.Parent is the text document, and its Parent the document whose ProjectItem
        ' holds the code model. A document with no project item gives Nothing.
        Dim result As CodeModelItem = Nothing
        If point IsNot Nothing Then
            Dim item As ProjectItem = Nothing
            Try
                item = point.Parent.Parent.ProjectItem
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            If item IsNot Nothing Then
                Dim wrapper As New ProjectItemWrapper(host, item, Nothing, Nothing, Nothing)
                result = FindElementInList(wrapper.CodeElements, point, kind, scope, kinds)
            End If
        End If
        If result Is Nothing AndAlso ShowsMessage(policy) Then
            ' The message shows the point as "(line, offset)", or "<null>" without a point.
            host.ShowMessage(host.GetString("MsgCursorPositionDoesNotBelongToCodeElementDeclaration", If(point Is Nothing, "<null>", "(" & point.Line & ", " & point.LineCharOffset & ")")), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Silent and with no kinds filter, so it returns the innermost element of any kind, or
    ''' Nothing.
    ''' </summary>
    Friend Shared Function FindElementAtPoint(ByVal host As AddInHost, ByVal point As TextPoint, ByVal kind As Definitions.ElementKind, ByVal scope As AddInSupport.SearchScope) As CodeModelItem
        Return FindElementInDocument(host, point, Definitions.ErrorPolicy.Silent, kind, scope, Nothing)
    End Function

    ''' <summary>
    ''' The element at the caret of the active document of one of the languages.
    ''' </summary>
    Friend Shared Function FindElementAt(ByVal host As AddInHost, ByVal languages As ExecutionFlags, ByVal policy As Definitions.ErrorPolicy, ByVal kind As Definitions.ElementKind, ByVal scope As AddInSupport.SearchScope, ByVal kinds() As AddInSupport.DeclarationKind) As CodeModelItem
        ' No document of the given languages, or no selection start, returns Nothing; only a
        ' failed element lookup can show the message.
        Dim result As CodeModelItem = Nothing
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(host, Definitions.ElementSource.ActiveCodeDocument, languages, policy)
        If document IsNot Nothing Then
            Dim point As EditPoint = EditHelper.GetSelectionStart(host, document)
            If point IsNot Nothing Then
                result = FindElementInDocument(host, point, policy, kind, scope, kinds)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Pre-order: each item comes before its subtree, and earlier siblings before later ones. The
    ''' FindBy functions therefore return the outermost, earliest match.
    ''' </summary>
    Private Shared Function Flatten(ByVal items As List(Of CodeModelItem)) As List(Of CodeModelItem)
        Dim result As New List(Of CodeModelItem)
        If items IsNot Nothing Then
            For Each item As CodeModelItem In items
                If item IsNot Nothing Then
                    result.Add(item)
                    result.AddRange(Flatten(item.DirectChildren()))
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The first element (children searched too) with this simple name and of one of kinds.
    ''' </summary>
    Friend Shared Function FindByNameAndKind(ByVal items As List(Of CodeModelItem), ByVal elementName As String, ByVal kinds() As AddInSupport.DeclarationKind) As CodeModelItem
        ' Case-sensitive, even in VB files, unlike ResolveChild.
        For Each item As CodeModelItem In Flatten(items)
            If item.Name() = elementName AndAlso MatchesKinds(item, kinds) Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The first element (children searched too) with this full name and, when declaration is
    ''' not empty, this declaration text.
    ''' </summary>
    Friend Shared Function FindByNameAndType(ByVal items As List(Of CodeModelItem), ByVal fullName As String, ByVal declaration As String) As CodeModelItem
        ' The full name must match exactly. A non-empty declaration is compared with the collapsed
        ' one-line text of GetDeclarationText.
        For Each item As CodeModelItem In Flatten(items)
            If item.FullName() = fullName AndAlso (declaration = "" OrElse item.GetDeclarationText(AddInSupport.DeclarationKind.Complete) = declaration) Then
                Return item
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Display texts"

    ''' <summary>
    ''' The name under which a kind is stored in the options.
    ''' </summary>
    Friend Shared Function GetElementKindName(ByVal kind As AddInSupport.DeclarationKind) As String
        ' The enum member's name is the key, so DeclarationKind.Field is stored as "Field".
        ' Renaming a member changes the option names it is stored under.
        Return kind.ToString()
    End Function

    ''' <summary>
    ''' The display text of an element kind; a method takes the text of its member kind.
    ''' </summary>
    Friend Shared Function GetKindText(ByVal host As AddInHost, ByVal kind As AddInSupport.DeclarationKind, ByVal language As ExecutionFlags, ByVal memberKind As AddInSupport.MemberRole) As String
        Dim key As String = ""
        Select Case kind
            Case AddInSupport.DeclarationKind.Namespace
                key = ResourceKeys.TextCodeElementKindNamespace
            Case AddInSupport.DeclarationKind.Class
                key = ResourceKeys.TextCodeElementKindClass
            Case AddInSupport.DeclarationKind.Module
                key = ResourceKeys.TextCodeElementKindModule
            Case AddInSupport.DeclarationKind.Structure
                key = ResourceKeys.TextCodeElementKindStruct
            Case AddInSupport.DeclarationKind.Interface
                key = ResourceKeys.TextCodeElementKindInterface
            Case AddInSupport.DeclarationKind.Enum
                key = ResourceKeys.TextCodeElementKindEnum
            Case AddInSupport.DeclarationKind.Delegate
                key = ResourceKeys.TextCodeElementKindDelegate
            Case AddInSupport.DeclarationKind.Event
                key = ResourceKeys.TextCodeElementKindEvent
            Case AddInSupport.DeclarationKind.Property
                key = ResourceKeys.TextCodeElementKindProperty
            Case AddInSupport.DeclarationKind.Method
                ' A method with a known role shows the role's text (constructor, operator,
                ' Sub...); only the None role falls through to the generic method text.
                If memberKind <> AddInSupport.MemberRole.None Then
                    Return GetMemberKindText(host, memberKind, language)
                End If
                key = ResourceKeys.TextCodeElementKindMethod
            Case AddInSupport.DeclarationKind.ExternalDeclaration
                ' A literal key, not a ResourceKeys constant, but looked up the same way.
                key = "TextCodeElementKindExternalDeclaration"
            Case AddInSupport.DeclarationKind.Constant
                key = ResourceKeys.TextCodeElementKindConstant
            Case AddInSupport.DeclarationKind.Field
                key = ResourceKeys.TextCodeElementKindField
            Case AddInSupport.DeclarationKind.EnumMember
                key = ResourceKeys.TextCodeElementKindEnumItem
            Case AddInSupport.DeclarationKind.Attribute
                key = ResourceKeys.TextCodeElementKindAttribute
            Case AddInSupport.DeclarationKind.Parameter
                key = ResourceKeys.TextCodeElementKindParameter
            Case AddInSupport.DeclarationKind.LocalVariable
                key = ResourceKeys.TextCodeElementKindMethodVariable
            Case AddInSupport.DeclarationKind.LocalConstant
                key = ResourceKeys.TextCodeElementKindMethodConstant
            Case AddInSupport.DeclarationKind.ImportStatement
                If LanguageSyntax.IsCSharpLanguage(language) Then
                    key = ResourceKeys.TextCodeElementKindUsingStatement
                Else
                    key = ResourceKeys.TextCodeElementKindImportsStatement
                End If
        End Select
        ' Kinds not listed (ModuleField, StructConstant, Other...) give "" without a resource
        ' lookup.
        If key = "" Then Return ""
        Return host.GetString(key)
    End Function

    ''' <summary>
    ''' The display text of a kind of method; C# has no Sub/Function and says "with/without
    ''' return value".
    ''' </summary>
    Friend Shared Function GetMemberKindText(ByVal host As AddInHost, ByVal memberKind As AddInSupport.MemberRole, ByVal language As ExecutionFlags) As String
        ' C#, per IsCSharpLanguage, replaces the VB words Sub, Function and Declare with
        ' with/without-return-value texts; the other roles share one text in both languages.
        Dim cStyle As Boolean = LanguageSyntax.IsCSharpLanguage(language)
        Dim key As String
        Select Case memberKind
            Case AddInSupport.MemberRole.Sub
                key = If(cStyle, ResourceKeys.TextMethodWithoutReturnValueKind, ResourceKeys.TextSubKind)
            Case AddInSupport.MemberRole.Function
                key = If(cStyle, ResourceKeys.TextMethodWithReturnValueKind, ResourceKeys.TextFunctionKind)
            Case AddInSupport.MemberRole.DeclareSub
                key = If(cStyle, ResourceKeys.TextDllImportMethodWithoutReturnValueKind, ResourceKeys.TextDeclareSubKind)
            Case AddInSupport.MemberRole.DeclareFunction
                key = If(cStyle, ResourceKeys.TextDllImportMethodWithReturnValueKind, ResourceKeys.TextDeclareFunctionKind)
            Case AddInSupport.MemberRole.DelegateSub
                key = ResourceKeys.TextDelegateWithoutReturnValueKind
            Case AddInSupport.MemberRole.DelegateFunction
                key = ResourceKeys.TextDelegateWithReturnValueKind
            Case AddInSupport.MemberRole.Constructor, AddInSupport.MemberRole.SharedConstructor
                key = ResourceKeys.TextConstructorKind
            Case AddInSupport.MemberRole.Destructor
                key = ResourceKeys.TextDestructorKind
            Case AddInSupport.MemberRole.Operator, AddInSupport.MemberRole.ConversionOperator
                key = ResourceKeys.TextOperatorKind
            Case AddInSupport.MemberRole.PropertyGet
                key = ResourceKeys.TextPropertyGetKind
            Case AddInSupport.MemberRole.PropertySet
                key = ResourceKeys.TextPropertySetKind
            Case AddInSupport.MemberRole.PropertyLet
                key = ResourceKeys.TextPropertyLetKind
            Case AddInSupport.MemberRole.Property
                key = ResourceKeys.TextPropertyKind
            Case AddInSupport.MemberRole.Event
                key = ResourceKeys.TextEventKind
            Case AddInSupport.MemberRole.EventAdd
                key = ResourceKeys.TextEventAddKind
            Case AddInSupport.MemberRole.EventRemove
                key = ResourceKeys.TextEventRemoveKind
            Case AddInSupport.MemberRole.EventRaise
                key = ResourceKeys.TextEventRaiseEventKind
            Case Else
                ' None and any unlisted role get the generic method text.
                key = ResourceKeys.TextMethodKind
        End Select
        Return host.GetString(key)
    End Function

    Friend Shared Function GetDelegateTextKind(ByVal host As AddInHost, ByVal kind As DelegateTextKind) As String
        ' Only FunctionDelegate gives the with-return-value text; SubDelegate and any other value
        ' give the without text.
        If kind = DelegateTextKind.FunctionDelegate Then
            Return host.GetString(ResourceKeys.TextDelegateWithReturnValueKind)
        End If
        Return host.GetString(ResourceKeys.TextDelegateWithoutReturnValueKind)
    End Function

    ''' <summary>
    ''' Adds the kind with its display text to a combo box of NameValuePair items.
    ''' </summary>
    Friend Shared Sub AddToComboBox(ByVal host As AddInHost, ByVal comboBox As ComboBox, ByVal kind As AddInSupport.DeclarationKind)
        ' The display text is taken with no member role, so Method shows the generic method text.
        ' The kind itself is stored as the item's value.
        comboBox.Items.Add(New NameValuePair(GetKindText(host, kind, ExecutionFlags.Option1, AddInSupport.MemberRole.None), kind))
    End Sub

    ''' <summary>
    ''' The declaration text on one line: line continuations, comments after it and an opening
    ''' brace are dropped and blanks collapsed. An empty text gives the element's name.
    ''' </summary>
    Friend Shared Function NormalizeDeclaration(ByVal elementName As String, ByVal kind As AddInSupport.DeclarationKind, ByVal text As String, ByVal language As ExecutionFlags, ByVal declarationKind As AddInSupport.DeclarationKind) As String
        Dim lines As New List(Of String)
        If text Is Nothing Then text = ""
        ' CR is removed and the text split on LF, so both CRLF and LF line ends work.
        For Each line As String In text.Replace(vbCr, "").Split(ChrW(10))
            Dim trimmed As String = line.Trim()
            ' Only " _" with a space before it is treated as a line continuation; an underscore
            ' ending a name is kept.
            If trimmed.EndsWith(" _") Then trimmed = trimmed.Substring(0, trimmed.Length - 2)
            ' Blank lines and whole comment lines are dropped.
            If trimmed <> "" AndAlso Not LanguageSyntax.IsCommentLine(language, trimmed) Then lines.Add(trimmed)
        Next
        ' Lines are joined with spaces and runs of whitespace collapsed. A trailing "{" is trimmed
        ' with its spaces, so "public void Run()" followed by "{" gives "public void Run()".
        Dim result As String = System.Text.RegularExpressions.Regex.Replace(String.Join(" ", lines.ToArray()), "\s+", " ").TrimEnd("{"c, " "c)
        ' Text that is empty, or that normalises to nothing, falls back to the element's name.
        If result = "" Then result = elementName
        Return result
    End Function

#End Region

End Class

''' <summary>
''' The two kinds of delegate whose display text CodeModelItem.GetDelegateTextKind gives.
''' </summary>
Friend Enum DelegateTextKind
    ''' <summary>
    ''' Any value other than FunctionDelegate, this one included, gives the without-return-value
    ''' text.
    ''' </summary>
    SubDelegate = 0
    ''' <summary>
    ''' The only value that GetDelegateTextKind tests for.
    ''' </summary>
    FunctionDelegate = 1
End Enum
