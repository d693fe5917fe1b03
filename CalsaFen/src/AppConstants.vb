''' <summary>
''' Holds the add-in's shared literals as compile-time constants: product and version text, web
''' addresses, registry paths, IDE and add-in command names, menu IDs, property names, .NET type
''' names, file extensions and text markers. Everything is Friend, so it is visible only inside this
''' assembly, and each Const value is substituted at its use sites when compiled. Many values repeat
''' the same text under different names, such as the three separators that are all a dot or the
''' short and full type-name lists. These are independent literals, so changing one never updates
''' its twins. The module keeps no state and needs no call order, and its two functions only return
''' fixed registry key text.
''' </summary>
Friend Module AppConstants
    'main product info
    Friend Const WebsiteUrl As String = "http://www.calsafen.example"
    ''' <summary>
    ''' Repeats the site address of WebsiteUrl as its own literal with a path added, so moving the
    ''' site means editing each address constant separately.
    ''' </summary>
    Friend Const BlogUrl As String = "http://www.calsafen.example/blog"
    ''' <summary>
    ''' The three social-profile addresses are separate literals, and nothing here builds them from
    ''' CompanyName or ProductName.
    ''' </summary>
    Friend Const FacebookUrl As String = "http://www.facebook.com/CalsaFenSoftware"
    Friend Const TwitterUrl As String = "https://www.twitter.com/CalsaFenSoftware"
    Friend Const LinkedInUrl As String = "http://www.linkedin.com/company/calsafen-software"
    ''' <summary>
    ''' CurrentUser means keys opened under this hive are per user, not machine-wide.
    ''' </summary>
    Friend Const RegistryRoot As Microsoft.Win32.RegistryHive = Microsoft.Win32.RegistryHive.CurrentUser
    Friend Const CompanyName As String = "CalsaFen Software"

    'info about version
    Private Const BuildNumber As String = "102"
    ''' <summary>
    ''' This is the leading part of VersionShort, VersionFull, VersionWithBuild and ProductName, and
    ''' each of those spells the digit out again instead of referring to this constant.
    ''' </summary>
    Friend Const MajorVersion As String = "7"
    ''' <summary>
    ''' ProductName ends with this same text after a space, written out as its own literal.
    ''' </summary>
    Friend Const VersionShort As String = "7.0"
    Friend Const VersionFull As String = "7.0.0.0"
    ''' <summary>
    ''' Its last part matches the private BuildNumber, but it is a separate literal, so raising
    ''' BuildNumber alone leaves this string unchanged. Both must be edited to keep the four-part
    ''' version in step.
    ''' </summary>
    Friend Const VersionWithBuild As String = "7.0.0.102"
    Friend Const CopyrightText As String = "Copyright (c) 2000-2012 CalsaFen Software"
    ''' <summary>
    ''' The purchase, download, history and latest-version addresses all sit under one versioned
    ''' folder of the site, and each one is written out in full.
    ''' </summary>
    Friend Const PurchaseUrl As String = "http://www.calsafen.example/v7/purchase.aspx"
    Friend Const DownloadUrl As String = "http://www.calsafen.example/v7/download.aspx"
    ''' <summary>
    ''' A bare file name with no folder, so the caller decides which directory it is looked up in.
    ''' The major version is written into the name itself.
    ''' </summary>
    Friend Const HelpFileName As String = "CalsaFen7.chm"
    Friend Const VersionHistoryUrl As String = "http://www.calsafen.example/v7/version_history.xml"
    Friend Const LatestVersionUrl As String = "http://www.calsafen.example/v7/latestversion.txt"

    'addin
    Friend Const AddInProgId As String = "TalsaLin"
    ''' <summary>
    ''' GUIDs are held without surrounding braces. Changing a CLSID or ProgID gives the add-in or
    ''' tool window a different COM identity.
    ''' </summary>
    Friend Const AddInClsid As String = "DBC80F22-BABD-48B1-BACE-47EDD8437E45"
    ''' <summary>
    ''' The tool window ProgID is the add-in ProgID followed by a dot and a class name, but it is
    ''' written out in full, so renaming AddInProgId does not carry over to it.
    ''' </summary>
    Friend Const ToolWindowProgId As String = "TalsaLin.ToolWindowControl"
    ''' <summary>
    ''' Differs from AddInClsid, so the tool window control has a COM identity separate from the
    ''' add-in's.
    ''' </summary>
    Friend Const ToolWindowClsid As String = "CE41247C-56E9-478F-8FE2-542CC2F1D7D9"
    ''' <summary>
    ''' Both assembly file names include their .dll extension.
    ''' </summary>
    Friend Const AddInAssemblyName As String = "TalsaLin.dll"
    ''' <summary>
    ''' ResourceNamespace below is this name without its .dll extension, and the two are kept in
    ''' step by hand.
    ''' </summary>
    Friend Const ResourceAssemblyName As String = "TalsaLin.Resources.dll"
    Friend Const ResourceNamespace As String = "TalsaLin.Resources"
    ''' <summary>
    ''' Reads as AddInShortName, a space and VersionShort, but it is one literal, so a version
    ''' change has to be made here as well.
    ''' </summary>
    Friend Const ProductName As String = "CalsaFen 7.0"
    Friend Const ProductCode As String = "CALSAFEN7"
    ''' <summary>
    ''' A .NET culture name in language-region form.
    ''' </summary>
    Friend Const DefaultCulture As String = "en-US"

    'registry
    Friend Const VisualStudioRegistryKey As String = "SOFTWARE\MICROSOFT\VISUALSTUDIO"
    ''' <summary>
    ''' Each versioned key is VisualStudioRegistryKey plus a backslash and a version number, spelled
    ''' out in full. None names a hive, so each is opened relative to a base key. Registry key names
    ''' ignore case, so the upper-case spelling still finds the key.
    ''' </summary>
    Friend Const VisualStudio11RegistryKey As String = "SOFTWARE\MICROSOFT\VISUALSTUDIO\11.0"
    Friend Const VisualStudio10RegistryKey As String = "SOFTWARE\MICROSOFT\VISUALSTUDIO\10.0"
    Friend Const VisualStudio9RegistryKey As String = "SOFTWARE\MICROSOFT\VISUALSTUDIO\9.0"
    ''' <summary>
    ''' The versioned keys run from 11.0 down to 8.0, one constant per version.
    ''' </summary>
    Friend Const VisualStudio8RegistryKey As String = "SOFTWARE\MICROSOFT\VISUALSTUDIO\8.0"

    'assemblies
    Friend Const MscorlibName As String = "MSCORLIB"
    ''' <summary>
    ''' SYSTEM is the bare root namespace, so a prefix test on it would also match every SYSTEM.*
    ''' entry in this list, for example "SYSTEM.XML".
    ''' </summary>
    Friend Const SystemNamespace As String = "SYSTEM"
    Friend Const MicrosoftVisualBasicName As String = "MICROSOFT.VISUALBASIC"
    Friend Const SystemWindowsFormsName As String = "SYSTEM.WINDOWS.FORMS"
    Friend Const SystemDrawingName As String = "SYSTEM.DRAWING"
    Friend Const SystemWebName As String = "SYSTEM.WEB"
    Friend Const SystemXmlName As String = "SYSTEM.XML"
    Friend Const SystemDataName As String = "SYSTEM.DATA"
    Friend Const SystemDesignName As String = "SYSTEM.DESIGN"
    Friend Const StdoleName As String = "STDOLE"
    Friend Const SystemConfigurationInstallName As String = "SYSTEM.CONFIGURATION.INSTALL"
    Friend Const OfficeName As String = "OFFICE"
    Friend Const EnvDteName As String = "ENVDTE"
    Friend Const ExtensibilityName As String = "EXTENSIBILITY"
    ''' <summary>
    ''' The OFFICE.TOOLS names and the OFFICE.INTEROP names all begin with "MICROSOFT.OFFICE.", so a
    ''' prefix test on that text matches every one of them, and only the text after it tells them
    ''' apart.
    ''' </summary>
    Friend Const OfficeWordToolsName As String = "MICROSOFT.OFFICE.TOOLS.WORD"
    Friend Const OfficeExcelToolsName As String = "MICROSOFT.OFFICE.TOOLS.EXCEL"
    Friend Const OfficeInfoPathName As String = "MICROSOFT.OFFICE.INFOPATH"
    Friend Const OfficeInteropExcelName As String = "MICROSOFT.OFFICE.INTEROP.EXCEL"
    Friend Const OfficeInteropWordName As String = "MICROSOFT.OFFICE.INTEROP.WORD"
    Friend Const OfficeInteropOutlookName As String = "MICROSOFT.OFFICE.INTEROP.OUTLOOK"
    Friend Const OfficeInteropVisioName As String = "MICROSOFT.OFFICE.INTEROP.VISIO"
    ''' <summary>
    ''' The last part here is "MSPROJECT", not "PROJECT", and matching has to use it as written.
    ''' </summary>
    Friend Const OfficeInteropProjectName As String = "MICROSOFT.OFFICE.INTEROP.MSPROJECT"
    Friend Const OfficeInteropPowerPointName As String = "MICROSOFT.OFFICE.INTEROP.POWERPOINT"
    Friend Const OfficeInteropInfoPathName As String = "MICROSOFT.OFFICE.INTEROP.INFOPATH"

    Friend Const NoneValue As Integer = 0
    Friend Const NineCode As Integer = 9
    ''' <summary>
    ''' Shares its text with AddInDisplayName and with the final segment of SettingsRegistryPath,
    ''' but each is a separate literal.
    ''' </summary>
    Friend Const AddInName As String = "CalsaFen7"

    ''' <summary>
    ''' Equal to AddInName in text but a separate constant, so the two can diverge if either one is
    ''' edited.
    ''' </summary>
    Friend Const AddInDisplayName As String = "CalsaFen7"
    ''' <summary>
    ''' AddInShortName is the start of ProductName, which repeats it as part of its own literal.
    ''' </summary>
    Friend Const AddInShortName As String = "CalsaFen"
    ''' <summary>
    ''' Plain names with no backslash, so each sits directly under whatever key the caller has
    ''' opened.
    ''' </summary>
    Friend Const PersonalOptionsKey As String = "PersonalOptions"
    Friend Const TeamOptionsKey As String = "TeamOptions"

    ''' <summary>
    ''' This path holds no hive and no leading backslash, so it has to be opened relative to a base
    ''' key.
    ''' </summary>
    Friend Const SettingsRegistryPath As String = "Software\CalsaFen Software\CalsaFen7"
    ''' <summary>
    ''' Like the option keys above, these names contain no backslash and are looked up directly
    ''' beneath the key the caller has opened.
    ''' </summary>
    Friend Const ResetCommandsKey As String = "ResetCommands"
    Friend Const DoNotShowFirstTimeKey As String = "DoNotShowOptionsWindowFirstTime"
    Friend Const IdeRestartRequiredKey As String = "IdeRestartRequired"
    Friend Const ReplacePanelVisibleKey As String = "ReplacePanelVisible"

    ''' <summary>
    ''' A comma, the same text as CommaText. Splitting a stored list on it gives back its items, so
    ''' an item that itself holds a comma would be split in two.
    ''' </summary>
    Friend Const ListSeparator As String = ","
    ''' <summary>
    ''' A Char, marked by the c suffix, rather than a String, so it fits the String.Split and
    ''' IndexOf overloads that take a single character. The same backslash separates the segments of
    ''' SettingsRegistryPath and ClsidRegistryPath.
    ''' </summary>
    Friend Const PathSeparatorChar As Char = "\"c

    'names of commands
    Friend Const CheckOutForEditCommand As String = "File.CheckOutforEdit"
    ''' <summary>
    ''' Unlike their neighbours, these two names carry no Category. prefix, so code that splits a
    ''' command name at the dot finds no category in them.
    ''' </summary>
    Friend Const CheckoutDynamicSilentCommand As String = "CheckoutDynamicSilent"
    Friend Const CheckinDynamicSilentCommand As String = "CheckinDynamicSilent"
    ''' <summary>
    ''' This is the IDE's own command. OptionsCommand further down is the add-in's single-word
    ''' command with a similar name.
    ''' </summary>
    Friend Const ToolsOptionsCommand As String = "Tools.Options"
    ''' <summary>
    ''' The lower-case "and" is part of the command name, as it is in File.CloseandReturn above.
    ''' </summary>
    Friend Const ToolsImportExportCommand As String = "Tools.ImportandExportSettings"
    Friend Const FileCheckOutSilentCommand As String = "File.CheckOutSilent"
    Friend Const FileCheckInCommand As String = "File.CheckIn"
    Friend Const FileCheckInSilentCommand As String = "File.CheckInSilent"
    Friend Const FileUndoCheckoutCommand As String = "File.UndoCheckout"
    Friend Const FileSaveAllCommand As String = "File.SaveAll"
    Friend Const FileExitCommand As String = "File.Exit"
    Friend Const FileCloseAndReturnCommand As String = "File.CloseandReturn"

    Friend Const EditUndoCommand As String = "Edit.Undo"
    Friend Const EditCutCommand As String = "Edit.Cut"
    Friend Const EditCopyCommand As String = "Edit.Copy"
    Friend Const EditPasteCommand As String = "Edit.Paste"
    Friend Const ViewPropertyPagesCommand As String = "View.PropertyPages"
    Friend Const BuildSolutionCommand As String = "Build.BuildSolution"
    Friend Const BuildConfigurationManagerCommand As String = "Build.ConfigurationManager"
    Friend Const ToolsCustomizeKeyboardCommand As String = "Tools.CustomizeKeyboard"
    ''' <summary>
    ''' This IDE command has its own name. CloseAllWindowsCommand further down names the add-in's
    ''' separate command.
    ''' </summary>
    Friend Const WindowCloseAllDocumentsCommand As String = "Window.CloseAllDocuments"

    ''' <summary>
    ''' VB string literals do not process escapes, so this is the two characters backslash and n,
    ''' not a line break. Code that needs a real newline must replace this text, not compare against
    ''' it.
    ''' </summary>
    Friend Const NewLineEscape As String = "\n"
    ''' <summary>
    ''' An optional CR followed by LF, so both CRLF and bare LF line ends match. A lone CR does not
    ''' match.
    ''' </summary>
    Friend Const NewLineRegexPattern As String = "\r?\n"
    ''' <summary>
    ''' The parentheses are part of the text, so it cannot equal an ordinary identifier, which may
    ''' not contain them.
    ''' </summary>
    Friend Const DefaultLabel As String = "(default)"

    ''' <summary>
    ''' The single-keyword modifier texts are lower case in C# spelling. Only the two combined
    ''' entries below name the VB.NET keyword as well.
    ''' </summary>
    Friend Const PrivateModifierText As String = "private"
    Friend Const PublicModifierText As String = "public"
    Friend Const ProtectedModifierText As String = "protected"
    ''' <summary>
    ''' One display string covers both the C# and VB.NET keywords for the same access level.
    ''' </summary>
    Friend Const InternalModifierText As String = "internal (C#), Friend (VB.NET)"
    ''' <summary>
    ''' Built the same way as InternalModifierText, pairing the C# and VB.NET spellings in one
    ''' display string.
    ''' </summary>
    Friend Const ProtectedInternalModifierText As String = "protected internal (C#), Protected Friend (VB.NET)"

    Friend Const ElementKindNine As Integer = 9
    Friend Const InterfaceKindCode As Integer = 11157
    Friend Const ModuleKindCode As Integer = 11155
    Friend Const EnumKindCode As Integer = 11043
    Friend Const StructKindCode As Integer = 21009

    'separator
    Friend Const MemberSeparator As String = "."
    Friend Const NamespaceSeparator As String = "."
    Friend Const TypeSeparator As String = "."
    ''' <summary>
    ''' Reflection names nested types with "+", as in "Outer+Inner", while source code uses ".".
    ''' That is why this separator differs from TypeSeparator.
    ''' </summary>
    Friend Const NestedTypeSeparator As String = "+"
    ''' <summary>
    ''' Two characters long, so code stepping past it must advance by two, not one.
    ''' </summary>
    Friend Const DoubleColonSeparator As String = "::"

    Friend Const MinusOneValue As Integer = -1
    Friend Const TenValue As Integer = 10

    Friend Const ZeroValue As Integer = 0
    Friend Const OneValue As Integer = 1

    ''' <summary>
    ''' Each constant is a bit set built with Or. Most are Option2 Or Option4. J and K drop Option4,
    ''' N adds Option128, and S is Option1 alone. Each is independent, so editing one letter leaves
    ''' the others unchanged.
    ''' </summary>
    Friend Const PresetFlagsA As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsB As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsC As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsD As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsE As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsF As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsG As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsH As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsI As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsJ As ExecutionFlags = ExecutionFlags.Option2
    Friend Const PresetFlagsK As ExecutionFlags = ExecutionFlags.Option2
    Friend Const PresetFlagsL As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsM As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsN As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4 Or ExecutionFlags.Option128
    Friend Const PresetFlagsO As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsP As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsQ As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsR As ExecutionFlags = ExecutionFlags.Option2 Or ExecutionFlags.Option4
    Friend Const PresetFlagsS As ExecutionFlags = ExecutionFlags.Option1

    ''' <summary>
    ''' Each extension includes its leading dot, the same form Path.GetExtension returns.
    ''' Comparisons without the dot will not match.
    ''' </summary>
    Friend Const VbFileExtension As String = ".vb"
    ''' <summary>
    ''' C++ has three extensions here, .h and .hpp alongside .cpp, so a test for C++ files has to
    ''' check all three.
    ''' </summary>
    Friend Const CsFileExtension As String = ".cs"
    Friend Const JslFileExtension As String = ".jsl"
    Friend Const HeaderFileExtension As String = ".h"
    Friend Const CppFileExtension As String = ".cpp"
    Friend Const HppFileExtension As String = ".hpp"

    Friend Const SqlFileExtension As String = ".sql"
    Friend Const IbmDbTableExtension As String = ".ibmdbtbl"
    Friend Const IbmDbIndexExtension As String = ".ibmdbind"
    Friend Const IbmDbTriggerExtension As String = ".ibmdbtr"
    Friend Const IbmDbViewExtension As String = ".ibmdbvw"
    Friend Const IbmDbSpExtension As String = ".ibmdbsp"
    Friend Const IbmDbUdfExtension As String = ".ibmdbudf"
    ''' <summary>
    ''' Every extension above in this group starts with this text, so a StartsWith test on ".ibmdb"
    ''' matches all seven. Only an exact comparison tells them apart.
    ''' </summary>
    Friend Const IbmDbExtension As String = ".ibmdb"

    ''' <summary>
    ''' ".htm" is the first four characters of ".html", so a prefix test on HtmExtension also
    ''' accepts ".html", while an equality test does not.
    ''' </summary>
    Friend Const HtmExtension As String = ".htm"
    Friend Const HtmlExtension As String = ".html"
    Friend Const CssExtension As String = ".css"
    Friend Const XmlExtension As String = ".xml"
    Friend Const XamlExtension As String = ".xaml"
    ''' <summary>
    ''' ".xaml" and ".xoml" differ by a single letter, so each needs its own comparison.
    ''' </summary>
    Friend Const XomlExtension As String = ".xoml"
    ''' <summary>
    ''' ".js" is the start of ".jsl" above, so ".jsl".StartsWith(".js") is True. Only equality keeps
    ''' the two file kinds apart.
    ''' </summary>
    Friend Const JsExtension As String = ".js"
    Friend Const VbsExtension As String = ".vbs"
    Friend Const TxtExtension As String = ".txt"

    Friend Const VdProjExtension As String = ".vdproj"

    ''' <summary>
    ''' CheckOnlyThisItemId, CheckAllId and UncheckAllId hold the same text as the literals that
    ''' CheckedListViewHandler registers and matches on. Change both places together.
    ''' </summary>
    Friend Const NewFolderButtonId As String = "ID_BUTTON_NEW_FOLDER"
    ''' <summary>
    ''' All button and menu IDs are upper case, start with "ID_" and use underscores between words.
    ''' </summary>
    Friend Const NewItemButtonId As String = "ID_BUTTON_NEW_ITEM"
    Friend Const EditItemButtonId As String = "ID_BUTTON_EDIT_ITEM"
    Friend Const DeleteItemButtonId As String = "ID_BUTTON_DELETE_ITEM"
    Friend Const CheckOnlyThisItemId As String = "ID_CHECK_ONLY_THIS_ITEM"
    Friend Const CheckAllId As String = "ID_CHECK_ALL"
    Friend Const UncheckAllId As String = "ID_UNCHECK_ALL"
    ''' <summary>
    ''' ExpandId is a prefix of ExpandWithSubnodesId, so a prefix or Contains test for it would
    ''' match both. Exact comparison keeps them apart.
    ''' </summary>
    Friend Const ExpandId As String = "ID_EXPAND"
    Friend Const ExpandWithSubnodesId As String = "ID_EXPAND_WITH_SUBNODES"
    Friend Const CollapseId As String = "ID_COLLAPSE"
    Friend Const ExpandAllNodesId As String = "ID_EXPAND_ALL_NODES"
    Friend Const CollapseAllNodesId As String = "ID_COLLAPSE_ALL_NODES"

    'canonical types

    Friend Const Int16TypeName As String = "Int16"
    ''' <summary>
    ''' The short names are .NET framework type names, not language keywords, so Int32 appears here
    ''' where VB writes Integer and C# writes int.
    ''' </summary>
    Friend Const Int32TypeName As String = "Int32"
    Friend Const Int64TypeName As String = "Int64"
    ''' <summary>
    ''' StringTypeKeyword further down holds the same text as a separate constant.
    ''' </summary>
    Friend Const StringTypeName As String = "String"
    Friend Const CharTypeName As String = "Char"
    Friend Const DateTimeTypeName As String = "DateTime"
    Friend Const BooleanTypeName As String = "Boolean"
    Friend Const SingleTypeName As String = "Single"
    Friend Const DoubleTypeName As String = "Double"
    Friend Const DecimalTypeName As String = "Decimal"
    Friend Const ByteTypeName As String = "Byte"
    Friend Const UInt16TypeName As String = "UInt16"
    Friend Const UInt32TypeName As String = "UInt32"
    Friend Const UInt64TypeName As String = "UInt64"
    Friend Const SByteTypeName As String = "SByte"
    Friend Const ObjectTypeName As String = "Object"

    ''' <summary>
    ''' The trailing dot is part of the prefix, so SystemPrefix &amp; Int32TypeName gives
    ''' "System.Int32", the same text as SystemInt32TypeName.
    ''' </summary>
    Friend Const SystemPrefix As String = "System."
    Friend Const SystemInt16TypeName As String = "System.Int16"
    ''' <summary>
    ''' Each entry equals SystemPrefix joined to the matching short name above, written out in full,
    ''' so adding a type means adding it to both lists.
    ''' </summary>
    Friend Const SystemInt32TypeName As String = "System.Int32"
    Friend Const SystemInt64TypeName As String = "System.Int64"
    Friend Const SystemStringTypeName As String = "System.String"
    Friend Const SystemCharTypeName As String = "System.Char"
    Friend Const SystemDateTimeTypeName As String = "System.DateTime"
    Friend Const SystemBooleanTypeName As String = "System.Boolean"
    Friend Const SystemSingleTypeName As String = "System.Single"
    Friend Const SystemDoubleTypeName As String = "System.Double"
    Friend Const SystemDecimalTypeName As String = "System.Decimal"
    Friend Const SystemByteTypeName As String = "System.Byte"
    Friend Const SystemUInt16TypeName As String = "System.UInt16"
    Friend Const SystemUInt32TypeName As String = "System.UInt32"
    Friend Const SystemUInt64TypeName As String = "System.UInt64"
    Friend Const SystemSByteTypeName As String = "System.SByte"
    Friend Const SystemObjectTypeName As String = "System.Object"

    ''' <summary>
    ''' These share -1 with String.IndexOf's not-found result. Code that tests one of them against
    ''' another still holds because the values are equal.
    ''' </summary>
    Friend Const NoneIndex As Integer = -1
    Friend Const NotFoundIndex As Integer = -1
    Friend Const ZeroIndex As Integer = 0
    Friend Const InvalidIndex As Integer = -1
    Friend Const MaxBufferSize As Integer = 64000

    ''' <summary>
    ''' The trailing space ends the RTF control word and is not printed. Without it, text that
    ''' follows such as "Hello" would be read as part of the control word "\bHello".
    ''' </summary>
    Friend Const BoldRtfControl As String = "\b "
    ''' <summary>
    ''' \b0 turns bold off. Keep the trailing space for the same reason as BoldRtfControl.
    ''' </summary>
    Friend Const NotBoldRtfControl As String = "\b0 "

    ''' <summary>
    ''' Holds -1, like NoneIndex, NotFoundIndex and InvalidIndex, so a stored -1 alone does not show
    ''' which of these meanings was meant.
    ''' </summary>
    Friend Const UnsetValue As Integer = -1

    ''' <summary>
    ''' A consecutive run from 101 to 152, 52 values one apart.
    ''' </summary>
    Friend Const CommandId101 As Integer = 101
    Friend Const CommandId102 As Integer = 102
    Friend Const CommandId103 As Integer = 103
    Friend Const CommandId104 As Integer = 104
    Friend Const CommandId105 As Integer = 105
    Friend Const CommandId106 As Integer = 106
    Friend Const CommandId107 As Integer = 107
    Friend Const CommandId108 As Integer = 108
    Friend Const CommandId109 As Integer = 109
    Friend Const CommandId110 As Integer = 110
    Friend Const CommandId111 As Integer = 111
    Friend Const CommandId112 As Integer = 112
    Friend Const CommandId113 As Integer = 113
    Friend Const CommandId114 As Integer = 114
    Friend Const CommandId115 As Integer = 115
    Friend Const CommandId116 As Integer = 116
    Friend Const CommandId117 As Integer = 117
    Friend Const CommandId118 As Integer = 118
    Friend Const CommandId119 As Integer = 119
    Friend Const CommandId120 As Integer = 120
    Friend Const CommandId121 As Integer = 121
    Friend Const CommandId122 As Integer = 122
    Friend Const CommandId123 As Integer = 123
    Friend Const CommandId124 As Integer = 124
    Friend Const CommandId125 As Integer = 125
    Friend Const CommandId126 As Integer = 126
    Friend Const CommandId127 As Integer = 127
    Friend Const CommandId128 As Integer = 128
    Friend Const CommandId129 As Integer = 129
    Friend Const CommandId130 As Integer = 130
    Friend Const CommandId131 As Integer = 131
    Friend Const CommandId132 As Integer = 132
    Friend Const CommandId133 As Integer = 133
    Friend Const CommandId134 As Integer = 134
    Friend Const CommandId135 As Integer = 135
    Friend Const CommandId136 As Integer = 136
    Friend Const CommandId137 As Integer = 137
    Friend Const CommandId138 As Integer = 138
    Friend Const CommandId139 As Integer = 139
    Friend Const CommandId140 As Integer = 140
    Friend Const CommandId141 As Integer = 141
    Friend Const CommandId142 As Integer = 142
    Friend Const CommandId143 As Integer = 143
    Friend Const CommandId144 As Integer = 144
    Friend Const CommandId145 As Integer = 145
    Friend Const CommandId146 As Integer = 146
    Friend Const CommandId147 As Integer = 147
    Friend Const CommandId148 As Integer = 148
    Friend Const CommandId149 As Integer = 149
    Friend Const CommandId150 As Integer = 150
    Friend Const CommandId151 As Integer = 151
    Friend Const CommandId152 As Integer = 152

    ''' <summary>
    ''' Option names are single PascalCase words with no spaces or dots.
    ''' </summary>
    Friend Const SmartDesignModeOption As String = "SmartDesignMode"
    Friend Const TabIndexAssistantOption As String = "TabIndexAssistant"
    Friend Const CopyControlsWithCodeOption As String = "CopyControlsWithCode"
    Friend Const PasteControlsWithCodeOption As String = "PasteControlsWithCode"
    Friend Const ControlNameAssistantOption As String = "ControlNameAssistant"
    Friend Const ControlExplorerOption As String = "ControlExplorer"
    Friend Const ApplyDefaultPropertiesOption As String = "ApplyDefaultProperties"
    ''' <summary>
    ''' Named as a command but grouped with the option names, and its value is a single word like
    ''' theirs.
    ''' </summary>
    Friend Const SaveAndCloseActiveWindowCommand As String = "SaveAndCloseActiveWindow"

    ''' <summary>
    ''' The add-in's own command names are single words, unlike the dotted IDE names near the top of
    ''' the module.
    ''' </summary>
    Friend Const FindTextCommand As String = "FindText"
    Friend Const MethodCallersCommand As String = "MethodCallers"
    ''' <summary>
    ''' Differs from MethodCallersCommand only by the trailing "Test", so a prefix test on the
    ''' shorter name matches both.
    ''' </summary>
    Friend Const MethodCallersTestCommand As String = "MethodCallersTest"
    Friend Const StatisticsCommand As String = "Statistics"
    Friend Const OpenBuildOutputFolderCommand As String = "OpenBuildOutputFolder"
    Friend Const OpenFolderOnDiskCommand As String = "OpenFolderOnDisk"
    Friend Const CopySelectedFilesToFolderCommand As String = "CopySelectedFilesToFolder"
    ''' <summary>
    ''' The constant's name drops "FromDisk" but the value keeps it, and matching goes by the value.
    ''' </summary>
    Friend Const ReloadActiveDocumentCommand As String = "ReloadActiveDocumentFromDisk"

    ''' <summary>
    ''' Each direction has an unnumbered command plus slots 1 to 9, ten names in all.
    ''' </summary>
    Friend Const CopyToPrivateClipboardCommand As String = "CopyToPrivateClipboard"
    ''' <summary>
    ''' Each numbered slot appends one digit to the base name. For example, "CopyToPrivateClipboard"
    ''' &amp; 3 gives "CopyToPrivateClipboard3", the value of CopyToPrivateClipboard3Command.
    ''' Because the base name is a prefix of every slot name, only exact comparison separates them.
    ''' </summary>
    Friend Const CopyToPrivateClipboard1Command As String = "CopyToPrivateClipboard1"
    Friend Const CopyToPrivateClipboard2Command As String = "CopyToPrivateClipboard2"
    Friend Const CopyToPrivateClipboard3Command As String = "CopyToPrivateClipboard3"
    Friend Const CopyToPrivateClipboard4Command As String = "CopyToPrivateClipboard4"
    Friend Const CopyToPrivateClipboard5Command As String = "CopyToPrivateClipboard5"
    Friend Const CopyToPrivateClipboard6Command As String = "CopyToPrivateClipboard6"
    Friend Const CopyToPrivateClipboard7Command As String = "CopyToPrivateClipboard7"
    Friend Const CopyToPrivateClipboard8Command As String = "CopyToPrivateClipboard8"
    Friend Const CopyToPrivateClipboard9Command As String = "CopyToPrivateClipboard9"
    ''' <summary>
    ''' The paste commands mirror the copy commands slot for slot, so slot n of one list pairs with
    ''' slot n of the other.
    ''' </summary>
    Friend Const PasteFromPrivateClipboardCommand As String = "PasteFromPrivateClipboard"
    Friend Const PasteFromPrivateClipboard1Command As String = "PasteFromPrivateClipboard1"
    Friend Const PasteFromPrivateClipboard2Command As String = "PasteFromPrivateClipboard2"
    Friend Const PasteFromPrivateClipboard3Command As String = "PasteFromPrivateClipboard3"
    Friend Const PasteFromPrivateClipboard4Command As String = "PasteFromPrivateClipboard4"
    Friend Const PasteFromPrivateClipboard5Command As String = "PasteFromPrivateClipboard5"
    Friend Const PasteFromPrivateClipboard6Command As String = "PasteFromPrivateClipboard6"
    Friend Const PasteFromPrivateClipboard7Command As String = "PasteFromPrivateClipboard7"
    Friend Const PasteFromPrivateClipboard8Command As String = "PasteFromPrivateClipboard8"
    Friend Const PasteFromPrivateClipboard9Command As String = "PasteFromPrivateClipboard9"
    ''' <summary>
    ''' Differs from InsertCodeElementHeadersCommand only by the trailing "s", so these two must be
    ''' compared whole.
    ''' </summary>
    Friend Const InsertCodeElementHeaderCommand As String = "InsertCodeElementHeader"
    Friend Const InsertExceptionHandlerCommand As String = "InsertExceptionHandler"
    Friend Const ReviewQualityCommand As String = "ReviewQuality"
    Friend Const SplitLinesCommand As String = "SplitLines"
    Friend Const CombineLinesCommand As String = "CombineLines"
    Friend Const AddCurrentSolutionToFavoritesCommand As String = "AddCurrentSolutionToFavorites"
    Friend Const FavoriteSolutionsCommand As String = "FavoriteSolutions"
    Friend Const DatabaseConnectionStringAssistantCommand As String = "DatabaseConnectionStringAssistant"
    Friend Const AddCurrentCodeElementToFavoritesCommand As String = "AddCurrentCodeElementToFavorites"
    Friend Const FavoriteCodeElementsCommand As String = "FavoriteCodeElements"
    Friend Const CollapseSolutionProjectsCommand As String = "CollapseSolutionProjects"
    ''' <summary>
    ''' The value writes HTML in capitals while the constant name writes Html, so code matching on
    ''' the text must keep the capitals.
    ''' </summary>
    Friend Const HtmlDocumentationGenerationCommand As String = "HTMLDocumentationGeneration"
    ''' <summary>
    ''' The value reads "XMLGenerationDocumentation", a different word order from the constant's
    ''' name. Anything matching on it must use the value as written.
    ''' </summary>
    Friend Const XmlDocumentationGenerationCommand As String = "XMLGenerationDocumentation"
    ''' <summary>
    ''' CloseAllWindows is a prefix of CloseAllWindowsButActiveOne, so an exact comparison is needed
    ''' to tell them apart.
    ''' </summary>
    Friend Const CloseAllWindowsCommand As String = "CloseAllWindows"
    Friend Const CloseAllWindowsButActiveOneCommand As String = "CloseAllWindowsButActiveOne"
    Friend Const CloseAllDesignerWindowsCommand As String = "CloseAllDesignerWindows"
    Friend Const CloseAllCodeWindowsCommand As String = "CloseAllCodeWindows"
    Friend Const MessageBoxAssistantCommand As String = "MessageBoxAssistant"
    Friend Const ConvertFieldToPropertyCommand As String = "ConvertFieldToProperty"
    Friend Const NewMethodAssistantCommand As String = "NewMethodAssistant"
    Friend Const CodeLibraryCommand As String = "CodeLibrary"
    Friend Const InsertCodeElementHeadersCommand As String = "InsertCodeElementHeaders"

    Friend Const ExpandKeywordCommand As String = "ExpandKeyword"
    Friend Const SwitchAssignmentCommand As String = "SwitchAssignment"
    Friend Const SortCodeElementsCommand As String = "SortCodeElements"
    Friend Const SortSelectedLinesCommand As String = "SortSelectedLines"
    Friend Const GoToBeginningOfMethodCommand As String = "GoToBeginningOfMethod"
    Friend Const GoToEndOfMethodCommand As String = "GoToEndOfMethod"
    Friend Const GoToBeginningOfClassCommand As String = "GoToBeginningOfClass"
    Friend Const GoToEndOfClassCommand As String = "GoToEndOfClass"
    Friend Const AddLineNumbersCommand As String = "AddLineNumbers"
    Friend Const RemoveLineNumbersCommand As String = "RemoveLineNumbers"
    Friend Const SwitchOrSelectCaseAssistantCommand As String = "SwitchOrSelectCaseAssistant"
    ''' <summary>
    ''' Another Test variant whose value starts with the full text of the command above it.
    ''' </summary>
    Friend Const SwitchOrSelectCaseAssistantTestCommand As String = "SwitchOrSelectCaseAssistantTest"

    Friend Const ViewTextFindResultsCommand As String = "ViewTextFindResults"
    Friend Const ViewMethodCallersResultsCommand As String = "ViewMethodCallersResults"
    Friend Const ViewQualityReviewResultsCommand As String = "ViewQualityReviewResults"
    Friend Const ViewStatisticsResultsCommand As String = "ViewStatisticsResults"
    ''' <summary>
    ''' A bare word, unlike the IDE's dotted Tools.Options command near the top of the module.
    ''' </summary>
    Friend Const OptionsCommand As String = "Options"
    Friend Const NextResultCommand As String = "NextResult"
    Friend Const PreviousResultCommand As String = "PreviousResult"
    Friend Const HelpCommand As String = "Help"
    Friend Const CheckForUpdatesCommand As String = "CheckForUpdates"
    Friend Const AboutCommand As String = "About"

    ''' <summary>
    ''' UnitTestingCommand and UnitTestingFileName share their base text, and the file name adds a
    ''' .txt extension.
    ''' </summary>
    Friend Const UnitTestingCommand As String = "UnitTesting"

    ''' <summary>
    ''' A file name with no folder. A relative name like this is resolved against the process's
    ''' current directory unless a caller joins it to a folder first.
    ''' </summary>
    Friend Const UnitTestingFileName As String = "UnitTesting.txt"

    ''' <summary>
    ''' Property names are spelled in PascalCase exactly as on the types they name, because a lookup
    ''' by name, such as reflection's GetProperty, needs that spelling unless it ignores case.
    ''' </summary>
    Friend Const ControlsKey As String = "Controls"
    Friend Const AnchorProperty As String = "Anchor"
    Friend Const DockProperty As String = "Dock"
    Friend Const TabStopProperty As String = "TabStop"
    Friend Const VisibleProperty As String = "Visible"
    Friend Const TextProperty As String = "Text"
    Friend Const TagProperty As String = "Tag"
    Friend Const NameProperty As String = "Name"
    Friend Const TabIndexProperty As String = "TabIndex"
    Friend Const LocationProperty As String = "Location"
    Friend Const LockedProperty As String = "Locked"
    Friend Const LanguageProperty As String = "Language"
    Friend Const LocalizableProperty As String = "Localizable"
    Friend Const RightToLeftProperty As String = "RightToLeft"
    Friend Const ModifiersProperty As String = "Modifiers"
    Friend Const GenerateMemberProperty As String = "GenerateMember"

    ''' <summary>
    ''' Written "ID" in capitals, as are the endings of HelpContextID and WhatsThisHelpID below,
    ''' unlike the Id spelling used in the constant names.
    ''' </summary>
    Friend Const IdProperty As String = "ID"
    Friend Const HeightProperty As String = "Height"
    Friend Const WidthProperty As String = "Width"
    ''' <summary>
    ''' Top and Left match TopKey and LeftKey further down, but each pair is two separate constants.
    ''' </summary>
    Friend Const TopProperty As String = "Top"
    Friend Const LeftProperty As String = "Left"
    Friend Const IndexProperty As String = "Index"
    Friend Const CausesValidationProperty As String = "CausesValidation"
    Friend Const DragModeProperty As String = "DragMode"
    Friend Const HelpContextIdProperty As String = "HelpContextID"
    Friend Const ToolTipTextProperty As String = "ToolTipText"
    Friend Const WhatsThisHelpIdProperty As String = "WhatsThisHelpID"
    Friend Const AlignProperty As String = "Align"
    Friend Const CancelProperty As String = "Cancel"
    Friend Const ContainerProperty As String = "Container"
    Friend Const DataChangedProperty As String = "DataChanged"
    Friend Const DataFieldProperty As String = "DataField"
    Friend Const DataFormatProperty As String = "DataFormat"
    Friend Const DataMemberProperty As String = "DataMember"
    Friend Const DataSourceProperty As String = "DataSource"
    Friend Const DefaultProperty As String = "Default"
    Friend Const DragIconProperty As String = "DragIcon"
    Friend Const EnabledProperty As String = "Enabled"
    Friend Const ParentProperty As String = "Parent"

    Friend Const SizeProperty As String = "Size"
    ''' <summary>
    ''' A dotted path into a nested property: Width of the Size value.
    ''' </summary>
    Friend Const SizeWidthPath As String = "Size.Width"
    ''' <summary>
    ''' Splitting this path at the dot gives "Size" and then "Height". The first part equals
    ''' SizeProperty and the second equals HeightProperty.
    ''' </summary>
    Friend Const SizeHeightPath As String = "Size.Height"
    ''' <summary>
    ''' The property whose value type is listed further down as FlatButtonAppearanceTypeName.
    ''' </summary>
    Friend Const FlatAppearanceProperty As String = "FlatAppearance"
    Friend Const FontNameProperty As String = "FontName"
    Friend Const DataBindingsProperty As String = "DataBindings"
    Friend Const HeaderTextProperty As String = "HeaderText"

    ''' <summary>
    ''' These keys repeat the text of the matching *Property constants, such as HeightKey and
    ''' HeightProperty. They are still separate constants, so editing one does not change the other.
    ''' </summary>
    Friend Const HeightKey As String = "Height"
    Friend Const WidthKey As String = "Width"
    ''' <summary>
    ''' X and Y are the coordinate names of a point, as Width and Height are of a size.
    ''' </summary>
    Friend Const XKey As String = "X"
    Friend Const YKey As String = "Y"

    Friend Const BorderSizeProperty As String = "BorderSize"
    Friend Const TopKey As String = "Top"
    ''' <summary>
    ''' Bottom and Right have no *Key twin while Top and Left do, so the four sides are not named
    ''' the same way.
    ''' </summary>
    Friend Const BottomProperty As String = "Bottom"
    Friend Const LeftKey As String = "Left"
    Friend Const RightProperty As String = "Right"
    Friend Const SizeKey As String = "Size"

    Friend Const NameKey As String = "Name"
    Friend Const BoldProperty As String = "Bold"

    ''' <summary>
    ''' These name project properties rather than control properties, and each must keep its exact
    ''' spelling to match by name.
    ''' </summary>
    Friend Const RootNamespaceProperty As String = "RootNamespace"

    Friend Const ProjectTypeProperty As String = "ProjectType"
    Friend Const OutputFileNameProperty As String = "OutputFileName"
    Friend Const AssemblyNameProperty As String = "AssemblyName"
    Friend Const OutputPathProperty As String = "OutputPath"
    Friend Const TargetFrameworkProperty As String = "TargetFramework"

    Friend Const FullPathProperty As String = "FullPath"
    Friend Const SubTypeProperty As String = "SubType"
    Friend Const IsLinkProperty As String = "IsLink"

    Friend Const FileTypeProperty As String = "FileType"

    Friend Const DefineDebugProperty As String = "DefineDebug"
    Friend Const DefineConstantsProperty As String = "DefineConstants"

    Friend Const LocalizableKey As String = "Localizable"
    Friend Const LanguageKey As String = "Language"
    Friend Const LockedKey As String = "Locked"
    ''' <summary>
    ''' Same text as NameKey, but a separate constant.
    ''' </summary>
    Friend Const NameKey2 As String = "Name"
    ''' <summary>
    ''' Count and Properties are plain names, not dotted paths like SizeWidthPath above.
    ''' </summary>
    Friend Const CountKey As String = "Count"
    Friend Const PropertiesKey As String = "Properties"

    ''' <summary>
    ''' File Name holds a space, which no identifier can, so it is display text rather than a
    ''' property name.
    ''' </summary>
    Friend Const FileNameLabel As String = "File Name"
    Friend Const FolderLabel As String = "Folder"

    Friend Const DocCommentProperty As String = "DocComment"
    Friend Const CommentProperty As String = "Comment"

    ''' <summary>
    ''' Full type names carry their namespace, so they compare against a type's full name, not its
    ''' short Name.
    ''' </summary>
    Friend Const UserControlTypeName As String = "System.Windows.Forms.UserControl"
    Friend Const ImageListTypeName As String = "System.Windows.Forms.ImageList"
    Friend Const PictureBoxTypeName As String = "System.Windows.Forms.PictureBox"
    Friend Const ButtonTypeName As String = "System.Windows.Forms.Button"
    ''' <summary>
    ''' An interface in a list of classes, so a type matches it by implementing it rather than by
    ''' deriving from it.
    ''' </summary>
    Friend Const ButtonControlInterfaceName As String = "System.Windows.Forms.IButtonControl"
    Friend Const PerformanceCounterTypeName As String = "System.Diagnostics.PerformanceCounter"
    Friend Const EventLogTypeName As String = "System.Diagnostics.EventLog"
    ''' <summary>
    ''' These repeat the System*TypeName values above as independent literals. Keep them equal if
    ''' either set changes.
    ''' </summary>
    Friend Const ObjectFullTypeName As String = "System.Object"
    Friend Const StringFullTypeName As String = "System.String"
    Friend Const ByteFullTypeName As String = "System.Byte"
    Friend Const SByteFullTypeName As String = "System.SByte"
    Friend Const Int16FullTypeName As String = "System.Int16"
    Friend Const UInt16FullTypeName As String = "System.UInt16"
    Friend Const Int32FullTypeName As String = "System.Int32"
    Friend Const UInt32FullTypeName As String = "System.UInt32"
    Friend Const Int64FullTypeName As String = "System.Int64"
    Friend Const UInt64FullTypeName As String = "System.UInt64"
    Friend Const BooleanFullTypeName As String = "System.Boolean"
    Friend Const DateTimeFullTypeName As String = "System.DateTime"
    Friend Const DoubleFullTypeName As String = "System.Double"
    Friend Const SingleFullTypeName As String = "System.Single"
    Friend Const DecimalFullTypeName As String = "System.Decimal"
    ''' <summary>
    ''' This is the non-generic interface. The generic one has a different full name,
    ''' System.Collections.Generic.IEnumerable`1, so it does not equal this text.
    ''' </summary>
    Friend Const EnumerableTypeName As String = "System.Collections.IEnumerable"
    ''' <summary>
    ''' System.Enum is the base type of each enum, so an enum's own full name does not equal it.
    ''' Only its base type does.
    ''' </summary>
    Friend Const EnumTypeName As String = "System.Enum"
    ''' <summary>
    ''' Color, Font, Size, Point and Image sit under System.Drawing while Padding, Form and Control
    ''' sit under System.Windows.Forms, so each name carries its own namespace.
    ''' </summary>
    Friend Const ColorTypeName As String = "System.Drawing.Color"
    Friend Const FontTypeName As String = "System.Drawing.Font"
    Friend Const PaddingTypeName As String = "System.Windows.Forms.Padding"
    Friend Const SizeTypeName As String = "System.Drawing.Size"
    Friend Const PointTypeName As String = "System.Drawing.Point"
    Friend Const FlatButtonAppearanceTypeName As String = "System.Windows.Forms.FlatButtonAppearance"
    Friend Const ImageTypeName As String = "System.Drawing.Image"
    Friend Const FormTypeName As String = "System.Windows.Forms.Form"
    Friend Const ControlTypeName As String = "System.Windows.Forms.Control"
    ''' <summary>
    ''' Same text as StringTypeName and as the last part of SystemStringTypeName.
    ''' </summary>
    Friend Const StringTypeKeyword As String = "String"
    ''' <summary>
    ''' Same text as FontNameProperty, kept as a separate constant.
    ''' </summary>
    Friend Const FontNameKey As String = "FontName"
    Friend Const FormKey As String = "Form"
    Friend Const ColorKey As String = "Color"
    ''' <summary>
    ''' Converter names are short with no namespace, unlike the full type names above.
    ''' </summary>
    Friend Const CounterNameConverterName As String = "CounterNameConverter"
    Friend Const InstanceNameConverterName As String = "InstanceNameConverter"

    ''' <summary>
    ''' A placeholder is a start marker, then a name, then the end marker. For example "$U[" &amp;
    ''' "Name" &amp; "]" gives "$U[Name]". Both end markers are "]", so only the start marker tells
    ''' the two kinds apart.
    ''' </summary>
    Friend Const UStartMarker As String = "$U["
    ''' <summary>
    ''' In "$U[Name]" the name starts at index 3, the length of the start marker, and the first "]"
    ''' after it is at index 7, so the name spans 7 - 3 = 4 characters.
    ''' </summary>
    Friend Const UEndMarker As String = "]"
    ''' <summary>
    ''' Differs from UStartMarker only in its second character, so the kind of placeholder is known
    ''' after reading two characters.
    ''' </summary>
    Friend Const PStartMarker As String = "$P["
    ''' <summary>
    ''' Because the end marker is a single "]", a name that itself contains "]" ends early at that
    ''' character.
    ''' </summary>
    Friend Const PEndMarker As String = "]"

    ''' <summary>
    ''' These punctuation marks are Strings, not Chars, so they join into text with &amp; and can be
    ''' passed wherever a String is expected.
    ''' </summary>
    Friend Const UnderscoreText As String = "_"
    Friend Const EqualsText As String = "="
    ''' <summary>
    ''' Same text as ListSeparator, kept as a separate constant.
    ''' </summary>
    Friend Const CommaText As String = ","
    Friend Const HashText As String = "#"
    Friend Const BacktickText As String = "`"
    Friend Const BangText As String = "!"
    Friend Const LessThanText As String = "<"
    Friend Const GreaterThanText As String = ">"

    ''' <summary>
    ''' The standard shell verb for opening a file or folder with its default handler.
    ''' </summary>
    Friend Const OpenVerb As String = "open"

    Friend Const ReferencesKey As String = "References"

    Friend Const CamelCaseName As String = "Camel"
    Friend Const PascalCaseName As String = "Pascal"
    Friend Const UpperCaseName As String = "Upper"
    Friend Const LowerCaseName As String = "Lower"

    ''' <summary>
    ''' Int32TypeLabel holds the same text as SystemInt32TypeName.
    ''' </summary>
    Friend Const GetBalanceName As String = "GetBalance"
    Friend Const Int32TypeLabel As String = "System.Int32"

    Friend Const FirstNameSample As String = "FirstName"
    Friend Const LastNameSample As String = "LastName"
    ''' <summary>
    ''' Same text as Int32TypeLabel and SystemInt32TypeName, each kept as a separate constant.
    ''' </summary>
    Friend Const Int32TypeLabel2 As String = "System.Int32"

    ''' <summary>
    ''' This returns a literal and ends with a backslash, so a CLSID string can be appended
    ''' directly. Being a Function rather than a Const, it cannot appear in constant expressions or
    ''' attribute arguments.
    ''' </summary>
    Friend Function ClsidRegistryPath() As String
        ' No hive is named, so the path is opened under a base key, and under the CurrentUser hive
        ' that RegistryRoot names, Software\Classes is the per-user class area. With a CLSID
        ' appended, the result is Software\Classes\CLSID\ followed by that identifier.
        Return "Software\Classes\CLSID\"
    End Function

    ''' <summary>
    ''' Name of the COM registry subkey that lists the component categories a class implements.
    ''' </summary>
    Friend Function ImplementedCategoriesKey() As String
        ' There is no backslash at either end, so building a full path needs one added, as in
        ' ClsidRegistryPath() & clsid & "\" & ImplementedCategoriesKey().
        Return "Implemented Categories"
    End Function
End Module
