' Copies settings from the personal XML options file in the user's application data folder, and
' then from the corporate options file that the personal file names, into the host's option pages.
' CheckOldOptions is the entry point: it asks before importing unless the host runs unattended,
' and the personal file must pass FileHelper.IsValidOptionsFile before anything is read. Each
' Import method gets one page from OptionsManager.GetPage, calls Reset on it, and fills it from
' one child of the root Options element, so a section that is absent leaves its page at the values
' Reset gives. The Read helpers turn element text into strings, flags, integers and enum values,
' each with a fallback. The rule helpers build ObjectPropertiesConditionCheck rules from
' TextReview elements, and the sort helpers expand the numeric priorities held in the nested
' SortPriorities class into TextChildCodeElement lists for two languages.
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports CalsaFen.AddInSupport

''' <summary>
''' Holds only the host reference. Every import writes straight into pages owned by the host's
''' OptionsManager, so an instance keeps no state of its own between calls.
''' </summary>
Friend Class OptionsUpgrade

#Region " Fields "

    ''' <summary>
    ''' Supplies run mode, localized strings, message boxes, option pages, commands and exception
    ''' display. It is set once in the constructor and read by nearly every method, including
    ''' SortPriorities through its owner.
    ''' </summary>
    Private _host As AddInHost

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only stores the host. No file is touched until CheckOldOptions runs.
    ''' </summary>
    Friend Sub New(ByVal addin As AddInHost)
        Me._host = addin
    End Sub
#End Region

#Region " General "

    ''' <summary>
    ''' Asks OldOptionsExist first. In Unattended run mode the answer is taken as Yes and no dialog
    ''' appears; otherwise the localized MsgImportOldOptions question is shown with Yes and No
    ''' buttons. Only Yes leads to ImportOldOptions, and No leaves every page untouched. Load errors
    ''' raised during the import are not caught here and reach the caller.
    ''' </summary>
    Friend Sub CheckOldOptions()
        ' Check and import old options
        If Me.OldOptionsExist() Then
            Dim ddResult As DialogResult
            ' The unattended check comes first, so a batch run never waits on a modal message box.
            If Me._host.RunMode = Definitions.CommandDefinition.Unattended Then
                ddResult = DialogResult.Yes
            Else
                ddResult = Me._host.ShowMessage(Me._host.GetString("MsgImportOldOptions"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If
            If ddResult = DialogResult.Yes Then
                Me.ImportOldOptions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the folder from the per-user ApplicationData special folder plus two fixed subfolder
    ''' names, and the result always ends in a separator. For example, if ApplicationData comes back
    ''' without a trailing backslash, one is appended first, and then each subfolder name is added
    ''' with its own separator. The folder is neither created nor checked for existence here.
    ''' </summary>
    Friend Function GetOptionsFolder() As String
        ' Get directory for options
        Dim directory As String

        ' Get path to store several files in Application Data folder
        directory = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)

        ' Add final separator
        If Not directory.EndsWith(Path.DirectorySeparatorChar) Then directory += Path.DirectorySeparatorChar

        ' Path to personal option file
        directory += "CalsaFen Software" & Path.DirectorySeparatorChar & "CalsaFen6" & Path.DirectorySeparatorChar

        Return directory
    End Function

    ''' <summary>
    ''' Path.Combine adds no second separator, because GetOptionsFolder already ends with one. The
    ''' fixed file name is the only thing that tells the personal file apart in that folder.
    ''' </summary>
    Friend Function GetPersonalOptionsFile() As String
        Return Path.Combine(Me.GetOptionsFolder(), "CalsaFen6PersonalOptions.xml")
    End Function

    ''' <summary>
    ''' Loads the personal options file a second time, on its own, and returns the text of
    ''' Options/General/CorporateOptionsFile. It returns an empty string when that element is
    ''' missing, and ImportOldOptions reads the empty string as "no corporate file".
    ''' </summary>
    Friend Function GetCorporateOptionsFile() As String
        ' This local is named path, and VB names are case-insensitive, so inside this function it
        ' hides System.IO.Path; Path members can't be called here without qualifying them.
        Dim path As String = ""
        Dim xmlNode As XmlNode
        Dim personalOptionFile As String
        personalOptionFile = Me.GetPersonalOptionsFile()

        ' Load XML
        Dim xmlDocument = New XmlDocument()
        ' Clearing XmlResolver before Load means external DTDs or entities named in the file are
        ' not fetched during parsing.
        xmlDocument.XmlResolver = Nothing
        ' Load throws if the personal file is missing or not well-formed, and nothing in this
        ' function catches that.
        xmlDocument.Load(personalOptionFile)

        ' Corporate options file
        xmlNode = xmlDocument.SelectSingleNode("Options/General/CorporateOptionsFile")
        If Not xmlNode Is Nothing Then
            path = xmlNode.InnerText
        End If

        Return path
    End Function

    ''' <summary>
    ''' Checks only the personal file, and always with FileOptions.English, whatever the run mode.
    ''' The corporate file plays no part in deciding whether to offer the import.
    ''' </summary>
    Private Function OldOptionsExist() As Boolean
        Dim pathPersonal As String
        Dim update As Boolean

        update = False

        pathPersonal = Me.GetPersonalOptionsFile()
        ' Check personal
        If FileHelper.IsValidOptionsFile(Me._host, pathPersonal, Definitions.FileOptions.English) Then
            update = True
        End If

        Return update
    End Function

    ''' <summary>
    ''' Picks FileOptions.English for Unattended runs and RegionalSettings otherwise, and passes
    ''' that same format to FileHelper.IsValidOptionsFile for both files. The personal file is
    ''' imported first. If it fails the check, the method returns before the corporate path is even
    ''' looked up, and an empty corporate path ends it as well.
    ''' </summary>
    Private Sub ImportOldOptions()
        Dim pathPersonal As String
        Dim pathCorporate As String
        Dim fileFormat As Definitions.FileOptions

        ' Get the format of the options files (either regional settings or English)
        If Me._host.RunMode = Definitions.CommandDefinition.Unattended Then
            fileFormat = Definitions.FileOptions.English
        Else
            fileFormat = Definitions.FileOptions.RegionalSettings
        End If

        ' Check personal file
        pathPersonal = Me.GetPersonalOptionsFile()
        ' A personal file that fails this check stops the whole import, so corporate settings are
        ' never imported on their own.
        If FileHelper.IsValidOptionsFile(Me._host, pathPersonal, fileFormat) Then
            Me.ImportPersonalOptions(pathPersonal)
        Else
            Exit Sub
        End If

        ' Check corporate file
        pathCorporate = Me.GetCorporateOptionsFile()
        ' GetCorporateOptionsFile reloads the personal file. A missing CorporateOptionsFile
        ' element and an empty one both give "" and end the import here.
        If pathCorporate = "" Then Exit Sub
        If FileHelper.IsValidOptionsFile(Me._host, pathCorporate, fileFormat) Then
            Me.ImportCorporateOptions(pathCorporate)
        Else
            Exit Sub
        End If

    End Sub

#End Region

#Region " Personal options "

    ''' <summary>
    ''' Loads the file with external resolution turned off and passes each named child of the root
    ''' Options element to its importer. SelectSingleNode gives Nothing for a child that is absent.
    ''' Each importer called below resets its page first and then stops on Nothing, so a missing
    ''' section clears that page to its defaults rather than keeping earlier values. If the root
    ''' element is not named Options, no page is reset at all.
    ''' </summary>
    Private Sub ImportPersonalOptions(ByVal pathPersonal As String)
        Dim xmlNode As XmlNode
        Dim xmlDocument = New XmlDocument()

        ' Load XML
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(pathPersonal)

        xmlNode = xmlDocument.SelectSingleNode("Options")
        If Not xmlNode Is Nothing Then
            ' Each of these importers resets and fills a page of a different type, so their
            ' relative order does not change the outcome.
            Me.ImportGeneral(xmlNode.SelectSingleNode("General"))
            Me.ImportPromptForNewControl(xmlNode.SelectSingleNode("PromptNameAndTextForNewControl"))
            Me.ImportAutoSave(xmlNode.SelectSingleNode("AutoSave"))
            Me.ImportPromptWhenClosingSolution(xmlNode.SelectSingleNode("PromptActionWhenClosingSolution"))
            Me.ImportFavoriteItems(xmlNode.SelectSingleNode("FavoriteItems"))
            Me.ImportControlExplorer(xmlNode.SelectSingleNode("ControlExplorer"))
            Me.ImportTextFind(xmlNode.SelectSingleNode("TextFind"))
            Me.ImportCloseWindows(xmlNode.SelectSingleNode("CloseWindows"))
            Me.ImportFavoriteSolutions(xmlNode.SelectSingleNode("FavoriteSolutions"))
            Me.ImportDoNothingSolutions(xmlNode.SelectSingleNode("DoNothingSolutions"))
            Me.ImportFavoriteCodeElements(xmlNode.SelectSingleNode("FavoriteCodeElements"))
        End If
    End Sub

    ''' <summary>
    ''' Resets PersonalGeneralOptions, then matches the UILanguage text against nine exact words to
    ''' choose a UserInterfaceLanguage. Any other text, including an empty or missing element,
    ''' leaves Language at the value Reset gave it. UserName is copied verbatim, and becomes an
    ''' empty string when its element is missing.
    ''' </summary>
    Private Sub ImportGeneral(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of PersonalGeneralOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Language
                Dim language As String
                language = Me.ReadString(xmlNode, "UILanguage")
                Select Case language
                    Case "RegionalSettings"
                        .Language = UserInterfaceLanguage.RegionalSettings
                    Case "English"
                        .Language = UserInterfaceLanguage.English
                    Case "Spanish"
                        .Language = UserInterfaceLanguage.Spanish
                    Case "Italian"
                        .Language = UserInterfaceLanguage.Italian
                    Case "French"
                        .Language = UserInterfaceLanguage.French
                    Case "German"
                        .Language = UserInterfaceLanguage.German
                    Case "PortuguesePortugal"
                        .Language = UserInterfaceLanguage.PortuguesePortugal
                    Case "Dutch"
                        .Language = UserInterfaceLanguage.Dutch
                    Case "Catalan"
                        .Language = UserInterfaceLanguage.Catalan
                End Select
                ' Username
                .UserName = Me.ReadString(xmlNode, "UserName")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Prompt becomes True only when the Prompt element holds exactly "1". Any other text, "true"
    ''' included, gives False, as ReadBoolean decides.
    ''' </summary>
    Private Sub ImportPromptForNewControl(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager().GetPage(Of NewControlPromptOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .Prompt = Me.ReadBoolean(xmlNode, "Prompt")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Minutes comes from ReadInteger. A missing or empty element gives 0, and non-numeric text
    ''' shows an error through the host and also gives 0.
    ''' </summary>
    Private Sub ImportAutoSave(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager().GetPage(Of AutoSaveOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .Minutes = Me.ReadInteger(xmlNode, "Minutes")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as ImportPromptForNewControl, applied to the CloseSolutionPromptOptions page.
    ''' </summary>
    Private Sub ImportPromptWhenClosingSolution(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager().GetPage(Of CloseSolutionPromptOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .Prompt = Me.ReadBoolean(xmlNode, "Prompt")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only the CloseWindowWhenSelectingItem flag is carried over into FavoriteItemsSettings. The
    ''' page's other settings stay at their reset values.
    ''' </summary>
    Private Sub ImportFavoriteItems(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of FavoriteItemsSettings)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .CloseWindowWhenSelectingFavoriteItem = Me.ReadBoolean(xmlNode, "CloseWindowWhenSelectingItem")
            End If
        End With

    End Sub

    ''' <summary>
    ''' Reads Properties/Property children and, after Reset, appends one FavoriteProperty per
    ''' element to SelectionService.FavoriteProperties. Sub-elements that are missing become empty
    ''' strings, and entries are appended in document order with no check for repeats.
    ''' </summary>
    Private Sub ImportControlExplorer(ByVal xmlNode As XmlNode)
        Dim xmlNodes As XmlNodeList
        Dim xmlNodeProperty As XmlNode
        Dim favoriteProperty As FavoriteProperty

        With Me._host.OptionsManager.GetPage(Of SelectionService)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Favorite properties
                xmlNodes = Me.SelectChildNodes(xmlNode, "Properties", "Property")
                ' SelectChildNodes returns Nothing when the Properties element is absent, and this
                ' check covers that case.
                If Not xmlNodes Is Nothing Then
                    For Each xmlNodeProperty In xmlNodes
                        favoriteProperty = New FavoriteProperty()
                        favoriteProperty.AssemblyName = Me.ReadString(xmlNodeProperty, "AssemblyName")
                        favoriteProperty.ComponentTypeFullName = Me.ReadString(xmlNodeProperty, "ComponentTypeFullName")
                        favoriteProperty.Name = Me.ReadString(xmlNodeProperty, "Name")
                        .FavoriteProperties.Add(favoriteProperty)
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only InitializeSearchOptionsFromEditor is read, and it is True only for the text "1".
    ''' </summary>
    Private Sub ImportTextFind(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of SearchMode)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .InitializeSearchOptionsFromEditor = Me.ReadBoolean(xmlNode, "InitializeSearchOptionsFromEditor")
            End If
        End With
    End Sub

    ''' <summary>
    ''' KeepOpenNonDocumentWindows follows the same "1" rule as the other flags.
    ''' </summary>
    Private Sub ImportCloseWindows(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of CloseWindowsOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .KeepOpenNonDocumentWindows = Me.ReadBoolean(xmlNode, "KeepOpenNonDocumentWindows")
            End If
        End With

    End Sub

    ''' <summary>
    ''' Each Solution element's inner text becomes both the key and the value in .Solutions.
    ''' RefreshItems runs once after the loop, and it runs whenever a node list was returned, even
    ''' an empty one.
    ''' </summary>
    Private Sub ImportFavoriteSolutions(ByVal xmlNode As XmlNode)
        Dim xmlNodeList As XmlNodeList
        Dim value As String

        With Me._host.OptionsManager.GetPage(Of FavoriteSolutionsAdminOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Solutions
                xmlNodeList = xmlNode.SelectNodes("Solution")
                If Not xmlNodeList Is Nothing Then
                    For Each xmlNodeItem As XmlNode In xmlNodeList
                        value = xmlNodeItem.InnerText
                        .Solutions.Add(value, value)
                    Next
                    .RefreshItems()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same as ImportFavoriteSolutions, but aimed at the DoNothingSolutionsOptions page.
    ''' </summary>
    Private Sub ImportDoNothingSolutions(ByVal xmlNode As XmlNode)
        Dim xmlNodeList As XmlNodeList
        Dim value As String

        With Me._host.OptionsManager.GetPage(Of DoNothingSolutionsOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Solutions
                xmlNodeList = xmlNode.SelectNodes("Solution")
                If Not xmlNodeList Is Nothing Then
                    For Each xmlNodeItem As XmlNode In xmlNodeList
                        value = xmlNodeItem.InnerText
                        .Solutions.Add(value, value)
                    Next
                    .RefreshItems()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds one FavoriteItem per CodeElement element and stores it under the key that
    ''' GetUniqueKey returns. No line element is read, so relativeLine is always 0 and the line text
    ''' is a copy of the declaration. The kind text and the glyph are derived from the numeric
    ''' CodeElementImage value by ReadCodeElementImage.
    ''' </summary>
    Private Sub ImportFavoriteCodeElements(ByVal xmlNode As XmlNode)
        Dim xmlNodeList As XmlNodeList
        Dim imageKind As GlyphKind
        Dim relativeLine As Integer
        Dim favoriteCodeElement As FavoriteItem
        Dim declaration As String
        Dim kindDescription As String
        Dim lineText As String

        With Me._host.OptionsManager.GetPage(Of FavoriteCodeElementsOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                xmlNodeList = xmlNode.SelectNodes("CodeElement")
                If Not xmlNodeList Is Nothing Then
                    For Each xmlNodeItem As XmlNode In xmlNodeList

                        Dim projectUniqueName As String
                        Dim projectItemFileName As String
                        Dim codeElementFullName As String
                        Dim codeElementName As String

                        projectUniqueName = Me.ReadString(xmlNodeItem, "ProjectUniqueName")
                        projectItemFileName = Me.ReadString(xmlNodeItem, "ProjectItemFileName")
                        codeElementFullName = Me.ReadString(xmlNodeItem, "CodeElementFullName")
                        codeElementName = Me.ReadString(xmlNodeItem, "CodeElementName")

                        relativeLine = 0
                        declaration = Me.ReadString(xmlNodeItem, "CodeElementDeclaration")

                        lineText = declaration

                        ' kindDescription and imageKind come back ByRef. ReadCodeElementImage
                        ' resets both at its start, so values from the previous loop pass never
                        ' carry over.
                        Me.ReadCodeElementImage(xmlNodeItem, "CodeElementImage", kindDescription, imageKind)
                        favoriteCodeElement = New FavoriteItem(Me._host, projectUniqueName, projectItemFileName, codeElementFullName, codeElementName, relativeLine, lineText, kindDescription, imageKind, declaration)
                        ' The dictionary key is whatever FavoriteItem.GetUniqueKey builds from the
                        ' item's fields, so this code does not control the key format.
                        .Elements.Add(favoriteCodeElement.GetUniqueKey(), favoriteCodeElement)
                    Next
                    .RefreshItems()
                End If
            End If
        End With
    End Sub
#End Region

#Region " Corporate options "

    ''' <summary>
    ''' Same load-and-dispatch pattern as ImportPersonalOptions, but for the corporate file. Any
    ''' load error from the corporate path propagates up through CheckOldOptions, and the personal
    ''' settings already imported stay in place.
    ''' </summary>
    Private Sub ImportCorporateOptions(ByVal pathCorporate As String)
        Dim xmlNode As XmlNode
        Dim xmlDocument = New XmlDocument()

        ' Load XML
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(pathCorporate)

        ' General
        xmlNode = xmlDocument.SelectSingleNode("Options")
        If Not xmlNode Is Nothing Then
            ' ImportHeaders and ImportReviews each take several sibling sections at once, so their
            ' shared page is reset a single time and then receives additions from every one of
            ' those sections.
            Me.ImportCorporateGeneral(xmlNode.SelectSingleNode("General"))
            Me.ImportOptionStrict(xmlNode.SelectSingleNode("SetOptionStrictOnForVisualBasicProjects"))
            Me.ImportNomenclature(xmlNode.SelectSingleNode("Nomenclature"))
            Me.ImportFormDefaultProperties(xmlNode.SelectSingleNode("FormDefaultProperties"))
            Me.ImportComponentDefaultProperties(xmlNode.SelectSingleNode("ComponentDefaultProperties"))
            Me.ImportIntelligentDesignMode(xmlNode.SelectSingleNode("IntelligentDesignMode"))
            Me.ImportNewProcedureAssistant(xmlNode.SelectSingleNode("NewProcedureAssistant"))
            Me.ImportCodeTemplates(xmlNode.SelectSingleNode("CodeTemplates"))
            Me.ImportHeaders(xmlNode.SelectSingleNode("FileHeaders"), xmlNode.SelectSingleNode("ClassHeaders"), xmlNode.SelectSingleNode("ProcedureHeaders"))
            Me.ImportExceptionHandlers(xmlNode.SelectSingleNode("ExceptionHandlers"))
            Me.ImportSortCodeElements(xmlNode.SelectSingleNode("SortCodeElements"))
            Me.ImportLineSplit(xmlNode.SelectSingleNode("LineSplit"))
            Me.ImportLineNumbering(xmlNode.SelectSingleNode("LineNumbering"))
            Me.ImportXmlDocumentation(xmlNode.SelectSingleNode("XMLGenerationDocumentation"))
            Me.ImportReviews(xmlNode.SelectSingleNode("TabIndexReview"), xmlNode.SelectSingleNode("DeadCodeReview"), xmlNode.SelectSingleNode("AccessKeysReview"), xmlNode.SelectSingleNode("MandatoryTextReviews"), xmlNode.SelectSingleNode("ForbiddenTextReviews"))
        End If

    End Sub

    ''' <summary>
    ''' CompanyName and CustomDateFormat are copied as plain text. The date format string is not
    ''' validated here.
    ''' </summary>
    Private Sub ImportCorporateGeneral(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of CorporateGeneralOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Company name
                .CompanyName = Me.ReadString(xmlNode, "CompanyName")
                ' Date format
                .CustomDateFormat = Me.ReadString(xmlNode, "CustomDateFormat")
            End If
        End With
    End Sub

    ''' <summary>
    ''' The SetOptionStrictOn flag is stored on the ExpandMode page. "1" sets it and anything else
    ''' clears it.
    ''' </summary>
    Private Sub ImportOptionStrict(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of ExpandMode)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .SetOptionStrictOn = Me.ReadBoolean(xmlNode, "SetOptionStrictOn")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills TypeTagsEditor from the Nomenclature section. EnumTypeTag comes from an Enum element,
    ''' read under CSharp first and under VisualBasic.NET when the first is empty. Then, for each
    ''' table returned by the host's GetTypeKeywordTables, the table's FullName is looked up as an
    ''' element name in the same two places and added as a type tag when the text is non-empty.
    ''' </summary>
    Private Sub ImportNomenclature(ByVal xmlNode As XmlNode)
        Dim nomenclatureOptions As TypeTagsEditor = Me._host.OptionsManager.GetPage(Of TypeTagsEditor)()
        nomenclatureOptions.Reset()
        If Not xmlNode Is Nothing Then
            ' Name markers
            nomenclatureOptions.EnumTypeTag = Me.ReadLanguageText(xmlNode, "Enum")
            ' Keywords
            For Each resourceTable As StringResourceTable In Me._host.GetTypeKeywordTables()
                ' FullName is placed into an XPath path. A name holding characters that are not
                ' allowed in an XPath name test makes SelectSingleNode throw.
                Me.AddTypeTag(xmlNode, nomenclatureOptions, resourceTable.FullName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends one FormDefaultPropertyItem per Properties/Property element, using its Name and
    ''' Value text. Repeated names are added again, not merged.
    ''' </summary>
    Private Sub ImportFormDefaultProperties(ByVal xmlNode As XmlNode)
        Dim xmlNodes As XmlNodeList
        Dim propertyValue As FormDefaultPropertyItem
        Dim xmlNodeProperty As XmlNode

        With Me._host.OptionsManager.GetPage(Of FormDefaultPropertiesOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                xmlNodes = Me.SelectChildNodes(xmlNode, "Properties", "Property")
                If Not xmlNodes Is Nothing Then
                    For Each xmlNodeProperty In xmlNodes
                        propertyValue = New FormDefaultPropertyItem()
                        propertyValue.Name = Me.ReadString(xmlNodeProperty, "Name")
                        propertyValue.Value = Me.ReadString(xmlNodeProperty, "Value")
                        .Properties.Add(propertyValue)
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Resets two pages, ComponentDefaultPropertiesOptions and ComponentTagsEditor, before looking
    ''' at the node, so both go back to defaults even when the section is missing. From the section
    ''' it reads the name-prefix flag, the Yes/No/Ask apply option, the default access word, and a
    ''' list of default property values for each component.
    ''' </summary>
    Private Sub ImportComponentDefaultProperties(ByVal xmlNode As XmlNode)
        Dim xmlNodes As XmlNodeList
        Dim componentOptions As ComponentDefaultPropertiesOptions = Me._host.OptionsManager.GetPage(Of ComponentDefaultPropertiesOptions)()
        componentOptions.Reset()
        Dim propertyItem As DefaultPropertyItem
        Dim tagsOptions As ComponentTagsEditor = Me._host.OptionsManager.GetPage(Of ComponentTagsEditor)()
        tagsOptions.Reset()
        Dim xmlNodeProperty As XmlNode

        If Not xmlNode Is Nothing Then
            ' The prefix flag belongs to ComponentTagsEditor, not to the default-properties page
            ' that receives everything else here.
            tagsOptions.PrefixAfterName = Me.ReadBoolean(xmlNode, "ComponentPrefixAfterName")

            ' ReadYesNoAsk falls back to No for missing or unrecognized text.
            componentOptions.ApplyOption = Me.ReadYesNoAsk(xmlNode, "ApplyComponentDefaultProperties")

            Dim strModifier As String
            strModifier = Me.ReadString(xmlNode, "DefaultComponentModifier")
            ' Only these five words change DefaultAccess. "None" maps to AccessLevel.NotSet, and
            ' any other text keeps the value Reset gave.
            Select Case strModifier
                Case "None"
                    componentOptions.DefaultAccess = AccessLevel.NotSet
                Case "Private"
                    componentOptions.DefaultAccess = AccessLevel.PrivateAccess
                Case "Friend"
                    componentOptions.DefaultAccess = AccessLevel.FriendAccess
                Case "Protected"
                    componentOptions.DefaultAccess = AccessLevel.ProtectedAccess
                Case "Public"
                    componentOptions.DefaultAccess = AccessLevel.PublicAccess
            End Select

            ' Each Property carries an assembly name, a component type, a property name and a
            ' value. All four are strings and become empty when missing.
            xmlNodes = Me.SelectChildNodes(xmlNode, "Properties", "Property")
            If Not xmlNodes Is Nothing Then
                For Each xmlNodeProperty In xmlNodes
                    propertyItem = New DefaultPropertyItem()
                    propertyItem.Assembly = Me.ReadString(xmlNodeProperty, "AssemblyName")
                    propertyItem.ComponentType = Me.ReadString(xmlNodeProperty, "ComponentTypeFullName")
                    propertyItem.ItemName = Me.ReadString(xmlNodeProperty, "Name")
                    propertyItem.ItemValue = Me.ReadString(xmlNodeProperty, "Value")
                    componentOptions.PropertyList.Add(propertyItem)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies five integer separations and the tab index flag into LayoutMetrics. A missing integer
    ''' becomes 0, and a malformed one is reported and then also becomes 0; processing then
    ''' continues with the next setting.
    ''' </summary>
    Private Sub ImportIntelligentDesignMode(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of LayoutMetrics)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .SeparationFromFormBorder = Me.ReadInteger(xmlNode, "SeparationFromFormBorder")
                .SeparationFromContainerBorder = Me.ReadInteger(xmlNode, "SeparationFromContainerBorder")
                .SeparationFromSiblingControl = Me.ReadInteger(xmlNode, "SeparationFromSiblingControl")
                .SeparationFromGroupBoxTopBorder = Me.ReadInteger(xmlNode, "SeparationFromGroupBoxTopBorder")
                ' The element name read here differs from the property it fills. It is matched
                ' literally, so its exact spelling must be kept for files that contain it.
                .SeparationFromGroupBoxLeftBorder = Me.ReadInteger(xmlNode, "SeparationOfRadionAndCheckBoxesFromGroupBoxLeftBorder")
                .AutoAdjustTabIndex = Me.ReadBoolean(xmlNode, "AutoadjustTabindex")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads one boolean from the file and applies it to both per-language pages, the ones
    ''' GetPageForLanguage returns for Option2 and Option4. Other languages keep their reset value.
    ''' </summary>
    Private Sub ImportNewProcedureAssistant(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of NewMethodAssistantPage)()
            .Reset()
            If Not xmlNode Is Nothing Then
                Dim fieldAbove As Boolean
                Dim languageOptions As NewMethodAssistantOptionsBase
                fieldAbove = Me.ReadBoolean(xmlNode, "FieldDeclarationAbovePropertyDeclaration")
                ' Option2 and Option4 each get their own page object, and both receive the same
                ' value.
                languageOptions = .GetPageForLanguage(ExecutionFlags.Option2)
                languageOptions.DeclareFieldAboveProperty = fieldAbove
                languageOptions = .GetPageForLanguage(ExecutionFlags.Option4)
                languageOptions.DeclareFieldAboveProperty = fieldAbove
            End If
        End With
    End Sub

    ''' <summary>
    ''' Creates one SnippetItem per CodeTemplate element whose TargetLanguage is in
    ''' SnippetFolderResolver.SupportedLanguages; the others are skipped. The snippet's folder is
    ''' the language's default folder plus, when Category is non-empty, a backslash and the
    ''' category, so Loops gives &lt;default folder&gt;\Loops. Text has its tokens renamed by
    ''' ReplaceOldTokens, and Notes is cleared.
    ''' </summary>
    Private Sub ImportCodeTemplates(ByVal xmlNode As XmlNode)
        Dim xmlNodes As XmlNodeList
        Dim languages As List(Of ExecutionFlags)
        Dim language As ExecutionFlags
        Dim snippet As SnippetItem
        With Me._host.OptionsManager.GetPage(Of CodeTemplatesOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                xmlNodes = xmlNode.SelectNodes("CodeTemplate")
                If Not xmlNodes Is Nothing Then
                    ' The supported list is fetched once and then used for every template.
                    languages = SnippetFolderResolver.SupportedLanguages()
                    For Each xmlNodeItem As XmlNode In xmlNodes
                        ' A missing or unrecognized TargetLanguage reads as Option1, so such a
                        ' template is kept only if Option1 is in the supported list.
                        language = Me.ReadLanguage(xmlNodeItem, "TargetLanguage")

                        If Not languages.Contains(language) Then
                            Continue For
                        End If

                        Dim category As String
                        Dim folder As String
                        category = Me.ReadString(xmlNodeItem, "Category")

                        folder = SnippetFolderResolver.GetDefaultFolder(Me._host, language)
                        If category <> "" Then
                            ' A literal backslash is added rather than using Path.Combine, and
                            ' Category is inserted exactly as written, so a category that contains
                            ' separators produces nested folder text.
                            folder += "\" + category
                        End If

                        snippet = New SnippetItem(Me._host)
                        snippet.Description = Me.ReadString(xmlNodeItem, "Description")
                        snippet.Language = language
                        snippet.CommandName = Me.ReadString(xmlNodeItem, "CommandName")
                        snippet.ExpansionKeyword = Me.ReadString(xmlNodeItem, "ExpansionKeyword")
                        snippet.Notes = ""
                        snippet.Text = Me.ReplaceOldTokens(Me.ReadString(xmlNodeItem, "Text"))
                        ' The folder is stored through the IDataItem interface's SetValue member,
                        ' reached by a cast.
                        DirectCast(snippet, IDataItem).SetValue = folder
                        .Templates.Add(snippet)
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Resets the ConfigReader page once, then adds header templates from up to three sections,
    ''' marked as File, Type, or Method Or Property. HeaderBelowDeclaration is only ever set to True
    ''' here: a "1" in either the class section or the procedure section turns it on, and nothing in
    ''' this method turns it back off after Reset.
    ''' </summary>
    Private Sub ImportHeaders(ByVal fileHeadersNode As XmlNode, ByVal classHeadersNode As XmlNode, ByVal procedureHeadersNode As XmlNode)
        Dim headerBelowDeclaration As Boolean
        Dim headersOptions As ConfigReader = Me._host.OptionsManager.GetPage(Of ConfigReader)()
        headersOptions.Reset()
        If Not fileHeadersNode Is Nothing Then
            Me.ImportHeaderTemplates(headersOptions, fileHeadersNode, HeaderKinds.File)
        End If
        If Not classHeadersNode Is Nothing Then
            headerBelowDeclaration = Me.ReadBoolean(classHeadersNode, "ClassHeaderBelowDeclaration")
            ' Assigning only on True means a procedure section holding "0" cannot clear a True
            ' that the class section already set.
            If headerBelowDeclaration Then
                headersOptions.HeaderBelowDeclaration = headerBelowDeclaration
            End If
            Me.ImportHeaderTemplates(headersOptions, classHeadersNode, HeaderKinds.Type)
        End If
        If Not procedureHeadersNode Is Nothing Then
            headerBelowDeclaration = Me.ReadBoolean(procedureHeadersNode, "ProcedureHeaderBelowDeclaration")
            If headerBelowDeclaration Then
                headersOptions.HeaderBelowDeclaration = headerBelowDeclaration
            End If
            ' Procedure templates apply to both methods and properties, joined as one HeaderKinds
            ' flag value.
            Me.ImportHeaderTemplates(headersOptions, procedureHeadersNode, HeaderKinds.Method Or HeaderKinds.Property)
        End If
    End Sub

    ''' <summary>
    ''' Only CodeTemplate entries whose TargetLanguage reads as Option2 or Option4 become
    ''' ExceptionHandlerItem entries. Option1 and every other language are dropped, whereas
    ''' ImportHeaderTemplates copies Option1 into both languages. Each handler is enabled, has empty
    ''' Notes, and its text passes through ReplaceOldTokens.
    ''' </summary>
    Private Sub ImportExceptionHandlers(ByVal xmlNode As XmlNode)
        Dim xmlNodes As XmlNodeList
        Dim language As ExecutionFlags
        Dim handler As ExceptionHandlerItem
        With Me._host.OptionsManager.GetPage(Of ExceptionHandlersOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                xmlNodes = xmlNode.SelectNodes("CodeTemplate")
                If Not xmlNodes Is Nothing Then
                    For Each xmlNodeItem As XmlNode In xmlNodes
                        language = Me.ReadLanguage(xmlNodeItem, "TargetLanguage")
                        Select Case language
                            Case ExecutionFlags.Option2, ExecutionFlags.Option4
                                handler = New ExceptionHandlerItem(Me._host)
                                ' No enabled flag is read from the file, so every imported handler
                                ' starts out enabled.
                                handler.IsEnabled = True
                                handler.Description = Me.ReadString(xmlNodeItem, "Description")
                                handler.Language = language
                                handler.CommandName = Me.ReadString(xmlNodeItem, "CommandName")
                                handler.ExpansionKeyword = Me.ReadString(xmlNodeItem, "ExpansionKeyword")
                                handler.Notes = ""
                                handler.Text = Me.ReplaceOldTokens(Me.ReadString(xmlNodeItem, "Text"))
                                .Handlers.Add(handler)
                        End Select

                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' MaxCharactersPerLine is 0 when the element is missing or unparsable.
    ''' </summary>
    Private Sub ImportLineSplit(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of LineSplitOptions)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .MaxCharactersPerLine = Me.ReadInteger(xmlNode, "MaxNumberOfCharactersPerLine")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads the increment, the flag for excluding generated files, and the reset level. The words
    ''' Procedure, File and Project map to ViewKind Primary, Secondary and Tertiary; any other text
    ''' keeps ResetLevel at the value Reset gave it.
    ''' </summary>
    Private Sub ImportLineNumbering(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of LineNumberingState)()
            .Reset()
            If Not xmlNode Is Nothing Then
                .Increment = Me.ReadInteger(xmlNode, "LineIncrement")
                .ExcludeGenerated = Me.ReadBoolean(xmlNode, "ExcludeAutoGeneratedFiles")
                ' Line number reset level
                Dim lineCounterResetLevel As String
                lineCounterResetLevel = Me.ReadString(xmlNode, "LineCounterResetLevel")
                Select Case lineCounterResetLevel
                    Case "Procedure"
                        .ResetLevel = ViewKind.Primary
                    Case "File"
                        .ResetLevel = ViewKind.Secondary
                    Case "Project"
                        .ResetLevel = ViewKind.Tertiary
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' ExecFilePath is copied as text. The Encoding word is turned into the WebName of the matching
    ''' System.Text.Encoding, so UTF8 is stored as "utf-8". Unknown words leave Encoding at its
    ''' reset value. Encoding.Default depends on the machine and the runtime, so the name stored for
    ''' "Default" can differ from one computer to another.
    ''' </summary>
    Private Sub ImportXmlDocumentation(ByVal xmlNode As XmlNode)
        With Me._host.OptionsManager.GetPage(Of XmlSettings)()
            .Reset()
            If Not xmlNode Is Nothing Then
                ' Process to launch after creation
                .ExecFilePath = Me.ReadString(xmlNode, "ProcessToLaunchAfterCreation")
                ' Encoding
                Dim encoding As String
                encoding = Me.ReadString(xmlNode, "Encoding")
                Select Case encoding
                    Case "Default"
                        .Encoding = System.Text.Encoding.Default.WebName
                    Case "Unicode"
                        .Encoding = System.Text.Encoding.Unicode.WebName
                    Case "UTF8"
                        .Encoding = System.Text.Encoding.UTF8.WebName
                End Select
            End If
        End With
    End Sub

    ''' <summary>
    ''' Resets ReviewContext and empties ReviewsBeforeBuild before adding anything, so the list ends
    ''' up holding only keys that this file enables. The three named rule types are handled by
    ''' ImportReviewBeforeBuild. The mandatory and forbidden text sections become rules in the
    ''' ReviewSession that the context holds.
    ''' </summary>
    Private Sub ImportReviews(ByVal tabIndexReviewNode As XmlNode, ByVal deadCodeReviewNode As XmlNode, ByVal accessKeysReviewNode As XmlNode, ByVal mandatoryTextReviewsNode As XmlNode, ByVal forbiddenTextReviewsNode As XmlNode)
        Dim reviewOptions As ReviewContext = Me._host.OptionsManager.GetPage(Of ReviewContext)()
        reviewOptions.Reset()
        ' Clearing after Reset empties the list no matter what Reset puts back into it.
        reviewOptions.ReviewsBeforeBuild.Clear()
        ' Tab index review
        If Not tabIndexReviewNode Is Nothing Then
            Me.ImportReviewBeforeBuild(Of TabIndexReviewRule)(reviewOptions, tabIndexReviewNode)
        End If
        ' Dead code review
        If Not deadCodeReviewNode Is Nothing Then
            Me.ImportReviewBeforeBuild(Of DeadCodeRule)(reviewOptions, deadCodeReviewNode)
        End If
        ' Access keys review
        If Not accessKeysReviewNode Is Nothing Then
            Me.ImportReviewBeforeBuild(Of AccessKeysReviewRule)(reviewOptions, accessKeysReviewNode)
        End If
        ' Text reviews
        If Not mandatoryTextReviewsNode Is Nothing Then
            Me.ImportTextReviews(reviewOptions, mandatoryTextReviewsNode, TextReviewKind.Mandatory)
        End If
        If Not forbiddenTextReviewsNode Is Nothing Then
            Me.ImportTextReviews(reviewOptions, forbiddenTextReviewsNode, TextReviewKind.Forbidden)
        End If
    End Sub

#End Region

#Region " Text conversion "

    ''' <summary>
    ''' Turns a wildcard pattern into regular-expression text, but only when the Wildcards flag is
    ''' set; otherwise the pattern comes back unchanged. "?" becomes ".+" and "*" becomes ".*", so
    ''' a?b* turns into a.+b.*. Other characters, including regex metacharacters such as '.', are
    ''' passed through without escaping.
    ''' </summary>
    Private Function ConvertWildcards(ByVal pattern As String, ByVal flags As FindOption) As String

        Dim result As String
        result = pattern

        If (flags And FindOption.Wildcards) <> 0 Then
            ' Wildcards to regular expression
            result = result.Replace("?", ".+")
            result = result.Replace("*", ".*")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Applies a fixed list of ordinal, case-sensitive String.Replace calls. Matching is plain
    ''' substring matching, so a token is also rewritten when it sits inside a longer word. For
    ''' example, "Name: CLASS_OR_STRUCT_NAME" becomes "Name: CODE_ELEMENT_NAME", and PROCEDURE_BODY
    ''' becomes METHOD_BODY. None of the replacement texts contains any of the search strings, so no
    ''' token is rewritten twice. Header, snippet, handler and text-rule texts all pass through
    ''' here.
    ''' </summary>
    Private Function ReplaceOldTokens(ByVal text As String) As String
        ' Replace certain tokens
        Dim result As String
        result = text
        result = result.Replace("PROJECT_ITEM_NAME", "PROJECT_ITEM_FILENAME")
        result = result.Replace("NAMESPACE_FULL_NAME", "CODE_ELEMENT_FULL_NAME")
        result = result.Replace("NAMESPACE_NAME", "CODE_ELEMENT_NAME")
        result = result.Replace("CLASS_OR_STRUCT_FULL_NAME", "CODE_ELEMENT_FULL_NAME")
        result = result.Replace("CLASS_OR_STRUCT_NAME", "CODE_ELEMENT_NAME")
        result = result.Replace("CLASS_OR_STRUCT_KIND_DESCRIPTION", "CODE_ELEMENT_KIND_DESCRIPTION")
        result = result.Replace("CLASS_OR_STRUCT_KIND_KEYWORD", "CODE_ELEMENT_KIND_KEYWORD")
        result = result.Replace("PROCEDURE_FULL_NAME", "CODE_ELEMENT_FULL_NAME")
        result = result.Replace("PROCEDURE_NAME", "CODE_ELEMENT_NAME")
        result = result.Replace("PROCEDURE_BODY", "METHOD_BODY")
        result = result.Replace("PROCEDURE_KIND_DESCRIPTION", "CODE_ELEMENT_KIND_DESCRIPTION")
        result = result.Replace("PROCEDURE_KIND_KEYWORD", "CODE_ELEMENT_KIND_KEYWORD")
        result = result.Replace("PROCEDURE_HANDLED_EVENTS", "METHOD_HANDLED_EVENTS")
        result = result.Replace("FUNCTION_RETURN_TYPE_NAME", "METHOD_RETURN_TYPE_NAME")
        result = result.Replace("FUNCTION_RETURN_TYPE_FULL_NAME", "METHOD_RETURN_TYPE_FULL_NAME")
        result = result.Replace("FUNCTION_RETURN_TYPE_ALIASED_NAME", "METHOD_RETURN_TYPE_ALIASED_NAME")
        result = result.Replace("FUNCTION_RETURN_TYPE_PREFIX", "METHOD_RETURN_TYPE_PREFIX")

        Return result
    End Function

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Returns the inner text of the first node that innerNodeName selects, or "" when the parent
    ''' is Nothing or nothing matches; callers treat "" as the only "missing" value. innerNodeName
    ''' is an XPath expression, so paths such as CSharp/Enum work too. InnerText joins the text of
    ''' all descendants and is not trimmed.
    ''' </summary>
    Private Function ReadString(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As String
        Dim xmlNode As XmlNode
        Dim value As String

        value = ""
        If Not xmlParentNode Is Nothing Then
            xmlNode = xmlParentNode.SelectSingleNode(innerNodeName)
            If Not xmlNode Is Nothing Then
                value = xmlNode.InnerText
            End If
        End If

        Return value
    End Function

    ''' <summary>
    ''' Returns True only for the exact text "1". "0", "", "true", " 1" and a missing element all
    ''' give False.
    ''' </summary>
    Private Function ReadBoolean(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As Boolean
        Dim value As String
        Dim result As Boolean

        value = ""
        result = False

        value = Me.ReadString(xmlParentNode, innerNodeName)
        If value = "1" Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns 0 for a missing or empty element. Any other text goes to Integer.Parse. Text it
    ''' rejects, such as "12a", or a value outside the Integer range such as "3000000000", is
    ''' reported through the host's ShowException, and the method still returns 0 because result was
    ''' never assigned. Callers therefore cannot tell an explicit 0 from a bad value.
    ''' </summary>
    Private Function ReadInteger(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As Integer
        Dim value As String
        Dim result As Integer

        value = ""
        value = Me.ReadString(xmlParentNode, innerNodeName)
        If value <> "" Then
            Try
                ' Only the exact text "0" returns early. "00" and text with surrounding spaces
                ' still go through Integer.Parse.
                If value = "0" Then
                    Return 0
                Else
                    result = Integer.Parse(value)
                End If
            Catch ex As Exception
                ' Two CR/LF pairs put a blank line between this message and the parser's own error
                ' text.
                Me._host.ShowException(New ApplicationException("The value " + value + " of the setting " + innerNodeName + " of the options file does not seem to have integer format: " + Chr(13) + Chr(10) + Chr(13) + Chr(10) + ex.Message), "")
            End Try
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns the subElements list under the topNode child, or Nothing when topNode is absent,
    ''' because result is only assigned inside the If. parentNode is dereferenced without a check,
    ''' so callers must pass a node that is not Nothing; every caller checks this first.
    ''' </summary>
    Private Function SelectChildNodes(ByVal parentNode As XmlNode, ByVal topNode As String, ByVal subElements As String) As XmlNodeList
        Dim xmlNode As XmlNode
        Dim result As XmlNodeList
        xmlNode = parentNode.SelectSingleNode(topNode)
        If Not xmlNode Is Nothing Then
            result = xmlNode.SelectNodes(subElements)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Turns the numeric CodeElementImage text into a kind description from
    ''' CodeModelItem.GetKindText and a GlyphKind. Codes come in groups of five by access, in the
    ''' order Public, Friend, Protected, Private, ProtectedFriend: 1-5 method, 6-10 class, 14-18
    ''' enum, 19-23 property, 24-28 interface, 29-33 structure, 34-38 field, 39-43 event, 44-48
    ''' delegate, 49-53 constant, 54-58 enum member. Code 11 is namespace, 12-13 are module Public
    ''' and Friend, 59-62 are attribute and 63 is region.
    ''' </summary>
    Private Sub ReadCodeElementImage(ByVal xmlNode As XmlNode, ByVal nodeName As String, ByRef text As String, ByRef imageKind As GlyphKind)
        Dim value As String

        ' Both ByRef outputs are reset first, so "0", empty text or an unlisted code returns ""
        ' and GlyphKind.None instead of leaving the caller's earlier values in place.
        text = ""
        imageKind = GlyphKind.None

        value = Me.ReadString(xmlNode, nodeName)
        Select Case value

            Case "0"
                text = ""
                imageKind = GlyphKind.None
            Case "1"
                ' Kind text is always requested for ExecutionFlags.Option1 and MemberRole.None, so
                ' the five method codes share one text and differ only in glyph.
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.MethodPublic
            Case "2"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.MethodFriend
            Case "3"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.MethodProtected
            Case "4"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.MethodPrivate
            Case "5"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.MethodProtectedFriend

            Case "6"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Class, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ClassPublic
            Case "7"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Class, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ClassFriend
            Case "8"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Class, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ClassProtected
            Case "9"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Class, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ClassPrivate
            Case "10"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Class, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ClassProtectedFriend

            Case "11"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Namespace, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.Namespace

            Case "12"
                ' Only two module codes exist, Public and Friend. There are no Protected, Private
                ' or ProtectedFriend module glyphs.
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Module, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ModulePublic
            Case "13"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Module, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ModuleFriend

            Case "14"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Enum, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumPublic
            Case "15"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Enum, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumFriend
            Case "16"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Enum, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumProtected
            Case "17"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Enum, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumPrivate
            Case "18"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Enum, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumProtectedFriend

            Case "19"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Property, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.PropertyPublic
            Case "20"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Property, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.PropertyFriend
            Case "21"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Property, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.PropertyProtected
            Case "22"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Property, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.PropertyPrivate
            Case "23"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Property, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.PropertyProtectedFriend

            Case "24"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Interface, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.InterfacePublic
            Case "25"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Interface, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.InterfaceFriend
            Case "26"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Interface, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.InterfaceProtected
            Case "27"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Interface, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.InterfacePrivate
            Case "28"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Interface, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.InterfaceProtectedFriend

            Case "29"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Structure, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.StructurePublic
            Case "30"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Structure, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.StructureFriend
            Case "31"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Structure, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.StructureProtected
            Case "32"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Structure, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.StructurePrivate
            Case "33"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Structure, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.StructureProtectedFriend

            Case "34"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Field, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.FieldPublic
            Case "35"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Field, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.FieldFriend
            Case "36"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Field, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.FieldProtected
            Case "37"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Field, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.FieldPrivate
            Case "38"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Field, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.FieldProtectedFriend

            Case "39"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Event, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EventPublic
            Case "40"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Event, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EventFriend
            Case "41"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Event, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EventProtected
            Case "42"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Event, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EventPrivate
            Case "43"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Event, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EventProtectedFriend

            Case "44"
                ' Delegates are requested as Method declarations with MemberRole.Delegate, so
                ' their text comes from GetKindText's delegate role rather than from a separate
                ' declaration kind.
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.Delegate)
                imageKind = GlyphKind.DelegatePublic
            Case "45"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.Delegate)
                imageKind = GlyphKind.DelegateFriend
            Case "46"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.Delegate)
                imageKind = GlyphKind.DelegateProtected
            Case "47"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.Delegate)
                imageKind = GlyphKind.DelegatePrivate
            Case "48"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Method, ExecutionFlags.Option1, MemberRole.Delegate)
                imageKind = GlyphKind.DelegateProtectedFriend

            Case "49"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Constant, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ConstantPublic
            Case "50"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Constant, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ConstantFriend
            Case "51"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Constant, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ConstantProtected
            Case "52"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Constant, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ConstantPrivate
            Case "53"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Constant, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.ConstantProtectedFriend

            Case "54"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.EnumMember, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumMemberPublic
            Case "55"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.EnumMember, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumMemberFriend
            Case "56"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.EnumMember, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumMemberProtected
            Case "57"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.EnumMember, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumMemberPrivate
            Case "58"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.EnumMember, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.EnumMemberProtectedFriend

            ' Four codes collapse into one Attribute glyph and one text, so no difference among
            ' them survives the import.
            Case "59", "60", "61", "62"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Attribute, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.Attribute

            Case "63"
                text = CodeModelItem.GetKindText(Me._host, DeclarationKind.Region, ExecutionFlags.Option1, MemberRole.None)
                imageKind = GlyphKind.Region

        End Select

    End Sub

    ''' <summary>
    ''' Maps the exact words No, Yes and Ask to YesNoValue. Anything else, a missing element
    ''' included, gives No.
    ''' </summary>
    Private Function ReadYesNoAsk(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As YesNoValue
        Dim value As String
        Dim result As YesNoValue

        result = YesNoValue.No
        value = ""

        value = Me.ReadString(xmlParentNode, innerNodeName)
        Select Case value
            Case "No"
                result = YesNoValue.No
            Case "Yes"
                result = YesNoValue.Yes
            Case "Ask"
                result = YesNoValue.Ask
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Maps a TargetLanguage string to an ExecutionFlags value. "Any", missing text and unknown
    ''' text all give Option1. The mapped values double each step, from Option2 up to Option64, and
    ''' the importers here act only on Option1, Option2 and Option4.
    ''' </summary>
    Private Function ReadLanguage(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As ExecutionFlags
        Dim value As String
        Dim rsl As ExecutionFlags

        rsl = ExecutionFlags.Option1
        value = ""

        value = Me.ReadString(xmlParentNode, innerNodeName)
        Select Case value
            Case "Any"
                rsl = ExecutionFlags.Option1
            Case "Visual Basic .NET"
                rsl = ExecutionFlags.Option2
            Case "Visual C#"
                rsl = ExecutionFlags.Option4
            Case "Visual J#"
                rsl = ExecutionFlags.Option8
            Case "Visual C++"
                rsl = ExecutionFlags.Option16
            Case "Managed C"
                rsl = ExecutionFlags.Option32
            Case "IDL"
                rsl = ExecutionFlags.Option64

        End Select

        Return rsl
    End Function

    ''' <summary>
    ''' Prefers the element under CSharp and falls back to the one under VisualBasic.NET only when
    ''' the first is missing or empty. For example, if both exist with texts x and y, the result is
    ''' x; if the CSharp element is empty, it is y.
    ''' </summary>
    Private Function ReadLanguageText(ByVal xmlParentNode As XmlNode, ByVal innerNodeName As String) As String
        Dim text As String
        text = Me.ReadString(xmlParentNode, "CSharp/" + innerNodeName)
        If text = "" Then
            text = Me.ReadString(xmlParentNode, "VisualBasic.NET/" + innerNodeName)
        End If

        Return text
    End Function

    ''' <summary>
    ''' Adds an ItemTypeTag whose TypeName is the element name itself and whose AssemblyName is
    ''' empty. Empty tag text adds nothing, so types without a marker in the file get no entry at
    ''' all.
    ''' </summary>
    Private Sub AddTypeTag(ByVal xmlParentNode As XmlNode, ByVal typeTags As TypeTagsEditor, ByVal innerNodeName As String)
        Dim tagText As String
        Dim tag As ItemTypeTag

        tagText = Me.ReadLanguageText(xmlParentNode, innerNodeName)
        If tagText <> "" Then
            tag = New ItemTypeTag()
            tag.AssemblyName = ""
            tag.TypeName = innerNodeName
            tag.Tag = tagText
            typeTags.TypeTags.Add(tag)
        End If
    End Sub

    ''' <summary>
    ''' Adds Option2 and Option4 templates once, for their own language. Option1 templates are added
    ''' twice, first as Option4 and then as Option2, so one entry in the file becomes two
    ''' independent TemplateInfo items. Other languages are dropped. xmlNode must not be Nothing;
    ''' ImportHeaders checks it before calling.
    ''' </summary>
    Private Sub ImportHeaderTemplates(ByVal options As ConfigReader, ByVal xmlNode As XmlNode, ByVal appliesTo As HeaderKinds)

        Dim xmlNodes As XmlNodeList
        xmlNodes = xmlNode.SelectNodes("CodeTemplate")
        If Not xmlNodes Is Nothing Then
            For Each xmlNodeItem As XmlNode In xmlNodes
                Dim language As ExecutionFlags
                language = Me.ReadLanguage(xmlNodeItem, "TargetLanguage")
                Select Case language
                    Case ExecutionFlags.Option2, ExecutionFlags.Option4
                        Me.AddHeaderTemplate(options, xmlNodeItem, appliesTo, language)
                    Case ExecutionFlags.Option1
                        Me.AddHeaderTemplate(options, xmlNodeItem, appliesTo, ExecutionFlags.Option4)
                        Me.AddHeaderTemplate(options, xmlNodeItem, appliesTo, ExecutionFlags.Option2)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each template is made active, with empty Notes and the given HeaderKinds, and its text
    ''' passes through ReplaceOldTokens. No check is made for an identical template already present
    ''' in options.Templates.
    ''' </summary>
    Private Sub AddHeaderTemplate(ByVal options As ConfigReader, ByVal xmlNode As XmlNode, ByVal appliesTo As HeaderKinds, ByVal language As ExecutionFlags)
        Dim element As TemplateInfo

        element = New TemplateInfo(Me._host)
        element.SetActive(True)
        element.Description = Me.ReadString(xmlNode, "Description")
        element.Language = language
        element.Notes = ""
        element.Text = Me.ReplaceOldTokens(Me.ReadString(xmlNode, "Text"))
        element.SetAppliesTo(appliesTo)
        options.Templates.Add(element)
    End Sub

#End Region

#Region " Reviews "

    ''' <summary>
    ''' Gets the key of the rule of type TReview from the host's ReviewQualityCommand, then adds
    ''' that key to ReviewsBeforeBuild when the section's ReviewBeforeBuild text reads Yes or Ask.
    ''' No, missing or unknown text adds nothing. The key is looked up before the value is read, so
    ''' the lookup happens even when nothing is added.
    ''' </summary>
    Private Sub ImportReviewBeforeBuild(Of TReview As ReviewItem)(ByVal options As ReviewContext, ByVal xmlNode As XmlNode)
        If Not xmlNode Is Nothing Then
            Dim value As YesNoValue
            Dim review As ReviewQualityCommand = Me._host.GetCommand(Of ReviewQualityCommand)()
            Dim name As String
            Dim reviewInstance As TReview = review.FindRuleOfType(Of TReview)()
            name = reviewInstance.Key
            value = Me.ReadYesNoAsk(xmlNode, "ReviewBeforeBuild")
            Select Case value
                ' Ask counts the same as Yes here, because the list only stores keys and has no
                ' place for an ask state.
                Case YesNoValue.Yes, YesNoValue.Ask
                    options.ReviewsBeforeBuild.Add(name)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Passes each TextReview child to ImportTextReview with the same kind. xmlNode must not be
    ''' Nothing; ImportReviews checks it before calling.
    ''' </summary>
    Private Sub ImportTextReviews(ByVal options As ReviewContext, ByVal xmlNode As XmlNode, ByVal reviewKind As TextReviewKind)
        Dim xmlNodes As XmlNodeList
        xmlNodes = xmlNode.SelectNodes("TextReview")
        If Not xmlNodes Is Nothing Then
            For Each xmlNodeItem As XmlNode In xmlNodes
                Me.ImportTextReview(options, xmlNodeItem, reviewKind)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads TargetNetLanguage, which is a different element from the TargetLanguage read for
    ''' templates. Unless that reads as Option1 (Any, missing or unknown), it adds a File-level
    ''' Choice condition on FileCodeModel.Language, whose text is RuleNode's language name and whose
    ''' value is the language GUID.
    ''' </summary>
    Private Sub AddLanguageCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal xmlNode As XmlNode)
        Dim language As ExecutionFlags
        language = Me.ReadLanguage(xmlNode, "TargetNetLanguage")
        If language <> ExecutionFlags.Option1 Then
            Dim languageGuid As String
            Dim languageName As String
            languageGuid = RuleNode.GetLanguageGuid(language)
            languageName = RuleNode.GetLanguageName(language)
            ' A single value with OperatorOneOfSelectedValues still goes into MultipleValues, as
            ' the list overload of AddCondition decides.
            Me.AddCondition(rule, Definitions.RuleKind.File, "Language", "FileCodeModel.Language", PropertyKind.Choice, CountOperatorKind.OperatorOneOfSelectedValues, languageName, languageGuid)
        End If
    End Sub

    ''' <summary>
    ''' Applies only to Member-level rules. It turns the PropertyProcedureSubLevel bits into
    ''' MemberRole values and adds one Choice condition listing them, with
    ''' OperatorOneOfSelectedValues. Each entry's value is RuleNode.GetMethodKindName and its text
    ''' is the member kind text for Option1. ReadLevels yields Member only when one of the same bits
    ''' is set, so the list here is never empty.
    ''' </summary>
    Private Sub AddMethodKindCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal xmlNode As XmlNode, ByVal level As Definitions.RuleKind)

        ' Add method kind
        Dim roles As List(Of MemberRole)
        Dim methodKindValue As PropertyValue
        Dim item As MemberRole
        Dim methodKinds As New List(Of PropertyValue)
        If level = Definitions.RuleKind.Member Then
            roles = Me.ReadMemberRoles(xmlNode)
            For Each item In roles
                methodKindValue = New PropertyValue(Me._host)
                methodKindValue.Value = RuleNode.GetMethodKindName(item)
                methodKindValue.Text = CodeModelItem.GetMemberKindText(Me._host, item, ExecutionFlags.Option1)
                methodKinds.Add(methodKindValue)
            Next
            Me.AddCondition(rule, Definitions.RuleKind.Member, "MethodKind", "MethodKind", PropertyKind.Choice, CountOperatorKind.OperatorOneOfSelectedValues, methodKinds)
        End If

    End Sub

    ''' <summary>
    ''' Maps ProjectItemSubtype to a File-level condition on Name using OperatorEndingWith over a
    ''' fixed list of extensions: Code gives two, HTML five and Text one. Any other value adds no
    ''' file-type condition. The single Text extension ends up in SingleValue inside AddCondition,
    ''' while the longer lists go to MultipleValues.
    ''' </summary>
    Private Sub AddFileTypeCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal xmlNode As XmlNode)
        Dim fileType As String
        fileType = Me.ReadString(xmlNode, "ProjectItemSubtype")
        Select Case fileType
            Case "Code"
                Me.AddCondition(rule, Definitions.RuleKind.File, "(Name)", "Name", PropertyKind.Text, CountOperatorKind.OperatorEndingWith, New String() {".vb", ".cs"})
            Case "HTML"
                Me.AddCondition(rule, Definitions.RuleKind.File, "(Name)", "Name", PropertyKind.Text, CountOperatorKind.OperatorEndingWith, New String() {".aspx", ".asmx", ".ascx", ".htm", ".html"})
            Case "Text"
                Me.AddCondition(rule, Definitions.RuleKind.File, "(Name)", "Name", PropertyKind.Text, CountOperatorKind.OperatorEndingWith, New String() {".txt"})
        End Select
    End Sub

    ''' <summary>
    ''' Adds a Matching condition on Name, at the rule's own level, when NameMatching is non-empty.
    ''' The pattern serves as both the display text and the value, and it is not passed through
    ''' ConvertWildcards.
    ''' </summary>
    Private Sub AddNameCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal xmlNode As XmlNode, ByVal level As Definitions.RuleKind)
        Dim value As String
        value = Me.ReadString(xmlNode, "NameMatching")
        If value <> "" Then
            Me.AddCondition(rule, level, "(Name)", "Name", PropertyKind.Text, CountOperatorKind.OperatorMatching, value, value)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the rule's own Condition, not an entry in GetConditions, to test the Code property.
    ''' The operator depends on reviewKind and the find options. The Text value is first converted
    ''' from wildcards when that flag is set and then passed through ReplaceOldTokens; for example,
    ''' "Dim *" with the wildcards bit set becomes "Dim .*". Value and Text receive the same string.
    ''' </summary>
    Private Sub SetTextCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal xmlNode As XmlNode, ByVal reviewKind As TextReviewKind)
        Dim findOptions As FindOption
        Dim matchOperator As CountOperatorKind

        rule.Condition.DisplayName = "Code"
        rule.Condition.PropertyName = "Code"

        ' Contains text
        rule.Condition.PropertyKind = PropertyKind.Text

        ' Options
        findOptions = Me.ReadFindOptions(xmlNode)

        ' Rule
        matchOperator = Me.GetTextOperator(xmlNode, reviewKind, findOptions)
        rule.Condition.ComparisonOperator = matchOperator

        ' Text
        Dim text As String
        text = Me.ReadString(xmlNode, "Text")
        text = Me.ConvertWildcards(text, findOptions)
        ' Tokens are renamed after the wildcard conversion. The token names contain neither "?"
        ' nor "*", so the order does not alter them.
        text = Me.ReplaceOldTokens(text)
        rule.Condition.Values.SingleValue.Value = text
        rule.Condition.Values.SingleValue.Text = text
    End Sub

    ''' <summary>
    ''' Builds one ObjectPropertiesConditionCheck for one level. It is active when Active reads "1",
    ''' takes its description and explanation from Description and Comment, has an empty id,
    ''' assembly and control type, and uses MatchAll. Conditions are added in the order language,
    ''' file type, name and method kind, and the code-text test is set last. The finished rule is
    ''' appended to choices.
    ''' </summary>
    Private Sub AddTextReviewRule(ByVal choices As List(Of ProgrammingRuleBase), ByVal xmlNode As XmlNode, ByVal level As Definitions.RuleKind, ByVal reviewKind As TextReviewKind)
        Dim rule As ObjectPropertiesConditionCheck
        rule = New ObjectPropertiesConditionCheck(Me._host)

        DirectCast(rule, RuleNode).SetActive(Me.ReadBoolean(xmlNode, "Active"))

        rule.SetId("")

        ' Description
        rule.SetDescription(Me.ReadString(xmlNode, "Description"))

        ' Comment
        rule.SetExplanation(Me.ReadString(xmlNode, "Comment"))

        rule.SetHowToFix("")

        ' Level
        rule.SetRuleKind(level)

        rule.SetAssemblyName("")

        rule.SetControlTypeFullName("")

        rule.SetConditionsOperator(ConditionsOperator.MatchAll)

        ' Language
        Me.AddLanguageCondition(rule, xmlNode)
        ' File type
        Me.AddFileTypeCondition(rule, xmlNode)
        ' Name
        Me.AddNameCondition(rule, xmlNode, level)
        ' Method kind
        Me.AddMethodKindCondition(rule, xmlNode, level)

        ' Text
        Me.SetTextCondition(rule, xmlNode, reviewKind)

        ' Add rule
        choices.Add(rule)
    End Sub

    ''' <summary>
    ''' Turns the Options integer, read as EnvDTE.vsFindOptions bits, into this program's FindOption
    ''' flags. For example, a value with the MatchCase and Wildcards bits set gives MatchCase Or
    ''' Wildcards. Flags collected before an exception are kept and returned.
    ''' </summary>
    Private Function ReadFindOptions(ByVal xmlNode As XmlNode) As FindOption
        Dim options As FindOption
        Dim textReviewOptions As EnvDTE.vsFindOptions
        Dim value As Integer

        options = FindOption.None
        ' ReadInteger returns 0 for a missing or unparsable value, which yields FindOption.None.
        ' Only the four vsFindOptions bits tested below are carried over.
        value = Me.ReadInteger(xmlNode, "Options")
        Try
            textReviewOptions = CType(value, EnvDTE.vsFindOptions)
            If (textReviewOptions And EnvDTE.vsFindOptions.vsFindOptionsMatchCase) <> 0 Then
                options = options Or FindOption.MatchCase
            End If
            If (textReviewOptions And EnvDTE.vsFindOptions.vsFindOptionsMatchWholeWord) <> 0 Then
                options = options Or FindOption.MatchWholeWord
            End If
            If (textReviewOptions And EnvDTE.vsFindOptions.vsFindOptionsWildcards) <> 0 Then
                options = options Or FindOption.Wildcards
            End If
            If (textReviewOptions And EnvDTE.vsFindOptions.vsFindOptionsRegularExpression) <> 0 Then
                options = options Or FindOption.RegularExpression
            End If
        Catch ex As Exception
            ' Exceptions that FilterHelper.IsFatalException flags are rethrown unchanged with
            ' Throw, and all others are dropped.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return options
    End Function

    ''' <summary>
    ''' Chooses the comparison operator for the code-text condition. When the Wildcards or
    ''' RegularExpression flag is set, forbidden text uses OperatorNotMatching and mandatory text
    ''' uses OperatorMatching; plain text uses NotMatchesOutsideStrings or MatchesOutsideStrings
    ''' instead. MatchCase and MatchWholeWord do not affect the choice, and xmlNode is not read. For
    ''' example, Forbidden with Wildcards gives OperatorNotMatching.
    ''' </summary>
    Private Function GetTextOperator(ByVal xmlNode As XmlNode, ByVal reviewKind As TextReviewKind, ByVal options As FindOption) As CountOperatorKind
        Dim textOperator As CountOperatorKind
        Select Case reviewKind
            Case TextReviewKind.Forbidden
                ' Forbidden text
                If (options And FindOption.Wildcards) <> 0 Then
                    textOperator = CountOperatorKind.OperatorNotMatching
                ElseIf (options And FindOption.RegularExpression) <> 0 Then
                    textOperator = CountOperatorKind.OperatorNotMatching
                Else
                    ' match everywhere except in strings
                    textOperator = CountOperatorKind.NotMatchesOutsideStrings
                End If
            Case TextReviewKind.Mandatory
                ' Mandatory text
                If (options And FindOption.Wildcards) <> 0 Then
                    textOperator = CountOperatorKind.OperatorMatching
                ElseIf (options And FindOption.RegularExpression) <> 0 Then
                    textOperator = CountOperatorKind.OperatorMatching
                Else
                    ' match everywhere except in strings
                    textOperator = CountOperatorKind.MatchesOutsideStrings
                End If
        End Select

        Return textOperator
    End Function

    ''' <summary>
    ''' When ReviewBeforeBuild reads exactly "1" (a ReadBoolean flag, unlike the Yes/No/Ask text
    ''' used by ImportReviewBeforeBuild), the key of the ProgrammingRulesReviewCheck rule is added
    ''' to ReviewsBeforeBuild. Then one rule per level from ReadLevels is added to the Rules of the
    ''' ReviewSession. For example, Level Class with ClassSubLevel 5 gives ClassPublic and
    ''' ClassProtected, so two rules with the same conditions but different levels are added. An
    ''' empty level list adds no rules.
    ''' </summary>
    Private Sub ImportTextReview(ByVal options As ReviewContext, ByVal xmlNode As XmlNode, ByVal reviewKind As TextReviewKind)
        Dim levels As List(Of Definitions.RuleKind)
        Dim session As ReviewSession
        Dim review As ReviewQualityCommand
        Dim id As String
        Dim level As Definitions.RuleKind
        If Not xmlNode Is Nothing Then
            If Me.ReadBoolean(xmlNode, "ReviewBeforeBuild") Then
                review = Me._host.GetCommand(Of ReviewQualityCommand)()
                ' Every TextReview element shares this single key. No key is created for each text
                ' entry.
                id = review.FindRuleOfType(Of ProgrammingRulesReviewCheck)().Key
                options.ReviewsBeforeBuild.Add(id)
            End If
            ' The session is fetched and rules are added whether or not the build flag was set.
            session = options.GetReview(Of ReviewSession)()
            ' Rules
            levels = Me.ReadLevels(xmlNode)
            For Each level In levels
                Me.AddTextReviewRule(session.Rules, xmlNode, level, reviewKind)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Decodes the PropertyProcedureSubLevel bits into MemberRole values: 2 Property, 4 Indexer, 8
    ''' Sub, 16 Function, 32 Event, 64 Delegate, 256 DeclareSub, 512 DeclareFunction, 1024 Operator,
    ''' 2048 Constant and 4096 Constructor. Bits 1 and 128 are not member roles, since ReadLevels
    ''' uses them for Namespace and CodeRegion. For example, 24 (8 + 16) gives Sub and then
    ''' Function. The list follows the order of the checks, with Constructor before Operator and
    ''' Constant.
    ''' </summary>
    Private Function ReadMemberRoles(ByVal xmlNode As XmlNode) As List(Of MemberRole)
        Dim value As Integer
        Dim levels As New List(Of MemberRole)
        value = Me.ReadInteger(xmlNode, "PropertyProcedureSubLevel")

        If (value And 2) <> 0 Then
            levels.Add(MemberRole.Property)
        End If
        If (value And 4) <> 0 Then
            levels.Add(MemberRole.Indexer)
        End If
        If (value And 8) <> 0 Then
            levels.Add(MemberRole.Sub)
        End If
        If (value And 16) <> 0 Then
            levels.Add(MemberRole.Function)
        End If
        If (value And 32) <> 0 Then
            levels.Add(MemberRole.Event)
        End If
        If (value And 64) <> 0 Then
            levels.Add(MemberRole.Delegate)
        End If
        If (value And 256) <> 0 Then
            levels.Add(MemberRole.DeclareSub)
        End If
        If (value And 512) <> 0 Then
            levels.Add(MemberRole.DeclareFunction)
        End If
        If (value And 4096) <> 0 Then
            levels.Add(MemberRole.Constructor)
        End If
        If (value And 1024) <> 0 Then
            levels.Add(MemberRole.Operator)
        End If
        If (value And 2048) <> 0 Then
            levels.Add(MemberRole.Constant)
        End If

        Return levels
    End Function

    ''' <summary>
    ''' Turns the Level word and its sub-level bits into rule levels. File gives File alone. Class
    ''' reads ClassSubLevel bits 1, 2, 4 and 8 as ClassPublic, ClassFriend, ClassProtected and
    ''' ClassPrivate. PropertyOrProcedure reads PropertyProcedureSubLevel: bit 1 adds Namespace, bit
    ''' 128 adds CodeRegion, and any member bit adds a single Member level. For example, 25 (1 + 8 +
    ''' 16) gives Namespace and Member. Any other Level word, or no set bits, gives an empty list.
    ''' </summary>
    Private Function ReadLevels(ByVal xmlNode As XmlNode) As List(Of Definitions.RuleKind)
        Dim levels As New List(Of Definitions.RuleKind)
        Dim value As Integer
        Dim level As String

        ' Read sub-level the option was applied to
        level = Me.ReadString(xmlNode, "Level")
        Select Case level

            Case "File"
                levels.Add(Definitions.RuleKind.File)
            Case "Class"
                value = Me.ReadInteger(xmlNode, "ClassSubLevel")
                If (value And 1) <> 0 Then
                    levels.Add(Definitions.RuleKind.ClassPublic)
                End If
                If (value And 2) <> 0 Then
                    levels.Add(Definitions.RuleKind.ClassFriend)
                End If
                If (value And 4) <> 0 Then
                    levels.Add(Definitions.RuleKind.ClassProtected)
                End If
                If (value And 8) <> 0 Then
                    levels.Add(Definitions.RuleKind.ClassPrivate)
                End If
            Case "PropertyOrProcedure"
                value = Me.ReadInteger(xmlNode, "PropertyProcedureSubLevel")
                If (value And 1) <> 0 Then
                    levels.Add(Definitions.RuleKind.Namespace)
                End If
                If (value And 128) <> 0 Then
                    levels.Add(Definitions.RuleKind.CodeRegion)
                End If
                ' This bit set must match the bits ReadMemberRoles decodes; otherwise a Member
                ' rule could get a method-kind condition with no values.
                If ((value And 2) <> 0) Or _
                    ((value And 4) <> 0) Or _
                    ((value And 8) <> 0) Or _
                    ((value And 16) <> 0) Or _
                    ((value And 32) <> 0) Or _
                    ((value And 64) <> 0) Or _
                    ((value And 256) <> 0) Or _
                    ((value And 512) <> 0) Or _
                    ((value And 4096) <> 0) Or _
                    ((value And 1024) <> 0) Or _
                    ((value And 2048) <> 0) _
                    Then
                    levels.Add(Definitions.RuleKind.Member)
                End If
        End Select

        Return levels
    End Function

    ''' <summary>
    ''' Wraps one text/value pair in a single-item list and hands it to the list overload, where the
    ''' operator decides between SingleValue and MultipleValues.
    ''' </summary>
    Private Sub AddCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal level As Definitions.RuleKind, ByVal displayName As String, ByVal propertyName As String, ByVal kind As PropertyKind, ByVal matchOperator As CountOperatorKind, ByVal value As String, ByVal itemValue As Object)
        Dim items As New List(Of PropertyValue)
        Dim item As PropertyValue
        item = New PropertyValue(Me._host)
        item.Text = value
        item.Value = itemValue
        items.Add(item)
        Me.AddCondition(rule, level, displayName, propertyName, kind, matchOperator, items)
    End Sub

    ''' <summary>
    ''' Creates one PropertyValue per string, using the same string as both text and value, then
    ''' hands the list to the list overload. An empty array gives an empty list.
    ''' </summary>
    Private Sub AddCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal level As Definitions.RuleKind, ByVal displayName As String, ByVal propertyName As String, ByVal kind As PropertyKind, ByVal matchOperator As CountOperatorKind, ByVal values() As String)
        Dim items As New List(Of PropertyValue)
        Dim item As PropertyValue

        For Each value As String In values
            item = New PropertyValue(Me._host)
            item.Text = value
            item.Value = value
            items.Add(item)
        Next

        Me.AddCondition(rule, level, displayName, propertyName, kind, matchOperator, items)
    End Sub

    ''' <summary>
    ''' Creates a WhenCondition for the given level, property and operator, and appends it to
    ''' rule.GetConditions(). When there is more than one item, all of them go into MultipleValues.
    ''' With one item or none, the four set-membership operators still use MultipleValues, while any
    ''' other operator copies item 0 into SingleValue. So callers must pass at least one item unless
    ''' they use one of those four operators.
    ''' </summary>
    Private Sub AddCondition(ByVal rule As ObjectPropertiesConditionCheck, ByVal level As Definitions.RuleKind, ByVal displayName As String, ByVal propertyName As String, ByVal kind As PropertyKind, ByVal matchOperator As CountOperatorKind, ByVal items As List(Of PropertyValue))
        Dim condition As WhenCondition
        Dim item As PropertyValue
        condition = New WhenCondition(Me._host)
        condition.Kind = level
        condition.DisplayName = displayName
        condition.PropertyName = propertyName
        condition.PropertyKind = kind
        condition.ComparisonOperator = matchOperator

        If items.Count > 1 Then
            For Each item In items
                condition.Values.MultipleValues.Add(item)
            Next
        Else
            Select Case matchOperator
                Case CountOperatorKind.OperatorOneOfSelectedValues, CountOperatorKind.OperatorNotInSelectedValues, CountOperatorKind.OperatorOneOrMoreOfSelectedValues, CountOperatorKind.OperatorNoneOfSelectedValues
                    For Each item In items
                        condition.Values.MultipleValues.Add(item)
                    Next
                Case Else
                    item = items.Item(0)
                    condition.Values.SingleValue.Value = item.Value
                    condition.Values.SingleValue.Text = item.Text
            End Select
        End If

        rule.GetConditions().Add(condition)
    End Sub
#End Region

#Region " Sort code elements "

    ''' <summary>
    ''' Resets the sort page. Only when the section exists does it empty every element group of both
    ''' ChildrenPage and ParentPage, load priorities into a new SortPriorities, and expand them
    ''' through ApplySortPriorities. When the section is missing, the groups keep whatever Reset
    ''' produced.
    ''' </summary>
    Private Sub ImportSortCodeElements(ByVal xmlNode As XmlNode)
        Dim priorities As SortPriorities
        Dim sortOptions As SortCodeElementsAdminOptionsPage = Me._host.OptionsManager.GetPage(Of SortCodeElementsAdminOptionsPage)()
        sortOptions.Reset()
        If Not xmlNode Is Nothing Then
            Me.ClearGroups(CType(sortOptions.ChildrenPage, SortOptionsBase))
            Me.ClearGroups(CType(sortOptions.ParentPage, SortOptionsBase))
            ' Set priorities
            priorities = New SortPriorities(Me)
            priorities.Load(xmlNode)
            Me.ApplySortPriorities(sortOptions, priorities)
        End If
    End Sub

    ''' <summary>
    ''' For Option4 and then Option2, walks priority ranks from 1 to KindCount. At each rank it adds
    ''' elements for the first kind whose priority equals that rank, so kinds are appended to each
    ''' container's list in rank order. For example, Constructor at 1 and Property at 2 puts
    ''' constructors before properties and indexers. A rank that no kind holds adds nothing, two
    ''' kinds on one rank add only the one tested first, and priorities of 0 or above KindCount are
    ''' never reached.
    ''' </summary>
    Private Sub ApplySortPriorities(ByVal sortOptions As SortCodeElementsAdminOptionsPage, ByVal priorities As SortPriorities)
        Dim list As SortOptionsBase
        Dim language As ExecutionFlags

        Dim languages(1) As ExecutionFlags
        languages(0) = ExecutionFlags.Option4
        languages(1) = ExecutionFlags.Option2

        For Each language In languages

            ' GetPage(language) returns the sort list for that language, and each language gets
            ' its own full pass over the ranks.
            list = sortOptions.GetPage(language)

            Dim i As Integer
            For i = 1 To SortPriorities.KindCount

                If priorities.Priority(SortPriorities.PriorityKindNamespace) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Namespace, AccessLevel.NotSet, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindClass) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Class, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindModule) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Module, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindStructure) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Structure, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindInterface) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Interface, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindDelegate) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Delegate, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindEnum) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Enum, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindEvent) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Event, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindProperty) = i Then
                    ' Properties and indexers share one priority, so both are added at the same
                    ' rank, properties first.
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Property, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Indexer, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindFunction) = i Then
                    ' Functions are placed container by container with explicit contexts, instead
                    ' of going through AddSortElementsForAllContainers. Option4 adds class,
                    ' structure and interface entries. Option2 also adds a Module entry and
                    ' ccfNotDeclare for containers other than interfaces. Interface entries carry
                    ' only ccfMethodWithReturnType.
                    If language = ExecutionFlags.Option4 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfNotExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfNotExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Interface, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType, SortingCriteria.None)
                    ElseIf language = ExecutionFlags.Option2 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Interface, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Module, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                    End If
                ElseIf priorities.Priority(SortPriorities.PriorityKindSub) = i Then
                    ' Subs follow the same per-language pattern as functions, using
                    ' ccfMethodWithoutReturnType.
                    If language = ExecutionFlags.Option4 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfNotExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfNotExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Interface, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType, SortingCriteria.None)
                    ElseIf language = ExecutionFlags.Option2 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Interface, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Module, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfNotExtern Or ChildContextKind.ccfNotDeclare, SortingCriteria.None)
                    End If
                ElseIf priorities.Priority(SortPriorities.PriorityKindDeclareFunction) = i Then
                    ' Declare functions get no interface entry. Option2 adds ccfDeclare and a
                    ' Module entry, while Option4 uses only ccfExtern.
                    If language = ExecutionFlags.Option4 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfExtern, SortingCriteria.None)
                    ElseIf language = ExecutionFlags.Option2 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Module, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                    End If
                ElseIf priorities.Priority(SortPriorities.PriorityKindDeclareSub) = i Then
                    ' Declare subs mirror declare functions, using ccfMethodWithoutReturnType.
                    If language = ExecutionFlags.Option4 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfExtern, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfExtern, SortingCriteria.None)
                    ElseIf language = ExecutionFlags.Option2 Then
                        Me.AddSortElements(list, priorities, DeclarationKind.Class, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Structure, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                        Me.AddSortElements(list, priorities, DeclarationKind.Module, CodeElementKind.Method, AccessLevel.NoModifier, ChildContextKind.ccfMethodWithoutReturnType Or ChildContextKind.ccfExtern Or ChildContextKind.ccfDeclare, SortingCriteria.None)
                    End If
                ElseIf priorities.Priority(SortPriorities.PriorityKindConstructor) = i Then
                    ' The remaining kinds go through AddSortElementsForAllContainers, which uses
                    ' IsChildKind to skip containers that cannot hold them.
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Constructor, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindOperator) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Operator, AccessLevel.NotSet, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindConstant) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Constant, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                ElseIf priorities.Priority(SortPriorities.PriorityKindVariable) = i Then
                    Me.AddSortElementsForAllContainers(list, priorities, CodeElementKind.Variable, AccessLevel.NoModifier, ChildContextKind.ccfAny, SortingCriteria.None)
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Returns True when elementKind appears in CodeElementRules.GetChildKinds for this language
    ''' and container. It is a linear search that stops at the first match.
    ''' </summary>
    Private Function IsChildKind(ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean
        Dim kinds As CodeElementKind()
        Dim item As CodeElementKind
        result = False

        kinds = CodeElementRules.GetChildKinds(language, containerKind)
        For Each item In kinds
            If item = elementKind Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns True when the requested AccessLevel shares at least one bit with the accesses
    ''' CodeElementRules allows for this container and element kind. Language plays no part in this
    ''' check.
    ''' </summary>
    Private Function HasAccess(ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel) As Boolean
        Dim result As Boolean
        Dim allowed As AccessLevel
        result = False

        allowed = CodeElementRules.GetAllowedAccesses(containerKind, elementKind)
        If (allowed And access) <> 0 Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same bit test as HasAccess, but against CodeElementRules.GetAllowedContexts, which does
    ''' depend on the language.
    ''' </summary>
    Private Function HasContext(ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal context As ChildContextKind, ByVal language As ExecutionFlags) As Boolean
        Dim result As Boolean
        Dim allowed As ChildContextKind
        result = False

        allowed = CodeElementRules.GetAllowedContexts(language, containerKind, elementKind)
        If (allowed And context) <> 0 Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Empties each list in GetElementGroups in place. The keys remain, so AddSortElements can
    ''' still find a list for each container kind. Clearing the values does not change the key
    ''' collection that is being enumerated.
    ''' </summary>
    Private Sub ClearGroups(ByVal sortOptions As SortOptionsBase)
        Dim containerKind As DeclarationKind

        For Each containerKind In sortOptions.GetElementGroups().Keys
            sortOptions.GetElementGroups()(containerKind).Clear()
        Next
    End Sub

    ''' <summary>
    ''' Builds a TextChildCodeElement with an empty Name and adds it unless liste.Contains already
    ''' reports an equal one. What counts as equal is decided by TextChildCodeElement itself.
    ''' </summary>
    Private Sub AddSortElement(ByVal liste As List(Of TextChildCodeElement), ByVal language As ExecutionFlags, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel, ByVal context As ChildContextKind, ByVal sorting As SortingCriteria)
        ' Create item
        Dim element As TextChildCodeElement
        element = New TextChildCodeElement(Me._host, language)
        element.Kind = elementKind
        element.Accesses = access
        element.Contexts = context
        element.Name = ""
        element.SortingCriteria = sorting

        ' Add item
        If Not liste.Contains(element) Then
            liste.Add(element)
        End If
    End Sub

    ''' <summary>
    ''' Returns requestedAccess when HasAccess allows it for the container and element kind, and
    ''' NotSet otherwise.
    ''' </summary>
    Private Function GetAccessIfAllowed(ByVal language As ExecutionFlags, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal value As AccessLevel, ByVal requestedAccess As AccessLevel) As AccessLevel
        Dim newValue As AccessLevel

        If Me.HasAccess(containerKind, elementKind, requestedAccess) Then
            newValue = requestedAccess
        Else
            newValue = AccessLevel.NotSet
        End If

        Return newValue
    End Function

    ''' <summary>
    ''' Walks scope ranks from 1 to ScopeCount and, at each rank, uses the scope whose priority
    ''' equals that rank if the container allows it. For example, Public at 1 and Private at 2 for a
    ''' class method adds a Public entry and then a Private entry. A rank that no scope holds keeps
    ''' the incoming access, so a NoModifier entry is added, and Contains prevents it from being
    ''' added twice.
    ''' </summary>
    Private Sub AddByScope(ByVal liste As List(Of TextChildCodeElement), ByVal language As ExecutionFlags, ByVal priorities As SortPriorities, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel, ByVal context As ChildContextKind, ByVal sorting As SortingCriteria)
        Dim i As Integer
        For i = 1 To SortPriorities.ScopeCount

            Dim newAccess As AccessLevel = access
            If priorities.Priority(SortPriorities.PriorityScopePublic) = i Then
                newAccess = Me.GetAccessIfAllowed(language, containerKind, elementKind, access, AccessLevel.PublicAccess)
            ElseIf priorities.Priority(SortPriorities.PriorityScopeProtected) = i Then
                newAccess = Me.GetAccessIfAllowed(language, containerKind, elementKind, access, AccessLevel.ProtectedAccess)
            ElseIf priorities.Priority(SortPriorities.PriorityScopeProtectedFriend) = i Then
                newAccess = Me.GetAccessIfAllowed(language, containerKind, elementKind, access, AccessLevel.ProtectedFriendAccess)
            ElseIf priorities.Priority(SortPriorities.PriorityScopeFriend) = i Then
                newAccess = Me.GetAccessIfAllowed(language, containerKind, elementKind, access, AccessLevel.FriendAccess)
            ElseIf priorities.Priority(SortPriorities.PriorityScopePrivate) = i Then
                newAccess = Me.GetAccessIfAllowed(language, containerKind, elementKind, access, AccessLevel.PrivateAccess)
            End If

            ' NotSet marks a scope the container does not allow, so nothing is added for that
            ' rank.
            If newAccess <> AccessLevel.NotSet Then
                Me.AddSortElement(liste, language, elementKind, newAccess, context, sorting)
            End If
        Next
    End Sub

    ''' <summary>
    ''' If the container allows requestedContext, it returns requestedContext alone when context is
    ''' ccfAny, and otherwise context Or requestedContext. If not allowed, context comes back
    ''' unchanged. For example, ccfMethodWithReturnType with ccfShared allowed gives
    ''' ccfMethodWithReturnType Or ccfShared.
    ''' </summary>
    Private Function GetContextIfAllowed(ByVal language As ExecutionFlags, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal context As ChildContextKind, ByVal requestedContext As ChildContextKind) As ChildContextKind
        Dim newValue As ChildContextKind
        If Me.HasContext(containerKind, elementKind, requestedContext, language) Then

            If context = ChildContextKind.ccfAny Then
                newValue = requestedContext
            Else
                newValue = context Or requestedContext
            End If
        Else
            newValue = context
        End If

        Return newValue
    End Function

    ''' <summary>
    ''' Walks instance ranks from 1 to InstanceCount, adding one element per rank with the shared or
    ''' non-shared context when the container allows it. When it does not, or no key holds that
    ''' rank, the element is added with the unchanged context, and AddSortElement's Contains check
    ''' skips it if an equal one is already present.
    ''' </summary>
    Private Sub AddByInstance(ByVal liste As List(Of TextChildCodeElement), ByVal language As ExecutionFlags, ByVal priorities As SortPriorities, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel, ByVal context As ChildContextKind, ByVal sorting As SortingCriteria)
        Dim i As Integer
        For i = 1 To SortPriorities.InstanceCount

            Dim newContext As ChildContextKind = context

            If priorities.Priority(SortPriorities.PriorityShared) = i Then
                newContext = Me.GetContextIfAllowed(language, containerKind, elementKind, context, ChildContextKind.ccfShared)
            ElseIf priorities.Priority(SortPriorities.PriorityInstance) = i Then
                newContext = Me.GetContextIfAllowed(language, containerKind, elementKind, context, ChildContextKind.ccfNotShared)
            End If

            Me.AddSortElement(liste, language, elementKind, access, newContext, sorting)
        Next
    End Sub

    ''' <summary>
    ''' Picks one expansion, according to which of PriorityName, PriorityScope and
    ''' PriorityInstanceShared is strictly the lowest. Name first adds a single entry, scope first
    ''' splits by access through AddByScope, and shared/instance first splits through AddByInstance.
    ''' If none is strictly lowest, for example when all three are equal, nothing is added for this
    ''' container.
    ''' </summary>
    Private Sub AddSortElements(ByVal sortOptions As SortOptionsBase, ByVal priorities As SortPriorities, ByVal containerKind As DeclarationKind, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel, ByVal context As ChildContextKind, ByVal sorting As SortingCriteria)
        Dim liste As List(Of TextChildCodeElement)

        ' containerKind must be a key of GetElementGroups(). The direct calls from
        ' ApplySortPriorities rely on Class, Structure, Interface and Module being present.
        liste = sortOptions.GetElementGroups()(containerKind)

        If priorities.Priority(SortPriorities.PriorityName) < priorities.Priority(SortPriorities.PriorityScope) And _
                        priorities.Priority(SortPriorities.PriorityName) < priorities.Priority(SortPriorities.PriorityInstanceShared) Then
            Me.AddSortElement(liste, sortOptions.Kind, elementKind, access, context, sorting)
        ElseIf priorities.Priority(SortPriorities.PriorityScope) < priorities.Priority(SortPriorities.PriorityName) And _
                        priorities.Priority(SortPriorities.PriorityScope) < priorities.Priority(SortPriorities.PriorityInstanceShared) Then
            ' AccessLevel.NotSet is passed for namespaces and operators. On the scope-first path
            ' it is widened to All, because splitting such elements by scope has no meaning. On
            ' the name-first and shared/instance paths the None value is kept as it is.
            If access = AccessLevel.NotSet Then
                Me.AddSortElement(liste, sortOptions.Kind, elementKind, AccessLevel.NoModifier, context, sorting)
            ElseIf containerKind = DeclarationKind.Interface Then
                Me.AddSortElement(liste, sortOptions.Kind, elementKind, AccessLevel.NoModifier, context, sorting)
            ElseIf containerKind = DeclarationKind.Module And elementKind = CodeElementKind.Constructor Then
                Me.AddSortElement(liste, sortOptions.Kind, elementKind, AccessLevel.NoModifier, context, sorting)
            Else
                Me.AddByScope(liste, sortOptions.Kind, priorities, containerKind, elementKind, access, context, sorting)
            End If
        ElseIf priorities.Priority(SortPriorities.PriorityInstanceShared) < priorities.Priority(SortPriorities.PriorityName) And _
                            priorities.Priority(SortPriorities.PriorityInstanceShared) < priorities.Priority(SortPriorities.PriorityScope) Then
            Me.AddByInstance(liste, sortOptions.Kind, priorities, containerKind, elementKind, access, context, sorting)
        End If

    End Sub

    ''' <summary>
    ''' Calls AddSortElements for each container kind in this page's groups that can hold
    ''' elementKind in the page's language, as IsChildKind reports.
    ''' </summary>
    Private Sub AddSortElementsForAllContainers(ByVal sortOptions As SortOptionsBase, ByVal priorities As SortPriorities, ByVal elementKind As CodeElementKind, ByVal access As AccessLevel, ByVal context As ChildContextKind, ByVal sorting As SortingCriteria)
        Dim containerKind As DeclarationKind

        For Each containerKind In sortOptions.GetElementGroups().Keys
            If Me.IsChildKind(containerKind, elementKind, sortOptions.Kind) Then
                Me.AddSortElements(sortOptions, priorities, containerKind, elementKind, access, context, sorting)
            End If
        Next

    End Sub
#End Region

#Region " Sort priorities "

    ''' <summary>
    ''' Holds integer priorities keyed by the shared key strings. Load reads one element per key
    ''' through the owner's ReadInteger, so a missing element stores 0 and malformed text is
    ''' reported and stored as 0. ApplySortPriorities, AddByScope and AddByInstance compare these
    ''' priorities against ranks counted from 1, so lower numbers are handled first, and
    ''' AddSortElements compares three of them directly.
    ''' </summary>
    Friend Class SortPriorities

#Region " Constants "

        ''' <summary>
        ''' These are the XML element names that Load reads and Save writes. Each has the same text
        ''' as the matching key field below, and Load and Save pass both explicitly.
        ''' </summary>
        Private Const PriorityNameElement As String = "PriorityName"
        Private Const PriorityScopeElement As String = "PriorityScope"
        Private Const PriorityKindElement As String = "PriorityKind"
        Private Const PriorityInstanceSharedElement As String = "PriorityInstanceShared"
        Private Const PriorityScopePublicElement As String = "PriorityScopePublic"
        Private Const PriorityScopePrivateElement As String = "PriorityScopePrivate"
        Private Const PriorityScopeProtectedElement As String = "PriorityScopeProtected"
        Private Const PriorityScopeFriendElement As String = "PriorityScopeFriend"
        Private Const PriorityScopeProtectedFriendElement As String = "PriorityScopeProtectedFriend"
        Private Const PriorityKindCodeRegionElement As String = "PriorityKindCodeRegion"
        Private Const PriorityKindNamespaceElement As String = "PriorityKindNamespace"
        Private Const PriorityKindClassElement As String = "PriorityKindClass"
        Private Const PriorityKindModuleElement As String = "PriorityKindModule"
        Private Const PriorityKindStructureElement As String = "PriorityKindStructure"
        Private Const PriorityKindInterfaceElement As String = "PriorityKindInterface"
        Private Const PriorityKindDelegateElement As String = "PriorityKindDelegate"
        Private Const PriorityKindEnumElement As String = "PriorityKindEnum"
        Private Const PriorityKindEventElement As String = "PriorityKindEvent"
        Private Const PriorityKindPropertyElement As String = "PriorityKindProperty"
        Private Const PriorityKindFunctionElement As String = "PriorityKindFunction"
        Private Const PriorityKindSubElement As String = "PriorityKindSub"
        Private Const PriorityKindDeclareFunctionElement As String = "PriorityKindDeclareFunction"
        Private Const PriorityKindDeclareSubElement As String = "PriorityKindDeclareSub"
        Private Const PriorityKindConstructorElement As String = "PriorityKindConstructor"
        Private Const PriorityKindOperatorElement As String = "PriorityKindOperator"
        Private Const PriorityKindConstantElement As String = "PriorityKindConstant"
        Private Const PriorityKindVariableElement As String = "PriorityKindVariable"
        Private Const PriorityInstanceElement As String = "PriorityInstance"
        Private Const PrioritySharedElement As String = "PriorityShared"

#End Region

#Region " Fields "

        Private _owner As OptionsUpgrade
        ''' <summary>
        ''' Maps key strings to boxed Integer values, and is filled only through the Priority
        ''' setter.
        ''' </summary>
        Private _priorities As New Hashtable()

        Friend Shared ReadOnly GroupCount As Integer = 4
        ''' <summary>
        ''' ScopeCount, KindCount and InstanceCount bound the rank loops in AddByScope,
        ''' ApplySortPriorities and AddByInstance. ScopeCount matches the five scope keys, and
        ''' InstanceCount matches the two instance keys.
        ''' </summary>
        Friend Shared ReadOnly ScopeCount As Integer = 5
        Friend Shared ReadOnly KindCount As Integer = 18
        Friend Shared ReadOnly InstanceCount As Integer = 2
        Friend Shared ReadOnly PriorityName As String = "PriorityName"
        Friend Shared ReadOnly PriorityScope As String = "PriorityScope"
        Friend Shared ReadOnly PriorityKind As String = "PriorityKind"
        Friend Shared ReadOnly PriorityInstanceShared As String = "PriorityInstanceShared"
        Friend Shared ReadOnly PriorityScopePublic As String = "PriorityScopePublic"
        Friend Shared ReadOnly PriorityScopePrivate As String = "PriorityScopePrivate"
        Friend Shared ReadOnly PriorityScopeProtected As String = "PriorityScopeProtected"
        Friend Shared ReadOnly PriorityScopeFriend As String = "PriorityScopeFriend"
        Friend Shared ReadOnly PriorityScopeProtectedFriend As String = "PriorityScopeProtectedFriend"
        Friend Shared ReadOnly PriorityKindCodeRegion As String = "PriorityKindCodeRegion"
        Friend Shared ReadOnly PriorityKindNamespace As String = "PriorityKindNamespace"
        Friend Shared ReadOnly PriorityKindClass As String = "PriorityKindClass"
        Friend Shared ReadOnly PriorityKindModule As String = "PriorityKindModule"
        Friend Shared ReadOnly PriorityKindStructure As String = "PriorityKindStructure"
        Friend Shared ReadOnly PriorityKindInterface As String = "PriorityKindInterface"
        Friend Shared ReadOnly PriorityKindDelegate As String = "PriorityKindDelegate"
        Friend Shared ReadOnly PriorityKindEnum As String = "PriorityKindEnum"
        Friend Shared ReadOnly PriorityKindEvent As String = "PriorityKindEvent"
        Friend Shared ReadOnly PriorityKindProperty As String = "PriorityKindProperty"
        Friend Shared ReadOnly PriorityKindFunction As String = "PriorityKindFunction"
        Friend Shared ReadOnly PriorityKindSub As String = "PriorityKindSub"
        Friend Shared ReadOnly PriorityKindDeclareFunction As String = "PriorityKindDeclareFunction"
        Friend Shared ReadOnly PriorityKindDeclareSub As String = "PriorityKindDeclareSub"
        Friend Shared ReadOnly PriorityKindConstructor As String = "PriorityKindConstructor"
        Friend Shared ReadOnly PriorityKindOperator As String = "PriorityKindOperator"
        Friend Shared ReadOnly PriorityKindConstant As String = "PriorityKindConstant"
        Friend Shared ReadOnly PriorityKindVariable As String = "PriorityKindVariable"
        Friend Shared ReadOnly PriorityInstance As String = "PriorityInstance"
        Friend Shared ReadOnly PriorityShared As String = "PriorityShared"
#End Region

#Region " Constructor "

        Friend Sub New(ByVal upgradeOptions As OptionsUpgrade)
            Me._owner = upgradeOptions
        End Sub
#End Region

#Region " Indexers "

        ''' <summary>
        ''' The setter uses Hashtable.Add, which throws ArgumentException when the key is already
        ''' present. So each key can be set only once per instance, and Load may run only once on
        ''' it.
        ''' </summary>
        Friend Property Priority(ByVal key As String) As Integer
            Get
                Return DirectCast(Me._priorities.Item(key), Integer)
            End Get
            Set(ByVal value As Integer)
                Me._priorities.Add(key, value)
            End Set
        End Property
#End Region

#Region " Methods "

        ''' <summary>
        ''' A nested class can call its owner's Private members, so the owner's ReadInteger,
        ''' together with its error reporting, is reused here.
        ''' </summary>
        Private Sub ReadPriority(ByVal xmlNode As XmlNode, ByVal innerNodeName As String, ByVal key As String)
            Me.Priority(key) = Me._owner.ReadInteger(xmlNode, innerNodeName)
        End Sub

        ''' <summary>
        ''' Writes one simple element whose text is the stored Integer's ToString.
        ''' </summary>
        Private Sub WritePriority(ByVal writer As XmlWriter, ByVal nodeName As String, ByVal key As String)
            writer.WriteElementString(nodeName, Me.Priority(key).ToString())
        End Sub

        ''' <summary>
        ''' Reads each of the 29 keys from its own element directly under xmlNode. The set and order
        ''' of keys match Save.
        ''' </summary>
        Friend Sub Load(ByVal xmlNode As XmlNode)
            Me.ReadPriority(xmlNode, PriorityNameElement, PriorityName)
            Me.ReadPriority(xmlNode, PriorityScopeElement, PriorityScope)
            Me.ReadPriority(xmlNode, PriorityKindElement, PriorityKind)
            Me.ReadPriority(xmlNode, PriorityInstanceSharedElement, PriorityInstanceShared)
            Me.ReadPriority(xmlNode, PriorityScopePublicElement, PriorityScopePublic)
            Me.ReadPriority(xmlNode, PriorityScopePrivateElement, PriorityScopePrivate)
            Me.ReadPriority(xmlNode, PriorityScopeProtectedElement, PriorityScopeProtected)
            Me.ReadPriority(xmlNode, PriorityScopeFriendElement, PriorityScopeFriend)
            Me.ReadPriority(xmlNode, PriorityScopeProtectedFriendElement, PriorityScopeProtectedFriend)
            Me.ReadPriority(xmlNode, PriorityKindCodeRegionElement, PriorityKindCodeRegion)
            Me.ReadPriority(xmlNode, PriorityKindNamespaceElement, PriorityKindNamespace)
            Me.ReadPriority(xmlNode, PriorityKindClassElement, PriorityKindClass)
            Me.ReadPriority(xmlNode, PriorityKindModuleElement, PriorityKindModule)
            Me.ReadPriority(xmlNode, PriorityKindStructureElement, PriorityKindStructure)
            Me.ReadPriority(xmlNode, PriorityKindInterfaceElement, PriorityKindInterface)
            Me.ReadPriority(xmlNode, PriorityKindDelegateElement, PriorityKindDelegate)
            Me.ReadPriority(xmlNode, PriorityKindEnumElement, PriorityKindEnum)
            Me.ReadPriority(xmlNode, PriorityKindEventElement, PriorityKindEvent)
            Me.ReadPriority(xmlNode, PriorityKindPropertyElement, PriorityKindProperty)
            Me.ReadPriority(xmlNode, PriorityKindFunctionElement, PriorityKindFunction)
            Me.ReadPriority(xmlNode, PriorityKindSubElement, PriorityKindSub)
            Me.ReadPriority(xmlNode, PriorityKindDeclareFunctionElement, PriorityKindDeclareFunction)
            Me.ReadPriority(xmlNode, PriorityKindDeclareSubElement, PriorityKindDeclareSub)
            Me.ReadPriority(xmlNode, PriorityKindConstructorElement, PriorityKindConstructor)
            Me.ReadPriority(xmlNode, PriorityKindOperatorElement, PriorityKindOperator)
            Me.ReadPriority(xmlNode, PriorityKindConstantElement, PriorityKindConstant)
            Me.ReadPriority(xmlNode, PriorityKindVariableElement, PriorityKindVariable)
            Me.ReadPriority(xmlNode, PriorityInstanceElement, PriorityInstance)
            Me.ReadPriority(xmlNode, PrioritySharedElement, PriorityShared)
        End Sub

        ''' <summary>
        ''' Writes the same 29 elements as Load, in the same order, as children at the writer's
        ''' current position. Load sets every key that this method reads.
        ''' </summary>
        Friend Sub Save(ByVal writer As XmlWriter)
            Me.WritePriority(writer, PriorityNameElement, PriorityName)
            Me.WritePriority(writer, PriorityScopeElement, PriorityScope)
            Me.WritePriority(writer, PriorityKindElement, PriorityKind)
            Me.WritePriority(writer, PriorityInstanceSharedElement, PriorityInstanceShared)
            Me.WritePriority(writer, PriorityScopePublicElement, PriorityScopePublic)
            Me.WritePriority(writer, PriorityScopePrivateElement, PriorityScopePrivate)
            Me.WritePriority(writer, PriorityScopeProtectedElement, PriorityScopeProtected)
            Me.WritePriority(writer, PriorityScopeFriendElement, PriorityScopeFriend)
            Me.WritePriority(writer, PriorityScopeProtectedFriendElement, PriorityScopeProtectedFriend)
            Me.WritePriority(writer, PriorityKindCodeRegionElement, PriorityKindCodeRegion)
            Me.WritePriority(writer, PriorityKindNamespaceElement, PriorityKindNamespace)
            Me.WritePriority(writer, PriorityKindClassElement, PriorityKindClass)
            Me.WritePriority(writer, PriorityKindModuleElement, PriorityKindModule)
            Me.WritePriority(writer, PriorityKindStructureElement, PriorityKindStructure)
            Me.WritePriority(writer, PriorityKindInterfaceElement, PriorityKindInterface)
            Me.WritePriority(writer, PriorityKindDelegateElement, PriorityKindDelegate)
            Me.WritePriority(writer, PriorityKindEnumElement, PriorityKindEnum)
            Me.WritePriority(writer, PriorityKindEventElement, PriorityKindEvent)
            Me.WritePriority(writer, PriorityKindPropertyElement, PriorityKindProperty)
            Me.WritePriority(writer, PriorityKindFunctionElement, PriorityKindFunction)
            Me.WritePriority(writer, PriorityKindSubElement, PriorityKindSub)
            Me.WritePriority(writer, PriorityKindDeclareFunctionElement, PriorityKindDeclareFunction)
            Me.WritePriority(writer, PriorityKindDeclareSubElement, PriorityKindDeclareSub)
            Me.WritePriority(writer, PriorityKindConstructorElement, PriorityKindConstructor)
            Me.WritePriority(writer, PriorityKindOperatorElement, PriorityKindOperator)
            Me.WritePriority(writer, PriorityKindConstantElement, PriorityKindConstant)
            Me.WritePriority(writer, PriorityKindVariableElement, PriorityKindVariable)
            Me.WritePriority(writer, PriorityInstanceElement, PriorityInstance)
            Me.WritePriority(writer, PrioritySharedElement, PriorityShared)
        End Sub
#End Region

    End Class

#End Region

    ''' <summary>
    ''' Tells mandatory text rules from forbidden ones. GetTextOperator uses it to choose between
    ''' matching and not-matching operators. No member has the value 0.
    ''' </summary>
    Private Enum TextReviewKind As Integer
        Mandatory = 1
        Forbidden = 2
    End Enum

End Class
