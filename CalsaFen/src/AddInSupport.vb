' Enumerations the add-in uses through the CalsaFen.AddInSupport namespace.
Namespace AddInSupport

    ''' <summary>
    ''' Each member other than NotSet is a single bit, so levels combine with Or, e.g. PrivateAccess
    ''' Or Void is 260. NotSet is 0, and x And 0 is always 0, so a test of (value And NotSet) =
    ''' NotSet, or HasFlag(NotSet), is True for every value.
    ''' </summary>
    <Flags()>
    Friend Enum AccessLevel As Integer
        NotSet = 0
        NoModifier = 1
        Class_Element = 2
        PrivateAccess = 4
        FriendAccess = 8
        PublicAccess = 16
        ProtectedAccess = 32
        ProtectedFriendAccess = 64
        ''' <summary>
        ''' Unknown (128) and Void (256) are bits of their own, so either can be set alongside
        ''' access bits. For example PublicAccess Or Void gives 272.
        ''' </summary>
        Unknown = 128
        Void = 256
    End Enum

    ''' <summary>
    ''' Not a flags type, because the values run 0 to 5 in order. Or-ing two members yields another
    ''' member rather than a combination: Active Or Background is 3, which reads as Foreground.
    ''' </summary>
    Friend Enum ActivationState As Integer
        Normal = 0
        Active = 1
        Background = 2
        Foreground = 3
        NewTab = 4
        ReplaceCurrentResults = 5
    End Enum

    Friend Enum ApplyTarget As Integer
        a = 0
        ExistingControls = 1
    End Enum

    Friend Enum AttributeNameKind As Integer
        ''' <summary>
        ''' Default is 0, so a field of this type that was never assigned reads as Default.
        ''' </summary>
        [Default] = 0
        a = 1
        AsWritten = 2
        DisplayName = 3
        FullText = 4
        ShortName = 5
        Simple = 6
        VarName = 7
    End Enum

    Friend Enum CallerItemKind As Integer
        ''' <summary>
        ''' Declared is 0, so an unassigned value of this type means Declared.
        ''' </summary>
        Declared = 0
        Implemented = 1
    End Enum

    ''' <summary>
    ''' Lower is 0, so an unassigned value means Lower, not Unchanged.
    ''' </summary>
    Friend Enum CaseMode As Integer
        Lower = 0
        Unchanged = 1
        Upper = 2
    End Enum

    ''' <summary>
    ''' An unassigned value is CamelCase (0). Unchanged is 3, so code that relies on a default of
    ''' "no change" must set it explicitly.
    ''' </summary>
    Friend Enum CaseStyle As Integer
        CamelCase = 0
        LowerCase = 1
        PascalCase = 2
        Unchanged = 3
        UpperCase = 4
    End Enum

    ''' <summary>
    ''' Most properties come as a pair on adjacent bits, for example ccfShared 2 and ccfNotShared 4.
    ''' Nothing in the type stops both bits of a pair, or neither, from being set.
    ''' </summary>
    <Flags()>
    Friend Enum ChildContextKind As Long
        ''' <summary>
        ''' ccfNone is 0, the value with no bit set. ccfAny is a bit of its own (1), so it does not
        ''' imply any other member.
        ''' </summary>
        ccfNone = 0
        ccfAny = 1
        ccfShared = 2
        ccfNotShared = 4
        ccfReadOnly = 8
        ccfNotReadOnly = 16
        ccfVolatile = 32
        ccfNotVolatile = 64
        ccfWithEvents = 128
        ccfNotWithEvents = 256
        ccfDeclare = 512
        ccfNotDeclare = 1024
        ccfPropertyWithOnlyGet = 2048
        ccfPropertyWithOnlySet = 4096
        ccfPropertyWithGetAndSet = 8192
        ccfAutoProperty = 16384
        ccfNotAutoProperty = 32768
        ccfMethodWithReturnType = 65536
        ccfMethodWithoutReturnType = 131072
        ccfShadows = 262144
        ccfNotShadows = 524288
        ccfEventHandler = 1048576
        ccfNotEventHandler = 2097152
        ccfGeneric = 4194304
        ccfNotGeneric = 8388608
        ccfOverloaded = 16777216
        ccfNotOverloaded = 33554432
        ccfExtern = 67108864
        ccfNotExtern = 134217728
        ccfDefault = 268435456
        ccfNotDefault = 536870912
        ccfPartial = 1073741824
        ''' <summary>
        ''' The L suffix keeps this bit 31 positive. Without it, &amp;H80000000 is the Integer
        ''' -2147483648, which widens to a Long with all upper 32 bits set and would overlap every
        ''' member below.
        ''' </summary>
        ccfNotPartial = &H80000000L
        ''' <summary>
        ''' Members from here sit above bit 31. A value holding any of them overflows on CInt or any
        ''' conversion to Integer, so such values must stay in Long.
        ''' </summary>
        ccfAbstractClass = &H100000000L
        ccfNotAbstractClass = &H200000000L
        ccfSealed = &H400000000L
        ccfNotSealed = &H800000000L
        ccfAbstract = &H1000000000L
        ccfNotAbstract = &H2000000000L
        ccfVirtual = &H4000000000L
        ccfNotVirtual = &H8000000000L
        ccfOverride = &H10000000000L
        ccfNotOverride = &H20000000000L
        ccfFinal = &H40000000000L
        ''' <summary>
        ''' ccfNotFinal is bit 43, the highest. Bits 0 to 43 are all used, so a value with every
        ''' member set is 2^44 - 1.
        ''' </summary>
        ccfNotFinal = &H80000000000L
    End Enum

    Friend Enum CloseMode As Integer
        ''' <summary>
        ''' Default is 0 and is what an unassigned value of this type holds.
        ''' </summary>
        [Default] = 0
        a = 1
        DoNotSave = 2
        Hide = 3
        Prompt = 4
        Save = 5
    End Enum

    ''' <summary>
    ''' Values run from 0 to 26 with 12 left without a name: Field is 11 and Interface jumps to 13.
    ''' </summary>
    Friend Enum CodeElementKind As Integer
        None = 0
        [Class] = 1
        Constant = 2
        Constructor = 3
        ConversionOperator = 4
        ''' <summary>
        ''' DefaultProperty shares 5 with Indexer, so a stored 5 cannot say which name was used, and
        ''' ToString on it may give either.
        ''' </summary>
        DefaultProperty = 5
        [Delegate] = 6
        Destructor = 7
        [Enum] = 8
        [Event] = 9
        EventAccessor = 10
        Field = 11
        ' C#'s indexer is VB's default property: one kind under the name each language uses.
        Indexer = DefaultProperty
        [Interface] = 13
        Method = 14
        [Module] = 15
        [Namespace] = 16
        [Operator] = 17
        [Property] = 18
        PropertyGetter = 19
        PropertySetter = 20
        StaticConstructor = 21
        [Structure] = 22
        TextEventAdd = 23
        TextEventRaiseEvent = 24
        TextEventRemove = 25
        Variable = 26
    End Enum

    Friend Enum CommandCategory As Integer
        ''' <summary>
        ''' Default is 0, the value of an unassigned field of this type.
        ''' </summary>
        [Default] = 0
        Any = 1
        CaptionOnly = 2
        CodeTemplates = 3
        Custom = 4
        eContext_All = 5
        eContext_CommandBarOnly = 6
        Editing = 7
        FindResults = 8
        General = 9
        IconAndCaption = 10
        IconOnly = 11
        Options = 12
        Results = 13
        Solution = 14
        Toolbar = 15
    End Enum

    ''' <summary>
    ''' Flag2 and Option4 are both 4, and Flag4 and Option16 are both 16. Each pair is one bit under
    ''' two names, so setting one always sets the other.
    ''' </summary>
    <Flags()>
    Friend Enum CommandFlags2 As Long
        None = 0
        Option1 = 1
        Option2 = 2
        Flag2 = 4
        Option4 = 4
        Option8 = 8
        Flag4 = 16
        Option16 = 16
        a = 32
        ActiveDocument = 64
        AddToPopupMenu = 128
        AllowBackgroundChangesOnCodeAnalysisFile = 256
        AllowBackgroundChangesOnDesignerFile = 512
        AllowKeyBindingWhenBlockSelectionIsActive = 1024
        b = 2048
        BeginGroup = 4096
        Button = 8192
        CodeWindow = 16384
        CodeWindowContextMenu = 32768
        CodeWindowMenu = 65536
        CodeWindowToolbar = 131072
        ComponentDesigner = 262144
        d = 524288
        DesignerContext = 1048576
        DesignerContextMenu = 2097152
        DesignTime = 4194304
        Done = 8388608
        eCodeWindowScope_All = 16777216
        eCommandPlacement_ToolsMenu = 33554432
        EventMember = 67108864
        FormDesigner = 134217728
        GeneratedCode = 268435456
        Flag29 = 536870912
        IsEnabledWithInsertionCursor = 1073741824
        ''' <summary>
        ''' Bit 31 needs the L suffix for the same reason as ccfNotPartial. Otherwise the Integer
        ''' literal is negative and widens with every upper bit set.
        ''' </summary>
        KeyboardShortcut = &H80000000L
        MainToolbar = &H100000000L
        MenuWindow = &H200000000L
        MethodMember = &H400000000L
        MiscellaneousFiles = &H800000000L
        OtherUtilitiesToolbar = &H1000000000L
        Project = &H2000000000L
        ProjectItems = &H4000000000L
        PropertyMember = &H8000000000L
        RequireActiveProject = &H10000000000L
        RequireActiveTextWindow = &H20000000000L
        RequiresCodeElement = &H40000000000L
        RequiresEditable = &H80000000000L
        RequiresSelection = &H100000000000L
        RequireValidDocument = &H200000000000L
        RunTime = &H400000000000L
        Selection = &H800000000000L
        ShowsDialog = &H1000000000000L
        Solution = &H2000000000000L
        SolutionFolder = &H4000000000000L
        ToolBar = &H8000000000000L
        UserControlDesigner = &H10000000000000L
        WebFormDesigner = &H20000000000000L
        WebSite = &H40000000000000L
        WebUserControlDesigner = &H80000000000000L
        ''' <summary>
        ''' WindowList is bit 56, the highest member. Values holding KeyboardShortcut or any later
        ''' member cannot be converted to Integer.
        ''' </summary>
        WindowList = &H100000000000000L
    End Enum

    Friend Enum CommandIDObsolete As Integer
        ''' <summary>
        ''' The only member is 0. Any other number cast to this type is allowed but has no name.
        ''' </summary>
        ShowPrivateFavorites = 0
    End Enum

    Friend Enum CommandScope As Integer
        None = 0
    End Enum

    ''' <summary>
    ''' SupportedAndEnabled is 3, equal to Supported Or Enabled, so a status built from those two
    ''' bits compares equal to it. Adding Latched gives 7. No member is 0.
    ''' </summary>
    <Flags()>
    Friend Enum CommandStatusFlags As Integer
        Supported = 1
        Enabled = 2
        SupportedAndEnabled = 3
        Latched = 4
        Ninched = 8
    End Enum

    ''' <summary>
    ''' There is no Flags attribute, and Line and SkipComments both equal 4. A Select Case naming
    ''' both reaches only the first Case for 4. Value 3 has no name.
    ''' </summary>
    Friend Enum CommentHandling As Integer
        None = 0
        CompleteApproachCustom = 1
        CompleteApproachDefault = 2
        Line = 4
        SkipComments = 4
    End Enum

    Friend Enum ConditionsOperator As Integer
        ''' <summary>
        ''' None is 0, so an unassigned value means None.
        ''' </summary>
        None = 0
        All = 1
        Any = 2
        MatchAll = 3
        Unknown = 4
    End Enum

    Friend Enum ConnectMode As Integer
        ''' <summary>
        ''' AfterStartup is 0, so an unassigned value reads as AfterStartup, not Other.
        ''' </summary>
        AfterStartup = 0
        Other = 1
        Startup = 2
    End Enum

    Friend Enum ContentFilter As Integer
        ''' <summary>
        ''' None is 0, so an unassigned value applies no filter member.
        ''' </summary>
        None = 0
        First = 1
        SkipStrings = 2
        SortingAlphabeticallyByCategory = 3
        SortingDeclarationOrder = 4
    End Enum

    Friend Enum ConversionMode As Integer
        ''' <summary>
        ''' The only member is 0. Other numbers cast in are accepted but have no name.
        ''' </summary>
        None = 0
    End Enum

    Friend Enum CountOperatorKind As Integer
        ''' <summary>
        ''' IsFalse and IsTrue name members declared further down, which a VB initializer may do:
        ''' they equal 15 and 22. No member is 0 or 1, so an unassigned value of this type matches
        ''' no name.
        ''' </summary>
        IsFalse = OperatorNoneOfSelectedValues
        IsTrue = OperatorOneOfSelectedValues
        ''' <summary>
        ''' From here members are numbered 2 to 24 in alphabetical order. Each of IsFalse and IsTrue
        ''' shares its value with one of them.
        ''' </summary>
        MatchesOutsideStrings = 2
        NotMatchesOutsideStrings = 3
        OperatorAllSelectedValues = 4
        OperatorContaining = 5
        OperatorEndingWith = 6
        OperatorEqual = 7
        OperatorGreaterOrEqualThan = 8
        OperatorGreaterThan = 9
        OperatorLessOrEqualThan = 10
        OperatorLessThan = 11
        OperatorMatching = 12
        OperatorMustExist = 13
        OperatorNone = 14
        OperatorNoneOfSelectedValues = 15
        OperatorNotContaining = 16
        OperatorNotEndingWith = 17
        OperatorNotEqual = 18
        OperatorNotInSelectedValues = 19
        OperatorNotMatching = 20
        OperatorNotStartingWith = 21
        OperatorOneOfSelectedValues = 22
        OperatorOneOrMoreOfSelectedValues = 23
        OperatorStartingWith = 24
    End Enum

    ''' <summary>
    ''' Several members alias others, some declared later. Values 1, 4, 9, 10 and 44 to 46 have no
    ''' name.
    ''' </summary>
    Friend Enum DeclarationKind As Integer
        Unknown = 0
        a = All
        Accessor = 2
        All = 3
        ''' <summary>
        ''' Five names share 23: ArrayVariable, ClassField, Field, Variable and WithEventsVariable.
        ''' A Select Case listing them as separate Cases runs only the first one that matches.
        ''' </summary>
        ArrayVariable = Field
        Attribute = 5
        AttributeArgument = 6
        AttributeBlock = 7
        [Class] = 8
        ''' <summary>
        ''' ClassConstant is Constant, 12. Both names give the same stored value.
        ''' </summary>
        ClassConstant = Constant
        ClassField = Field
        Complete = 11
        Constant = 12
        Constructor = 13
        [Delegate] = 14
        Destructor = 15
        [Enum] = 16
        EnumMember = 17
        [Event] = 18
        EventAddElement = 19
        EventRaiseElement = 20
        EventRemoveElement = 21
        ExternalDeclaration = 22
        Field = 23
        FullAnchorName = 24
        ImplementsStatement = 25
        ImportStatement = 26
        Indexer = 27
        InheritsStatement = 28
        [Interface] = 29
        Local = 30
        LocalConstant = 31
        LocalVariable = 32
        Method = 33
        [Module] = 34
        ModuleConstant = 35
        ModuleField = 36
        [Namespace] = 37
        Other = 38
        Parameter = 39
        [Property] = 40
        PropertyGetter = 41
        PropertySetter = 42
        Region = 43
        ''' <summary>
        ''' SharedConstant equals ModuleConstant (35), and SharedField and SharedVariable equal
        ''' ModuleField (36). After Region (43), the next value of its own is Signature (47).
        ''' </summary>
        SharedConstant = ModuleConstant
        SharedField = ModuleField
        SharedVariable = ModuleField
        Signature = 47
        StructConstant = 48
        StructField = 49
        [Structure] = 50
        UnionBlock = 51
        Variable = Field
        WithEventsVariable = Field
    End Enum

    Friend Enum DisplayScope As Integer
        ''' <summary>
        ''' Default is 0, the value an unassigned field holds.
        ''' </summary>
        [Default] = 0
        a = 1
        All = 2
        b = 3
        FullName = 4
        [Long] = 5
        NoLink = 6
    End Enum

    Friend Enum DocumentationMode As Integer
        ''' <summary>
        ''' Normal is 0, so an unassigned value means documentation is not turned off.
        ''' </summary>
        Normal = 0
        WithoutDocumentation = 1
    End Enum

    Friend Enum EditAction As Integer
        ''' <summary>
        ''' CharLeft is 0, so an unassigned value of this type is CharLeft.
        ''' </summary>
        CharLeft = 0
        CharRight = 1
        EndOfDocument = 2
        EndOfLine = 3
        EndOfNextLine = 4
        EndOfPreviousLine = 5
        FirstNonBlank = 6
        NextLineStart = 7
        PreviousLineStart = 8
        StartOfDocument = 9
        StartOfLine = 10
        WordLeft = 11
        WordRight = 12
    End Enum

    ''' <summary>
    ''' Arguments is 0 and the next value is 2, shared by b and Body. Value 1 has no name, and a
    ''' stored 2 cannot tell b from Body.
    ''' </summary>
    Friend Enum ElementPart As Integer
        Arguments = 0
        b = 2
        Body = 2
        c = 3
        Declaration = 4
        Header = 5
        IncludeLeadingWhiteSpaceAsInner = 6
        Name = 7
        Whole = 8
    End Enum

    ''' <summary>
    ''' Escape and Regex are both 1, Unescape is 3, and 2 has no name. A Select Case naming Escape
    ''' and Regex reaches only the first.
    ''' </summary>
    Friend Enum EscapeMode As Integer
        None = 0
        Escape = 1
        Regex = 1
        Unescape = 3
    End Enum

    Friend Enum ExpandMode As Integer
        [Default] = 0
    End Enum

    ''' <summary>
    ''' Each member other than None is one bit, so options combine: MatchCase Or MatchWholeWord is
    ''' 5120. Bit 8192 is unused, and MultipleNames equals RegularExpression, so setting either sets
    ''' both.
    ''' </summary>
    <Flags()>
    Friend Enum FindOption As Integer
        None = 0
        Backwards = 1
        CodeOnly = 2
        Down = 4
        FromStart = 8
        InclusionCriteriaDeclaredWithEvents = 16
        InclusionCriteriaExport = 32
        InclusionCriteriaPrivateElement = 64
        InclusionCriteriaPublicElement = 128
        LineStart = 256
        Literal = 512
        MatchCase = 1024
        MatchInHiddenText = 2048
        MatchWholeWord = 4096
        MultipleNames = RegularExpression
        RegularExpression = 16384
        SkipComments = 32768
        SkipStrings = 65536
        Wildcards = 131072
    End Enum

    Friend Enum ForceDisplay As Integer
        ''' <summary>
        ''' DontForce is 0, so an unassigned value does not force.
        ''' </summary>
        DontForce = 0
        Force = 1
    End Enum

    ''' <summary>
    ''' Values run 0 to 125 without gaps or shared values, and there is no Flags attribute, so
    ''' members are not meant to be Or-ed together.
    ''' </summary>
    Friend Enum GlyphKind As Integer
        None = 0
        AnyItem = 1
        Attribute = 2
        [Class] = 3
        ClassFriend = 4
        ClassInternal = 5
        ClassPrivate = 6
        ClassProtected = 7
        ClassProtectedFriend = 8
        ClassPublic = 9
        CodeElement = 10
        ConfigurationName = 11
        ConfigurationNames = 12
        ConfigurationRow = 13
        ConfigurationRows = 14
        Constant = 15
        ConstantFriend = 16
        ConstantInternal = 17
        ConstantPrivate = 18
        ConstantProtected = 19
        ConstantProtectedFriend = 20
        ConstantPublic = 21
        Control = 22
        Controls = 23
        [Delegate] = 24
        DelegateFriend = 25
        DelegateInternal = 26
        DelegatePrivate = 27
        DelegateProtected = 28
        DelegateProtectedFriend = 29
        DelegatePublic = 30
        [Enum] = 31
        EnumFriend = 32
        EnumInternal = 33
        EnumItem = 34
        EnumMemberFriend = 35
        EnumMemberPrivate = 36
        EnumMemberProtected = 37
        EnumMemberProtectedFriend = 38
        EnumMemberPublic = 39
        EnumPrivate = 40
        EnumProtected = 41
        EnumProtectedFriend = 42
        EnumPublic = 43
        [Event] = 44
        EventFriend = 45
        EventInternal = 46
        EventPrivate = 47
        EventProtected = 48
        EventProtectedFriend = 49
        EventPublic = 50
        Field = 51
        FieldFriend = 52
        FieldInternal = 53
        FieldPrivate = 54
        FieldProtected = 55
        FieldProtectedFriend = 56
        FieldPublic = 57
        File = 58
        Files = 59
        Form = 60
        ImportGlyph = 61
        [Interface] = 62
        InterfaceFriend = 63
        InterfaceInternal = 64
        InterfacePrivate = 65
        InterfaceProtected = 66
        InterfaceProtectedFriend = 67
        InterfacePublic = 68
        LocalConstant = 69
        LocalVariable = 70
        Method = 71
        MethodFriend = 72
        MethodInternal = 73
        MethodPrivate = 74
        MethodProtected = 75
        MethodProtectedFriend = 76
        MethodPublic = 77
        [Module] = 78
        ModuleFriend = 79
        ModulePrivate = 80
        ModuleProtected = 81
        ModuleProtectedFriend = 82
        ModulePublic = 83
        [Namespace] = 84
        [Operator] = 85
        OperatorFriend = 86
        OperatorInternal = 87
        OperatorPrivate = 88
        OperatorProtected = 89
        OperatorProtectedFriend = 90
        OperatorPublic = 91
        Parameter = 92
        Parameters = 93
        PlatformName = 94
        PlatformNames = 95
        Project = 96
        ProjectFolder = 97
        ProjectFolders = 98
        ProjectGroup = 99
        Projects = 100
        [Property] = 101
        PropertyFriend = 102
        PropertyInternal = 103
        PropertyPrivate = 104
        PropertyProtected = 105
        PropertyProtectedFriend = 106
        PropertyPublic = 107
        Reference = 108
        References = 109
        Region = 110
        Solution = 111
        SolutionFolder = 112
        SolutionFolders = 113
        [Structure] = 114
        StructureFriend = 115
        StructureInternal = 116
        StructurePrivate = 117
        StructureProtected = 118
        StructureProtectedFriend = 119
        StructurePublic = 120
        Unknown = 121
        VisualStudio2008 = 122
        VisualStudio2010 = 123
        VisualStudio2012 = 124
        Workspace = 125
    End Enum

    ''' <summary>
    ''' The kinds of element a header is for: Kind1..Kind20 are the same bits as the named kinds
    ''' (File first); Type, Method and Property group them.
    ''' </summary>
    <Flags()>
    Friend Enum HeaderKinds As Long
        ''' <summary>
        ''' None is 0. (value And Type) = 0, for instance, shows that no type bit is set.
        ''' </summary>
        None = 0
        Kind1 = 1
        Kind2 = 2
        Kind3 = 4
        Kind4 = 8
        Kind5 = 16
        Kind6 = 32
        Kind7 = 64
        Kind8 = 128
        Kind9 = 256
        Kind10 = 512
        Kind11 = 1024
        Kind12 = 2048
        Kind13 = 4096
        Kind14 = 8192
        Kind15 = 16384
        Kind16 = 32768
        Kind17 = 65536
        Kind18 = 131072
        Kind19 = 262144
        Kind20 = 524288
        ClassType = Kind2
        Constant = Kind11
        EnumType = Kind6
        EventMember = Kind9
        ExternalDeclaration = Kind10
        Field = Kind12
        File = Kind1
        FunctionDelegate = Kind8
        FunctionProcedure = Kind20
        InterfaceType = Kind5
        ''' <summary>
        ''' Method is Kind19 Or Kind20 Or Kind10, which is 262144 + 524288 + 512 = 787456. (value
        ''' And Method) &lt;&gt; 0 is true if any of the three is set, while HasFlag(Method)
        ''' requires all three.
        ''' </summary>
        Method = Subroutine Or FunctionProcedure Or ExternalDeclaration
        ModuleType = Kind4
        ''' <summary>
        ''' Property is Kind13 through Kind18: 4096 + 8192 + 16384 + 32768 + 65536 + 131072 =
        ''' 258048. EventMember, Field and Constant belong to none of the groups.
        ''' </summary>
        [Property] = ReadWriteProperty Or ReadOnlyProperty Or WriteOnlyProperty Or ReadWriteIndexer Or ReadOnlyIndexer Or WriteOnlyIndexer
        ReadOnlyIndexer = Kind17
        ReadOnlyProperty = Kind14
        ReadWriteIndexer = Kind16
        ReadWriteProperty = Kind13
        StructureType = Kind3
        SubDelegate = Kind7
        Subroutine = Kind19
        ''' <summary>
        ''' Type is Kind2 through Kind8, 2 + 4 + ... + 128 = 254, so File (Kind1) is outside it. A
        ''' header for File alone tests False against Type.
        ''' </summary>
        Type = ClassType Or StructureType Or ModuleType Or InterfaceType Or EnumType Or SubDelegate Or FunctionDelegate
        WriteOnlyIndexer = Kind18
        WriteOnlyProperty = Kind15
    End Enum

    Friend Enum InsertMode As Integer
        ''' <summary>
        ''' Normal is 0. b and CodeElements share 2, and 1 has no name.
        ''' </summary>
        Normal = 0
        b = CodeElements
        CodeElements = 2
        Keep = 3
        Standard = 4
    End Enum

    Friend Enum InsertPlacement As Integer
        a = 0
        b = 1
        Inline = 2
        NewLine = 3
    End Enum

    Friend Enum ItemHandle As Integer
        ''' <summary>
        ''' b is 0, so an unassigned value of this type holds it.
        ''' </summary>
        b = 0
        il_AtBottom = 1
        il_OnTop = 2
    End Enum

    Friend Enum ItemLevelMode As Integer
        ''' <summary>
        ''' Standard is 0, so an unassigned value means Standard, not Indentation.
        ''' </summary>
        Standard = 0
        Indentation = 1
    End Enum

    Friend Enum LinkTarget As Integer
        File = 0
        Folder = 1
        OpenFolder = 2
        SelectFile = 3
    End Enum

    Friend Enum MemberRole As Integer
        ''' <summary>
        ''' Values run 0 to 34 without gaps or shared values. None is 0 and is what an unassigned
        ''' field holds.
        ''' </summary>
        None = 0
        Constant = 1
        Constructor = 2
        ConversionOperator = 3
        DeclareFunction = 4
        DeclareMethod = 5
        DeclareSub = 6
        [Default] = 7
        [Delegate] = 8
        DelegateFunction = 9
        DelegateSub = 10
        Destructor = 11
        DllImportMethodWithoutReturnValue = 12
        DllImportMethodWithReturnValue = 13
        [Event] = 14
        EventAccessor = 15
        EventAdd = 16
        EventRaise = 17
        EventRemove = 18
        [Function] = 19
        ImplementingMethod = 20
        Indexer = 21
        InterfaceMethod = 22
        Method = 23
        [Operator] = 24
        OverridingMethod = 25
        Procedure = 26
        [Property] = 27
        PropertyGet = 28
        PropertyLet = 29
        PropertySet = 30
        SharedConstructor = 31
        SharedMethod = 32
        [Sub] = 33
        VirtualMethod = 34
    End Enum

    Friend Enum NavigationPoint As Integer
        ''' <summary>
        ''' Beginning is 0, so an unassigned value means Beginning.
        ''' </summary>
        Beginning = 0
        Ending = 1
    End Enum

    Friend Enum OperationScope As Integer
        ''' <summary>
        ''' CurrentClass is 0, so an unassigned scope is CurrentClass, not Solution.
        ''' </summary>
        CurrentClass = 0
        CurrentFile = 1
        CurrentMethod = 2
        CurrentProject = 3
        FilesMatchingRegEx = 4
        OpenFiles = 5
        SelectedFiles = 6
        SelectedProjects = 7
        SelectedText = 8
        Solution = 9
    End Enum

    Friend Enum OptionsCategory As Integer
        None = 0
        Administration = 1
        Assistants = 2
        CodeElements = 3
        eLanguage_None = 4
        Forms = 5
        General = 6
        [Global] = 7
        Personal = 8
        Symbols = 9
    End Enum

    Friend Enum OptionsScope As Integer
        ''' <summary>
        ''' AllUsers is 0, so an unassigned value means AllUsers, not CurrentUser.
        ''' </summary>
        AllUsers = 0
        CurrentUser = 1
    End Enum

    ''' <summary>
    ''' In these initializers, bracketed names such as [UInt16] and [String] refer to members of
    ''' this enum, not to System types. Values 1, 5, 7, 8, 13 to 15, 20 to 29, 31, 34 and 35 have no
    ''' name.
    ''' </summary>
    Friend Enum PropertyKind As Integer
        None = 0
        ''' <summary>
        ''' BlankLineCount takes the value of the member UInt16, 36. CodeLineCount and
        ''' CommentLineCount likewise take 30 and 17.
        ''' </summary>
        BlankLineCount = [UInt16]
        [Boolean] = 2
        [Byte] = 3
        Choice = 4
        CodeLineCount = [SByte]
        Color = 6
        CommentLineCount = [Int16]
        ''' <summary>
        ''' Complexity is DateTime (9), so the two cannot be told apart once stored.
        ''' </summary>
        Complexity = DateTime
        DateTime = 9
        [Decimal] = 10
        [Double] = 11
        [Enum] = 12
        EventCount = [Double]
        FieldCount = [Single]
        ''' <summary>
        ''' Flag and kPTColumnWindowSizingColumnList both equal Boolean (2), and LineCount equals
        ''' Byte (3).
        ''' </summary>
        Flag = [Boolean]
        FlagsEnum = 16
        Int16 = 17
        Int32 = 18
        Int64 = 19
        ''' <summary>
        ''' kPTColumnList and Scope both equal FlagsEnum (16). Number and ParameterCount both equal
        ''' Int32 (18).
        ''' </summary>
        kPTColumnList = FlagsEnum
        kPTColumnWindowSizingColumnList = [Boolean]
        LineCount = [Byte]
        MemberCount = [UInt32]
        MethodCount = [Int64]
        Name = [String]
        NestingLevel = [Decimal]
        Number = Int32
        ParameterCount = Int32
        PropertyCount = [UInt64]
        [SByte] = 30
        Scope = FlagsEnum
        [Single] = 32
        [String] = 33
        Text = [String]
        TypeName = Color
        UInt16 = 36
        UInt32 = 37
        UInt64 = 38
        ''' <summary>
        ''' Unknown equals None (0), so an unassigned value is both None and Unknown.
        ''' </summary>
        Unknown = None
        Visibility = [Enum]
    End Enum

    Friend Enum RefreshMode As Integer
        ''' <summary>
        ''' Default is 0, the value of an unassigned field.
        ''' </summary>
        [Default] = 0
        Full = 1
        KeepSort = 2
    End Enum

    Friend Enum RegionMode As Integer
        Ignore = 0
        Include = 1
    End Enum

    Friend Enum ReportMode As Integer
        [Default] = 0
        a = 1
        CheckedManually = 2
        Show = 3
    End Enum

    Friend Enum ReviewState As Integer
        ''' <summary>
        ''' Default is 0, so an unassigned value means Default, not Normal (2).
        ''' </summary>
        [Default] = 0
        Extended = 1
        Normal = 2
        Recursive = 3
    End Enum

    Friend Enum ScopeSelector As Integer
        ''' <summary>
        ''' Default is 0, the value an unassigned field holds.
        ''' </summary>
        [Default] = 0
        Active = 1
        Original = 2
    End Enum

    Friend Enum SearchScope As Integer
        ''' <summary>
        ''' Standard is 0, so an unassigned value of this type is Standard.
        ''' </summary>
        Standard = 0
        a = 1
        All = 2
        b = 3
        Containing = 4
        DirectChildren = 5
        Exact = 6
        Members = 7
        SearchOnlyAtCurrentCursorPosition = 8
    End Enum

    Friend Enum SelectionChangeKind As Integer
        Code = 0
        Full = 1
        Keyboard = 2
        Mouse = 3
    End Enum

    Friend Enum SortingCriteria As Integer
        ''' <summary>
        ''' None is 0, so an unassigned value sorts by no criterion.
        ''' </summary>
        None = 0
        SortByExistingOrder = 1
        SortByNameWithoutPrefixSuffixAndAttributes = 2
        SortByTypeRef = 3
    End Enum

    Friend Enum TestingMode As Integer
        ''' <summary>
        ''' Disabled is 0, so testing stays off unless a value is set.
        ''' </summary>
        Disabled = 0
        Enabled = 1
    End Enum

    Friend Enum TreeBuildMode As Integer
        ''' <summary>
        ''' Full is 0, so an unassigned value builds the full tree, not the outline.
        ''' </summary>
        Full = 0
        ' The items alone, for comparing orders: lines between items (e.g. regions) are allowed and no text is read.
        Outline = 1
    End Enum

    Friend Enum YesNoValue As Integer
        ''' <summary>
        ''' Ask is 0, so an unassigned value asks. No is 1, so comparing with 0 detects Ask, not No.
        ''' </summary>
        Ask = 0
        No = 1
        Yes = 2
    End Enum

End Namespace
