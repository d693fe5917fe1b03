' Enumerations the add-in uses through the Definitions namespace.
Namespace Global.Definitions

    ''' <summary>
    ''' Only two values, 0 and 1; a RowBox field left unassigned holds 0, which is a.
    ''' </summary>
    Friend Enum RowBox As Integer
        a = 0
        b = 1
    End Enum

    ''' <summary>
    ''' Default is 0, the empty combination; Shared Or WithAttribute gives 3, which ToString shows
    ''' as "Shared, WithAttribute" because of the Flags attribute.
    ''' </summary>
    <Flags()>
    Friend Enum AccessFlags As Integer
        [Default] = 0
        [Shared] = 1
        WithAttribute = 2
    End Enum

    ''' <summary>
    ''' Values run from 0 to 5 without gaps, so a cast from any Integer in that range lands on a
    ''' named member.
    ''' </summary>
    Friend Enum AccessKind As Integer
        [Default] = 0
        a = 1
        b = 2
        Exact = 3
        Member = 4
        Root = 5
    End Enum

    ''' <summary>
    ''' Batch is 0, so an ActivationReason that was never assigned reads as Batch.
    ''' </summary>
    Friend Enum ActivationReason As Integer
        Batch = 0
        Command = 1
        Interactive = 2
        Repeat = 3
        UseFilteredTreeList = 4
    End Enum

    ''' <summary>
    ''' The only member is None, 0, which is also the value of an unassigned aq.
    ''' </summary>
    Friend Enum aq As Integer
        None = 0
    End Enum

    ''' <summary>
    ''' No member is 0, so an empty ArrangeFlags prints as "0"; each member is a single bit, e.g.
    ''' Enabled Or Visible is 16 + 512 = 528.
    ''' </summary>
    <Flags()>
    Friend Enum ArrangeFlags As Integer
        a = 1
        b = 2
        CollectOnly = 4
        d = 8
        Enabled = 16
        Methods = 32
        Recursive = 64
        SkipDesignerChildren = 128
        TabStopsOnly = 256
        Visible = 512
    End Enum

    Friend Enum ArrayKind As Integer
        Normal = 0
        Attributed = 1
    End Enum

    Friend Enum AssemblyPathKind As Integer
        [Default] = 0
        File = 1
        ReadBytes = 2
    End Enum

    Friend Enum AssemblySearchType As Integer
        All = 0
        Filtered = 1
    End Enum

    Friend Enum AssemblySource As Integer
        ByName = 0
        FromFile = 1
    End Enum

    ''' <summary>
    ''' These are plain values, not bits: there is no Flags attribute, and ExcludeGenerated (3)
    ''' equals CodeFiles Or CodeWindow (1 Or 2), so combining members would produce a different
    ''' member.
    ''' </summary>
    Friend Enum AvailabilityKind As Integer
        All = 0
        CodeFiles = 1
        CodeWindow = 2
        ExcludeGenerated = 3
        SolutionOpen = 4
        TextEditor = 5
    End Enum

    Friend Enum BarScope As Integer
        Menu = 0
        Toolbar = 1
    End Enum

    Friend Enum BodyStyle As Integer
        [Default] = 0
        AutoImplemented = 1
        MultiLine = 2
        SingleLine = 3
        ''' <summary>
        ''' Standard is another name for MultiLine, and both are 2; when a value has two names,
        ''' Enum.ToString may return either one, so comparisons should use the value and not the
        ''' name.
        ''' </summary>
        Standard = MultiLine
    End Enum

    Friend Enum BoundaryKind As Integer
        ''' <summary>
        ''' a is 4, the value of StartPoint, and b is 3, the value of EndPoint, even though both
        ''' come before those names; Body (2) is the lowest value.
        ''' </summary>
        a = 4
        b = 3
        Body = 2
        EndPoint = 3
        StartPoint = 4
    End Enum

    Friend Enum BuildOption As Integer
        [Default] = 0
        Verbose = 1
    End Enum

    Friend Enum CasingMode As Integer
        Normal = 0
        Capitalized = 1
    End Enum

    Friend Enum CheckState2 As Integer
        ''' <summary>
        ''' Unchecked is 6 and None is 0, so a CheckState2 cannot come from a Boolean cast:
        ''' CInt(False) is 0 (None) and CInt(True) is -1, which has no name.
        ''' </summary>
        None = 0
        Checked = 1
        ctMixed = 2
        ctOrderDefined = 3
        ctSorted = 4
        Indeterminate = 5
        Unchecked = 6
    End Enum

    Friend Enum CheckState3 As Integer
        ''' <summary>
        ''' Values 0, 1, 2 and 4 are named and 3 is not; Checked is 0, so an unassigned CheckState3
        ''' reads as Checked.
        ''' </summary>
        Checked = 0
        eButtonPosition_Left = 1
        NotCheckable = 2
        Toggle = 4 ' = Unchecked: the reuse button (Unchecked) is the one ToolbarManager flips (Toggle)
        Unchecked = 4
    End Enum

    Friend Enum ChildQuery As Integer
        a = 0
        All = 1
        b = 2
        BaseTypes = 3
        Immediate = 4
        Inherited = 5
        Members = 6
        Types = 7
    End Enum

    Friend Enum ChildRelation As Integer
        a = 0
        Dependent = 1
        Direct = 2
    End Enum

    Friend Enum ChildScope As Integer
        ' a: one flat list (ControlNameAssistant's rows), b: nested (ControlExplorerPanel's tree).
        a = 4
        ''' <summary>
        ''' a, All, Flat and Selected all hold 4, and b, Children and Nested all hold 5, so the
        ''' names of one value compare equal.
        ''' </summary>
        All = 4
        b = 5
        Children = 5
        Flat = 4
        Nested = 5
        Selected = 4
    End Enum

    Friend Enum ClearMode As Integer
        ''' <summary>
        ''' Values run 0 to 2 in order, with b at 1 between Standard and Extended.
        ''' </summary>
        Standard = 0
        b = 1
        Extended = 2
    End Enum

    Friend Enum ClearMode2 As Integer
        ClearItems = 0
        KeepItems = 1
    End Enum

    Friend Enum CommandBarLookupError As Integer
        ExactMatch = 0
        Ignore = 1
        LogError = 2
        NoMessage = 3
        ShowError = 4
        ShowMessage = 5
    End Enum

    ''' <summary>
    ''' Consecutive values from 0 to 20, with no Flags attribute, so members are not meant to be
    ''' combined; Default is 0.
    ''' </summary>
    Friend Enum CommandDefinition As Integer
        [Default] = 0
        Administrator = 1
        Always = 2
        Automated = 3
        AutomaticYes = 4
        Automation = 5
        b = 6
        Background = 7
        cbUseLegacyList = 8
        cbUseToolbar = 9
        English = 10
        French = 11
        ListMembers = 12
        Local = 13
        Normal = 14
        Recording = 15
        Separate = 16
        SolutionExplorer = 17
        Testing = 18
        Unattended = 19
        Yes = 20
    End Enum

    ''' <summary>
    ''' Every member is a single bit from 1 to 16384; 64 is the only bit in that span with no name,
    ''' and Enabled and Toolbar share 8192.
    ''' </summary>
    <Flags()>
    Friend Enum CommandFlags As Integer
        Behavior = 1
        Caption = 2
        CaptionInMenus = 4
        ContextMenu = 8
        DropDown = 16
        eCheckbox_Selected = 32
        Enabled = 8192 ' = Toolbar: the favorites, control explorer and collection editor bars pass it for their tool bar buttons
        FaceOrCaption = 128
        NeedsActiveDocument = 256
        NeedsSourceCodeDocument = 512
        PopupWithoutSelection = 1024
        PopupWithSelection = 2048
        Toggle = 4096
        ''' <summary>
        ''' Because Toolbar equals Enabled, (flags And CommandFlags.Enabled) &lt;&gt; 0 is true
        ''' whenever Toolbar is set, and HasFlag cannot tell the two apart.
        ''' </summary>
        Toolbar = 8192
        Visible = 16384
    End Enum

    Friend Enum CommandGroup As Integer
        ''' <summary>
        ''' Plain values 0 to 13, not bits; None is the value of an unassigned CommandGroup.
        ''' </summary>
        None = 0
        BeginGroup = 1
        ButtonAndMenu = 2
        eButtonStyle_Image = 3
        eButtonStyle_ImageAndText = 4
        First = 5
        Last = 6
        Normal = 7
        Options = 8
        Primary = 9
        Secondary = 10
        Split = 11
        Standard = 12
        Toolbar = 13
    End Enum

    Friend Enum CommandKind As Integer
        ' The scope page sets the kind under one name and the run reads it under another: the
        ' same kinds share one value.
        CodeElement = 0
        CurrentClass = CodeElement
        CurrentFile = 2
        ''' <summary>
        ''' Member is declared further down and VB resolves the forward reference, so CurrentMethod
        ''' is 9; in the same way d, Files and ProjectItems are all 11, e and Projects are 12, and f
        ''' and Solution are 15.
        ''' </summary>
        CurrentMethod = Member
        d = ProjectItems
        e = Projects
        f = Solution
        Files = ProjectItems
        Interactive = Selection
        Member = 9
        PartialFiles = 10
        ProjectItems = 11
        Projects = 12
        SelectedText = Selection
        ''' <summary>
        ''' Interactive and SelectedText take this value, 14; the values 1, 3 to 8, 13 and 16 have
        ''' no name.
        ''' </summary>
        Selection = 14
        Solution = 15
        Statistics = WithParameters
        ''' <summary>
        ''' Statistics refers forward to this member, so both are 17.
        ''' </summary>
        WithParameters = 17
    End Enum

    Friend Enum CommandVisibility As Integer
        [Default] = 0
        Alternate = 1
        Normal = 2
        Visible = 3
        Warning = 4
    End Enum

    Friend Enum ComparisonMode As Integer
        a = 0
        Exact = 1
    End Enum

    ''' <summary>
    ''' Backed by Long because the members go past bit 31: Value is bit 34, 17179869184, which an
    ''' Integer cannot hold.
    ''' </summary>
    <Flags()>
    Friend Enum ConditionFlags As Long
        None = 0
        [And] = 1
        CalledSub = 2
        CalledSubArguments = 4
        ClassVariable = 8
        CodeElement = 16
        CollectionOrEnumerator = 32
        Control = 64
        ControlVariable = 128
        [Enum] = 256
        ''' <summary>
        ''' Flag9 is bit 9, that is 512, and it combines with the others like any member.
        ''' </summary>
        Flag9 = 512
        [Event] = 1024
        FileName = 2048
        FoundLines = 4096
        FoundText = 8192
        FunctionParamter = 16384
        InterfaceVariable = 32768
        LocalNames = 65536
        Member = 131072
        MemberNames = 262144
        ModuleVariable = 524288
        Nomenclature = 1048576
        ''' <summary>
        ''' [Not] is an ordinary bit (2097152), so it combines like the others: [And] Or [Not] gives
        ''' 2097153.
        ''' </summary>
        [Not] = 2097152
        OperatorEditor = 4194304
        [Or] = 8388608
        Parentheses = 16777216
        ProcedureVariable = 33554432
        ProjectItemVariable = 67108864
        ProjectName = 134217728
        PropertyArgument = 268435456
        PropertyEditor = 536870912
        PropertyVariable = 1073741824
        ''' <summary>
        ''' The L suffix keeps this a Long, 2147483648; a bare &amp;H80000000 is the Integer
        ''' -2147483648, and widening that to Long would also set every bit above 31.
        ''' </summary>
        SolutionName = &H80000000L
        ''' <summary>
        ''' Bits 32 to 34 exist only because the enum is Long; each one doubles the one before, and
        ''' &amp;H100000000L is 4294967296.
        ''' </summary>
        TextAfter = &H100000000L
        TextBefore = &H200000000L
        Value = &H400000000L
    End Enum

    Friend Enum ConditionTypes As Integer
        ''' <summary>
        ''' One run of values from 0 to 22, not bits; Standard is 0, the value of an unassigned
        ''' ConditionTypes.
        ''' </summary>
        Standard = 0
        al = 1
        All = 2
        Always = 3
        Application = 4
        CodeElementHeaders = 5
        CodeElementsOrder = 6
        CollectionItemConditions = 7
        eCustomOptions11 = 8
        enumGeneral = 9
        HtmlDocumentationGeneration = 10
        LineNumbering = 11
        NewMethodAssistantOptions = 12
        Nomenclature = 13
        NotApplicable = 14
        Registry = 15
        SpellChecker = 16
        TabIndexReview = 17
        Text = 18
        Used = 19
        Wrench = 20
        XmlDocumentationGeneration = 21
        Yes = 22
    End Enum

    Friend Enum CountMode As Integer
        Folders = 0
        IncludeAll = 1
        Projects = 2
    End Enum

    Friend Enum CursorMode As Integer
        None = 0
        Internal = 1
        Normal = 2
        Wait = 3
    End Enum

    Friend Enum DeclarationKind2 As Integer
        e = 0
        f = 1
        g = 2
        Ide = 3
    End Enum

    Friend Enum DeclarationRole As Integer
        ''' <summary>
        ''' Any, BaseType, Declared, Source and TypeName all hold 8; 0, 1 and 4 have no name, so an
        ''' unassigned DeclarationRole matches no member and prints as 0.
        ''' </summary>
        Any = 8
        BaseType = 8
        Compiled = 2
        Declaration = 3
        Declared = 8
        Member = 5
        Property_Get = 6
        Property_Set = 7
        Source = 8
        Type = 9
        TypeName = 8
    End Enum

    Friend Enum DepthKind As Integer
        Folders = 0
    End Enum

    Friend Enum DesignerKind As Integer
        ''' <summary>
        ''' None is 0 and Unknown is 2, so an unassigned DesignerKind reads as None, not Unknown.
        ''' </summary>
        None = 0
        Reports = 1
        Unknown = 2
        WebForms = 3
        WebUserControl = 4
        WindowsForms = 5
        Workflow = 6
    End Enum

    Friend Enum DocumentFlag As Integer
        Any = 0
        Designer = 1
        DesignView = 2
    End Enum

    Friend Enum UserChoice As Integer
        a = 0
    End Enum

    ''' <summary>
    ''' None is 0 and every other member is one bit; Flag4 is bit 4 (16), and Declaration Or Text
    ''' gives 9.
    ''' </summary>
    <Flags()>
    Friend Enum EditFlags As Integer
        None = 0
        Declaration = 1
        MultipleValues = 2
        Restricted = 4
        Text = 8
        Flag4 = 16
        TypeTags = 32
    End Enum

    Friend Enum EditKind As Integer
        Standard = 0
        Toggleable = 1
    End Enum

    Friend Enum EditMode As Integer
        AllowPartialOnly = 0
        Browse = 1
        Code = 2
        Editable = 3
        Example = 4
        ViewOnly = 5
    End Enum

    Friend Enum EditorStyle As Integer
        CheckedList = 0
        FlatTree = 1
        List = 2
        NodeTree = 3
        SortedList = 4
    End Enum

    Friend Enum ElementKind As Integer
        [Default] = 0
        a = 1
        All = 2
        Any = 3
        Declaration = 4
        Header = 5
        Innermost = 6
        Procedure = 7
        Whole = 8
        WithDocumentation = 9
        WithoutAttributes = 10
    End Enum

    Friend Enum ElementQuery As Integer
        Standard = 0
        b = 1
    End Enum

    Friend Enum ElementSource As Integer
        Active = 0
        ActiveCodeDocument = 1
        ActiveCodeWindow = 2
        ActiveDesigner = 3
        ActiveDocument = 4
        ActiveTextDocument = 5
        ActiveWindow = 6
        SolutionExplorer = 7
    End Enum

    Friend Enum ErrorPolicy As Integer
        ''' <summary>
        ''' Normal is 0, the value of any unassigned ErrorPolicy; Silent is the highest value, 4.
        ''' </summary>
        Normal = 0
        Log = 1
        Parameters = 2
        ShowMessage = 3
        Silent = 4
    End Enum

    Friend Enum ExpansionMode As Integer
        None = 0
        a = 1
        Expanded = 2
        Regex = 3
    End Enum

    Friend Enum ExpressionItemId As Integer
        ''' <summary>
        ''' The 72 members run from 0 to 71 without gaps, so any Integer in that range casts to a
        ''' named identifier.
        ''' </summary>
        AddHandlerEventCode = 0
        BaseTypeName = 1
        CalledArgumentDataType = 2
        CalledArgumentDataTypeValue = 3
        CalledArgumentName = 4
        CalledSub = 5
        ClassCanonicalName = 6
        ClassName = 7
        CollectionClassName = 8
        CollectionMethodName = 9
        ControlAsParameter = 10
        ControlIndex = 11
        ControlName = 12
        ControlPrefix = 13
        ControlTypeName = 14
        DefaultReturnValue = 15
        EnumItemName = 16
        EnumItemValue = 17
        EventArgumentDataType = 18
        EventArgumentDataTypeValue = 19
        EventArgumentName = 20
        EventName = 21
        EventParentName = 22
        FoundLines = 23
        FoundText = 24
        FunctionName = 25
        FunctionParameterDataTypeArgument = 26
        FunctionParameterDataTypeValue = 27
        FunctionParameterName = 28
        FunctionParameterType = 29
        FunctionReturnType = 30
        GuidBraces = 31
        GuidDashedValue = 32
        GuidName = 33
        GuidNoDash = 34
        GuidRegistryFormat = 35
        GuidValue = 36
        HandlesEventCode = 37
        Initials = 38
        InterfaceName = 39
        MemberDataTypeArgument = 40
        MemberDataTypeValue = 41
        MemberName = 42
        MemberNameNoPrefix = 43
        MemberNameNoPrefixWithCapitalLetter = 44
        MemberType = 45
        MethodBody = 46
        ModuleFolder = 47
        ModuleFullPath = 48
        ModuleName = 49
        ModuleNameNoExtension = 50
        NotImplementedStatement = 51
        ProcedureName = 52
        ProjectItemName = 53
        PropertyArgument = 54
        PropertyArgumentDataType = 55
        PropertyArgumentDataTypeArgument = 56
        PropertyDataTypeArgument = 57
        PropertyDataTypeValue = 58
        PropertyName = 59
        PropertyNameLower = 60
        PropertyType = 61
        RaiseEventCode = 62
        RemoveHandlerEventCode = 63
        TextAfterFound = 64
        TextBeforeFound = 65
        TypeName = 66
        TypeNameCamelCase = 67
        TypePrefix = 68
        v = 69
        VariablePrefix = 70
        WithEventsEventCode = 71
    End Enum

    Friend Enum ExpressionKind As Integer
        Predefined_Variables = 0
        RegularExpression_DotNet = 1
        RegularExpression_VisualStudio = 2
        UserDefinedVariable = 3
        Wildcards = 4
    End Enum

    Friend Enum FieldState As Integer
        Normal = 0
        a = 1
        b = 2
        c = 3
        Highlight = 4
        Restore = 5
        Selected = 6
    End Enum

    Friend Enum FileOptions As Integer
        None = 0
        a = 1
        b = 2
        ' The help file and reference assemblies are looked up with Default: a missing one is reported.
        [Default] = ShowMessage
        Editable = 4
        English = 5
        Internal = 6
        Load = 7
        Open = 8
        OpenIfNeeded = 9
        RegionalSettings = 10
        ''' <summary>
        ''' [Default] refers forward to this member, so both are 11; 3 is the only value from 0 to
        ''' 13 that has no name.
        ''' </summary>
        ShowMessage = 11
        Silent = 12
        SkipGenerated = 13
    End Enum

    Friend Enum FilterMode As Integer
        DotNetRegex = 0
        LegacyRegex = 1
        StartWith = 2
        StartWithWildcards = 3
    End Enum

    ''' <summary>
    ''' No member is 0, so an empty FlagGroup prints as "0"; the members are single bits from
    ''' Standard (1) to Visible (2048), and Enabled Or Visible gives 2112.
    ''' </summary>
    <Flags()>
    Friend Enum FlagGroup As Integer
        Standard = 1
        AllowCancel = 2
        Checked = 4
        CodeEditor = 8
        ContextMenu = 16
        Details = 32
        Enabled = 64
        Operation = 128
        Results = 256
        Scope = 512
        ShowResults = 1024
        Visible = 2048
    End Enum

    Friend Enum FocusContext As Integer
        PopupWindow = 0
    End Enum

    Friend Enum FrameworkVersion As Integer
        ''' <summary>
        ''' Unknown is 0, so an unassigned FrameworkVersion reads as Unknown; V20 to V45 take the
        ''' values 1 to 5.
        ''' </summary>
        Unknown = 0
        V20 = 1
        V30 = 2
        V35 = 3
        V40 = 4
        V45 = 5
    End Enum

    Friend Enum ImageKind As Integer
        CodeLibrary = 0
        CollectionEditor = 1
        ColorSelector = 2
        ControlExplorer = 3
        ExplanationPanel = 4
        FavoriteCodeElements = 5
        FavoriteSolutions = 6
        General = 7
        MessageBoxAssistant = 8
        MoveableItemsListView = 9
        ResultWindow = 10
        TabIndexAssistant = 11
        ToolbarButtonsAndMenus = 12
        TristateTreeView = 13
        UnitTesting = 14
    End Enum

    Friend Enum ImplementationKind As Integer
        None = 0
        ThrowException = 1
    End Enum

    Friend Enum InsertScope As Integer
        None = 0
        All = 1
        Braces = 2
        FalseValue = 3
        LockUpdate = 4
        Refresh = 5
        TrueValue = 6
    End Enum

    Friend Enum ItemAccess As Integer
        AllowNone = 0
        ColumnList = 1
        Common = 2
        Required = 3
    End Enum

    Friend Enum ItemKind As Integer
        AspxCodeBehind = 0
        b = 1
        c = 2
        Code = 3
        Component = 4
        d = 5
        e = 6
        f = 7
        Folder = 8
        Form = 9
        Other = 10
        SolutionFolder = 11
        UserControl = 12
        VirtualFolder = 13
    End Enum

    Friend Enum ItemOptions As Integer
        [Default] = 0
        ByFullName = 1
        ByFullPath = 2
        ByName = 3
        ByTitle = 4
        Recursive = 5
    End Enum

    Friend Enum ItemOrigin As Integer
        Added = 0
        Loaded = 1
    End Enum

    Friend Enum ItemPlacement As Integer
        Append = 0
    End Enum

    Friend Enum ItemRemoval As Integer
        ''' <summary>
        ''' [Default] is 2, not 0, so an unassigned ItemRemoval is None rather than [Default].
        ''' </summary>
        None = 0
        a = 1
        [Default] = 2
        eOK = 3
        Replace = 4
    End Enum

    Friend Enum ItemScope As Integer
        All = 0
        ExcludeSubProjects = 1
    End Enum

    Friend Enum ItemSelection As Integer
        None = 0
        [Select] = 1
    End Enum

    Friend Enum ItemSelectMode As Integer
        [Default] = 0
        Keep = 1
        Reset = 2
    End Enum

    Friend Enum ItemSource As Integer
        AllTypes = 0
        ExportedTypes = 1
    End Enum

    Friend Enum Language As Integer
        ''' <summary>
        ''' Members are numbered in alphabetical order, so Catalan is 0 and an unassigned Language
        ''' reads as Catalan; RegionalSettings (7) takes its place among the languages by its name.
        ''' </summary>
        Catalan = 0
        Dutch = 1
        English = 2
        French = 3
        German = 4
        Italian = 5
        Portuguese = 6
        RegionalSettings = 7
        Spanish = 8
    End Enum

    Friend Enum LookupMode As Integer
        [Default] = 0
        a = 1
        Open = 2
    End Enum

    Friend Enum LookupMode2 As Integer
        Normal = 0
        FullName = 1
        Generic = 2
        ReturnNothing = 3
        SimpleName = 4
    End Enum

    Friend Enum LookupMode3 As Integer
        [Default] = 0
        b = 1
        Enclosing = 2
        Innermost = 3
        Normal = 4
    End Enum

    Friend Enum LookupOption As Integer
        [Default] = 0
        a = 1
        Custom = 2
    End Enum

    Friend Enum MemberFlag As Integer
        Designable = 0
        MustBeDesignable = 1
        PublicConstructor = 2
    End Enum

    Friend Enum MessageBoxSource As Integer
        FullReplace = 0
    End Enum

    Friend Enum NameKind As Integer
        a = 0
        b = 1
        CleanFileName = 2
        FileName = 3
        Full = 4
        FullName = 5
        FullPath = 6
    End Enum

    Friend Enum NamesMode As Integer
        Exclude = 0
        Include = 1
    End Enum

    Friend Enum NameSource As Integer
        None = 0
        Automatic = 1
        [Class] = 2
        ClassType = 3
        DelegateType = 4
        Enumeration = 5
        EnumType = 6
        InterfaceType = 7
        [Nothing] = 8
        Primitive = 9
        PrimitiveType = 10
        TypeName = 11
        Unknown = 12
        UnknownType = 13
        ValueType = 14
    End Enum

    Friend Enum NodeDirection As Integer
        Backward = 0
        Forward = 1
    End Enum

    Friend Enum NodeKind As Integer
        ''' <summary>
        ''' Values do not follow declaration order: File and ProjectItem share 14, and Line, Result,
        ''' t and Text share 22; 7, 8, 19 and 21 have no name.
        ''' </summary>
        None = 0
        BuildConfiguration = 1
        BuildConfigurations = 2
        BuildPlatform = 3
        BuildPlatforms = 4
        CodeElement = 5
        Control = 6
        File = 14
        Line = 22
        Project = 9
        ProjectConfiguration = 10
        ProjectConfigurationName = 11
        ProjectConfigurationNames = 12
        ProjectConfigurations = 13
        ProjectItem = 14
        ProjectPlatformName = 15
        ProjectPlatformNames = 16
        Reference = 17
        References = 18
        Result = 22
        Solution = 20
        t = 22
        Text = 22
        WebProjectOrItem = 23
    End Enum

    Friend Enum NotFoundBehavior As Integer
        Standard = 0
        After = 1
        ''' <summary>
        ''' Before equals ReturnText (4), so the two names compare equal, and 2 has no name.
        ''' </summary>
        Before = 4
        ReturnEmpty = 3
        ReturnText = 4
        WithoutModuleName = 5
    End Enum

    Friend Enum OpenOptions As Integer
        Normal = 0
        Failed = 1
        NoWait = 2
    End Enum

    Friend Enum OptionsMode As Integer
        Admin = 0
    End Enum

    Friend Enum PaintState As Integer
        a = 0
        b = 1
        Locked = 2
        Resumed = 3
        Suspended = 4
        Unlocked = 5
    End Enum

    Friend Enum Placement As Integer
        b = 0
    End Enum

    Friend Enum ProductEdition As Integer
        Unknown = 0
        Pro = 1
        Std = 2
        VSTA = 3
        VSTD = 4
        VSTS = 5
        VSTT = 6
    End Enum

    Friend Enum ProgressStyle As Integer
        Detailed = 0
    End Enum

    Friend Enum ProjectKind As Integer
        ''' <summary>
        ''' Unknown is 0 and the other kinds run from 1 to 35 in one unbroken sequence.
        ''' </summary>
        Unknown = 0
        Database = 1
        MiscellaneousFiles = 2
        Office2003Excel = 3
        Office2003Outlook = 4
        Office2003PowerPoint = 5
        Office2003Project = 6
        Office2003Visio = 7
        Office2003Word = 8
        Office2007Excel = 9
        Office2007InfoPath = 10
        Office2007InfoPathForm = 11
        Office2007Outlook = 12
        Office2007PowerPoint = 13
        Office2007Project = 14
        Office2007Visio = 15
        Office2007Word = 16
        Office2010Excel = 17
        Office2010InfoPath = 18
        Office2010InfoPathForm = 19
        Office2010Outlook = 20
        Office2010PowerPoint = 21
        Office2010Project = 22
        Office2010Visio = 23
        Office2010Word = 24
        Other = 25
        SetupProject = 26
        Silverlight = 27
        SmartDevice = 28
        SolutionItems = 29
        WebApplication = 30
        WebSite = 31
        XnaWindows = 32
        XnaWindowsPhone = 33
        XnaXbox = 34
        XnaZune = 35
    End Enum

    Friend Enum OnOffSetting As Integer
        ''' <summary>
        ''' Three states: Default (0) means neither value is set, and because CInt(True) is -1, a
        ''' Boolean cannot be cast to FalseValue or TrueValue.
        ''' </summary>
        [Default] = 0
        FalseValue = 1
        TrueValue = 2
    End Enum

    Friend Enum ProjectMatchKind As Integer
        ByFullPath = 0
        ByName = 1
        ByUniqueName = 2
    End Enum

    Friend Enum PropertyFilter As Integer
        All = 0
        Editable = 1
    End Enum

    Friend Enum PropertyScope As Integer
        All = 0
        ExcludeInherited = 1
    End Enum

    Friend Enum ItemActionKind As Integer
        a = 0
        Add = 1
        Edit = 2
        GetValue = 3
    End Enum

    Friend Enum RecurseMode As Integer
        ''' <summary>
        ''' All, b and Recursive are the same value, 2; 0 and 1 have no name, so an unassigned
        ''' RecurseMode prints as 0.
        ''' </summary>
        All = 2
        ' b: ControlExplorerPanel.SelectRow finds the nodes of nested components (FindNodeByText tests Recursive).
        b = 2
        Recursive = 2
    End Enum

    Friend Enum RefactorMode As Integer
        None = 0
        a = 1
        IsByVal = 2
        Standard = 3
    End Enum

    Friend Enum ReferenceMessageKind As Integer
        File = 0
        Folder = 1
        Project = 2
        ProjectFile = 3
        ProjectItem = 4
        Reference = 5
        ReferencesFolder = 6
        Solution = 7
    End Enum

    Friend Enum ReferenceScope As Integer
        IncludeReferences = 0
        ProjectOnly = 1
    End Enum

    Friend Enum ReferenceType As Integer
        Unknown = 0
        ActiveX = 1
        Assembly = 2
        b = 3
        c = 4
        d = 5
        e = 6
        GlobalAssembly = 7
        Project = 8
    End Enum

    Friend Enum RegistryArea As Integer
        FavoriteCodeElements = 0
        FavoriteSolutions = 1
        Workspace = 2
    End Enum

    Friend Enum RegistryHive2 As Integer
        ''' <summary>
        ''' CurrentUser is 0 and LocalMachine is 1, not the Microsoft.Win32.RegistryHive values, so
        ''' a cast between the two enums does not map one hive to the other.
        ''' </summary>
        CurrentUser = 0
        LocalMachine = 1
    End Enum

    <Flags()>
    Friend Enum ReplaceFlags As Integer
        ''' <summary>
        ''' None is 0 and every other member is one bit; Autoformat Or Undoable gives 17.
        ''' </summary>
        None = 0
        Autoformat = 1
        KeepMarkers = 2
        PreserveAll = 4
        PreserveEmptyLines = 8
        Undoable = 16
    End Enum

    Friend Enum ResolutionSource As Integer
        Member = 0
        Parameter = 1
        TypeName = 2
        Variable = 3
    End Enum

    Friend Enum ResourceProvider As Integer
        ''' <summary>
        ''' CorporateGeneralOptions takes a value of this type as its resources argument; Default is
        ''' 0 and Main is 1.
        ''' </summary>
        [Default] = 0
        Main = 1
    End Enum

    Friend Enum ReviewScope As Integer
        Silent = 0
    End Enum

    Friend Enum RuleCategory As Integer
        None = 0
        Collection = 1
        Item = 2
        ''' <summary>
        ''' ObjectProperties is another name for Item, 2.
        ''' </summary>
        ObjectProperties = Item
    End Enum

    Friend Enum RuleKind As Integer
        ''' <summary>
        ''' Only members given a number define values, between 3 and 161; every other member names
        ''' one of them, often one declared further down, so several names share each value:
        ''' [Class], CodeClass and ClassProperties are all 13.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' aa resolves to ControlProperties (47), the value that Component, Control and
        ''' DesignerComponent also take.
        ''' </summary>
        aa = ControlProperties
        ab = SpecificControlProperties
        AnyItemProperties = 3
        AttributeProperties = 4
        aw = ParameterCollection
        ax = ParameterProperties
        c = VisualStudioProperties
        [Class] = ClassProperties
        ClassConstantProperties = 9
        ClassFieldProperties = 10
        ClassFriend = 11
        ClassPrivate = 12
        ClassProperties = 13
        ClassProtected = 14
        ClassPublic = 15
        CodeAttribute = AttributeProperties
        CodeClass = ClassProperties
        CodeComment = CodeElementProperties
        CodeConstant = ClassConstantProperties
        CodeDelegate = DelegateProperties
        CodeElementProperties = 21
        CodeEnum = EnumProperties
        CodeEnumMember = EnumItemProperties
        CodeEvent = EventProperties
        CodeField = ClassFieldProperties
        CodeImport = CodeElementProperties
        CodeInterface = InterfaceProperties
        CodeInterfaceMethod = MethodProperties
        CodeInterfaceProperty = PropertyProperties
        CodeLocalVariable = MethodVariableProperties
        CodeMethod = MethodProperties
        CodeModule = ModuleProperties
        CodeNamespace = NamespaceProperties
        CodeParameter = ParameterProperties
        CodeProperty = PropertyProperties
        CodeRegion = 36
        ''' <summary>
        ''' CodeStatement shares 107 with Parameter, CodeParameter, EventParameter,
        ''' DelegateParameter and ax, and CodeStatements shares 105 with ParameterCollection and aw.
        ''' </summary>
        CodeStatement = ParameterProperties
        CodeStatements = ParameterCollection
        CodeStructure = StructProperties
        ''' <summary>
        ''' Chains resolve link by link: CodeVariable is ModuleFieldProperties, which is
        ''' ClassFieldProperties, so CodeVariable, CodeField, Field and StructFieldProperties are
        ''' all 10.
        ''' </summary>
        CodeVariable = ModuleFieldProperties
        Component = ControlProperties
        Constant = ClassConstantProperties
        Constructor = MethodProperties
        ContainerControlProperties = 44
        Control = ControlProperties
        ControlCollection = 46
        ControlProperties = 47
        d = SolutionProperties
        [Declare] = MethodProperties
        [Delegate] = DelegateProperties
        DelegateParameter = ParameterProperties
        DelegateProperties = 52
        DelegateTypeParameter = CodeElementProperties
        Designer = FormProperties
        DesignerComponent = ControlProperties
        DesignerComponentOfType = SpecificControlProperties
        DesignerComponents = ControlCollection
        e = SolutionBuildConfigurationNameCollection
        [Enum] = EnumProperties
        EnumItemProperties = 60
        EnumMember = EnumItemProperties
        EnumProperties = 62
        [Event] = EventProperties
        EventParameter = ParameterProperties
        EventProperties = 65
        f = SolutionBuildConfigurationName
        Field = ClassFieldProperties
        File = FileProperties
        FileCollection = 69
        FileProperties = 70
        Files = FileCollection
        FlagsEnumMember = EnumItemProperties
        Folder = ProjectFolderProperties
        Folders = ProjectFolderCollection
        Form = FormProperties
        FormProperties = 76
        g = SolutionBuildPlatformNameCollection
        h = SolutionBuildPlatformName
        i = SolutionFolderCollection
        [Interface] = InterfaceProperties
        InterfaceMethod = MethodProperties
        InterfaceProperties = 82
        InterfaceProperty = PropertyProperties
        j = SolutionFolderProperties
        k = ProjectCollection
        l = ProjectProperties
        LocalVariable = MethodVariableProperties
        m = ProjectBuildConfigurationNameCollection
        ''' <summary>
        ''' Member has its own value, 89, separate from Method and the other names of
        ''' MethodProperties (92).
        ''' </summary>
        Member = 89
        Method = MethodProperties
        MethodConstantProperties = 91
        MethodProperties = 92
        MethodVariableProperties = 93
        [Module] = ModuleProperties
        ModuleConstantProperties = ClassConstantProperties
        ModuleFieldProperties = ClassFieldProperties
        ModuleProperties = 97
        n = ProjectBuildConfigurationName
        [Namespace] = NamespaceProperties
        NamespaceProperties = 100
        o = ProjectBuildPlatformNameCollection
        [Operator] = MethodProperties
        p = ProjectBuildPlatformName
        Parameter = ParameterProperties
        ParameterCollection = 105
        ParameterCollectionParentCodeElementProperties = 106
        ParameterProperties = 107
        ParentCodeElementProperties = 108
        ParentFormProperties = 109
        ParentUserControlProperties = 110
        Project = ProjectProperties
        ProjectBuildConfigurationCollection = 112
        ProjectBuildConfigurationName = 113
        ProjectBuildConfigurationNameCollection = 114
        ProjectBuildConfigurationProperties = 115
        ProjectBuildPlatformName = 116
        ProjectBuildPlatformNameCollection = 117
        ProjectCollection = 118
        ProjectConfiguration = ProjectBuildConfigurationName
        ProjectConfigurations = ProjectBuildConfigurationNameCollection
        ProjectFolderCollection = 121
        ProjectFolderProperties = 122
        ProjectImport = ProjectBuildPlatformName
        ProjectImports = ProjectBuildPlatformNameCollection
        ''' <summary>
        ''' ProjectItem, Resource, Setting, WebReference, File and v all resolve to FileProperties,
        ''' 70, and their plural forms and u resolve to FileCollection, 69.
        ''' </summary>
        ProjectItem = FileProperties
        ProjectItems = FileCollection
        ProjectProperties = 127
        ProjectReference = ReferenceProperties
        ProjectReferences = ReferenceCollection
        Projects = ProjectCollection
        [Property] = PropertyProperties
        PropertyProperties = 132
        q = ProjectBuildConfigurationCollection
        r = ProjectBuildConfigurationProperties
        ReferenceCollection = 135
        ReferenceProperties = 136
        Resource = FileProperties
        Resources = FileCollection
        s = ReferenceCollection
        Setting = FileProperties
        Settings = FileCollection
        Solution = SolutionProperties
        SolutionBuildConfigurationName = 143
        SolutionBuildConfigurationNameCollection = 144
        SolutionBuildPlatformName = 145
        SolutionBuildPlatformNameCollection = 146
        SolutionFolder = SolutionFolderProperties
        SolutionFolderCollection = 148
        SolutionFolderProperties = 149
        SolutionProperties = 150
        SpecificControlProperties = 151
        StructConstantProperties = ClassConstantProperties
        StructFieldProperties = ClassFieldProperties
        StructProperties = 154
        [Structure] = StructProperties
        t = ReferenceProperties
        TypeParameter = CodeElementProperties
        u = FileCollection
        ''' <summary>
        ''' UserControl resolves to ParentUserControlProperties, 110, while Form, Designer and y
        ''' resolve to FormProperties, 76.
        ''' </summary>
        UserControl = ParentUserControlProperties
        v = FileProperties
        VisualStudioProperties = 161
        w = ProjectFolderCollection
        WebReference = FileProperties
        WebReferences = FileCollection
        x = ProjectFolderProperties
        y = FormProperties
        z = ControlCollection
    End Enum

    Friend Enum ScrollDirection As Integer
        Horizontal = 0
        Vertical = 1
    End Enum

    Friend Enum SearchDirection As Integer
        ''' <summary>
        ''' a takes Forward's value, 3, and b takes Backward's, 2; 0 and 1 have no name, so an
        ''' unassigned SearchDirection is neither direction.
        ''' </summary>
        a = 3
        b = 2
        Backward = 2
        Forward = 3
    End Enum

    Friend Enum SearchMode As Integer
        Detailed = 0
    End Enum

    Friend Enum SelectBlockPart As Integer
        Closer = 0
        NoOpenerNoCloser = 1
        Opener = 2
        OpenerAndCloser = 3
    End Enum

    Friend Enum SelectionEnd As Integer
        a = 0
        b = 1
    End Enum

    Friend Enum SelectionPart As Integer
        b = 0
    End Enum

    <Flags()>
    Friend Enum SelectionSource As Integer
        Root = 1
        Selection = 2
    End Enum

    Friend Enum SortApplyMode As Integer
        Apply = 0
        ''' <summary>
        ''' Toggle is another name for Apply, 0, so the two cannot be told apart by value.
        ''' </summary>
        Toggle = Apply
    End Enum

    Friend Enum SortDirectionMode As Integer
        ''' <summary>
        ''' [Default] refers forward to Toggle, so both are 2; 0 has no name, so an unassigned
        ''' SortDirectionMode is not [Default].
        ''' </summary>
        [Default] = Toggle
        Keep = 1
        Toggle = 2
    End Enum

    Friend Enum SortMode As Integer
        None = 0
        a = 1
        ''' <summary>
        ''' ByName, ByPosition and ByTabOrder are all 6, BySortKey and ByTabIndex are both 4, and 2,
        ''' 3 and 5 have no name.
        ''' </summary>
        ByName = 6
        ByPosition = 6
        BySortKey = 4
        ByTabIndex = 4
        ByTabOrder = 6
        c = 7
    End Enum

    ''' <summary>
    ''' The pane's mode and the command's level: Files, where the folders' own rows are added, is
    ''' the mode with folders.
    ''' </summary>
    Friend Enum StatisticsLevel As Integer
        Flat = 0
        WithFolders = 1
        Files = WithFolders
    End Enum

    Friend Enum SupportLevel As Integer
        Unknown = 0
        Clr2 = 1
        Clr4 = 2
        Clr45 = 3
    End Enum

    Friend Enum TabIndexMode As Integer
        Exclude = 0
        Include = 1
    End Enum

    Friend Enum TargetCodeKind As Integer
        ''' <summary>
        ''' Normal is 0 and Standard is 4, so the two are separate values and do not compare equal.
        ''' </summary>
        Normal = 0
        Alternate = 1
        ImageIndex = 2
        Selected = 3
        Standard = 4
    End Enum

    Friend Enum TemplateSource As Integer
        [Default] = 0
        ''' <summary>
        ''' b refers forward to CodeTemplate, so both are 2; 1 has no name.
        ''' </summary>
        b = CodeTemplate
        CodeTemplate = 2
    End Enum

    Friend Enum TemplateSource2 As Integer
        Export = 0
        Import = 1
    End Enum

    Friend Enum ThemeChangeKind As Integer
        a = 0
        b = 1
    End Enum

    Friend Enum ThemeMode As Integer
        Automatic = 0
    End Enum

    Friend Enum ToolbarMode As Integer
        Standard = 0
        a = 1
        HideDisabled = 2
        ToolWindow = 3
    End Enum

    Friend Enum ToolWindowKind As Integer
        b = 0
        Dockable = 1
        eWindowPosition_Floating = 2
    End Enum

    Friend Enum TypeFilter As Integer
        AllTypes = 0
        Assembly = 1
        Classes = 2
        CreatableClasses = 3
        Delegates = 4
        Enums = 5
        Interfaces = 6
        ResourceNames = 7
        Structures = 8
        VisualClasses = 9
    End Enum

    Friend Enum TypeFormat As Integer
        b = 0
        FullName = 1
    End Enum

    Friend Enum UndoBehavior As Integer
        Normal = 0
        Discard = 1
    End Enum

    Friend Enum UpdateMode As Integer
        ''' <summary>
        ''' b is 0, so an unassigned UpdateMode equals b and not Immediate.
        ''' </summary>
        b = 0
        Immediate = 1
        ShowErrors = 2
        Transaction = 3
    End Enum

    Friend Enum UpdateMode2 As Integer
        None = 0
        Internal = 1
    End Enum

    Friend Enum VersionFeed As Integer
        CalsaFenVersion = 0
    End Enum

    Friend Enum WindowActivation As Integer
        Show = 0
    End Enum

    Friend Enum WindowKind As Integer
        ' A designer's window is a document window (AssistantUserControlBase tests Designer, WindowWrapper.Kind gives Document).
        Designer = 1
        Document = 1
        ''' <summary>
        ''' 0 has no name, so an unassigned WindowKind matches no member and prints as 0.
        ''' </summary>
        MainWindow = 2
        Other = 3
    End Enum

    Friend Enum YesNoAskMode As Integer
        IncludeAsk = 0
        YesNoAsk = 1
    End Enum

End Namespace
