' Wraps the IDE automation Solution object for an add-in, covering building with a wait for
' completion, opening and closing, name and path lookup, and walking the project tree. Project
' walks go from VisitProjects into the recursive VisitProject, which wraps each project in a
' ProjectInfo and hands it to a visitor delegate. ProjectCollector and ProjectFinder supply those
' visitors, and a ByRef cancel flag shared by the whole walk can stop it early.
' SolutionExplorerHook finds a tree-view window under a tool window and subclasses it between
' AttachHook and DetachHook, which have to be called as a pair. TextEditorSettings reads tab and
' indent settings per language through a factory that picks a subclass from an ExecutionFlags
' value.
Imports EnvDTE
Imports System.IO

Friend Class SolutionManager
    Private host As AddInHost
    Private solutionObject As Solution

    ''' <summary>
    ''' The parameterless constructor is private, so every instance has to be created with a host.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal addIn As AddInHost)
        host = addIn
        ' The Solution is read once, here, and the members below check it for Nothing before they
        ' use it.
        solutionObject = addIn.Ide.Dte.Solution
    End Sub

    Friend ReadOnly Property CurrentSolution() As Solution
        Get
            Return solutionObject
        End Get
    End Property

    ''' <summary>
    ''' Sets busy mode from the option, runs the IDE command "Build.BuildSolution" and polls until
    ''' BuildState reports done. It returns True only when LastBuildInfo is 0. That check also runs
    ''' when the command did not start, so the result then comes from whatever build info the
    ''' solution already holds. The Finally clears busy mode on every path, including when an
    ''' exception propagates to the caller.
    ''' </summary>
    Friend Function BuildSolution(ByVal buildOption As Definitions.BuildOption) As Boolean
        Dim result As Boolean = False
        Try
            Select Case buildOption
                ' Verbose passes True to SetBusy and Default passes False. Any other option leaves
                ' busy mode as it was until the Finally clears it.
                Case Definitions.BuildOption.Verbose
                    host.SetBusy(True)
                Case Definitions.BuildOption.Default
                    host.SetBusy(False)
            End Select
            Dim solutionBuild As SolutionBuild = solutionObject.SolutionBuild
            ' The wait happens only when the command started; with ShowMessage the helper reports
            ' a failure to start by itself.
            If CommandBarHelper.ExecuteCommandByName(host, "Build.BuildSolution", Definitions.ErrorPolicy.ShowMessage) Then
                Do While solutionBuild.BuildState <> vsBuildState.vsBuildStateDone
                    ' The loop spins on the calling thread, so DoEvents lets queued messages run
                    ' while the build state is polled.
                    Application.DoEvents()
                Loop
            End If
            ' LastBuildInfo is the number of projects that failed in the last build. For example,
            ' 2 failures make this return False, while 0 falls through to True.
            If solutionBuild.LastBuildInfo <> 0 Then
                Return False
            End If
            result = True
        Finally
            host.SetBusy(False)
        End Try
        Return result
    End Function

    Friend Function GetSolutionKey() As String
        ' A solution named "Shop" gives "Solution_Shop". With no solution, GetSolutionName returns
        ' "" and the key is just "Solution_".
        Return "Solution_" & GetSolutionName()
    End Function

    Friend ReadOnly Property SolutionKindValue() As Integer
        Get
            ' The Integer form of DetermineSolutionKind for this manager's host.
            Return CInt(DetermineSolutionKind(host))
        End Get
    End Property

    ''' <summary>
    ''' Maps the IDE version to a glyph kind: Legacy and Embedded give ProjectGroup, Standalone
    ''' gives Workspace, and any other version value gives Solution.
    ''' </summary>
    Friend Shared Function DetermineSolutionKind(ByVal addIn As AddInHost) As AddInSupport.GlyphKind
        Dim result As AddInSupport.GlyphKind
        Select Case addIn.Ide.Version
            Case PageKindRequest.Legacy, PageKindRequest.Embedded
                result = AddInSupport.GlyphKind.ProjectGroup
            Case PageKindRequest.Standalone
                result = AddInSupport.GlyphKind.Workspace
            Case Else
                result = AddInSupport.GlyphKind.Solution
        End Select
        Return result
    End Function

    Friend Sub OpenSolution(ByVal fileName As String)
        ' When there is no solution object, nothing happens and no error is reported.
        If solutionObject IsNot Nothing Then
            solutionObject.Open(fileName)
        End If
    End Sub

    Friend Sub CloseSolution(ByVal saveFirst As Boolean)
        If solutionObject IsNot Nothing Then
            ' saveFirst goes straight through to Solution.Close.
            solutionObject.Close(saveFirst)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the node's underlying object is of type SolutionClass; a Nothing item
    ''' or any other node gives False.
    ''' </summary>
    Friend Shared Function IsSolutionItem(ByVal item As UIHierarchyItem) As Boolean
        Dim result As Boolean = False
        If item IsNot Nothing Then
            Dim itemObject As Object = item.Object
            If TypeOf itemObject Is SolutionClass Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns IsOpen. It also returns False when there is no solution object or a non-fatal
    ''' exception occurs. The message appears only when a solution object exists but is not open and
    ''' the policy is ShowMessage.
    ''' </summary>
    Friend Function EnsureSolutionOpen(ByVal policy As Definitions.ErrorPolicy) As Boolean
        Dim result As Boolean = False
        Try
            If solutionObject IsNot Nothing Then
                result = solutionObject.IsOpen
                If Not result AndAlso policy = Definitions.ErrorPolicy.ShowMessage Then
                    host.ShowMessage(host.GetString("MsgNoSolutionOpen"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Walks the tree depth-first, in pre-order. A project whose IsEnabledFor(flags) is False is
    ''' skipped together with its whole subtree. The visitor runs before the children and the
    ''' callback after them, so a sorting callback sees the complete child list. Because cancel is
    ''' ByRef, a match deep in the tree also stops the loops at every level above it.
    ''' </summary>
    Private Sub VisitProject(ByVal dteProject As Project, ByVal parent As ProjectInfo, ByVal flags As ExecutionFlags, ByVal visitor As ProjectVisitor, ByVal callback As ProjectCallback, ByRef cancel As Boolean)
        If dteProject IsNot Nothing Then
            Dim items As ProjectItems
            Dim info As New ProjectInfo(host, dteProject, parent)
            If info.IsEnabledFor(flags) Then
                ' If the visitor sets cancel here, neither the children nor the callback run for
                ' this project.
                visitor.Invoke(info, cancel)
                If Not cancel Then
                    Try
                        items = dteProject.ProjectItems
                        If items IsNot Nothing Then
                            For Each item As ProjectItem In items
                                ' Only items that wrap a subproject are descended into; ordinary
                                ' project items are passed over.
                                Dim subProject As Project = ProjectItemWrapper.GetSubProject(item)
                                If subProject IsNot Nothing Then
                                    VisitProject(subProject, info, flags, visitor, callback, cancel)
                                    ' Exiting here skips the remaining items, but the callback
                                    ' below still runs for this project.
                                    If cancel Then
                                        Exit For
                                    End If
                                End If
                            Next
                            If callback IsNot Nothing Then
                                callback.Invoke(info)
                            End If
                        End If
                    Catch ex As Exception
                        ' A non-fatal exception abandons this project's remaining items and its
                        ' callback, while the caller goes on with the next sibling.
                        If FilterHelper.IsFatalException(ex) Then
                            Throw
                        End If
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the top-level projects with a 1-based index into the COM collection. Once they are
    ''' done, the callback gets Nothing to mark the root level, and it does so even after a cancel.
    ''' </summary>
    Private Sub VisitProjects(ByVal flags As ExecutionFlags, ByVal visitor As ProjectVisitor, ByVal callback As ProjectCallback)
        Dim cancel As Boolean = False
        Dim solutionProjects As Projects
        Dim index As Integer
        Dim dteProject As Project
        Try
            If solutionObject IsNot Nothing Then
                solutionProjects = solutionObject.Projects
                If solutionProjects IsNot Nothing Then
                    For index = 1 To solutionProjects.Count
                        dteProject = solutionProjects.Item(index)
                        VisitProject(dteProject, Nothing, flags, visitor, callback, cancel)
                        If cancel Then
                            Exit For
                        End If
                    Next
                    If callback IsNot Nothing Then
                        callback.Invoke(Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Flat mode appends every enabled project at any depth in visit order, so a parent always
    ''' comes before its subprojects. The result is Nothing only if a non-fatal exception escapes
    ''' from the collection itself.
    ''' </summary>
    Friend Function GetProjects(ByVal flags As ExecutionFlags) As List(Of ProjectInfo)
        Dim result As List(Of ProjectInfo) = Nothing
        Try
            Dim collector As New ProjectCollector(ProjectCollector.ProjectCollectorMode.Flat)
            VisitProjects(flags, New ProjectVisitor(AddressOf collector.CollectProject), Nothing)
            result = collector.Projects
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Looks only at top-level projects, without going into subprojects, and keeps those where
    ''' IsSolutionItemsOrMiscFiles is true. Every exception is swallowed here, fatal ones included, and the
    ''' result is never Nothing.
    ''' </summary>
    Friend Function GetLoadedProjects() As List(Of ProjectInfo)
        Dim solutionProjects As Projects
        Dim result As New List(Of ProjectInfo)()
        Dim index As Integer
        Dim dteProject As Project
        Dim info As ProjectInfo
        Try
            If solutionObject IsNot Nothing Then
                solutionProjects = solutionObject.Projects
                If solutionProjects IsNot Nothing Then
                    For index = 1 To solutionProjects.Count
                        dteProject = solutionProjects.Item(index)
                        info = New ProjectInfo(host, dteProject, Nothing)
                        If info.IsSolutionItemsOrMiscFiles() Then
                            result.Add(info)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Nested mode puts top-level projects in the returned list and each subproject in its parent's
    ''' ChildProjects. The SortProjects callback sorts each child list once that list is complete,
    ''' and sorts the root list when it receives Nothing.
    ''' </summary>
    Friend Function GetAllProjects(ByVal flags As ExecutionFlags) As List(Of ProjectInfo)
        Dim result As List(Of ProjectInfo) = Nothing
        Try
            Dim collector As New ProjectCollector(ProjectCollector.ProjectCollectorMode.Nested)
            VisitProjects(flags, New ProjectVisitor(AddressOf collector.CollectProject), New ProjectCallback(AddressOf collector.SortProjects))
            result = collector.Projects
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The walk stops at the first case-insensitive match in pre-order, filtered by
    ''' ExecutionFlags.Option1. The result is Nothing when no project matches, and the not-found
    ''' message names only the file part of name.
    ''' </summary>
    Friend Function FindProject(ByVal name As String, ByVal matchKind As Definitions.ProjectMatchKind, ByVal options As Definitions.FileOptions) As ProjectInfo
        Dim result As ProjectInfo
        Dim finder As New ProjectFinder(name, matchKind)
        VisitProjects(ExecutionFlags.Option1, New ProjectVisitor(AddressOf finder.MatchProject), Nothing)
        result = finder.MatchedProject
        If result Is Nothing AndAlso options = Definitions.FileOptions.ShowMessage Then
            host.ShowMessage(host.GetString("MsgProjectNotFound", New String() {Path.GetFileName(name)}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the "Name" entry from Solution.Properties. The result is "" when there is no solution,
    ''' the entry is Nothing, or a non-fatal exception is swallowed.
    ''' </summary>
    Friend Function GetSolutionName() As String
        Dim nameProperty As EnvDTE.Property
        Dim result As String = ""
        Try
            If solutionObject IsNot Nothing Then
                nameProperty = solutionObject.Properties.Item("Name")
                If nameProperty IsNot Nothing Then
                    result = nameProperty.Value.ToString()
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the solution's FullName, or only its file name when kind is FileName. An empty
    ''' result means no usable file, and the optional message explains why.
    ''' </summary>
    Friend Function GetSolutionPath(ByVal kind As Definitions.NameKind, ByVal options As Definitions.FileOptions) As String
        Dim localAppData As String
        Dim result As String = ""
        Dim solutionName As String
        Try
            If solutionObject IsNot Nothing Then
                result = solutionObject.FullName
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        localAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Paths under LocalApplicationData count as having no file. The prefix test ignores case,
        ' so if that folder is "C:\Data\Local", a solution at "c:\data\local\Temp\a.sln" gives "".
        If result.StartsWith(localAppData, StringComparison.CurrentCultureIgnoreCase) Then
            result = ""
        End If
        If result = "" Then
            If options = Definitions.FileOptions.ShowMessage Then
                ' When no solution is open, nothing is shown even with ShowMessage; the message
                ' only covers an open solution that has no file path.
                If EnsureSolutionOpen(Definitions.ErrorPolicy.Silent) Then
                    solutionName = GetSolutionName()
                    host.ShowMessage(host.GetString("MsgFileOfItemNotFound", New String() {solutionName}), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            End If
        ElseIf kind = Definitions.NameKind.FileName Then
            result = Path.GetFileName(result)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the result list from visitor calls. The comparer is created only in Nested mode; Flat
    ''' callers pass no sorting callback, so it is never needed there.
    ''' </summary>
    Private Class ProjectCollector
        Private projectList As New List(Of ProjectInfo)()
        Private mode As ProjectCollectorMode
        Private comparer As ProjectInfo.ProjectNameComparer

        Private Sub New()
        End Sub

        Friend Sub New(ByVal collectorMode As ProjectCollectorMode)
            mode = collectorMode
            If collectorMode = ProjectCollectorMode.Nested Then
                comparer = New ProjectInfo.ProjectNameComparer()
            End If
        End Sub

        ''' <summary>
        ''' Nothing stands for the root list; any other argument sorts that project's children.
        ''' </summary>
        Friend Sub SortProjects(ByVal project As ProjectInfo)
            If project Is Nothing Then
                projectList.Sort(comparer)
            Else
                project.ChildProjects.Sort(comparer)
            End If
        End Sub

        Friend Sub CollectProject(ByVal project As ProjectInfo, ByRef cancel As Boolean)
            If project IsNot Nothing Then
                ' The child list is emptied before the project is placed, so it holds only
                ' children added during this walk.
                project.ChildProjects.Clear()
                Select Case mode
                    Case ProjectCollectorMode.Flat
                        projectList.Add(project)
                    Case ProjectCollectorMode.Nested
                        ' Nested placement depends on the parent being collected before its child,
                        ' and the pre-order walk guarantees that order.
                        Dim parent As ProjectInfo = project.ParentProject
                        If parent Is Nothing Then
                            projectList.Add(project)
                        Else
                            parent.ChildProjects.Add(project)
                        End If
                End Select
            End If
        End Sub

        Friend ReadOnly Property Projects() As List(Of ProjectInfo)
            Get
                Return projectList
            End Get
        End Property

        Friend Enum ProjectCollectorMode As Integer
            Flat = 0
            Nested = 1
        End Enum
    End Class

    ''' <summary>
    ''' Acts as the visitor for FindProject. On a match it stores the project and sets cancel, which
    ''' ends the traversal at once.
    ''' </summary>
    Private Class ProjectFinder
        Private searchName As String
        Private matchKind As Definitions.ProjectMatchKind
        Private foundProject As ProjectInfo

        Friend Sub New(ByVal name As String, ByVal kind As Definitions.ProjectMatchKind)
            searchName = name
            matchKind = kind
        End Sub

        Friend Sub MatchProject(ByVal project As ProjectInfo, ByRef cancel As Boolean)
            Dim candidate As String
            If project IsNot Nothing Then
                Select Case matchKind
                    Case Definitions.ProjectMatchKind.ByUniqueName
                        candidate = project.UniqueName
                    Case Definitions.ProjectMatchKind.ByFullPath
                        candidate = project.GetPath(Definitions.NameKind.FullPath)
                    Case Definitions.ProjectMatchKind.ByName
                        candidate = project.ProjectName
                End Select
            End If
            ' The third argument makes the comparison ignore case, so "MyApp" matches "myapp" or
            ' "MYAPP".
            If String.Compare(candidate, searchName, True) = 0 Then
                cancel = True
                foundProject = project
            End If
        End Sub

        Friend ReadOnly Property MatchedProject() As ProjectInfo
            Get
                Return foundProject
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Called after a project's children are visited, and with Nothing after all top-level
    ''' projects.
    ''' </summary>
    Private Delegate Sub ProjectCallback(ByVal project As ProjectInfo)
    ''' <summary>
    ''' cancel is passed by reference and shared through the whole walk, so setting it stops every
    ''' level of the traversal.
    ''' </summary>
    Private Delegate Sub ProjectVisitor(ByVal project As ProjectInfo, ByRef cancel As Boolean)
End Class

''' <summary>
''' Subclasses a tree-view window inside a tool window so that one message id is dropped while the
''' hook is attached.
''' </summary>
Friend Class SolutionExplorerHook
    Inherits NativeWindow

    Private explorerWindow As WindowWrapper
    Private treeHandle As IntPtr

    Private Sub New()
    End Sub

    Friend Sub New(ByVal host As AddInHost)
        treeHandle = IntPtr.Zero
        ' Looks up the tool window by this identifier and activates it before its caption is read
        ' for the window search.
        explorerWindow = DocumentFactory.FindToolWindow(host, "{3AE79031-E1BC-11D0-8F78-00A0C9110057}")
        If explorerWindow IsNot Nothing Then
            explorerWindow.Activate()
            If explorerWindow.Caption <> "" Then
                Dim parentHandle As IntPtr
                Dim finder As PaneFinder
                ' First searches the children of the IDE main window. If nothing matches, it falls
                ' back to the window whose caption equals the tool window caption and searches
                ' that window's children instead.
                If Not host.MainWindowHandle.Equals(IntPtr.Zero) Then
                    finder = New PaneFinder(explorerWindow.Caption)
                    KeyRouter.EnumChildWindows(host.MainWindowHandle, New KeyRouter.EnumWindowsProc(AddressOf finder.EnumWindowCallback), 0)
                    If finder.FoundHandle.Equals(IntPtr.Zero) Then
                        parentHandle = KeyRouter.FindWindowByCaption(explorerWindow.Caption)
                        If Not parentHandle.Equals(IntPtr.Zero) Then
                            KeyRouter.EnumChildWindows(parentHandle, New KeyRouter.EnumWindowsProc(AddressOf finder.EnumWindowCallback), 0)
                        End If
                    End If
                    ' If no match is found, the handle stays IntPtr.Zero, and AttachHook and
                    ' DetachHook then do nothing.
                    treeHandle = finder.FoundHandle
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Casts the tool window's WindowObject to UIHierarchy; the result is Nothing when the tool
    ''' window was not found.
    ''' </summary>
    Friend ReadOnly Property Hierarchy() As UIHierarchy
        Get
            Dim result As UIHierarchy = Nothing
            If explorerWindow IsNot Nothing Then
                result = CType(explorerWindow.WindowObject, UIHierarchy)
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Suspends redraw and then subclasses the window. DetachHook undoes these steps in the reverse
    ''' order: it releases the subclass first and then resumes redraw.
    ''' </summary>
    Friend Sub AttachHook()
        If Not treeHandle.Equals(IntPtr.Zero) Then
            ColumnSorting.SetRedraw(treeHandle, Definitions.PaintState.Suspended)
            AssignHandle(treeHandle)
        End If
    End Sub

    Friend Sub DetachHook()
        If Not treeHandle.Equals(IntPtr.Zero) Then
            ReleaseHandle()
            ColumnSorting.SetRedraw(treeHandle, Definitions.PaintState.Resumed)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Messages with id 11 are swallowed while hooked; every other message goes on to the
        ' original window procedure.
        If m.Msg <> 11 Then
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Finder used as the window-enumeration callback; it records the first tree window that
    ''' matches the caption.
    ''' </summary>
    Private Class PaneFinder
        Private matchHandle As IntPtr
        Private caption As String

        Friend Sub New(ByVal paneCaption As String)
            matchHandle = IntPtr.Zero
            caption = paneCaption
        End Sub

        ''' <summary>
        ''' Returns 1 to continue enumeration and 0 to stop once a match is found. A match needs a
        ''' chain of windows: a SysTreeView32 whose parent is a VsUIHierarchyBaseWin, whose own
        ''' parent is a GenericPane with exactly the given caption text.
        ''' </summary>
        Friend Function EnumWindowCallback(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Integer
            Dim grandParentHandle, parentHandle As IntPtr
            Dim result As Integer = 1
            Dim className As String = KeyRouter.GetClassName(hWnd)
            If className = "SysTreeView32" Then
                parentHandle = KeyRouter.GetParentWindow(hWnd)
                If Not parentHandle.Equals(IntPtr.Zero) Then
                    Dim parentClass As String = KeyRouter.GetClassName(parentHandle)
                    If parentClass = "VsUIHierarchyBaseWin" Then
                        grandParentHandle = KeyRouter.GetParentWindow(parentHandle)
                        If Not grandParentHandle.Equals(IntPtr.Zero) Then
                            Dim paneText As String
                            Dim paneClass As String = KeyRouter.GetClassName(grandParentHandle)
                            If paneClass = "GenericPane" Then
                                paneText = KeyRouter.GetWindowText(grandParentHandle)
                                If paneText = caption Then
                                    matchHandle = hWnd
                                    result = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return result
        End Function

        Friend ReadOnly Property FoundHandle() As IntPtr
            Get
                Return matchHandle
            End Get
        End Property
    End Class
End Class

''' <summary>
''' Compare is Private but is still reached through the IComparer(Of String) interface, for example
''' by List.Sort.
''' </summary>
Friend Class CaseInsensitiveComparer
    Implements IComparer(Of String)

    Public Sub New()
    End Sub

    Private Function Compare(ByVal s1 As String, ByVal s2 As String) As Integer Implements IComparer(Of String).Compare
        Dim result As Integer = CompareIgnoreCase(s1, s2)
        Return result
    End Function

    Friend Shared Function CompareIgnoreCase(ByVal s1 As String, ByVal s2 As String) As Integer
        ' The True argument ignores case, so "abc" and "ABC" compare as 0, and Nothing sorts
        ' before any string.
        Dim result As Integer = String.Compare(s1, s2, True)
        Return result
    End Function
End Class

''' <summary>
''' Holds per-language tab and indent settings that are fixed once construction is done. The first
''' constructor reads them from the editor with defaults of 4, 4 and False; the second takes
''' explicit values.
''' </summary>
Friend MustInherit Class TextEditorSettings
    Friend Const TabSizeKey As String = "Tab Size"
    Friend Const IndentSizeKey As String = "Indent Size"
    Friend Const InsertTabsKey As String = "Insert Tabs"

    Friend ReadOnly TabSize As Integer
    Friend ReadOnly IndentSize As Integer
    Friend ReadOnly InsertTabs As Boolean

    Friend Sub New(ByVal addIn As AddInHost, ByVal language As ExecutionFlags)
        TabSize = CInt(LanguageSyntax.GetEditorSettingOrDefault(addIn, language, "Tab Size", 4))
        IndentSize = CInt(LanguageSyntax.GetEditorSettingOrDefault(addIn, language, IndentSizeKey, 4))
        InsertTabs = CBool(LanguageSyntax.GetEditorSettingOrDefault(addIn, language, InsertTabsKey, False))
    End Sub

    Friend Sub New(ByVal insertTabsValue As Boolean, ByVal tabSizeValue As Integer, ByVal indentSizeValue As Integer)
        InsertTabs = insertTabsValue
        TabSize = tabSizeValue
        IndentSize = indentSizeValue
    End Sub

    ''' <summary>
    ''' Option2 gives VbEditorSettings, Option4 gives CSharpEditorSettings, Option65536 gives
    ''' EditorSettingsForKindR, and every other value gives GenericEditorSettings with that flag.
    ''' Each subclass only fixes the flag it passes on, so it reads the same values that the generic
    ''' class would read for that flag.
    ''' </summary>
    Friend Shared Function Create(ByVal addIn As AddInHost, ByVal language As ExecutionFlags) As TextEditorSettings
        Dim result As TextEditorSettings
        Select Case language
            Case ExecutionFlags.Option2
                result = New VbEditorSettings(addIn)
            Case ExecutionFlags.Option4
                result = New CSharpEditorSettings(addIn)
            Case ExecutionFlags.Option65536
                result = New EditorSettingsForKindR(addIn)
            Case Else
                result = New GenericEditorSettings(addIn, language)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' ExecutionFlags.None reaches the Else branch, so the tab size comes from
    ''' GenericEditorSettings.
    ''' </summary>
    Friend Shared Function GetTabSize(ByVal addIn As AddInHost) As Integer
        Dim settings As TextEditorSettings = Create(addIn, ExecutionFlags.None)
        Return settings.TabSize
    End Function
End Class

Friend Class GenericEditorSettings
    Inherits TextEditorSettings

    Friend Sub New(ByVal addIn As AddInHost, ByVal language As ExecutionFlags)
        MyBase.New(addIn, language)
    End Sub
End Class

Friend Class VbEditorSettings
    Inherits TextEditorSettings

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, ExecutionFlags.Option2)
    End Sub
End Class

Friend Class CSharpEditorSettings
    Inherits TextEditorSettings

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, ExecutionFlags.Option4)
    End Sub
End Class

Friend Class EditorSettingsForKindR
    Inherits TextEditorSettings

    Friend Sub New(ByVal addIn As AddInHost)
        MyBase.New(addIn, ExecutionFlags.Option65536)
    End Sub
End Class
