Partial Friend Class LanguageSyntax

    ''' <summary>
    ''' The glyph of a code element from its kind and access: types and members have one glyph
    ''' per access (ClassPublic, MethodPrivate...), the other kinds a single one; Unknown for a
    ''' kind without a glyph.
    ''' </summary>
    Friend Shared Function GetImageIndex(ByVal applicationObject As AddInHost, ByVal language As ExecutionFlags, ByVal kind As AddInSupport.DeclarationKind, ByVal access As AddInSupport.AccessLevel, ByVal memberKind As AddInSupport.MemberRole) As AddInSupport.GlyphKind
        ' Every case that does not return early sets baseName, so the name parsed below is never
        ' just the access suffix.
        Dim baseName As String = ""
        Select Case kind
            Case AddInSupport.DeclarationKind.Namespace
                Return AddInSupport.GlyphKind.Namespace
            Case AddInSupport.DeclarationKind.Attribute
                Return AddInSupport.GlyphKind.Attribute
            Case AddInSupport.DeclarationKind.ImportStatement
                Return AddInSupport.GlyphKind.ImportGlyph
            Case AddInSupport.DeclarationKind.Parameter
                Return AddInSupport.GlyphKind.Parameter
            Case AddInSupport.DeclarationKind.LocalVariable
                Return AddInSupport.GlyphKind.LocalVariable
            Case AddInSupport.DeclarationKind.LocalConstant
                Return AddInSupport.GlyphKind.LocalConstant
            Case AddInSupport.DeclarationKind.Region
                Return AddInSupport.GlyphKind.Region
            Case AddInSupport.DeclarationKind.Class
                baseName = "Class"
            Case AddInSupport.DeclarationKind.Module
                baseName = "Module"
            Case AddInSupport.DeclarationKind.Structure
                baseName = "Structure"
            Case AddInSupport.DeclarationKind.Interface
                baseName = "Interface"
            Case AddInSupport.DeclarationKind.Enum
                baseName = "Enum"
            Case AddInSupport.DeclarationKind.Delegate
                baseName = "Delegate"
            Case AddInSupport.DeclarationKind.Event
                baseName = "Event"
            ' Module and structure fields share the plain Field glyph, so they differ from class
            ' fields only by access. The constant kinds on the next case do the same.
            Case AddInSupport.DeclarationKind.Field, AddInSupport.DeclarationKind.ModuleField, AddInSupport.DeclarationKind.StructField
                baseName = "Field"
            Case AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.ModuleConstant, AddInSupport.DeclarationKind.StructConstant
                baseName = "Constant"
            Case AddInSupport.DeclarationKind.EnumMember
                baseName = "EnumMember"
            Case AddInSupport.DeclarationKind.Property
                baseName = "Property"
            ' External declarations share the method glyphs. Operators and conversion operators
            ' switch to the Operator base instead.
            Case AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration
                If memberKind = AddInSupport.MemberRole.Operator OrElse memberKind = AddInSupport.MemberRole.ConversionOperator Then
                    baseName = "Operator"
                Else
                    baseName = "Method"
                End If
            Case Else
                Return AddInSupport.GlyphKind.Unknown
        End Select
        ' Any access level not listed, Public included, keeps the "Public" suffix. For example, a
        ' Class with FriendAccess builds "ClassFriend", and a Method with any unlisted access
        ' builds "MethodPublic".
        Dim suffix As String = "Public"
        Select Case access
            Case AddInSupport.AccessLevel.PrivateAccess
                suffix = "Private"
            Case AddInSupport.AccessLevel.FriendAccess
                suffix = "Friend"
            Case AddInSupport.AccessLevel.ProtectedAccess
                suffix = "Protected"
            Case AddInSupport.AccessLevel.ProtectedFriendAccess
                suffix = "ProtectedFriend"
        End Select
        Dim result As AddInSupport.GlyphKind = AddInSupport.GlyphKind.Unknown
        ' The glyph is found by member name: the combined text is parsed as a GlyphKind name, with
        ' the type taken from result. When parsing fails, TryParse also sets result to the zero
        ' value of GlyphKind.
        If Not System.Enum.TryParse(baseName & suffix, result) Then
            ' Enum members fall back to the EnumItem glyph when no access-specific name matches.
            If kind = AddInSupport.DeclarationKind.EnumMember Then
                result = AddInSupport.GlyphKind.EnumItem
            Else
                ' Other kinds fall back to the bare base name, such as "Operator", which ignores
                ' access. If this parse fails too, result stays at the zero value of GlyphKind.
                System.Enum.TryParse(baseName, result)
            End If
        End If
        Return result
    End Function

End Class
