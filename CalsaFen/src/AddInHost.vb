Imports System.Globalization
Imports Microsoft.VisualStudio.CommandBars

''' <summary>
''' The add-in inside the IDE: created by CalsaFen7 once the IDE has its main window. Connect
''' creates one command object for every command class and every code operation, registers each
''' as a named IDE command and puts its button on the add-in's bars; the IDE then reaches the
''' commands by their full name through ExecuteCommand and GetCommandStatus. Disconnect removes
''' what Connect added. Everything else the add-in needs from the IDE goes through the members
''' below (texts, messages, error reports, services, tool windows, solution events).
''' </summary>
Friend NotInheritable Partial Class AddInHost
    Implements IWin32Window

    Private Const ToolsMenuName As String = "Tools"
    Private Const MenuBarName As String = "MenuBar"
    Private Const CodeWindowBarName As String = "Code Window"

    Friend Event SolutionOpened()
    Friend Event SolutionClosed()
    Friend Event FavoriteSolutionAdded(ByVal solutionFileName As String, ByVal scope As AddInSupport.OptionsScope)
    Friend Event FavoriteCodeElementAdded(ByVal item As FavoriteItem)
    Friend Event WindowShown(ByVal window As WindowWrapper)

    Private _ide As VisualStudioEnvironment
    Private _addIn As EnvDTE.AddIn
    Private _startupMode As AddInSupport.ConnectMode
    Private _connected As Boolean
    Private _runMode As Definitions.CommandDefinition = Definitions.CommandDefinition.Normal
    Private _openingSolution As Boolean
    Private _operationName As String = ""

    Private _commands As New List(Of CommandBase)
    Private _commandsByName As New Dictionary(Of String, CommandBase)(StringComparer.OrdinalIgnoreCase)
    Private _operations As New List(Of CodeOperationBase)
    Private _operationContexts As New OperationContextTable()
    Private _bars As New Dictionary(Of AddInSupport.CommandFlags2, CommandBar)
    Private _ownBars As New List(Of CommandBar)
    Private _menuPopup As CommandBarPopup
    Private _toolWindows As New Dictionary(Of Control, EnvDTE.Window)
    Private _openForms As New List(Of System.Windows.Forms.Form)

    Private _solutionManager As SolutionManager
    Private _themeManager As ThemeManager
    Private _softwareUpdater As SoftwareUpdater
    Private _resourceTables As StringResourceList

    ' The event sources are kept in fields: the IDE drops its handlers when they are collected.
    Private _solutionEvents As EnvDTE.SolutionEvents
    Private _windowEvents As EnvDTE.WindowEvents
    Private _documentEvents As EnvDTE.DocumentEvents
    Private _debuggerEvents As EnvDTE.DebuggerEvents
    Private _buildEvents As EnvDTE.BuildEvents

#Region "Connection"

    ''' <summary>
    ''' Returns True once every command is created and registered. A command class that fails to
    ''' build is reported and left out; the others still connect.
    ''' </summary>
    Friend Function Connect(ByVal ide As VisualStudioEnvironment, ByVal addIn As EnvDTE.AddIn, ByVal startupMode As AddInSupport.ConnectMode) As Boolean
        _ide = ide
        _addIn = addIn
        _startupMode = startupMode
        If CommandLineParameters IsNot Nothing AndAlso CommandLineParameters.IndexOf("/command", StringComparison.OrdinalIgnoreCase) >= 0 Then
            _runMode = Definitions.CommandDefinition.Automated
        End If

        _solutionManager = New SolutionManager(Me)
        Try
            _themeManager = New ThemeManager(Me)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ShowException(ex, "ThemeManager")
        End Try

        CreateCommands()
        If Not IO.File.Exists(OptionsManager.FilePath) Then
            ' First start: old options are imported, and the file is written.
            Try
                Call New OptionsUpgrade(Me).CheckOldOptions()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                ShowException(ex, "OptionsUpgrade")
            End Try
            OptionsManager.Save()
        End If
        RegisterCommands()
        AddBars()
        Try
            AttachEvents()
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ShowException(ex, "IDE events")
        End Try
        _connected = True
        OnSessionStarted()
        CheckUpdatesOnStartup()
        Return True
    End Function

    ''' <summary>
    ''' Removes the bars, buttons and named commands that Connect added and lets every operation
    ''' clean up. Key bindings of the named commands are lost with them.
    ''' </summary>
    Friend Sub Disconnect()
        DetachEvents()
        For Each hosted As KeyValuePair(Of Control, EnvDTE.Window) In _toolWindows
            If TypeOf hosted.Key Is IAssistantHost Then
                DirectCast(hosted.Key, IAssistantHost).UnInitialize()
            End If
            hosted.Value.Close()
        Next
        _toolWindows.Clear()
        For Each dialog As System.Windows.Forms.Form In _openForms.ToArray()
            dialog.Close()
        Next
        _openForms.Clear()
        RemoveBars()
        For Each command As CommandBase In _commands
            command.Unregister()
        Next
        For Each operation As CodeOperationBase In _operations
            operation.Terminate()
        Next
        _commands.Clear()
        _commandsByName.Clear()
        _operations.Clear()
        _operationContexts.Clear()
        _connected = False
    End Sub

    ''' <summary>
    ''' Releases what outlives Disconnect: the theme colours and the shell advise.
    ''' </summary>
    Friend Sub ReleaseResources()
        If _themeManager IsNot Nothing Then
            _themeManager.Shutdown()
            _themeManager = Nothing
        End If
    End Sub

    Private Sub CreateCommands()
        AddCommand(Function() New SortCodeElementsCommand(Me))
        AddCommand(Function() New SortSelectedLinesCommand(Me))
        AddCommand(Function() New SwitchAssignmentCommand(Me))
        AddCommand(Function() New AddCurrentCodeElementCommand(Me))
        AddCommand(Function() New FavoriteCodeElementsCommand(Me))
        AddCommand(Function() New AddCurrentSolutionToFavoritesCommand(Me))
        AddCommand(Function() New FavoriteSolutionsCommand(Me))
        AddCommand(Function() New ApplyDefaultPropertiesCommand(Me))
        AddCommand(Function() New ControlNameAssistantCommand(Me))
        AddCommand(Function() New TabIndexAssistantCommand(Me))
        AddCommand(Function() New ControlExplorerCommand(Me))
        AddCommand(Function() New CollapseSolutionProjectsCommand(Me))
        AddCommand(Function() New OpenBuildOutputFolderCommand(Me))
        AddCommand(Function() New OpenFolderOnDiskCommand(Me, AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project Or AddInSupport.CommandFlags2.ProjectItems))
        AddCommand(Function() New ReloadActiveDocumentFromDiskCommand(Me))
        AddCommand(Function() New HelpCommand(Me))
        AddCommand(Function() New OptionsCommand(Me))
        AddCommand(Function() New NextResultCommand(Me))
        AddCommand(Function() New PreviousResultCommand(Me))
        AddCommand(Function() New ExpandKeywordCommand(Me))
        AddCommand(Function() New MessageBoxAssistant(Me))
        AddCommand(Function() New ConvertFieldToPropertyCommand(Me))
        AddCommand(Function() New NewMethodAssistantCommand(Me))
        AddCommand(Function() New GoToBeginningOfClassCommand(Me))
        AddCommand(Function() New GoToEndOfClassCommand(Me))
        AddCommand(Function() New GoToBeginningOfMethodCommand(Me))
        AddCommand(Function() New GoToEndOfMethodCommand(Me))
        AddCommand(Function() New InsertCodeElementHeaderCommand(Me))

        AddOperation(New StatisticsCommand())
        AddOperation(New ReviewQualityCommand("ReviewQuality"))
        AddOperation(New AddLineNumbersCommand())
        AddOperation(New RemoveLineNumbersCommand())
        AddOperation(New CombineLinesCommand())
        AddOperation(New SplitLinesCommand())
        AddOperation(New HtmlDocumentationGenerator())
        AddOperation(New XmlDocumentationGenerator())
        AddOperation(New InsertHeadersCommand())
        AddOperation(New MethodCallersCommand())
        AddOperation(New FindInFilesCommand())
    End Sub

    ''' <summary>
    ''' Asks the version feed for a newer version when the options say so, through the proxy
    ''' they store; only a newer version is reported. Not in unattended runs, nor when the add-in
    ''' was loaded otherwise than with or after the IDE's start.
    ''' </summary>
    Private Sub CheckUpdatesOnStartup()
        Dim options As CheckForUpdatesOptions = OptionsManager.GetPage(Of CheckForUpdatesOptions)()
        If options Is Nothing OrElse _runMode <> Definitions.CommandDefinition.Normal OrElse _startupMode = AddInSupport.ConnectMode.Other Then Return
        options.EnsureLoaded()
        If options.CheckOnStartup Then
            Try
                SoftwareUpdater.CheckSoftwareUpdates(Definitions.VersionFeed.CalsaFenVersion, MainWindowOwner(), AddInSupport.ReportMode.Default, options.ProxyServer, options.ProxyPort, options.ProxyUser, options.ProxyPassword)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                ShowException(ex, "")
            End Try
        End If
    End Sub

    Private Sub AddCommand(ByVal factory As Func(Of CommandBase))
        Try
            AddCommand(factory())
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ShowException(ex, "")
        End Try
    End Sub

    Private Sub AddCommand(ByVal command As CommandBase)
        If command IsNot Nothing AndAlso Not _commandsByName.ContainsKey(command.Name) Then
            _commands.Add(command)
            _commandsByName.Add(command.Name, command)
        End If
    End Sub

    ''' <summary>
    ''' Initializes the operation, keeps its options context under its name, and wraps it in a
    ''' command; an operation with a results window also gets the command that shows it.
    ''' </summary>
    Private Sub AddOperation(ByVal operation As CodeOperationBase)
        Try
            operation.Initialize(Me)
            _operations.Add(operation)
            Dim context As ContextualOperation = operation.ResolveElementSafely()
            If context IsNot Nothing Then
                _operationContexts(operation.OperationName) = context
                OptionsManager.Register(context)
            End If
            AddCommand(New SimpleElementCommand(operation))
            If TypeOf operation Is TextCommandBase Then
                Dim textCommand As TextCommandBase = DirectCast(operation, TextCommandBase)
                If textCommand.GetCommandName <> "" Then
                    AddCommand(New ShowWindowCommand(textCommand, AddInSupport.CommandFlags2.None))
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ShowException(ex, operation.GetType())
        End Try
    End Sub

    Private Sub RegisterCommands()
        For Each command As CommandBase In _commands
            command.Register()
        Next
    End Sub

#End Region

#Region "Bars"

    ''' <summary>
    ''' Builds the add-in's bars from the bar entries of the toolbar options: the two tool bars of
    ''' its own, the code window's context menu and a popup on the Tools menu that lists every
    ''' command. A button the options mark as hidden is added but not shown.
    ''' </summary>
    Private Sub AddBars()
        Dim commandBars As CommandBars = CommandBarHelper.GetCommandBars(Me)
        If commandBars Is Nothing Then Return

        Dim toolbarOptions As ToolbarsAndMenusOptions = OptionsManager.GetPage(Of ToolbarsAndMenusOptions)()
        If toolbarOptions IsNot Nothing Then
            toolbarOptions.EnsureLoaded()
            For Each entry As CommandBarEntry In toolbarOptions.BarEntries.Values
                Dim bar As CommandBar = Nothing
                If entry.Kind = AddInSupport.CommandFlags2.CodeWindowContextMenu Then
                    bar = FindBar(commandBars, CodeWindowBarName)
                Else
                    bar = CommandBarHelper.CreateOrReplaceCommandBar(Me, AppConstants.AddInName & entry.Name)
                    If bar IsNot Nothing Then _ownBars.Add(bar)
                End If
                If bar Is Nothing Then Continue For
                _bars(entry.Kind) = bar

                For Each command As CommandBase In _commands
                    If IsPlacedOn(command, entry.Kind) Then
                        command.BarFlags = command.BarFlags Or entry.Kind
                        Dim button As CommandBarButton = command.AddButton(bar)
                        If button IsNot Nothing AndAlso entry.Buttons.Contains(command.Name) Then
                            button.Visible = False
                        End If
                    End If
                Next
                If Not bar.BuiltIn Then
                    bar.Visible = entry.Visible
                End If
            Next
        End If

        Dim toolsMenu As CommandBar = FindPopupBar(commandBars, ToolsMenuName)
        If toolsMenu IsNot Nothing Then
            _menuPopup = CommandBarHelper.AddPopup(Me, toolsMenu, AppConstants.AddInName, AppConstants.AddInDisplayName, Definitions.CommandGroup.BeginGroup, Nothing)
            If _menuPopup IsNot Nothing Then
                For Each command As CommandBase In _commands
                    command.AddButton(_menuPopup.CommandBar)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The tool bars get the commands that have a picture and a place outside the window list;
    ''' the code window's menu gets the commands that work on the text of a code window.
    ''' </summary>
    Private Shared Function IsPlacedOn(ByVal command As CommandBase, ByVal bar As AddInSupport.CommandFlags2) As Boolean
        Dim flags As AddInSupport.CommandFlags2 = command.BarFlags Or command.CommandFlags
        Select Case bar
            Case AddInSupport.CommandFlags2.CodeWindowContextMenu
                Return (flags And (AddInSupport.CommandFlags2.CodeWindow Or AddInSupport.CommandFlags2.CodeWindowMenu Or AddInSupport.CommandFlags2.CodeWindowToolbar Or AddInSupport.CommandFlags2.RequireActiveTextWindow Or AddInSupport.CommandFlags2.RequiresSelection Or AddInSupport.CommandFlags2.RequiresCodeElement)) <> 0
            Case AddInSupport.CommandFlags2.MainToolbar
                Return command.ImageId <> -1 AndAlso (flags And AddInSupport.CommandFlags2.WindowList) = 0 AndAlso Not TypeOf command Is ElementCommand
            Case AddInSupport.CommandFlags2.OtherUtilitiesToolbar
                Return command.ImageId <> -1 AndAlso TypeOf command Is ElementCommand
        End Select
        Return False
    End Function

    Private Shared Function FindBar(ByVal commandBars As CommandBars, ByVal name As String) As CommandBar
        Try
            Return commandBars.Item(name)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            Return Nothing
        End Try
    End Function

    Private Shared Function FindPopupBar(ByVal commandBars As CommandBars, ByVal caption As String) As CommandBar
        Dim menuBar As CommandBar = FindBar(commandBars, MenuBarName)
        If menuBar IsNot Nothing Then
            For Each control As CommandBarControl In menuBar.Controls
                If TypeOf control Is CommandBarPopup AndAlso StringHelpers.RemoveAccelerators(control.Caption) = caption Then
                    Return CType(control, CommandBarPopup).CommandBar
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Sub RemoveBars()
        For Each command As CommandBase In _commands
            command.RemoveButtons()
        Next
        If _menuPopup IsNot Nothing Then
            CommandBarHelper.DeletePopup(Me, _menuPopup)
            _menuPopup = Nothing
        End If
        For Each bar As CommandBar In _ownBars
            CommandBarHelper.DeleteCommandBar(Me, bar)
        Next
        _ownBars.Clear()
        _bars.Clear()
    End Sub

    ''' <summary>
    ''' The bar that holds the buttons of the given bar flag; Nothing for a flag of no bar.
    ''' </summary>
    Friend Function GetCommandBar(ByVal kind As AddInSupport.CommandFlags2) As CommandBar
        Dim bar As CommandBar = Nothing
        _bars.TryGetValue(kind, bar)
        Return bar
    End Function

    ''' <summary>
    ''' The add-in's popups are placed by bar flag only, so a flag names a popup when it names a
    ''' bar; the popup's own bar is the one returned.
    ''' </summary>
    Friend Function GetPopupCommandBar(ByVal kind As AddInSupport.CommandFlags2) As CommandBar
        If GetOwnerBar(kind) <> kind Then Return Nothing
        Return GetCommandBar(kind)
    End Function

    ''' <summary>
    ''' The bar flag a flag's buttons live under: the flag itself for the bar of a popup control
    ''' (a context menu of the IDE is a bar of its own, not a popup), None otherwise.
    ''' </summary>
    Friend Function GetOwnerBar(ByVal kind As AddInSupport.CommandFlags2) As AddInSupport.CommandFlags2
        If kind <> AddInSupport.CommandFlags2.None AndAlso _bars.ContainsKey(kind) AndAlso TypeOf _bars(kind).Parent Is CommandBarPopup Then
            Return kind
        End If
        Return AddInSupport.CommandFlags2.None
    End Function

    ''' <summary>
    ''' The picture of a command's button: a blank 16 by 16 placeholder, with the add-in's mask
    ''' colour as background, for every id (the command art is not shipped).
    ''' </summary>
    Friend Function GetBitmap(ByVal bitmapId As Integer) As Bitmap
        Dim picture As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(picture)
            g.Clear(ImageUtilities.GetChromaKeyColor())
        End Using
        Return picture
    End Function

#End Region

#Region "Commands"

    Friend ReadOnly Property Commands() As List(Of CommandBase)
        Get
            Return _commands
        End Get
    End Property

    ''' <summary>
    ''' The command of that short name; Nothing when no command has it.
    ''' </summary>
    Friend Function GetCommand(ByVal name As String) As CommandBase
        Dim command As CommandBase = Nothing
        If name IsNot Nothing Then _commandsByName.TryGetValue(name, command)
        Return command
    End Function

    ''' <summary>
    ''' The command, or the code operation behind a command, of type T; Nothing when none is.
    ''' </summary>
    Friend Function GetCommand(Of T)() As T
        For Each command As CommandBase In _commands
            If TypeOf command Is T Then Return DirectCast(CObj(command), T)
        Next
        For Each operation As CodeOperationBase In _operations
            If TypeOf operation Is T Then Return DirectCast(CObj(operation), T)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The command whose IDE name is fullName ("TalsaLin.SortCodeElements") or whose short
    ''' name is fullName.
    ''' </summary>
    Private Function FindByFullName(ByVal fullName As String) As CommandBase
        Dim command As CommandBase = GetCommand(fullName)
        If command Is Nothing AndAlso CommandBarHelper.IsCalsaFenCommand(fullName) Then
            command = GetCommand(CommandBarHelper.GetCommandShortName(fullName))
        End If
        Return command
    End Function

    ''' <summary>
    ''' Runs the command the IDE names. An unknown name does nothing; a failing command is
    ''' reported and does not reach the IDE.
    ''' </summary>
    Friend Sub ExecuteCommand(ByVal fullName As String)
        Dim command As CommandBase = FindByFullName(fullName)
        If command IsNot Nothing Then
            Try
                command.Run()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                ShowException(ex, "Command: " & fullName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Supported for every command of the add-in, and Enabled when the IDE is in the state the
    ''' command's flags ask for; nothing for a name that is not the add-in's.
    ''' </summary>
    Friend Function GetCommandStatus(ByVal fullName As String) As AddInSupport.CommandStatusFlags
        Dim command As CommandBase = FindByFullName(fullName)
        If command Is Nothing OrElse Not _connected Then
            Return CType(0, AddInSupport.CommandStatusFlags)
        End If
        Return command.QueryStatus()
    End Function

    ''' <summary>
    ''' The options context of each operation, by the operation's command name.
    ''' </summary>
    Friend ReadOnly Property OperationContexts() As OperationContextTable
        Get
            Return _operationContexts
        End Get
    End Property

    Friend NotInheritable Class OperationContextTable
        Inherits Dictionary(Of String, ContextualOperation)

        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Friend Function GetByName(ByVal name As String) As ContextualOperation
            Dim context As ContextualOperation = Nothing
            If name IsNot Nothing Then TryGetValue(name, context)
            Return context
        End Function
    End Class

    ''' <summary>
    ''' How the add-in was started: Normal, Automated when the IDE's command line runs commands,
    ''' Testing when a test sets it.
    ''' </summary>
    Friend Property RunMode() As Definitions.CommandDefinition
        Get
            Return _runMode
        End Get
        Set(ByVal value As Definitions.CommandDefinition)
            _runMode = value
        End Set
    End Property

    ''' <summary>
    ''' Where the running command was started from: SolutionExplorer while Solution Explorer is
    ''' the active window, Normal otherwise.
    ''' </summary>
    Friend ReadOnly Property CommandSource() As Definitions.CommandDefinition
        Get
            Dim window As EnvDTE.Window = _ide.ActiveWindow
            If window IsNot Nothing AndAlso String.Equals(window.ObjectKind, EnvDTE.Constants.vsWindowKindSolutionExplorer, StringComparison.OrdinalIgnoreCase) Then
                Return Definitions.CommandDefinition.SolutionExplorer
            End If
            Return Definitions.CommandDefinition.Normal
        End Get
    End Property

    ''' <summary>
    ''' The pattern syntax of the IDE's find: .NET regular expressions from version 11.0 on, the
    ''' IDE's own syntax before.
    ''' </summary>
    Friend ReadOnly Property FilterMode() As Definitions.FilterMode
        Get
            If _ide.Version >= PageKindRequest.VS2012 Then Return Definitions.FilterMode.DotNetRegex
            Return Definitions.FilterMode.LegacyRegex
        End Get
    End Property

    ''' <summary>
    ''' How the collection editors show their items: in the grid with its tool bar.
    ''' </summary>
    Friend ReadOnly Property CommandBarsSetting() As Definitions.CommandDefinition
        Get
            Return Definitions.CommandDefinition.cbUseToolbar
        End Get
    End Property

    ''' <summary>
    ''' Enabled while tests drive the add-in (RunMode Testing).
    ''' </summary>
    Friend ReadOnly Property IsUnitTestingEnabled() As AddInSupport.TestingMode
        Get
            If _runMode = Definitions.CommandDefinition.Testing Then Return AddInSupport.TestingMode.Enabled
            Return AddInSupport.TestingMode.Disabled
        End Get
    End Property

    ''' <summary>
    ''' The folder of the add-in's assembly, ending with a separator.
    ''' </summary>
    Friend Function GetInstallFolder() As String
        Return FileHelper.AddDirectorySeparator(System.IO.Path.GetDirectoryName(Assembly.Location))
    End Function

    Friend ReadOnly Property Assembly() As System.Reflection.Assembly
        Get
            Return GetType(AddInHost).Assembly
        End Get
    End Property

    ''' <summary>
    ''' Replaces the word between startPoint and endPoint by the code template (or active
    ''' exception handler) whose expansion keyword it is, for the language of its document. False
    ''' when none has that keyword.
    ''' </summary>
    Friend Function ExpandKeyword(ByVal keyword As String, ByVal startPoint As EnvDTE.EditPoint, ByVal endPoint As EnvDTE.EditPoint) As Boolean
        Dim templates As CodeTemplatesOptions = OptionsManager.GetPage(Of CodeTemplatesOptions)()
        If templates Is Nothing OrElse keyword = "" Then Return False
        templates.EnsureLoaded()

        Dim item As ProjectItemWrapper = New DocumentWrapper(Me, startPoint.Parent.Parent).GetProjectItem()
        Dim language As ExecutionFlags = ExecutionFlags.None
        If item IsNot Nothing Then language = item.Language
        Dim candidates As New List(Of ItemBase)(templates.Templates)
        For Each handler As ExceptionHandlerItem In OptionsManager.GetPage(Of ExceptionHandlersOptions)().Handlers
            If handler.IsEnabled Then candidates.Add(handler)
        Next
        For Each template As ItemBase In candidates
            If String.Equals(template.ExpansionKeyword, keyword, StringComparison.OrdinalIgnoreCase) AndAlso (language = ExecutionFlags.None OrElse (template.Language And language) <> 0) Then
                Dim text As String = EditHelper.ExpandTemplate(Me, Definitions.TemplateSource.CodeTemplate, template.Name, template.Text, item, CodeModelItem.FindElementAtPoint(Me, startPoint, Definitions.ElementKind.Default, AddInSupport.SearchScope.SearchOnlyAtCurrentCursorPosition))
                If text = "" Then Return False
                startPoint.Delete(endPoint)
                Return EditHelper.InsertCodeAtSelection(Me, New DocumentWrapper(Me, startPoint.Parent.Parent), startPoint, text, AddInSupport.InsertPlacement.Inline, StringHelpers.RemoveAccelerators(GetString("TextCommandExpandKeyword")))
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The run's mode (Normal when a person runs the add-in), not a language of its texts.
    ''' </summary>
    Friend ReadOnly Property UILanguage() As Definitions.CommandDefinition
        Get
            Return _runMode
        End Get
    End Property

    ''' <summary>
    ''' How the add-in's windows are themed: automatically, after the IDE's theme.
    ''' </summary>
    Friend ReadOnly Property Theme() As Definitions.ThemeMode
        Get
            Return Definitions.ThemeMode.Automatic
        End Get
    End Property

    ''' <summary>
    ''' The text of the "starts with" choice of the filter lists.
    ''' </summary>
    Friend ReadOnly Property StartWithText() As String
        Get
            Return GetString("TextStartWith")
        End Get
    End Property

    ''' <summary>
    ''' Throws when the add-in is not connected, so that nothing is added to the IDE's bars
    ''' after Disconnect.
    ''' </summary>
    Friend Sub VerifyState()
        If Not _connected Then
            Throw New InvalidOperationException(AppConstants.ProductName & " is not connected.")
        End If
    End Sub

    ''' <summary>
    ''' Brings the add-in's buttons up to date: each is enabled when its command can run now.
    ''' </summary>
    Friend Sub UpdateUI()
        For Each command As CommandBase In _commands
            command.UpdateButtons()
        Next
    End Sub

    ''' <summary>
    ''' The controls in the add-in's tool windows that follow the IDE's theme.
    ''' </summary>
    Friend Function ThemedControls() As List(Of IFavoriteItemsView)
        Dim result As New List(Of IFavoriteItemsView)
        For Each control As Control In _toolWindows.Keys
            If TypeOf control Is IFavoriteItemsView Then result.Add(DirectCast(control, IFavoriteItemsView))
        Next
        Return result
    End Function

    ''' <summary>
    ''' How the result lists refresh their selection: the default way.
    ''' </summary>
    Friend ReadOnly Property RefreshMode() As AddInSupport.RefreshMode
        Get
            Return AddInSupport.RefreshMode.Default
        End Get
    End Property

    ''' <summary>
    ''' The .NET types that have a keyword of their own, with that keyword for Visual Basic
    ''' (ExecutionFlags.Option2) and C# (Option4), e.g. System.Int32: Integer, int.
    ''' </summary>
    Friend Function GetTypeKeywordTables() As StringResourceList
        If _resourceTables Is Nothing Then
            _resourceTables = New StringResourceList()
            For Each entry As String() In New String()() { _
                    New String() {"System.Boolean", "Boolean", "bool"}, New String() {"System.Byte", "Byte", "byte"}, _
                    New String() {"System.SByte", "SByte", "sbyte"}, New String() {"System.Char", "Char", "char"}, _
                    New String() {"System.DateTime", "Date", ""}, New String() {"System.Decimal", "Decimal", "decimal"}, _
                    New String() {"System.Double", "Double", "double"}, New String() {"System.Single", "Single", "float"}, _
                    New String() {"System.Int16", "Short", "short"}, New String() {"System.Int32", "Integer", "int"}, _
                    New String() {"System.Int64", "Long", "long"}, New String() {"System.UInt16", "UShort", "ushort"}, _
                    New String() {"System.UInt32", "UInteger", "uint"}, New String() {"System.UInt64", "ULong", "ulong"}, _
                    New String() {"System.Object", "Object", "object"}, New String() {"System.String", "String", "string"}}
                Dim table As New StringResourceTable(entry(0))
                table.AddValue(ExecutionFlags.Option2, entry(1))
                table.AddValue(ExecutionFlags.Option4, entry(2))
                _resourceTables.Add(table)
            Next
        End If
        Return _resourceTables
    End Function

    ''' <summary>
    ''' The IDE's command line; Nothing when it has none.
    ''' </summary>
    Friend ReadOnly Property CommandLineParameters() As String
        Get
            Dim arguments As String = Nothing
            If _ide IsNot Nothing Then arguments = _ide.CommandLineArguments
            If arguments = "" Then Return Nothing
            Return arguments
        End Get
    End Property

    ''' <summary>
    ''' True while the IDE has an undo unit open, so that no operation starts inside it.
    ''' </summary>
    Friend ReadOnly Property IsUndoing() As Boolean
        Get
            Dim undo As EnvDTE.UndoContext = _ide.UndoContext
            Return undo IsNot Nothing AndAlso undo.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Shows the name of the running operation on the IDE's status bar; "" clears it.
    ''' </summary>
    Friend Sub SetOperationName(ByVal name As String)
        _operationName = name
        Dim bar As EnvDTE.StatusBar = _ide.StatusBar
        If bar IsNot Nothing Then bar.Text = name
    End Sub

#End Region

#Region "IDE"

    Friend ReadOnly Property Ide() As VisualStudioEnvironment
        Get
            Return _ide
        End Get
    End Property

    Friend ReadOnly Property AddInInstance() As EnvDTE.AddIn
        Get
            Return _addIn
        End Get
    End Property

    Friend ReadOnly Property SolutionManager() As SolutionManager
        Get
            Return _solutionManager
        End Get
    End Property

    Friend ReadOnly Property SoftwareUpdater() As SoftwareUpdater
        Get
            If _softwareUpdater Is Nothing Then _softwareUpdater = New SoftwareUpdater(Me)
            Return _softwareUpdater
        End Get
    End Property

    Friend ReadOnly Property ThemeManager() As ThemeManager
        Get
            Return _themeManager
        End Get
    End Property

    ''' <summary>
    ''' The handle of the IDE's main window; IntPtr.Zero when the IDE gives none.
    ''' </summary>
    Friend ReadOnly Property MainWindowHandle() As IntPtr
        Get
            Dim window As EnvDTE.Window = _ide.MainWindow
            If window Is Nothing Then Return IntPtr.Zero
            Return window.HWnd
        End Get
    End Property

    Friend Function GetActiveWindow() As WindowWrapper
        Dim window As EnvDTE.Window = _ide.ActiveWindow
        If window Is Nothing Then Return Nothing
        Return New WindowWrapper(Me, window)
    End Function

    ''' <summary>
    ''' Shows the wait cursor while busy.
    ''' </summary>
    Friend Sub SetBusy(ByVal busy As Boolean)
        If busy Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Asks serviceProvider for a service: through System.IServiceProvider when it is one, else
    ''' through the OLE service provider by the type's GUID. Nothing when neither answers.
    ''' </summary>
    Friend Function GetService(ByVal serviceProvider As Object, ByVal serviceType As Type) As Object
        Dim service As Object = Nothing
        If serviceProvider Is Nothing OrElse serviceType Is Nothing Then Return Nothing
        If TypeOf serviceProvider Is System.IServiceProvider Then
            service = DirectCast(serviceProvider, System.IServiceProvider).GetService(serviceType)
        ElseIf TypeOf serviceProvider Is IServiceLocator Then
            Dim sid As Guid = serviceType.GUID
            Dim iid As New Guid("00000000-0000-0000-C000-000000000046")
            If DirectCast(serviceProvider, IServiceLocator).QueryService(sid, iid, service) <> 0 Then
                service = Nothing
            End If
        End If
        Return service
    End Function

    ''' <summary>
    ''' Keeps an open dialog of the add-in, so that Disconnect closes it with the add-in.
    ''' </summary>
    Friend Sub RegisterOpenForm(ByVal dialog As System.Windows.Forms.Form)
        If Not _openForms.Contains(dialog) Then _openForms.Add(dialog)
    End Sub

    ''' <summary>
    ''' Forgets a dialog that was closed.
    ''' </summary>
    Friend Sub UnregisterOpenForm(ByVal dialog As System.Windows.Forms.Form)
        _openForms.Remove(dialog)
    End Sub

    Friend Sub SetOpeningSolution(ByVal opening As Boolean)
        _openingSolution = opening
    End Sub

#End Region

#Region "Texts, messages and error reports"

    ''' <summary>
    ''' The text of a resource key, formatted with args when any are given ("{0}" ... in the
    ''' text). An unknown key gives the key itself, so a missing text shows where it is used.
    ''' </summary>
    Friend Function GetString(ByVal key As String, ByVal ParamArray args() As Object) As String
        Dim text As String = Nothing
        If key <> "" Then
            text = My.Resources.ResourceStrings.ResourceManager.GetString(key, CultureInfo.CurrentUICulture)
        End If
        If text Is Nothing Then text = key
        If args IsNot Nothing AndAlso args.Length > 0 Then
            text = String.Format(CultureInfo.CurrentCulture, text, args)
        End If
        Return text
    End Function

    ''' <summary>
    ''' A message box owned by the IDE's main window, captioned with the product name. When no
    ''' person runs the add-in (RunMode not Normal) the message goes to the standard output and
    ''' the status bar instead, and the first button counts as pressed.
    ''' </summary>
    Friend Function ShowMessage(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        If _runMode = Definitions.CommandDefinition.Normal Then
            Return MessageBox.Show(MainWindowOwner(), text, AppConstants.ProductName, buttons, icon)
        End If
        Console.WriteLine(AppConstants.ProductName & ": " & text)
        If _ide IsNot Nothing AndAlso _ide.StatusBar IsNot Nothing Then _ide.StatusBar.Text = text
        Select Case buttons
            Case MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel
                Return DialogResult.Yes
            Case MessageBoxButtons.AbortRetryIgnore
                Return DialogResult.Abort
            Case MessageBoxButtons.RetryCancel
                Return DialogResult.Retry
        End Select
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' Reports an exception through the add-in's bug report (to the standard error when no person
    ''' runs the add-in). additionalInfo is any object whose text helps (a string, the type that
    ''' failed, ...).
    ''' </summary>
    Friend Sub ShowException(ByVal ex As Exception, ByVal additionalInfo As Object)
        Dim info As String = ""
        If additionalInfo IsNot Nothing Then info = additionalInfo.ToString()
        If _operationName <> "" Then info = (info & " " & "Operation: " & _operationName).Trim()
        If _runMode = Definitions.CommandDefinition.Normal Then
            CalsaFen7.Feedback(MainWindowOwner(), _ide, ex, info)
        Else
            Console.Error.WriteLine(AppConstants.ProductName & ": " & info & vbCrLf & ex.ToString())
        End If
    End Sub

    Private Function MainWindowOwner() As IWin32Window
        If _ide Is Nothing OrElse MainWindowHandle = IntPtr.Zero Then Return Nothing
        Return Me
    End Function

    ''' <summary>
    ''' The host stands for the IDE's main window as the owner of the add-in's dialogs.
    ''' </summary>
    Private ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            Return MainWindowHandle
        End Get
    End Property

#End Region

#Region "Tool windows"

    ''' <summary>
    ''' Puts control in a new IDE tool window named name (its command name) with caption as title.
    ''' The window hosts the add-in's ToolWindowControl, created by the IDE, and control fills it;
    ''' a control that is an IAssistantHost is initialized with the window and gets its texts. The window is shown
    ''' (floating for eWindowPosition_Floating) unless kind is b, which creates it hidden. Returns
    ''' False when the IDE gives no window.
    ''' </summary>
    Friend Function CreateToolWindow(ByVal control As UserControl, ByVal name As String, ByVal caption As String, ByVal bitmapId As Integer, ByVal kind As Definitions.ToolWindowKind) As Boolean
        Dim windows As EnvDTE80.Windows2 = TryCast(_ide.Windows, EnvDTE80.Windows2)
        If windows Is Nothing OrElse control Is Nothing Then Return False

        Dim hostObject As Object = Nothing
        Dim window As EnvDTE.Window = windows.CreateToolWindow2(_addIn, GetType(ToolWindowControl).Assembly.Location, GetType(ToolWindowControl).FullName, caption, ToolWindowGuid(name), hostObject)
        Dim hostControl As ToolWindowControl = TryCast(hostObject, ToolWindowControl)
        If window Is Nothing OrElse hostControl Is Nothing Then Return False

        hostControl.SetContent(control)
        _toolWindows(control) = window
        Dim wrapper As New WindowWrapper(Me, window)
        If TypeOf control Is IAssistantHost Then
            DirectCast(control, IAssistantHost).Initialize(Me, wrapper)
            DirectCast(control, IAssistantHost).RefreshCaptions()
        End If
        If kind <> Definitions.ToolWindowKind.b Then
            If kind = Definitions.ToolWindowKind.eWindowPosition_Floating Then window.IsFloating = True
            ShowToolWindow(control)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows and activates the tool window that holds control. False when control is in none.
    ''' </summary>
    Friend Function ShowToolWindow(ByVal control As Control) As Boolean
        Dim window As EnvDTE.Window = Nothing
        If control Is Nothing OrElse Not _toolWindows.TryGetValue(control, window) Then Return False
        window.Visible = True
        window.Activate()
        If TypeOf control Is IAssistantHost Then
            DirectCast(control, IAssistantHost).Activate()
        End If
        RaiseEvent WindowShown(New WindowWrapper(Me, window))
        Return True
    End Function

    ''' <summary>
    ''' The same name always gives the same window GUID, so the IDE keeps the window's place.
    ''' </summary>
    Private Shared Function ToolWindowGuid(ByVal name As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Dim hash As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(AppConstants.ToolWindowClsid & name))
            Return New Guid(hash).ToString("B")
        End Using
    End Function

#End Region

#Region "Events"

    Friend Sub RaiseFavoriteSolutionAdded(ByVal solutionFileName As String, ByVal scope As AddInSupport.OptionsScope)
        RaiseEvent FavoriteSolutionAdded(solutionFileName, scope)
    End Sub

    Friend Sub RaiseFavoriteCodeElementAdded(ByVal item As FavoriteItem)
        RaiseEvent FavoriteCodeElementAdded(item)
    End Sub

    Private Sub AttachEvents()
        Dim events As EnvDTE.Events = _ide.Events
        If events Is Nothing Then Return
        _solutionEvents = events.SolutionEvents
        If _solutionEvents IsNot Nothing Then
            AddHandler _solutionEvents.Opened, AddressOf Solution_Opened
            AddHandler _solutionEvents.AfterClosing, AddressOf Solution_AfterClosing
            AddHandler _solutionEvents.ProjectRemoved, AddressOf Solution_ProjectRemoved
        End If
        _windowEvents = events.WindowEvents(Nothing)
        If _windowEvents IsNot Nothing Then
            AddHandler _windowEvents.WindowActivated, AddressOf Window_Activated
        End If
        _documentEvents = events.DocumentEvents(Nothing)
        If _documentEvents IsNot Nothing Then
            AddHandler _documentEvents.DocumentSaved, AddressOf Document_Saved
        End If
        _buildEvents = events.BuildEvents
        If _buildEvents IsNot Nothing Then
            AddHandler _buildEvents.OnBuildBegin, AddressOf Build_Begin
        End If
        _debuggerEvents = events.DebuggerEvents
        If _debuggerEvents IsNot Nothing Then
            AddHandler _debuggerEvents.OnEnterRunMode, AddressOf Debugger_EnterRunMode
            AddHandler _debuggerEvents.OnEnterDesignMode, AddressOf Debugger_EnterDesignMode
        End If
    End Sub

    Private Sub DetachEvents()
        If _solutionEvents IsNot Nothing Then
            RemoveHandler _solutionEvents.Opened, AddressOf Solution_Opened
            RemoveHandler _solutionEvents.AfterClosing, AddressOf Solution_AfterClosing
            RemoveHandler _solutionEvents.ProjectRemoved, AddressOf Solution_ProjectRemoved
            _solutionEvents = Nothing
        End If
        If _windowEvents IsNot Nothing Then
            RemoveHandler _windowEvents.WindowActivated, AddressOf Window_Activated
            _windowEvents = Nothing
        End If
        If _documentEvents IsNot Nothing Then
            RemoveHandler _documentEvents.DocumentSaved, AddressOf Document_Saved
            _documentEvents = Nothing
        End If
        If _buildEvents IsNot Nothing Then
            RemoveHandler _buildEvents.OnBuildBegin, AddressOf Build_Begin
            _buildEvents = Nothing
        End If
        If _debuggerEvents IsNot Nothing Then
            RemoveHandler _debuggerEvents.OnEnterRunMode, AddressOf Debugger_EnterRunMode
            RemoveHandler _debuggerEvents.OnEnterDesignMode, AddressOf Debugger_EnterDesignMode
            _debuggerEvents = Nothing
        End If
    End Sub

    Private Sub Solution_Opened()
        _openingSolution = False
        RaiseEvent SolutionOpened()
    End Sub

    ''' <summary>
    ''' The documentation generators write their files again when "generate on build" is set
    ''' (their FindCommand), over the solution's projects.
    ''' </summary>
    Private Sub Build_Begin(ByVal scope As EnvDTE.vsBuildScope, ByVal action As EnvDTE.vsBuildAction)
        Dim projects As List(Of ProjectInfo) = _solutionManager.GetProjects(ExecutionFlags.Option1)
        For Each operation As CodeOperationBase In _operations.ToArray()
            If TypeOf operation Is ProjectStructureXmlWriter Then operation.RunCommandForItems(Definitions.CommandKind.Solution, projects)
        Next
    End Sub

    Private Sub Solution_AfterClosing()
        RaiseEvent SolutionClosed()
    End Sub

    Private Sub Solution_ProjectRemoved(ByVal project As EnvDTE.Project)
        OnProjectRemoved()
    End Sub

    Private Sub Window_Activated(ByVal gotFocus As EnvDTE.Window, ByVal lostFocus As EnvDTE.Window)
        OnWindowActivated(gotFocus)
        If gotFocus IsNot Nothing Then
            RaiseEvent WindowShown(New WindowWrapper(Me, gotFocus))
        End If
    End Sub

    Private Sub Document_Saved(ByVal document As EnvDTE.Document)
        If document IsNot Nothing Then
            OnWindowSaved(document.ActiveWindow)
        End If
    End Sub

    Private Sub Debugger_EnterRunMode(ByVal reason As EnvDTE.dbgEventReason)
        OnDebuggingChanged(True)
    End Sub

    Private Sub Debugger_EnterDesignMode(ByVal reason As EnvDTE.dbgEventReason)
        OnDebuggingChanged(False)
    End Sub

#End Region

End Class
