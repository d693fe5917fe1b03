' Opens the add-in's compiled HTML Help file, either whole or at one topic, and defines the topic
' identifiers used to reach each page. A topic constant is passed to ShowHelpTopic, which resolves
' the help file through GetHelpFilePath and hands the file and the page name to the native
' HtmlHelp function. ShowHelp uses the same path lookup but opens the file through the shell
' instead. The two Handle methods let form and control help events route to ShowHelpTopic after
' marking the event as dealt with, so the default handling does not also run.
Imports System.Runtime.InteropServices

''' <summary>
''' Define the identifiers of help topics and provide helper functions for showing a help topic.
''' </summary>
Friend Class HelpService

   ''' <summary>
   ''' Each identifier is a page name without its extension: ShowHelpTopic appends ".htm", so
   ''' Split_Lines opens Split_Lines.htm inside the help file, and a constant that does not match a
   ''' page exactly shows no topic.
   ''' </summary>
   Friend Const GeneralPersonalOptions As String = "General_Personal_Options"
   Friend Const CheckForUpdatesOptions As String = "Check_for_Updates_Options"
   Friend Const ToolbarsAndMenusOptions As String = "Toolbars_and_Menus_Options"
   Friend Const KeyboardShortcutsOptions As String = "Keyboard_Shortcuts_Options"
   Friend Const NameAndTextPropertiesForNewControlOptions As String = "Name_And_Text_Properties_For_New_Control_Options"
   Friend Const OpenDocumentsAutosavingOptions As String = "Open_Documents_Autosaving_Options"
   Friend Const ActionWhenClosingSolutionOptions As String = "Action_When_Closing_Solution_Options"
   Friend Const FavoriteItemsOptions As String = "Favorite_Items_Options"
   Friend Const ControlExplorerOptions As String = "Control_Explorer_Options"
   Friend Const PersonalCodeLibraryOptions As String = "Personal_Code_Library_Options"
   Friend Const WindowsClosingOptions As String = "Windows_Closing_Options"
   Friend Const FindTextOptions As String = "Find_Text_Options"
   Friend Const GeneralTeamOptions As String = "General_Team_Options"
   Friend Const DevelopmentEnvironmentSettingsReviewOptions As String = "Development_Environment_Settings_Review_Options"
   Friend Const OptionStrictOnForVbNetProjectsOptions As String = "Option_Strict_On_For_VB_NET_Projects_Options"
   Friend Const TypeTagsOptions As String = "Type_Tags_Options"
   Friend Const ControlTagsOptions As String = "Control_Tags_Options"
   Friend Const FormDefaultPropertiesOptions As String = "Form_Default_Properties_Options"
   Friend Const ControlDefaultPropertiesOptions As String = "Control_Default_Properties_Options"
   Friend Const SmartDesignModeOptions As String = "Smart_Design_Mode_Options"
   Friend Const NewMethodPropertyAssistantOptions As String = "New_Method_Property_Assistant_Options"
   Friend Const TeamCodeLibraryOptions As String = "Team_Code_Library_Options"
   Friend Const CodeElementHeadersOptions As String = "Code_Element_Headers_Options"
   Friend Const ExceptionHandlersOptions As String = "Exception_Handlers_Options"
   Friend Const CodeElementsOrderOptions As String = "Code_Elements_Order_Options"
   Friend Const LineNumberingOptions As String = "Line_Numbering_Options"
   Friend Const LineSplittingOptions As String = "Line_Splitting_Options"
   Friend Const HtmlDocumentationOptions As String = "HTML_Documentation_Options"
   Friend Const XmlDocumentationOptions As String = "XML_Documentation_Options"
   Friend Const QualityReviewOptions As String = "Quality_Review_Options"
   Friend Const AccessKeysReviewOptions As String = "Access_Keys_Review_Options"
   Friend Const CodeElementHeadersReviewOptions As String = "Code_Element_Headers_Review_Options"
   Friend Const CodeElementsOrderReviewOptions As String = "Code_Elements_Order_Review_Options"
   Friend Const DeadCodeReviewOptions As String = "Dead_Code_Review_Options"
   Friend Const NomenclatureRulesReviewOptions As String = "Nomenclature_Rules_Review_Options"
   Friend Const ProgrammingRulesReviewOptions As String = "Programming_Rules_Review_Options"
   Friend Const SpellCheckerOptions As String = "Spell_Checker_Options"
   Friend Const TabIndexReviewOptions As String = "TabIndex_Review_Options"
   Friend Const ImportingLists As String = "Importing_Lists"
   Friend Const ExportingLists As String = "Exporting_Lists"
   Friend Const ValueEditor As String = "Value_Editor"
   Friend Const ConditionEditor As String = "Condition_Editor"
   Friend Const WhenConditionEditor As String = "When_Condition_Editor"

   Friend Const FindReplaceText As String = "Find_Replace_Text"
   Friend Const FavoriteCodeElements As String = "Favorite_Code_Elements"
   Friend Const CodeLibrary As String = "Code_Library"
   Friend Const NewMethodPropertyAssistant As String = "New_Method_Property_Assistant"
   Friend Const InsertCodeElementHeader As String = "Insert_Code_Element_Header"

   Friend Const InsertCodeElementHeaders As String = "Insert_Code_Element_Headers"
   Friend Const InsertExceptionHandler As String = "Insert_Exception_Handler"
   Friend Const AddRemoveLineNumbers As String = "Add_Remove_Line_Numbers"
   Friend Const SplitLines As String = "Split_Lines"
   Friend Const CombineLines As String = "Combine_Lines"

   Friend Const PrivateClipboards As String = "Private_Clipboards"
   Friend Const MessageboxAssistant As String = "Messagebox_Assistant"
   Friend Const TabIndexAssistant As String = "TabIndex_Assistant"
   Friend Const ControlNameAssistant As String = "Control_Name_Assistant"
   Friend Const ControlExplorer As String = "Control_Explorer"
   Friend Const PromptNameAndTextPropertiesForNewControl As String = "Prompt_Name_and_Text_Properties_for_New_Control"

   Friend Const GenerateHtmlDocumentation As String = "Generate_Html_Documentation"
   Friend Const GenerateXmlDocumentation As String = "Generate_Xml_Documentation"
   Friend Const ReviewQuality As String = "Review_Quality"
   Friend Const DatabaseConnectionStringAssistant As String = "Database_Connection_String_Assistant"
   Friend Const FavoriteSolutions As String = "Favorite_Solutions"
   Friend Const PromptActionWhenClosingSolution As String = "Prompt_Action_When_Closing_Solution"
   Friend Const PredefinedVariables As String = "Predefined_Variables"
   Friend Const UserDefinedVariables As String = "User_Defined_Variables"
   Friend Const Wildcards As String = "Wildcards"
   Friend Const RegularExpressionsVisualStudio As String = "Regular_Expressions_Visual_Studio"
   Friend Const RegularExpressionsNet As String = "Regular_Expressions_NET"
   Friend Const ResultWindow As String = "Result_Window"

   ''' <summary>
   ''' Show a help topic.
   ''' </summary>
   <DllImport("hhctrl.ocx", EntryPoint:="HtmlHelp", CharSet:=CharSet.Auto)> _
   Private Shared Function HtmlHelp(ByVal hwndCaller As IntPtr, _
         <MarshalAs(UnmanagedType.LPTStr)> ByVal pszFile As String, _
         ByVal uCommand As Integer, _
         ByVal dwData As String) As Integer
   End Function

   ''' <summary>
   ''' Every member is shared, so the private constructor keeps the class from being instantiated.
   ''' </summary>
   Private Sub New()
   End Sub

   ''' <summary>
   ''' Return the current help file
   ''' </summary>
   Private Shared Function GetHelpFilePath(ByVal a_Globals As AddInHost) As String

      ' The install folder is joined to the file name with no separator added, so the folder
      ' returned must already end with one; otherwise the path would run the folder name and file
      ' name together.
      Dim l_Help As String = a_Globals.GetInstallFolder() & "CalsaFen7.chm"

      ' When the file is absent the function falls off its end and returns Nothing; callers
      ' compare the result with "", and VB string comparison treats Nothing as equal to "", so
      ' both cases mean no help file.
      If FileHelper.FileExists(a_Globals, l_Help, Definitions.FileOptions.Default) Then
         Return l_Help
      End If

   End Function

   ''' <summary>
   ''' Show the whole help file.
   ''' </summary>
   Friend Shared Sub ShowHelp(ByVal a_Globals As AddInHost)

      ' A missing help file is reported (GetHelpFilePath) and nothing is opened.
      Dim l_Help As String = GetHelpFilePath(a_Globals)
      ' Opening the path with the shell "open" verb lets the system's association for .chm files
      ' display the whole help, maximized; any failure to start it is shown as a message rather
      ' than thrown, per the error policy passed in.
      If l_Help <> "" Then
         FileHelper.StartProcess(a_Globals, l_Help, "open", "", ProcessWindowStyle.Maximized, Definitions.OpenOptions.Normal, Definitions.ErrorPolicy.ShowMessage)
      End If

   End Sub

   ''' <summary>
   ''' Show a help topic.
   ''' </summary>
   Friend Shared Sub ShowHelpTopic(ByVal a_Globals As AddInHost, _
                                   ByVal a_HelpId As String)

      Try
         ' An empty or Nothing identifier silently does nothing, so callers can pass an unset
         ' topic without a check.
         If a_HelpId <> "" Then
            Dim l_Help As String = GetHelpFilePath(a_Globals)
            If l_Help <> "" Then
               ' A zero window handle gives the help window no owner. Command 0 asks HTML Help to
               ' display the topic named in the last argument, a page inside the .chm, e.g.
               ' "Wildcards.htm". The returned handle is ignored, so a page missing from the file
               ' raises no error here.
               HtmlHelp(System.IntPtr.Zero, l_Help, 0, a_HelpId & ".htm")
            End If
         End If
      Catch ex As Exception
         ' Failures such as the native library or entry point not loading surface as .NET
         ' exceptions from the declared HtmlHelp call and are reported to the user instead of
         ' escaping into the event that requested help.
         a_Globals.ShowException(ex, "")
      End Try

   End Sub

   ''' <summary>
   ''' Show a help topic.
   ''' </summary>
   Friend Shared Sub HandleHelpRequested(ByVal a_Globals As AddInHost, _
                                         ByVal a_HelpId As String, _
                                         ByVal a_Args As HelpEventArgs)

      ' Marking the request handled before showing the topic stops Windows Forms from passing the
      ' same help request on to parent controls, which would otherwise open help again or run
      ' their own handling.
      a_Args.Handled = True
      ShowHelpTopic(a_Globals, a_HelpId)

   End Sub

   ''' <summary>
   ''' Show a help topic.
   ''' </summary>
   Friend Shared Sub HandleHelpCancel(ByVal a_Globals As AddInHost, _
                                      ByVal a_HelpId As String, _
                                      ByVal a_Args As System.ComponentModel.CancelEventArgs)

      ' Cancelling the event suppresses the default behaviour that raised it, so only the topic
      ' shown by ShowHelpTopic appears. The cancel flag is set before the topic is opened, so it
      ' holds even if showing the topic fails and the exception is reported.
      a_Args.Cancel = True
      ShowHelpTopic(a_Globals, a_HelpId)

   End Sub

End Class
