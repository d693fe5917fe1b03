' Supplies per-language text facts and light source parsing for an editor add-in. It returns
' reserved words, preprocessor directives, assembly-info file names and block-comment delimiters
' for an ExecutionFlags language value, and it reads the type of a declared, catch or for-each
' variable out of source text. The word and directive lists are built once into shared fields on
' first request, and that same list is returned on later calls. The text routines read editor text
' through EditHelper and cut it with StringHelpers. The two search routines find a keyword between
' two EditPoints and parse the rest of its line; when the variable differs, they move the end
' point above the match and search again.
Imports System.IO
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualBasic.FileIO
Imports System.Threading
Imports System.Text.RegularExpressions

Partial Friend Class LanguageSyntax

#Region " Private constants "
   ''' <summary>
   ''' Text tokens of Visual Basic syntax. Several of them feed the list built by GetReservedWords,
   ''' so changing one of those values changes that list as well.
   ''' </summary>
   Private Const PartialKeyword = "Partial"
   Private Const NothingKeyword = "Nothing"
   Private Const OpenParenChar As Char = "("c
   Private Const CloseParenChar As Char = ")"c
   Private Const OpenParen2 As String = "("
   Private Const CloseParen3 As String = ")"
   ''' <summary>
   ''' The designer region line keeps its doubled quotes, so the stored text is #Region followed by
   ''' the quoted title, exactly as it appears in a VB source file.
   ''' </summary>
   Private Const DesignerRegionStart2 As String = "#Region "" Windows Form Designer generated code """
   ''' <summary>
   ''' (Of opens a VB generic argument list; EndsInOpenTypeClause tests for the same text followed
   ''' by a space.
   ''' </summary>
   Private Const OfGenericOpen As String = "(Of"
   Private Const CloseParenText As String = ")"
   Private Const ByValKeyword As String = "ByVal"
   Private Const OpenBracket As String = "["
   Private Const CloseBracket As String = "]"
   ''' <summary>
   ''' Assembly-info file names are stored in lower case, and GetAssemblyInfoFileName returns them
   ''' unchanged, so they equal real file names only when compared ignoring case or when the files
   ''' are named in lower case.
   ''' </summary>
   Private Const VbAssemblyInfoFile As String = "assemblyinfo.vb"
   Private Const CatchKeyword As String = "Catch"
   Private Const QuoteString As String = """"
   Private Const VbIfDirective As String = "#If"
   Private Const OverloadsKeyword As String = "Overloads"
   Private Const DefaultKeyword As String = "Default"
   Private Const ShadowsKeyword As String = "Shadows"
   Private Const OrKeyword As String = "Or"
   Private Const MyBaseKeyword As String = "MyBase"
   Private Const MyClassKeyword As String = "MyClass"
   Private Const ImportsKeyword As String = "Imports"
   Private Const QuoteText As String = """"
   Private Const EqualsSign As String = "="
   Private Const CommaChar As Char = ","c
   Private Const VbNewKeyword As String = "New"
   Private Const VbRegionStart As String = "#Region"
   Private Const VbRegionEnd As String = "#End Region"
   Private Const OpenBrace2 As String = "{"
   Private Const CloseBrace2 As String = "}"
   Private Const InheritsKeyword As String = "Inherits"
   Private Const ImplementsKeyword As String = "Implements"
   ''' <summary>
   ''' ImplementsKeyword and ImplementsClause2 hold identical text, as do ReadOnlyKeyword and
   ''' ReadOnlyModifier. Code that uses one name is unaffected by edits to the other.
   ''' </summary>
   Private Const ImplementsClause2 As String = "Implements"
   Private Const OverridesKeyword As String = "Overrides"
   Private Const OpenAngle As String = "<"
   Private Const CloseAngle As String = ">"
   Private Const SharedKeyword As String = "Shared"
   Private Const MustInheritKeyword As String = "MustInherit"
   Private Const NotInheritableKeyword As String = "NotInheritable"
   Private Const OverridableKeyword As String = "Overridable"
   Private Const NotOverridableKeyword As String = "NotOverridable"
   Private Const MustOverrideKeyword As String = "MustOverride"
   Private Const OpenParenAlt As String = "("
   Private Const CloseParenAlt As String = ")"
   ''' <summary>
   ''' Comment markers: a single apostrophe, REM stored with a trailing space, and the triple
   ''' apostrophe of XML doc comments.
   ''' </summary>
   Private Const VbCommentQuote As String = "'"
   Private Const RemComment As String = "REM "
   Private Const VbDocCommentPrefix As String = "'''"
   Private Const SubKeyword As String = "Sub"
   Private Const EndSubKeyword As String = "End Sub"
   Private Const FunctionKeyword As String = "Function"
   Private Const EndFunctionKeyword As String = "End Function"
   Private Const PropertyKeyword As String = "Property"
   Private Const EndPropertyKeyword As String = "End Property"
   Private Const EndGetKeyword2 As String = "End Get"
   Private Const NamespaceKeyword As String = "Namespace"
   Private Const VbClassKeyword As String = "Class"
   Private Const ModuleKeyword As String = "Module"
   Private Const StructureKeyword As String = "Structure"
   Private Const InterfaceKeyword As String = "Interface"
   Private Const DelegateKeyword As String = "Delegate"
   Private Const EnumKeyword As String = "Enum"
   Private Const VbCaseKeyword As String = "Case"
   Private Const SelectCaseKeyword As String = "Select Case"
   Private Const EndSelectKeyword As String = "End Select"
   Private Const CaseElseKeyword As String = "Case Else"
   ''' <summary>
   ''' Line continuation is a space followed by an underscore, the form VB uses at the end of a
   ''' continued line.
   ''' </summary>
   Private Const LineContinuation As String = " _"
   Private Const CrLfName As String = "CrLf"
   Private Const AmpersandOperator As String = "&"
   Private Const AsKeyword As String = "As"
   Private Const DimKeyword As String = "Dim"
   Private Const StaticKeyword As String = "Static"
   Private Const ConstKeyword As String = "Const"
   Private Const ReadOnlyKeyword As String = "ReadOnly"
   Private Const ReadOnlyModifier As String = "ReadOnly"
   Private Const WriteOnlyKeyword As String = "WriteOnly"
   Private Const ReturnKeyword As String = "Return"
   Private Const GetKeyword2 As String = "Get"
   Private Const VbSetKeyword As String = "Set"
   Private Const EndSetKeyword2 As String = "End Set"
   Private Const AddHandlerKeyword2 As String = "AddHandler"
   Private Const EndAddHandlerKeyword As String = "End AddHandler"
   Private Const VbRemoveHandlerKeyword As String = "RemoveHandler"
   Private Const EndRemoveHandlerKeyword As String = "End RemoveHandler"
   Private Const VbRaiseEventKeyword As String = "RaiseEvent"
   Private Const EndRaiseEventKeyword As String = "End RaiseEvent"
   Private Const OperatorKeyword As String = "Operator"
   Private Const EndOperatorKeyword As String = "End Operator"
   Private Const PrivateKeyword As String = "Private"
   Private Const PublicKeyword As String = "Public"
   Private Const FriendKeyword As String = "Friend"
   Private Const ProtectedKeyword As String = "Protected"
   Private Const ValueKeyword2 As String = "Value"
   Private Const WithKeyword As String = "With"
   Private Const EndWithKeyword As String = "End With"
   Private Const OpenParenThird As String = "("
   Private Const CloseParenThird As String = ")"
   Private Const MeKeyword As String = "Me"
   Private Const VbHandlesKeyword As String = "Handles"
#End Region

#Region " Private constants "
   ''' <summary>
   ''' Tokens for the brace-and-semicolon syntaxes. They cover block comments, catch and foreach,
   ''' lower-case declaration keywords, import and static forms, and the assemblyinfo.cs, .jsl and
   ''' .cpp file names. The same literal often appears under several names, such as the many
   ''' parenthesis, bracket and catch constants, so an edit to one name leaves the others unchanged.
   ''' </summary>
   Private Const AddressOfKeyword = "AddressOf"
   Private Const OpenParenFourth = "("
   Private Const OpenBracketAlt = "["
   ''' <summary>
   ''' The C# designer region is written as lower-case #region with no quotes around its title,
   ''' unlike the VB form.
   ''' </summary>
   Private Const CsDesignerRegionStart = "#region Windows Form Designer generated code"
   Private Const OpenAngleAlt = "<"
   Private Const CloseAngleAlt = ">"
   Private Const AtSign = "@"
   Private Const OpenAngleSecond = "<"
   Private Const CloseAngleSecond = ">"
   Private Const CsAssemblyInfoFile = "assemblyinfo.cs"
   Private Const BlockCommentOpen = "/*"
   Private Const BlockCommentClose = "*/"
   Private Const CsCatchKeyword = "catch"
   Private Const CsForeachKeyword = "foreach"
   Private Const Backslash = "\"
   Private Const CsIfDirective = "#if"
   Private Const DoubleQuote = """"
   Private Const SingleQuote = "'"
   Private Const EqualsAlt = "="
   Private Const DefaultLabel = "default:"
   Private Const CloseParenFifth = ")"
   Private Const CsDesignerRegionAlt = "#region Windows Form Designer generated code"
   Private Const JslAssemblyInfoFile = "assemblyinfo.jsl"
   Private Const CatchKeywordAlt = "catch"
   Private Const BackslashAlt = "\"
   Private Const IfDirectiveAlt = "#if"
   Private Const PipeAlt = "|"
   Private Const ImportKeyword = "import"
   ''' <summary>
   ''' Suffix of a wildcard import line, as in import followed by a package name and then .*;
   ''' </summary>
   Private Const ImportWildcardSuffix = ".*;"
   Private Const NewKeywordThird = "new"
   Private Const RegionDirective = "#region"
   Private Const BlockCommentCloseThird = "*/"
   Private Const StaticKeywordJava = "static"
   Private Const OpenBracketSeventh = "["
   Private Const CloseBracketSixth = "]"
   Private Const SemicolonString = ";"
   Private Const LineCommentAlt = "//"
   Private Const DocCommentAlt = "///"
   Private Const NamespaceKeywordAlt = "namespace"
   Private Const ClassKeywordAlt = "class"
   Private Const StructKeywordAlt = "struct"
   Private Const InterfaceKeywordAlt = "interface"
   Private Const DelegateKeywordAlt = "delegate"
   Private Const EnumKeywordAlt = "enum"
   Private Const CaseKeywordAlt = "case"
   Private Const SwitchKeywordAlt = "switch"
   Private Const BreakStatementAlt = "break;"
   Private Const ColonAlt = ":"
   Private Const DefaultLabelAlt = "default:"
   Private Const CloseBraceThird = "}"
   ''' <summary>
   ''' Newline literal stored as source text with its surrounding double quotes: the four characters
   ''' quote, backslash, n, quote, not an actual line break.
   ''' </summary>
   Private Const NewlineLiteralAlt = """\n"""
   Private Const PlusAlt = "+"
   Private Const VoidKeywordAlt = "void"
   Private Const ReturnKeywordAlt = "return"
   Private Const PrivateKeywordAlt = "private"
   Private Const PublicKeywordAlt = "public"
   Private Const ProtectedKeywordAlt = "protected"
   Private Const ValueKeywordAlt = "value"
   Private Const OpenBracketEighth = "["
   Private Const CloseBracketSeventh = "]"
   Private Const ThisKeywordThird = "this"
   Private Const SetKeywordAlt = "set"
   Private Const GetKeywordAlt = "get"
   Private Const OpenParenSixth = "("
   Private Const CloseParenSixth = ")"
   Private Const CppAssemblyInfoFile = "assemblyinfo.cpp"
   Private Const CatchKeywordThird = "catch"
   Private Const BackslashThird = "\"
   Private Const IfDirectiveThird = "#if"
   Private Const PipeThird = "|"
   Private Const NewKeywordFourth = "new"
   Private Const ColonFourth = ":"
   Private Const ColonFifth = ":"
   Private Const OpenBracketNinth = "["
   Private Const StaticKeywordCpp = "static"
   Private Const VirtualKeywordCpp = "virtual"
   Private Const OpenBracketTenth = "["
   Private Const CloseBracketNinth = "]"
   ''' <summary>
   ''' SemicolonChar2 is the only Char in this region. The others are untyped constants whose type
   ''' comes from their String literals.
   ''' </summary>
   Private Const SemicolonChar2 = ";"c
   Private Const LineCommentThird = "//"
   Private Const DocCommentThird = "///"
   Private Const NamespaceKeywordThird = "namespace"
   Private Const ClassKeywordThird = "class"
   Private Const StructKeywordThird = "struct"
   Private Const InterfaceKeywordThird = "interface"
   Private Const DelegateKeywordThird = "delegate"
   Private Const EnumKeywordThird = "enum"
   Private Const CaseKeywordThird = "case"
   Private Const SwitchKeywordThird = "switch"
   Private Const BreakStatementThird = "break;"
   Private Const ColonSixth = ":"
   Private Const DefaultLabelThird = "default:"
   Private Const OpenBraceFourth = "{"
   Private Const CloseBraceFourth = "}"
   Private Const NewlineLiteralThird = """\n"""
   Private Const PlusThird = "+"
   Private Const ConstKeywordCpp = "const"
   Private Const VoidKeywordCpp = "void"
   Private Const ReturnKeywordCpp = "return"
   Private Const PrivateKeywordCpp = "private"
   Private Const PublicKeywordCpp = "public"
   Private Const ProtectedKeywordCpp = "protected"
   Private Const OpenBracketEleventh = "["
   Private Const CloseBracketTenth = "]"
   Private Const ThisKeywordFourth = "this"
   Private Const BlockCommentOpenFourth = "/*"
   Private Const BlockCommentCloseFifth = "*/"
#End Region

#Region " Private members "
   ''' <summary>
   ''' Lazy caches for the lists returned by GetReservedWords and GetPreprocessorDirectives. Each
   ''' stays Nothing until its language is first requested, and from then on it holds the same list
   ''' object.
   ''' </summary>
   Private Shared VbReservedWords As List(Of String)
   Private Shared CSharpKeywords As List(Of String)
   Private Shared VbDirectives As List(Of String)
   Private Shared CSharpDirectives As List(Of String)

#End Region

   ''' <summary>
   ''' Private constructor, so no instance can be created from outside the class; every member shown
   ''' here is Shared.
   ''' </summary>
   Private Sub New()
   End Sub

#Region " Get language constants "

   ''' <summary> Returns the reserved words of a language. </summary>
   Friend Shared Function GetReservedWords(ByVal language As ExecutionFlags) As List(Of String)
      ' Only Option2 and Option4 have word lists. Each is filled on the first call, and the same
      ' shared List object is returned afterwards, so a caller that adds or removes items changes
      ' what every later caller receives.
      Select Case language
         Case ExecutionFlags.Option2
            ' The list is built only while the field is Nothing; after that, calls go straight to
            ' the return.
            If VbReservedWords Is Nothing Then
               VbReservedWords = New List(Of String)
               ' Entries mix literals and named constants. For entries taken from constants, such
               ' as Case, Class or Dim, the list text is whatever the constant holds, so editing
               ' the constant edits this list.
               VbReservedWords.Add("AddHandler")
               VbReservedWords.Add(AddressOfKeyword)
               VbReservedWords.Add("Alias")
               VbReservedWords.Add("And")
               VbReservedWords.Add("AndAlso")
               VbReservedWords.Add("As")
               VbReservedWords.Add("Boolean")
               VbReservedWords.Add("ByRef")
               VbReservedWords.Add("Byte")
               VbReservedWords.Add("ByVal")
               VbReservedWords.Add("Call")
               VbReservedWords.Add(VbCaseKeyword)
               VbReservedWords.Add("Catch")
               VbReservedWords.Add("CBool")
               VbReservedWords.Add("CByte")
               VbReservedWords.Add("CChar")
               VbReservedWords.Add("CDate")
               VbReservedWords.Add("CDec")
               VbReservedWords.Add("CDbl")
               VbReservedWords.Add("Char")
               VbReservedWords.Add("CInt")
               VbReservedWords.Add(VbClassKeyword)
               VbReservedWords.Add("CLng")
               VbReservedWords.Add("CObj")
               VbReservedWords.Add(ConstKeyword)
               VbReservedWords.Add("Continue")
               VbReservedWords.Add("CSByte")
               VbReservedWords.Add("CShort")
               VbReservedWords.Add("CSng")
               VbReservedWords.Add("CStr")
               VbReservedWords.Add(CTypeKeyword)
               VbReservedWords.Add("CUInt")
               VbReservedWords.Add("CULng")
               VbReservedWords.Add("CUShort")
               VbReservedWords.Add("Date")
               VbReservedWords.Add("Decimal")
               VbReservedWords.Add(DeclareKeyword)
               VbReservedWords.Add("Default")
               VbReservedWords.Add(DelegateKeyword)
               VbReservedWords.Add(DimKeyword)
               VbReservedWords.Add(DirectCastKeyword)
               VbReservedWords.Add("Do")
               VbReservedWords.Add("Double")
               VbReservedWords.Add("Each")
               VbReservedWords.Add("Else")
               VbReservedWords.Add("ElseIf")
               VbReservedWords.Add("End")
               VbReservedWords.Add("EndIf")
               VbReservedWords.Add(EnumKeyword)
               VbReservedWords.Add("Erase")
               VbReservedWords.Add("Error")
               VbReservedWords.Add(EventKeyword)
               VbReservedWords.Add("Exit")
               VbReservedWords.Add("False")
               VbReservedWords.Add("Finally")
               VbReservedWords.Add("For")
               VbReservedWords.Add("Friend")
               VbReservedWords.Add("Function")
               VbReservedWords.Add("Get")
               VbReservedWords.Add("GetType")
               VbReservedWords.Add("GetXMLNamespace")
               VbReservedWords.Add("Global")
               VbReservedWords.Add("GoSub")
               VbReservedWords.Add("GoTo")
               VbReservedWords.Add(VbHandlesKeyword)
               VbReservedWords.Add("If")
               VbReservedWords.Add("Implements")
               VbReservedWords.Add("Imports")
               VbReservedWords.Add("In")
               VbReservedWords.Add("Inherits")
               VbReservedWords.Add("Integer")
               VbReservedWords.Add(InterfaceKeyword)
               VbReservedWords.Add("Is")
               VbReservedWords.Add("IsNot")
               VbReservedWords.Add("Let")
               VbReservedWords.Add("Lib")
               VbReservedWords.Add("Like")
               VbReservedWords.Add("Long")
               VbReservedWords.Add("Loop")
               VbReservedWords.Add("Me")
               VbReservedWords.Add("Mod")
               VbReservedWords.Add(ModuleKeyword)
               VbReservedWords.Add(MustInheritKeyword)
               VbReservedWords.Add(MustOverrideKeyword)
               VbReservedWords.Add("My")
               VbReservedWords.Add(MyBaseKeyword)
               VbReservedWords.Add(MyClassKeyword)
               VbReservedWords.Add(NamespaceKeyword)
               VbReservedWords.Add("Narrowing")
               VbReservedWords.Add(VbNewKeyword)
               VbReservedWords.Add("Next")
               VbReservedWords.Add("Not")
               VbReservedWords.Add(NothingKeyword)
               VbReservedWords.Add(NotInheritableKeyword)
               VbReservedWords.Add(NotOverridableKeyword)
               VbReservedWords.Add("Object")
               VbReservedWords.Add("Of")
               VbReservedWords.Add("On")
               VbReservedWords.Add(OperatorKeyword)
               VbReservedWords.Add("Option")
               VbReservedWords.Add("Optional")
               VbReservedWords.Add(OrKeyword)
               VbReservedWords.Add("OrElse")
               VbReservedWords.Add(OverloadsKeyword)
               VbReservedWords.Add(OverridableKeyword)
               VbReservedWords.Add(OverridesKeyword)
               VbReservedWords.Add("ParamArray")
               VbReservedWords.Add(PartialKeyword)
               VbReservedWords.Add(PrivateKeyword)
               VbReservedWords.Add("Property")
               VbReservedWords.Add(ProtectedKeyword)
               VbReservedWords.Add(PublicKeyword)
               VbReservedWords.Add(VbRaiseEventKeyword)
               VbReservedWords.Add(ReadOnlyModifier)
               VbReservedWords.Add("ReDim")
               VbReservedWords.Add("Region")
               VbReservedWords.Add("REM")
               VbReservedWords.Add(VbRemoveHandlerKeyword)
               VbReservedWords.Add("Resume")
               VbReservedWords.Add(ReturnKeyword)
               VbReservedWords.Add("SByte")
               VbReservedWords.Add("Select")
               VbReservedWords.Add(VbSetKeyword)
               VbReservedWords.Add(ShadowsKeyword)
               VbReservedWords.Add(SharedKeyword)
               VbReservedWords.Add("Short")
               VbReservedWords.Add("Single")
               VbReservedWords.Add(StaticKeyword)
               VbReservedWords.Add("Step")
               VbReservedWords.Add("Stop")
               VbReservedWords.Add("String")
               VbReservedWords.Add(StructureKeyword)
               VbReservedWords.Add(SubKeyword)
               VbReservedWords.Add("SyncLock")
               VbReservedWords.Add("Then")
               VbReservedWords.Add("Throw")
               VbReservedWords.Add("To")
               VbReservedWords.Add("True")
               VbReservedWords.Add("Try")
               VbReservedWords.Add(KeywordTryCast)
               VbReservedWords.Add("TypeOf")
               VbReservedWords.Add("Variant")
               VbReservedWords.Add("Wend")
               VbReservedWords.Add("UInteger")
               VbReservedWords.Add("ULong")
               VbReservedWords.Add("UShort")
               VbReservedWords.Add("Using")
               VbReservedWords.Add("When")
               VbReservedWords.Add("While")
               VbReservedWords.Add("Widening")
               VbReservedWords.Add(WithKeyword)
               VbReservedWords.Add(WithEventsKeyword)
               VbReservedWords.Add(WriteOnlyKeyword)
               VbReservedWords.Add("Xor")
            End If
            Return VbReservedWords

         Case ExecutionFlags.Option4
            If CSharpKeywords Is Nothing Then
               CSharpKeywords = New List(Of String)
               ' The C# list begins with the region directives and the bare word region, then
               ' lower-case keywords. These include contextual words such as get, set, value, var
               ' and yield, and query words such as from, group, join, orderby, select, where,
               ' into and let.
               CSharpKeywords.Add(CsRegionStart)
               CSharpKeywords.Add(CsRegionEnd)
               CSharpKeywords.Add("region")
               CSharpKeywords.Add("abstract")
               CSharpKeywords.Add("as")
               CSharpKeywords.Add(BaseKeyword)
               CSharpKeywords.Add("bool")
               CSharpKeywords.Add("break")
               CSharpKeywords.Add("byte")
               CSharpKeywords.Add("case")
               CSharpKeywords.Add("catch")
               CSharpKeywords.Add("char")
               CSharpKeywords.Add(CheckedKeyword)
               CSharpKeywords.Add("class")
               CSharpKeywords.Add("const")
               CSharpKeywords.Add(ContinueKeyword)
               CSharpKeywords.Add("decimal")
               CSharpKeywords.Add("default")
               CSharpKeywords.Add("delegate")
               CSharpKeywords.Add(DoKeyword)
               CSharpKeywords.Add("double")
               CSharpKeywords.Add(ElseKeyword)
               CSharpKeywords.Add("enum")
               CSharpKeywords.Add(CsEventKeyword)
               CSharpKeywords.Add("explicit")
               CSharpKeywords.Add(ExternKeyword)
               CSharpKeywords.Add("false")
               CSharpKeywords.Add(FinallyKeyword)
               CSharpKeywords.Add("fixed")
               CSharpKeywords.Add("float")
               CSharpKeywords.Add(ForKeyword)
               CSharpKeywords.Add(CsForeachKeyword)
               CSharpKeywords.Add("from")
               CSharpKeywords.Add("get")
               CSharpKeywords.Add(GotoKeyword)
               CSharpKeywords.Add("group")
               CSharpKeywords.Add(IfKeyword)
               CSharpKeywords.Add("implicit")
               CSharpKeywords.Add("in")
               CSharpKeywords.Add("int")
               CSharpKeywords.Add("interface")
               CSharpKeywords.Add(InternalKeyword)
               CSharpKeywords.Add("into")
               CSharpKeywords.Add("is")
               CSharpKeywords.Add("join")
               CSharpKeywords.Add("let")
               CSharpKeywords.Add(LockKeyword)
               CSharpKeywords.Add("long")
               CSharpKeywords.Add("namespace")
               CSharpKeywords.Add("new")
               CSharpKeywords.Add(NullKeyword)
               CSharpKeywords.Add("object")
               CSharpKeywords.Add(CsOperatorKeyword)
               CSharpKeywords.Add("orderby")
               CSharpKeywords.Add(OutKeyword)
               CSharpKeywords.Add(OverrideKeyword)
               CSharpKeywords.Add(ParamsKeyword)
               CSharpKeywords.Add(CsPartialKeyword)
               CSharpKeywords.Add("private")
               CSharpKeywords.Add("protected")
               CSharpKeywords.Add("public")
               CSharpKeywords.Add(CsReadonlyKeyword)
               CSharpKeywords.Add(RefKeyword)
               CSharpKeywords.Add("return")
               CSharpKeywords.Add("sbyte")
               CSharpKeywords.Add(SealedKeyword)
               CSharpKeywords.Add("select")
               CSharpKeywords.Add("set")
               CSharpKeywords.Add("short")
               CSharpKeywords.Add("sizeof")
               CSharpKeywords.Add("stackalloc")
               CSharpKeywords.Add("static")
               CSharpKeywords.Add("string")
               CSharpKeywords.Add("struct")
               CSharpKeywords.Add("switch")
               CSharpKeywords.Add("this")
               CSharpKeywords.Add(ThrowKeyword)
               CSharpKeywords.Add("true")
               CSharpKeywords.Add(TryKeyword)
               CSharpKeywords.Add("typeof")
               CSharpKeywords.Add("uint")
               CSharpKeywords.Add("ulong")
               CSharpKeywords.Add(UncheckedKeyword)
               CSharpKeywords.Add(UnsafeKeyword)
               CSharpKeywords.Add("ushort")
               CSharpKeywords.Add(UsingKeyword)
               CSharpKeywords.Add("value")
               CSharpKeywords.Add("var")
               CSharpKeywords.Add("virtual")
               CSharpKeywords.Add("void")
               CSharpKeywords.Add(VolatileKeyword)
               CSharpKeywords.Add("where")
               CSharpKeywords.Add(WhileKeyword)
               CSharpKeywords.Add("yield")
            End If
            Return CSharpKeywords

         ' Any other language gets a new empty List on each call, never cached, so callers can
         ' iterate the result without a Nothing check.
         Case Else
            Return New List(Of String)()
      End Select
   End Function

   ''' <summary> Returns the preprocessor directives of a language. </summary>
   Friend Shared Function GetPreprocessorDirectives(ByVal language As ExecutionFlags) As List(Of String)
      ' Same lazy pattern as GetReservedWords: the Option2 and Option4 lists are built once into
      ' shared fields, and any other language gets a fresh empty list.
      Select Case language
         Case ExecutionFlags.Option2
            If VbDirectives Is Nothing Then
               VbDirectives = New List(Of String)
               ' VB directives keep their internal spacing, so #End If, like the #Region and #End
               ' Region constants, is stored as a multi-word entry.
               VbDirectives.Add("#Const")
               VbDirectives.Add("#If")
               VbDirectives.Add("#ElseIf")
               VbDirectives.Add("#Else")
               VbDirectives.Add("#End If")
               VbDirectives.Add(VbRegionStart)
               VbDirectives.Add(VbRegionEnd)
            End If
            Return VbDirectives

         Case ExecutionFlags.Option4
            If CSharpDirectives Is Nothing Then
               CSharpDirectives = New List(Of String)
               CSharpDirectives.Add(CsIfDirective)
               CSharpDirectives.Add("#else")
               CSharpDirectives.Add("#elif")
               CSharpDirectives.Add("#endif")
               CSharpDirectives.Add("#define")
               CSharpDirectives.Add("#undef")
               CSharpDirectives.Add("#warning")
               CSharpDirectives.Add("#error")
               CSharpDirectives.Add("#line")
               CSharpDirectives.Add(CsRegionStart)
               CSharpDirectives.Add(CsRegionEnd)
               CSharpDirectives.Add("#pragma warning")
               CSharpDirectives.Add("#pragma checksum")
            End If
            Return CSharpDirectives

         Case Else
            Return New List(Of String)()
      End Select
   End Function

   ''' <summary> Returns the name of the assemblyInfo file. </summary>
   Friend Shared Function GetAssemblyInfoFileName(ByVal language As ExecutionFlags) As String
      ' Starts as an empty string, which is what any language not listed below receives, Option128
      ' included.
      Dim fileName As String = ""
      Select Case language
         Case ExecutionFlags.Option2 : fileName = VbAssemblyInfoFile
         Case ExecutionFlags.Option4 : fileName = CsAssemblyInfoFile
         Case ExecutionFlags.Option8 : fileName = JslAssemblyInfoFile
         ' Option16 and Option32 share the same assemblyinfo.cpp name.
         Case ExecutionFlags.Option32, ExecutionFlags.Option16 : fileName = CppAssemblyInfoFile
      End Select
      Return fileName
   End Function

   ''' <summary> Returns a string which opens a multi-line comment. </summary>
   Friend Shared Function GetBlockCommentStart(ByVal language As ExecutionFlags) As String
      ' Empty unless the language has a multi-line comment form. Option2 is set to empty
      ' explicitly, and languages outside the listed cases also stay empty.
      Dim str As String = ""

      Select Case language
         Case ExecutionFlags.Option2 : str = ""
         Case ExecutionFlags.Option4 : str = BlockCommentOpen
         Case ExecutionFlags.Option8 : str = BlockCommentOpen
         Case ExecutionFlags.Option32, ExecutionFlags.Option16 : str = BlockCommentOpen
         Case ExecutionFlags.Option128 : str = BlockCommentOpen
      End Select

      Return str
   End Function

   ''' <summary> Returns a string which closes a multi-line comment. </summary>
   Friend Shared Function GetBlockCommentEnd(ByVal language As ExecutionFlags) As String
      ' Mirrors GetBlockCommentStart case for case, so each language gets both delimiters or
      ' neither; the two Select blocks have to stay in step when a language is added.
      Dim str As String = ""

      Select Case language
         Case ExecutionFlags.Option2 : str = ""
         Case ExecutionFlags.Option4 : str = BlockCommentClose
         Case ExecutionFlags.Option8 : str = BlockCommentClose
         Case ExecutionFlags.Option32, ExecutionFlags.Option16 : str = BlockCommentClose
         Case ExecutionFlags.Option128 : str = BlockCommentClose
      End Select

      Return str
   End Function

#End Region

#Region " Parse text "

   ''' <summary> Appends a value to a comma-separated list when the flag is set. </summary>
   Friend Shared Function AppendWhenFlagSet(ByVal list As String, ByVal value As Long, ByVal flag As Long, ByVal text As String) As String
      ' Assigning the function name sets the return value up front, so when the flag test fails
      ' the list comes back unchanged.
      AppendWhenFlagSet = list   ' return value

      ' Any shared bit counts, and a flag of 0 never appends. Example: list "Read", value 5,
      ' flag 4, text "Write" gives "Read, Write". With an empty list the result is just
      ' "Write", with no leading separator.
      If (value And flag) <> 0 Then
         If AppendWhenFlagSet <> "" Then
            AppendWhenFlagSet = AppendWhenFlagSet & ", "
         End If

         AppendWhenFlagSet = AppendWhenFlagSet & text
      End If
   End Function

   ''' <summary> Checks if the text before the caretPos ends where a type name is expected. </summary>
   Friend Shared Function EndsInOpenTypeClause(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal caretPos As EditPoint) As Boolean
      ' Starts False, so an empty line and every language other than Option2 yield False.
      EndsInOpenTypeClause = False  ' return value

      ' Text fetched by GetTextMoved from caretPos toward the start of the line; the checks below
      ' look only at how this text ends.
      Dim line As String = EditHelper.GetTextMoved(host, caretPos, AddInSupport.EditAction.StartOfLine)

      If line <> "" Then
         ' The trimmed copy is used only by the GetType( test, so spaces after that parenthesis
         ' still match there, while the other tests need their exact trailing space.
         Dim trimmedLine As String = line.Trim()

         Select Case language
            Case ExecutionFlags.Option2
               ' The As test ignores case, so "Dim x as " counts. The New and (Of tests are
               ' case-sensitive. All three need the trailing space, so "Dim x As" with the caret
               ' right after As returns False.
               If line.EndsWith(" As ", StringComparison.InvariantCultureIgnoreCase) Then
                  EndsInOpenTypeClause = True
               ElseIf line.EndsWith(" New ") Then
                  EndsInOpenTypeClause = True
               ElseIf trimmedLine.EndsWith("GetType(") Then
                  EndsInOpenTypeClause = True
               ElseIf line.EndsWith("(Of ") Then
                  EndsInOpenTypeClause = True
               End If
         End Select
      End If
   End Function

   ''' <summary> Returns the type of a variable from the line that declares it. </summary>
   Friend Shared Function ExtractDeclaredType(ByVal language As ExecutionFlags, ByVal line As String, ByVal variable As String, ByVal typeName1 As String, ByVal typeName2 As String) As String
      ' typeName is the working candidate in the C-style branch; index drives the two-candidate
      ' loop, and intPos is reused for every search position.
      Dim typeName As String = Nothing
      Dim index As Integer, intPos As Integer
      Dim result As String = ""

      ' An empty line or empty variable returns an empty string, as does any language other than
      ' Option2, Option4, Option8, Option16 or Option32.
      If line <> "" Then
         ' Tabs become spaces first, so the word searches and the backward scan for a space treat
         ' tab-separated text the same way.
         line = line.Replace(vbTab, " ").Trim()

         If variable <> "" Then
            Dim rest As String
            ' The searches below use the output of BracketReservedName, not the raw variable text.
            Dim name As String = BracketReservedName(language, variable)

            Select Case language
               Case ExecutionFlags.Option2
                  ' VB branch: the text after the variable's position is searched for the word As,
                  ' and whatever follows is the type, cut at the first equals sign. Example: "Dim
                  ' count As Integer = 5" with variable "count" gives " As Integer = 5", then
                  ' "Integer = 5", then "Integer". typeName1 and typeName2 play no part here.
                  intPos = StringHelpers.IndexOfWord(line, name)
                  If intPos >= 0 Then
                     rest = line.Substring(intPos + name.Length)
                     intPos = StringHelpers.IndexOfWord(rest, "As")
                     If intPos >= 0 Then
                        result = rest.Substring(intPos + "As".Length).Trim()
                        ' With ReturnText the whole remainder is kept when there is no equals
                        ' sign, so "Dim s As String" yields "String".
                        result = StringHelpers.TextBeforeFirst(result, "=", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)  ' remove default value
                        result = result.Trim()
                     End If
                  End If

               ' C-style branch for Option4, Option8, Option16 and Option32. The variable is found
               ' from the end of the line, and the type is located in the text before it using the
               ' caller's two candidate names.
               Case ExecutionFlags.Option4, ExecutionFlags.Option8, ExecutionFlags.Option32, ExecutionFlags.Option16
                  ' A trailing semicolon is dropped so that "int count;" ends with the name
                  ' itself.
                  If line.EndsWith(";") Then
                     line = line.Substring(0, line.Length - 1).Trim()
                  End If

                  ' intPos must be above 0, so a line that begins with the name gives an empty
                  ' result; otherwise everything before the last occurrence of the name becomes
                  ' the declaration prefix.
                  intPos = line.LastIndexOf(name)
                  If intPos > 0 Then
                     rest = line.Substring(0, intPos).Trim()
                     If rest <> "" Then
                        ' Two candidate type names are tried in order. The first one found inside
                        ' the prefix wins through Exit For, and typeName2 is consulted only when
                        ' typeName1 gives no match.
                        For index = 1 To 2
                           Select Case index
                              Case 1 : typeName = typeName1
                              Case 2 : typeName = typeName2
                           End Select

                           ' Each candidate is passed through ReplaceLastBetween with angle
                           ' brackets and then TextAfterLast on a dot, and the resulting name is
                           ' what is searched for in the prefix; an empty result at either step
                           ' skips that candidate.
                           typeName = StringHelpers.ReplaceLastBetween(typeName, "<", ">", "")
                           If typeName <> "" Then
                              typeName = StringHelpers.TextAfterLast(typeName, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
                              If typeName <> "" Then
                                 intPos = rest.IndexOf(typeName)
                                 If intPos > 0 Then
                                    ' the type can be qualified with a namespace
                                    If rest.Substring(intPos - 1, 1) = "." Then
                                       While True
                                          ' Reaching -1 means no space precedes the qualified
                                          ' name, so the whole prefix from position 0 is returned.
                                          If intPos = -1 Then
                                             intPos = 0
                                             Exit While
                                          End If
                                          If rest(intPos) = " "c Then
                                             Exit While
                                          End If
                                          intPos = intPos - 1
                                       End While
                                    End If
                                    ' The result runs from the found position to the end of the
                                    ' prefix, so anything written between the type and the name
                                    ' stays in it: for "private int[] arr" with candidate "int"
                                    ' the result is "int[]".
                                    result = rest.Substring(intPos).Trim()
                                    Exit For
                                 End If
                              End If
                           End If
                        Next
                     End If
                  End If
            End Select
         End If
      End If

      Return result
   End Function

#End Region

#Region " Get text "

   ''' <summary> Returns the exception type of a catch variable, searching upwards from endPoint. </summary>
   Friend Shared Function FindCatchVariableType(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal valueCS As String) As String
      Dim found As Boolean
      Dim matchEnd As EditPoint = Nothing, matchStart As EditPoint = Nothing
      Dim variableName As String = Nothing, typeName As String = Nothing
      Dim flags As AddInSupport.FindOption
      Dim pattern As String, rest As String
      Dim res As String = ""

      ' GetCatchKeyword supplies the search word; an empty value skips the search and returns an
      ' empty string.
      pattern = GetCatchKeyword(language)

      If pattern <> "" Then
         ' Whole-word matching always applies; case must match as well when IsCStyleLanguage
         ' returns True.
         flags = AddInSupport.FindOption.MatchWholeWord

         If IsCStyleLanguage(language) Then
            flags = flags Or AddInSupport.FindOption.MatchCase
         End If

         ' Each pass finds the catch keyword between startPoint and endPoint, outside comments and
         ' strings, and parses the rest of that line. If the variable is not the wanted one,
         ' endPoint moves to column 1 of the line above the match, shrinking the range. The loop
         ' ends on a hit, on a failed or empty search, or when that move fails.
         Do
            Dim firstWord As String, secondWord As String
            Dim ranges As TextRanges = Nothing

            ' FindPatternInRange reports failure through its return value and a miss through
            ' found; either one ends the search, and res is still empty at that point.
            If Not EditHelper.FindPatternInRange(host, startPoint, endPoint, pattern, flags, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, language, matchStart, matchEnd, ranges, found) Then Exit Do
            If Not found Then Exit Do

            ' Only the text from the end of the matched keyword to the end of its line is parsed.
            rest = EditHelper.GetTextMoved(host, matchEnd, AddInSupport.EditAction.EndOfLine)

            ' Trimming, then removing both parentheses, reduces both syntaxes to plain words:
            ' "catch (IOException e)" becomes "IOException e", and the VB "Catch ex As Exception"
            ' becomes "ex Exception" once " As " is replaced below.
            rest = rest.Trim(" "c, ChrW(9), "("c)
            rest = rest.Replace("(", "")
            rest = rest.Replace(")", "")
            If language = ExecutionFlags.Option2 Then
               ' The replacement is case-sensitive and needs a space on each side of As.
               rest = rest.Replace(" As ", " ")  ' Catch ex As Exception
            End If

            ' With no space, as in "catch (Exception)" with no variable, firstWord is "" and this
            ' match is skipped.
            firstWord = StringHelpers.TextBeforeFirst(rest, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
            If firstWord <> "" Then
               rest = StringHelpers.TextAfterFirst(rest, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
               If rest <> "" Then
                  rest = rest.Trim(" "c, ChrW(9))
                  ' ReturnText keeps the whole remainder when no further space exists, so a lone
                  ' "Exception" becomes secondWord; any later words, such as a VB When filter, are
                  ' dropped.
                  secondWord = StringHelpers.TextBeforeFirst(rest, " ", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
                  If secondWord <> "" Then
                     ' VB: "Catch ex As Exception", C-style: "catch (Exception ex)"
                     Select Case language
                        Case ExecutionFlags.Option4, ExecutionFlags.Option8, ExecutionFlags.Option32, ExecutionFlags.Option16
                           variableName = secondWord : typeName = firstWord
                        Case ExecutionFlags.Option2
                           variableName = firstWord : typeName = secondWord
                     End Select
                     ' Whatever the language's word order, variableName holds the variable name and
                     ' typeName the type.
                     If variableName = valueCS Then res = typeName
                  End If
               End If
            End If

            If res <> "" Then Exit Do ' found it
            ' matchStart.Line - 1 is the line above the match; if TryMoveTo cannot move there, the
            ' search stops with an empty result.
            If Not EditHelper.TryMoveTo(endPoint, matchStart.Line - 1, 1) Then Exit Do
         Loop
      End If

      Return res
   End Function

   ''' <summary> Returns the type of a loop variable of a For Each statement, searching upwards from endPoint. </summary>
   Friend Shared Function FindForEachVariableType(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal valueCS As String) As String
      Dim found As Boolean
      Dim matchEnd As EditPoint = Nothing, matchStart As EditPoint = Nothing
      Dim variableName As String = Nothing, typeName As String = Nothing
      Dim flags As AddInSupport.FindOption
      Dim pattern As String, line1 As String
      Dim res As String = ""

      ' GetForEachStatement supplies the search text; an empty value means no search and an empty
      ' result.
      pattern = GetForEachStatement(language)

      If pattern <> "" Then
         flags = AddInSupport.FindOption.MatchWholeWord

         If IsCStyleLanguage(language) Then
            flags = flags Or AddInSupport.FindOption.MatchCase
         End If

         ' Same upward search as FindCatchVariableType: find the keyword in the range, parse its
         ' line, and on a miss move endPoint to column 1 of the line above the match.
         Do
            Dim ranges As TextRanges = Nothing

            If Not EditHelper.FindPatternInRange(host, startPoint, endPoint, pattern, flags, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, language, matchStart, matchEnd, ranges, found) Then Exit Do
            If Not found Then Exit Do

            line1 = EditHelper.GetTextMoved(host, matchEnd, AddInSupport.EditAction.EndOfLine)

            ' The leading parenthesis is trimmed so that C-style text starts at the type. The
            ' closing parenthesis can stay because the variable is read before the in keyword.
            line1 = line1.Trim(" "c, ChrW(9), "("c)

            Select Case language
               Case ExecutionFlags.Option4, ExecutionFlags.Option8, ExecutionFlags.Option32, ExecutionFlags.Option16
                  ' foreach (Type item in list)
                  typeName = StringHelpers.TextBeforeFirst(line1, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                  If typeName <> "" Then
                     line1 = StringHelpers.TextAfterFirst(line1, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                     If line1 <> "" Then
                        line1 = line1.Trim(" "c, ChrW(9))
                        variableName = StringHelpers.TextBeforeFirst(line1, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                     End If
                  End If

               Case ExecutionFlags.Option2
                  ' For Each item As Type In list
                  variableName = StringHelpers.TextBeforeFirst(line1, " As ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                  If variableName <> "" Then
                     line1 = StringHelpers.TextAfterFirst(line1, " As ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                     line1 = line1.Trim(" "c, ChrW(9))
                     typeName = StringHelpers.TextBeforeFirst(line1, " ", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                  End If
            End Select

            ' An empty name never matches, even when valueCS is empty.
            If variableName <> "" AndAlso variableName = valueCS Then
               res = typeName
            End If

            If res <> "" Then Exit Do ' found it
            ' Moving endPoint above the match keeps the next FindPatternInRange call from
            ' returning the same statement again.
            If Not EditHelper.TryMoveTo(endPoint, matchStart.Line - 1, 1) Then Exit Do
         Loop
      End If

      Return res
   End Function

#End Region

End Class
