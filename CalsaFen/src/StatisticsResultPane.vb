' Shows code statistics for a solution and its projects, folders and files as rows of an 18-column
' details ListView. The host drives the pane through its overrides. RegisterCommands adds the
' show-folders option, ConfigureListView builds the columns and UpdateStatus fills in their
' headers. LoadTreeData caches the command and node and syncs the option with the command's mode.
' Callers then add rows with CreateItem, CreateFolderItem and CreateFileItem, and fold more counts
' into a row with UpdateTotals, which reads the row's own text back as numbers. SortByColumn
' reorders rows through composite string keys that keep each file under its project or folder row.
Option Explicit On
Option Strict On

''' <summary>
''' Result pane used to display statistics for a project or a solution.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class StatisticsResultPane

    ''' <summary>
    ''' Key shared by RegisterCommands, LoadTreeData, ExecuteCommand and QueryCommandState.
    ''' </summary>
    Private Const STATISTICS_OPTION As String = "ID_SHOW_FOLDERS_IN_STATISTICS"

    ''' <summary>
    ''' Column indices serve for both Columns and each row's SubItems, where sub-item 0 is the row's
    ''' own text. They must match the order in which ConfigureListView adds columns and AddSubitems
    ''' adds sub-items. UpdateTotals reads most of them by literal number, so both must change
    ''' together.
    ''' </summary>
    Private Const COLUMN_HEADER As Integer = 0
    Private Const COLUMN_FILE_TYPE As Integer = 1
    Private Const COLUMN_FILES_COUNT As Integer = 2
    Private Const COLUMN_TOTAL_LINES_COUNT As Integer = 3
    Private Const COLUMN_CODE_LINES_COUNT As Integer = 4
    Private Const COLUMN_COMMENT_LINES_COUNT As Integer = 5
    Private Const COLUMN_BLANK_LINES_COUNT As Integer = 6
    ''' <summary>
    ''' Columns 7 to 9 hold percentages, which UpdateTotals recomputes from the summed line counts
    ''' rather than reading back.
    ''' </summary>
    Private Const COLUMN_CODE_LINES_PERCENTAGE As Integer = 7
    Private Const COLUMN_COMMENT_LINES_PERCENTAGE As Integer = 8
    Private Const COLUMN_BLANK_LINES_PERCENTAGE As Integer = 9
    Private Const COLUMN_CLASSES_COUNT As Integer = 10
    Private Const COLUMN_MODULES_COUNT As Integer = 11
    Private Const COLUMN_METHODS_COUNT As Integer = 12
    Private Const COLUMN_PROPERTIES_COUNT As Integer = 13
    Private Const COLUMN_INTERFACES_COUNT As Integer = 14
    Private Const COLUMN_STRUCTURES_COUNT As Integer = 15
    Private Const COLUMN_ENUMS_COUNT As Integer = 16
    Private Const COLUMN_DELEGATES_COUNT As Integer = 17

    ''' <summary>
    ''' Set by LoadTreeData from the current operation; ExecuteCommand writes its Mode, so
    ''' LoadTreeData must have run before the option is executed.
    ''' </summary>
    Private _command As StatisticsCommand
    ''' <summary>
    ''' Set by LoadTreeData and passed back both when the current operation is run again and when a
    ''' row is opened by double-click.
    ''' </summary>
    Private _node As ProjectNode

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Specialized code "

    Protected Overrides Function GetDisplayControl() As Control
        Return ResultsList
    End Function

    Protected Overrides Sub OnActivated()
        ' Nothing to do
    End Sub

    ''' <summary>
    ''' Both casts throw if the host supplies a different type; the context and reason arguments are
    ''' not used here, the operation comes from CurrentOperation instead.
    ''' </summary>
    Protected Overrides Sub LoadTreeData(ByVal context As ContextualOperation, ByVal command As CommandBase2, ByVal reason As Definitions.ActivationReason)
        _command = CType(CurrentOperation(), StatisticsCommand)
        _node = CType(command, ProjectNode)

        ' Checked stands for WithFolders, the same mapping ExecuteCommand applies in reverse, so
        ' the option shows the mode the command will run with.
        If _command.Mode = Definitions.StatisticsLevel.WithFolders Then
            ResultsWindow().Commands.Item(STATISTICS_OPTION).Checked = True
        Else
            ResultsWindow().Commands.Item(STATISTICS_OPTION).Checked = False
        End If

        ' Rows from an earlier run are dropped; new rows arrive through the Create methods.
        ResultsList.Items.Clear()
    End Sub

    Protected Overrides Sub OnDeactivating()
        ' Nothing to do
    End Sub

    Protected Overrides Sub ShowSelectedItem()
        ' Runs the current operation again on the cached node, so a Mode change made by
        ' ExecuteCommand takes effect.
        CurrentOperation().RunCommandOnCurrent(_node)
    End Sub

    Protected Overrides Sub ApplyImageList()
        ' In details view each row's ImageIndex, as set by CreateListItem, refers to this small
        ' image list.
        ResultsList.SmallImageList = Host().ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList
    End Sub

    Protected Overrides Sub ReleaseImageList()
        Host().ThemeManager.ReleaseListView(ResultsList)
    End Sub

    ''' <summary>
    ''' Builds 18 columns with empty headers that UpdateStatus later fills in. Column 0 keeps its
    ''' fixed width of 175 because UpdateStatus auto-sizes only columns 1 onward.
    ''' </summary>
    Protected Overrides Sub ConfigureListView()
        Dim columns As ListView.ColumnHeaderCollection

        ResultsList.View = View.Details
        ResultsList.MultiSelect = False
        ResultsList.FullRowSelect = True
        ' With HideSelection off, the selected row stays highlighted when the list loses focus.
        ResultsList.HideSelection = False
        ResultsList.Visible = True
        ResultsList.Items.Clear()

        columns = ResultsList.Columns
        columns.Clear()
        ' The column count matters elsewhere: CreateItem and CreateFolderItem add Columns.Count -
        ' 2 zero sub-items, and SortByColumn detects a first sort by comparing sub-item and column
        ' counts.
        columns.Add("", 175, HorizontalAlignment.Left) '0
        columns.Add("", 50, HorizontalAlignment.Left)  '1
        columns.Add("", 50, HorizontalAlignment.Right)  '2
        columns.Add("", 50, HorizontalAlignment.Right)  '3
        columns.Add("", 50, HorizontalAlignment.Right)  '4
        columns.Add("", 50, HorizontalAlignment.Right)  '5
        columns.Add("", 50, HorizontalAlignment.Right)  '6
        columns.Add("", 50, HorizontalAlignment.Right) '7
        columns.Add("", 50, HorizontalAlignment.Right) '8
        columns.Add("", 50, HorizontalAlignment.Right) '9
        columns.Add("", 50, HorizontalAlignment.Right) '10
        columns.Add("", 50, HorizontalAlignment.Right) '11
        columns.Add("", 50, HorizontalAlignment.Right) '12
        columns.Add("", 50, HorizontalAlignment.Right) '13
        columns.Add("", 50, HorizontalAlignment.Right) '14
        columns.Add("", 50, HorizontalAlignment.Right) '15
        columns.Add("", 50, HorizontalAlignment.Right) '16
        columns.Add("", 50, HorizontalAlignment.Right) '17
        columns = Nothing
    End Sub

    Protected Overrides Sub RegisterCommands()
        MyBase.RegisterCommands()
        ' LoadTreeData and ExecuteCommand look this option up by name and use the result directly, so
        ' it must be registered first.
        ResultsWindow().Commands.AddCommand(STATISTICS_OPTION, "TextShowFoldersInStatistics", 10, Definitions.CheckState3.Checked, Definitions.CommandGroup.Options, Definitions.CommandFlags.Behavior, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Sub UpdateStatus()
        Dim columns As ListView.ColumnHeaderCollection

        columns = ResultsList.Columns
        columns(COLUMN_HEADER).Text = Host().GetString("TextFile")
        columns(COLUMN_FILE_TYPE).Text = Host().GetString("TextFileType")
        columns(COLUMN_FILES_COUNT).Text = Host().GetString("TextFiles")
        columns(COLUMN_TOTAL_LINES_COUNT).Text = Host().GetString("TextTotalLinesCount")
        columns(COLUMN_CODE_LINES_COUNT).Text = Host().GetString("TextCodeLinesCount")
        columns(COLUMN_COMMENT_LINES_COUNT).Text = Host().GetString("TextCommentLinesCount")
        columns(COLUMN_BLANK_LINES_COUNT).Text = Host().GetString("TextBlankLinesCount")
        ' The percentage headers reuse the count strings with a "% " prefix instead of separate
        ' resource strings.
        columns(COLUMN_CODE_LINES_PERCENTAGE).Text = "% " & Host().GetString("TextCodeLinesCount")
        columns(COLUMN_COMMENT_LINES_PERCENTAGE).Text = "% " & Host().GetString("TextCommentLinesCount")
        columns(COLUMN_BLANK_LINES_PERCENTAGE).Text = "% " & Host().GetString("TextBlankLinesCount")
        columns(COLUMN_CLASSES_COUNT).Text = Host().GetString("TextClassesCount")
        columns(COLUMN_MODULES_COUNT).Text = Host().GetString("TextModulesCount")
        columns(COLUMN_METHODS_COUNT).Text = Host().GetString("TextMethodsCount")
        columns(COLUMN_PROPERTIES_COUNT).Text = Host().GetString("TextPropertiesCount")
        columns(COLUMN_INTERFACES_COUNT).Text = Host().GetString("TextInterfacesCount")
        columns(COLUMN_STRUCTURES_COUNT).Text = Host().GetString("TextStructuresCount")
        columns(COLUMN_ENUMS_COUNT).Text = Host().GetString("TextEnumsCount")
        columns(COLUMN_DELEGATES_COUNT).Text = Host().GetString("TextDelegatesCount")
        columns = Nothing

        ' Resize the visible columns to fit to their contents
        For i As Integer = ResultsList.Columns.Count - 1 To 1 Step -1
            ' The loop stops at 1, so column 0 keeps the width set in ConfigureListView.
            ListViewHelper.AutoSizeColumn(ResultsList, i)
        Next
    End Sub

    Protected Overrides Sub ClearResults()
        ResultsList.Items.Clear()
    End Sub

    ''' <summary>
    ''' Reports the statistics option as handled and leaves its state alone; every other name is
    ''' passed to the base implementation.
    ''' </summary>
    Protected Overrides Sub QueryCommandState(ByVal optionName As String, ByRef handled As Boolean)
        Select Case optionName
            Case STATISTICS_OPTION
                handled = True
            Case Else
                MyBase.QueryCommandState(optionName, handled)
        End Select
    End Sub

    Protected Overrides Sub ExecuteCommand(ByVal name As String)
        Select Case name
            Case STATISTICS_OPTION
                ' The mode follows the option's current enabled state, then ShowSelectedItem reruns
                ' the command on _node in that mode.
                If ResultsWindow().Commands.Item(STATISTICS_OPTION).Checked Then
                    _command.Mode = Definitions.StatisticsLevel.WithFolders
                Else
                    _command.Mode = Definitions.StatisticsLevel.Flat
                End If

                ShowSelectedItem()
            Case Else
                MyBase.ExecuteCommand(name)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the same list view as GetDisplayControl.
    ''' </summary>
    Protected Overrides Function GetHostControl() As Windows.Forms.Control
        Return ResultsList
    End Function

    ''' <summary>
    ''' Adds the solution item to the result list.
    ''' </summary>
    ''' <param name="solution">The solution.</param>
    ''' <returns>The list view item created or Nothing.</returns>
    Friend Function CreateItem(ByVal solution As SolutionManager) As ListViewItem
        ' Stays Nothing, and is returned that way, when solution is Nothing, its name is empty,
        ' CreateListItem declines, or an exception is shown.
        Dim listViewItem As StatisticsListItem = Nothing
        Dim itemName As String
        Dim solutionText As String

        Try
            If solution IsNot Nothing Then
                ' Initialize variables
                itemName = solution.GetSolutionName()
                solutionText = Host().GetString("TextSolution")

                ' Avoid solutions without name
                If itemName <> "" Then
                    ' Create a new StatisticsListItem with text itemName
                    listViewItem = CreateListItem(itemName, Definitions.ReferenceMessageKind.Solution, New SolutionNodeBuilder(Host()), solution.SolutionKindValue)
                    ' SolutionKindValue was passed as the image index. The row is already in the
                    ' list at this point; the steps below only style and fill it.
                    If listViewItem IsNot Nothing Then
                        ' Solution, project and folder rows are bold; file rows keep the list
                        ' font.
                        listViewItem.Font = New Font(ResultsList.Font, FontStyle.Bold)

                        With listViewItem.SubItems
                            ' 1 -> Solution name
                            .Add(solutionText)

                            ' Adds Columns.Count - 2 zeros after the type text. With 18 columns
                            ' that is 16, giving 18 sub-items in all with the name in sub-item 0,
                            ' so UpdateTotals can later read columns 2 to 17. The percentage
                            ' columns also start as plain zero counts.
                            For i As Integer = 1 To ResultsList.Columns.Count - 2
                                .Add(StringHelpers.FormatThousands(0))
                            Next

                            ' Fit column
                            ListViewHelper.AutoSizeColumn(ResultsList, 1)
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions that IsFatalException accepts are rethrown; any other is shown, and the
            ' method returns whatever item existed before the failure.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If

            Host().ShowException(ex, "")
        End Try

        Return listViewItem
    End Function

    ''' <summary>
    ''' Adds a project or a folder to the result list.
    ''' </summary>
    ''' <param name="project">The project or folder.</param>
    ''' <param name="mode">The statistics mode.</param>
    ''' <returns>The list view item created or Nothing.</returns>
    Friend Function CreateFolderItem(ByVal project As ProjectInfo, ByVal mode As Definitions.StatisticsLevel) As ListViewItem
        Dim fileType As Definitions.ReferenceMessageKind

        Dim listViewItem As StatisticsListItem = Nothing
        Dim itemId As Integer
        Dim itemLevel As Integer

        ' A missing project returns Nothing straight away.
        If project IsNot Nothing Then
            Dim text As String

            Try
                ' When IsSolutionItemsOrMiscFiles is true the row is a Folder whose image comes
                ' from its target code; otherwise it is a Project using its framework code as the
                ' image index.
                If project.IsSolutionItemsOrMiscFiles Then
                    itemId = project.GetTargetCode(Definitions.TargetCodeKind.ImageIndex)
                    fileType = Definitions.ReferenceMessageKind.Folder
                    text = Host().GetString("TextFolder")
                Else
                    itemId = project.GetFrameworkCode()
                    fileType = Definitions.ReferenceMessageKind.Project
                    text = Host().GetString("TextProject")
                End If

                ' The indent counts folder parents in WithFolders mode and project parents
                ' otherwise, plus one, so a project with no parents gets level 1.
                If mode = Definitions.StatisticsLevel.WithFolders Then
                    itemLevel = project.CountParents(Definitions.CountMode.Folders) + 1
                Else
                    itemLevel = project.CountParents(Definitions.CountMode.Projects) + 1
                End If

                ' Create a new StatisticsListItem with the project name
                listViewItem = CreateListItem(project.ProjectName, fileType, New ProjectNodeBuilder(Host(), project), itemId)
                If listViewItem IsNot Nothing Then
                    listViewItem.Font = New Font(ResultsList.Font, FontStyle.Bold)

                    With listViewItem.SubItems
                        ' 1 -> Project or folder
                        .Add(text)

                        ' Uses the same zero fill as CreateItem, so the row has one sub-item per
                        ' column and UpdateTotals can add its files' counts into it.
                        For i As Integer = 1 To ResultsList.Columns.Count - 2
                            .Add(StringHelpers.FormatThousands(0))
                        Next
                    End With

                    ' Indent item
                    ColumnSorting.SetIndentLevel(listViewItem, itemLevel)
                End If
            Catch ex As Exception
                ' Non-fatal failures are shown and the item is still returned, which may be
                ' Nothing or only partly filled.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If

                Host().ShowException(ex, "")
            End Try
        End If


        Return listViewItem
    End Function

    ''' <summary>
    ''' Adds a file with its statistics to the result list.
    ''' </summary>
    ''' <param name="item">The project item.</param>
    ''' <param name="counts">The statistics of the file.</param>
    ''' <param name="mode">The statistics mode.</param>
    ''' <returns>The list view item created or Nothing.</returns>
    Friend Function CreateFileItem(ByVal item As ProjectItemWrapper, ByVal counts As StatisticsCounts, ByVal mode As Definitions.StatisticsLevel) As ListViewItem
        Dim fileType As Definitions.ReferenceMessageKind
        Dim blankPercentage As Integer
        Dim codePercentage As Integer
        Dim commentsPercentage As Integer
        Dim fileId As Integer
        Dim level As Integer
        ' Returned as Nothing when item is Nothing, the item has no project, CreateListItem
        ' declines, or a non-fatal exception is shown.
        Dim listViewItem As StatisticsListItem = Nothing

        If item IsNot Nothing Then
            Try
                Dim project As ProjectInfo = item.Project
                If project IsNot Nothing Then
                    Dim itemName As String = item.FileName
                    If item.IsProject Then
                        fileType = Definitions.ReferenceMessageKind.ProjectFile
                        ' Project files take their icon from the target code. Other files pass
                        ' GetImageIndex as the image index, where -1 means no icon.
                        fileId = item.GetTargetCode(Definitions.TargetCodeKind.ImageIndex)
                    Else
                        fileType = Definitions.ReferenceMessageKind.File
                        fileId = item.GetImageIndex
                    End If

                    ' In Flat mode a file sits one level below its project row: with a parentless
                    ' project at level 1, its files get 1 + 0 + 1 = 2. WithFolders mode also adds
                    ' item.CountParents, so a result of 1 there gives 1 + 1 + 0 + 1 = 3.
                    ' SortByColumn relies on these levels to find each file's parent row.
                    If mode = Definitions.StatisticsLevel.WithFolders Then
                        level = 1 + item.CountParents(Definitions.DepthKind.Folders) + project.CountParents(Definitions.CountMode.Folders) + 1
                    Else
                        level = 1 + project.CountParents(Definitions.CountMode.Projects) + 1
                    End If

                    ' Create a new StatisticsListItem with text itemName
                    listViewItem = CreateListItem(itemName, fileType, New SelectOperation(Host(), project, item, ScopeFlags.Scope8), fileId)
                    ' Unlike container rows, which start at zero, file rows get their real counts
                    ' and percentages at creation.
                    If listViewItem IsNot Nothing Then
                        ' Calculate the percentages and add the counts
                        AdjustPercentages(counts.CodeLines, counts.CommentLines, counts.BlankLines, counts.TotalLines, codePercentage, commentsPercentage, blankPercentage)
                        ' Folder items show the folder text in the type column and other files
                        ' show their language's full display name. The remaining arguments follow
                        ' the column order from 2 to 17.
                        AddSubitems(listViewItem, level, If(item.IsFolder, Host().GetString("TextFolder"), LanguageNameMap.GetDisplayName(Host(), item.Language, AddInSupport.DisplayScope.FullName)), StringHelpers.FormatThousands(counts.FileCount), StringHelpers.FormatThousands(counts.TotalLines), StringHelpers.FormatThousands(counts.CodeLines), StringHelpers.FormatThousands(counts.CommentLines), StringHelpers.FormatThousands(counts.BlankLines), StringHelpers.PercentText(codePercentage), StringHelpers.PercentText(commentsPercentage), StringHelpers.PercentText(blankPercentage), StringHelpers.FormatThousands(counts.ClassCount), StringHelpers.FormatThousands(counts.ModuleCount), StringHelpers.FormatThousands(counts.MethodCount), StringHelpers.FormatThousands(counts.PropertyCount), StringHelpers.FormatThousands(counts.InterfaceCount), StringHelpers.FormatThousands(counts.StructureCount), StringHelpers.FormatThousands(counts.EnumCount), StringHelpers.FormatThousands(counts.DelegateCount))
                    End If
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If

                Host().ShowException(ex, "")
            End Try
        End If

        Return listViewItem
    End Function

    ''' <summary>
    ''' Adds counts into an existing row by parsing its displayed texts back to numbers, summing,
    ''' and writing them again, so a project or solution row accumulates totals as results arrive.
    ''' Returns True only when listViewItem is not Nothing and no exception was shown.
    ''' </summary>
    Friend Function UpdateTotals(ByVal listViewItem As ListViewItem, ByVal counts As StatisticsCounts) As Boolean
        Dim success As Boolean
        Dim blank As Integer
        Dim blankValue As Integer
        Dim classesCount As Integer
        Dim code As Integer
        Dim codeValue As Integer
        Dim comments As Integer
        Dim commentsValue As Integer
        Dim delegatesCount As Integer
        Dim enumsCount As Integer
        Dim fileCount As Integer
        Dim interfacesCount As Integer
        Dim methodsCount As Integer
        Dim modulesCount As Integer
        Dim propertiesCount As Integer
        Dim structuresCount As Integer
        Dim lineCount As Integer
        Dim blankText As String, codeText As String, commentsText As String
        Dim codePercentage As String = Nothing, commentsPercentage As String = Nothing, blankPercentage As String = Nothing

        Try
            success = False
            If listViewItem IsNot Nothing Then
                With listViewItem
                    ' Get current counts
                    fileCount = StringToInt(.SubItems(2).Text)
                    lineCount = StringToInt(.SubItems(3).Text)
                    code = StringToInt(.SubItems(4).Text)
                    comments = StringToInt(.SubItems(5).Text)
                    blank = StringToInt(.SubItems(6).Text)
                    classesCount = StringToInt(.SubItems(10).Text)
                    modulesCount = StringToInt(.SubItems(11).Text)
                    methodsCount = StringToInt(.SubItems(12).Text)
                    propertiesCount = StringToInt(.SubItems(13).Text)
                    interfacesCount = StringToInt(.SubItems(14).Text)
                    structuresCount = StringToInt(.SubItems(15).Text)
                    enumsCount = StringToInt(.SubItems(16).Text)
                    delegatesCount = StringToInt(.SubItems(COLUMN_DELEGATES_COUNT).Text)

                    ' Calculate new values 
                    fileCount += counts.FileCount
                    code += counts.CodeLines
                    comments += counts.CommentLines
                    blank += counts.BlankLines
                    lineCount += counts.TotalLines
                    classesCount += counts.ClassCount
                    modulesCount += counts.ModuleCount
                    methodsCount += counts.MethodCount
                    propertiesCount += counts.PropertyCount
                    interfacesCount += counts.InterfaceCount
                    structuresCount += counts.StructureCount
                    enumsCount += counts.EnumCount
                    delegatesCount += counts.DelegateCount

                    ' Get the counts as strings. Only calculate the
                    ' percentages if there are lines.
                    codeText = StringHelpers.FormatThousands(code)
                    commentsText = StringHelpers.FormatThousands(comments)
                    blankText = StringHelpers.FormatThousands(blank)

                    ' Percentages come from the summed counts, not from adding percentages: a row
                    ' at 10 code lines of 20 that receives 5 of 10 becomes 15 of 30, shown as 50.
                    ' When lineCount is 0 the three percentage strings stay Nothing and are
                    ' written as such.
                    If lineCount > 0 Then
                        AdjustPercentages(code, comments, blank, lineCount, codeValue, commentsValue, blankValue)
                        codePercentage = StringHelpers.PercentText(codeValue)
                        commentsPercentage = StringHelpers.PercentText(commentsValue)
                        blankPercentage = StringHelpers.PercentText(blankValue)
                    End If

                    ' Update the columns
                    .SubItems(2).Text = StringHelpers.FormatThousands(fileCount)
                    .SubItems(3).Text = StringHelpers.FormatThousands(lineCount)
                    .SubItems(4).Text = codeText
                    .SubItems(5).Text = commentsText
                    .SubItems(6).Text = blankText
                    .SubItems(7).Text = codePercentage
                    .SubItems(8).Text = commentsPercentage
                    .SubItems(9).Text = blankPercentage
                    .SubItems(10).Text = StringHelpers.FormatThousands(classesCount)
                    .SubItems(11).Text = StringHelpers.FormatThousands(modulesCount)
                    .SubItems(12).Text = StringHelpers.FormatThousands(methodsCount)
                    .SubItems(13).Text = StringHelpers.FormatThousands(propertiesCount)
                    .SubItems(14).Text = StringHelpers.FormatThousands(interfacesCount)
                    .SubItems(15).Text = StringHelpers.FormatThousands(structuresCount)
                    .SubItems(16).Text = StringHelpers.FormatThousands(enumsCount)
                    .SubItems(COLUMN_DELEGATES_COUNT).Text = StringHelpers.FormatThousands(delegatesCount)
                End With

                success = True
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If

            Host().ShowException(ex, "")
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Reorders rows by a column while keeping the hierarchy: the solution row comes first, then
    ''' each project or folder row in list order followed by its own rows, and only those inner rows
    ''' are ordered by the column's value. It writes a string key for each row into a temporary
    ''' zero-width column, sorts on that column, then removes the column.
    ''' </summary>
    Friend Sub SortByColumn(ByVal columnIndex As Integer, ByVal order As SortOrder)
        Dim sortKey As String = Nothing
        Dim newOrder As SortOrder
        Dim sortColumn As ColumnHeader, keyColumn As ColumnHeader
        Dim group As Integer
        Dim level As Integer
        Dim item As StatisticsListItem
        Dim text As String

        Try
            If columnIndex >= 0 Then
                Cursor.Current = Cursors.WaitCursor

                ' Taken before the key column is added; its Index chooses which value the inner
                ' rows are keyed by.
                sortColumn = ResultsList.Columns(columnIndex)
                ResultsList.BeginUpdate()

                ' The direction comes from ComputeSortOrder, which receives the requested order
                ' together with the Toggle mode.
                newOrder = ListViewHelper.ComputeSortOrder(ResultsList, columnIndex, Definitions.SortApplyMode.Toggle, order, Definitions.SortDirectionMode.Default)

                With ResultsList
                    ' With no rows, no key column is added and nothing is sorted.
                    If .Items.Count > 0 Then
                        ' Added at the end, so its index equals Columns.Count - 1, the slot from
                        ' which the parent lookup below reads earlier keys.
                        keyColumn = .Columns.Add("", 0, HorizontalAlignment.Left)
                        ' Numbers the project, project-file and folder rows in list order,
                        ' starting at 1.
                        group = 0
                        For Each item In .Items
                            With item
                                Select Case .Kind
                                    Case Definitions.ReferenceMessageKind.Solution
                                        ' Ascending uses "S0-", which sorts before every group key
                                        ' because those start with "S1-". Descending swaps both
                                        ' prefixes, so the solution still comes first.
                                        Select Case newOrder
                                            Case SortOrder.Ascending
                                                sortKey = "S0-"
                                            Case SortOrder.Descending
                                                sortKey = "S1-"
                                        End Select
                                    Case Definitions.ReferenceMessageKind.Project, Definitions.ReferenceMessageKind.ProjectFile, Definitions.ReferenceMessageKind.Folder
                                        group += 1
                                        ' For group 1, ascending gives "S1-001-P0-" and its files
                                        ' "S1-001-P1-...", so the container precedes its files and
                                        ' group 2 ("S1-002-P0-") follows them. Descending gives
                                        ' "S0-998-P1-" and files "S0-998-P0-...", which a
                                        ' descending sort still places container first and groups
                                        ' in list order.
                                        Select Case newOrder
                                            Case SortOrder.Ascending
                                                sortKey = "S1-" & OrderNumber(group, newOrder) & "-P0-"
                                            Case SortOrder.Descending
                                                sortKey = "S0-" & OrderNumber(group, newOrder) & "-P1-"
                                        End Select
                                    Case Else
                                        ' Other rows take their parent's key with the P flag
                                        ' flipped, then the column value is appended.
                                        level = ColumnSorting.GetIndentLevel(item)
                                        ' Walks back to the nearest earlier row with a smaller
                                        ' indent level. That row's key was already written in this
                                        ' pass, because items are visited in list order. If no
                                        ' such row exists, sortKey still holds the previous row's
                                        ' key.
                                        For i As Integer = .Index - 1 To 0 Step -1
                                            If ColumnSorting.GetIndentLevel(ResultsList.Items(i)) < level Then
                                                text = ResultsList.Items(i).SubItems(ResultsList.Columns.Count - 1).Text
                                                ' A key ending in "-P1-" gets "-P0-"; any other key
                                                ' has its last four characters replaced with "-P1-".
                                                ' So the parent key "S1-001-P0-" yields the prefix
                                                ' "S1-001-P1-".
                                                If text.EndsWith("-P1-") Then
                                                    sortKey = text.Substring(0, text.Length - "-P1-".Length) & "-P0-"
                                                Else
                                                    sortKey = text.Substring(0, text.Length - "-P0-".Length) & "-P1-"
                                                End If

                                                Exit For
                                            End If
                                        Next
                                        ' The name and type columns compare as text; every other
                                        ' column is zero-padded by Format so that text order
                                        ' matches numeric order.
                                        Select Case sortColumn.Index
                                            Case COLUMN_HEADER
                                                sortKey = sortKey & .SubItems(COLUMN_HEADER).Text
                                            Case COLUMN_FILE_TYPE
                                                sortKey = sortKey & .SubItems(COLUMN_FILE_TYPE).Text
                                            Case Else
                                                sortKey = sortKey & Format(.SubItems(sortColumn.Index))
                                        End Select
                                End Select

                                ' Rows are built with one sub-item per visible column, so the
                                ' first sort appends the key. The key sub-item stays after keyColumn is
                                ' removed, so later sorts overwrite it in the last slot instead.
                                If .SubItems.Count < ResultsList.Columns.Count Then
                                    .SubItems.Add(sortKey)
                                Else
                                    .SubItems(.SubItems.Count - 1).Text = sortKey
                                End If
                            End With
                        Next

                        ' Assigning ListViewItemSorter makes the ListView sort at once; clearing
                        ' it straight after leaves no sorter attached for later inserts.
                        .Sorting = SortOrder.None
                        .ListViewItemSorter = New ItemSorter(keyColumn.Index, keyColumn.Index, newOrder)
                        .ListViewItemSorter = Nothing
                        .Columns.Remove(keyColumn)
                    End If
                End With
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If

            Host().ShowException(ex, "")
        Finally
            ' Runs even after an exception, so drawing resumes and the wait cursor set above is
            ' reset.
            ResultsList.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Formats number with zeros padding and reverse order if necessary.
    ''' </summary>
    ''' <param name="number"></param>
    ''' <param name="order"></param>
    ''' <returns></returns>
    Private Function OrderNumber(ByVal number As Integer, ByVal order As SortOrder) As String
        Dim result As Integer

        ' Group 1 gives "001" ascending and "998" descending. The three-digit width keeps keys
        ' aligned only for numbers 0 to 999.
        If order = SortOrder.Descending Then
            result = 999 - number
        Else
            result = number
        End If

        Return result.ToString("000")
    End Function

    ''' <summary>
    ''' Creates a new StatisticsListItem with a node builder and text and adds it to the list view.
    ''' </summary>
    ''' <param name="text">The text for the new item.</param>
    ''' <param name="fileType">The kind of the item.</param>
    ''' <param name="builder">The node builder of the item.</param>
    ''' <param name="imageIndex">The icon index. Set it to -1 to not assign an icon.</param>
    ''' <returns>The list item created.</returns>
    Private Function CreateListItem(ByVal text As String, ByVal fileType As Definitions.ReferenceMessageKind, ByVal builder As INodeBuilder, ByVal imageIndex As Integer) As StatisticsListItem
        Dim listViewItem As StatisticsListItem = Nothing

        ' Returns Nothing when CanAddResults says no or creation fails. The item is added to the
        ' list here, before callers add its sub-items.
        If CanAddResults() Then
            Try
                ' Create ListviewItem
                listViewItem = New StatisticsListItem(fileType, builder)
                listViewItem.Text = text

                ' Set bitmap
                If imageIndex <> -1 Then
                    listViewItem.ImageIndex = imageIndex
                End If

                ' Add item to result list
                ResultsList.Items.Add(listViewItem)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If

                Host().ShowException(ex, "")
            End Try
        End If

        Return listViewItem
    End Function

    ''' <summary>
    ''' Decorates a number with zero padding so it can be sorted as a string.
    ''' </summary>
    ''' <param name="subItem"></param>
    ''' <returns></returns>
    Private Function Format(ByVal subItem As ListViewItem.ListViewSubItem) As String
        Dim result As String = Nothing
        Dim text As String

        ' Strips a trailing "%" and spaces, then pads to nine digits: 9 becomes "000000009" and 10
        ' becomes "000000010", so they compare in numeric order as strings. If CInt fails, the
        ' exception is shown and Nothing is returned, which leaves the key without a value part.
        text = subItem.Text
        If text.EndsWith("%") Then
            text = text.Substring(0, text.Length - "%".Length).Trim
        End If

        Try
            result = CInt(text).ToString("000000000")
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If

            Host().ShowException(ex, "")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Converts a number formatted using a thousands separator to an integer.
    ''' </summary>
    ''' <param name="formatted"></param>
    ''' <returns></returns>
    Private Function StringToInt(ByVal formatted As String) As Integer
        Dim result As Integer

        result = 0
        ' Empty text gives 0 without parsing. AllowThousands alone permits group separators but
        ' not surrounding spaces, hence the Trim, and the parse uses the current culture. Failures
        ' are swallowed and give 0, whereas the other methods here show the exception.
        If formatted <> "" Then
            Try
                result = Integer.Parse(formatted.Trim, System.Globalization.NumberStyles.AllowThousands)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Adds the subitems to a listview item.
    ''' </summary>
    ''' <param name="listViewItem"></param>
    ''' <param name="level"></param>
    ''' <param name="language"></param>
    ''' <param name="fileCount"></param>
    ''' <param name="lineCount"></param>
    ''' <param name="codeCount"></param>
    ''' <param name="commentsCount"></param>
    ''' <param name="blankCount"></param>
    ''' <param name="percentageCode"></param>
    ''' <param name="percentageComments"></param>
    ''' <param name="percentageBlank"></param>
    Private Sub AddSubitems(ByVal listViewItem As ListViewItem, ByVal level As Integer, ByVal language As String, ByVal fileCount As String, ByVal lineCount As String, ByVal codeCount As String, ByVal commentsCount As String, ByVal blankCount As String, ByVal percentageCode As String, ByVal percentageComments As String, ByVal percentageBlank As String, ByVal classesCount As String, ByVal modulesCount As String, ByVal methodsCount As String, ByVal propertiesCount As String, ByVal interfacesCount As String, ByVal structuresCount As String, ByVal enumsCount As String, ByVal delegatesCount As String)
        ' Appends 17 sub-items after the row's text in column order 1 to 17, then sets the indent.
        ' Because it appends rather than replaces, it expects a fresh row from CreateListItem.
        If listViewItem IsNot Nothing Then
            With listViewItem.SubItems
                .Add(language) '1
                .Add(fileCount)
                .Add(lineCount)
                .Add(codeCount)
                .Add(commentsCount) '5
                .Add(blankCount)
                .Add(percentageCode)
                .Add(percentageComments)
                .Add(percentageBlank)
                .Add(classesCount) '10
                .Add(modulesCount)
                .Add(methodsCount)
                .Add(propertiesCount)
                .Add(interfacesCount)
                .Add(structuresCount) '15
                .Add(enumsCount)
                .Add(delegatesCount)
            End With

            ColumnSorting.SetIndentLevel(listViewItem, level)
        End If

    End Sub

    ''' <summary>
    ''' Turns three counts into whole percentages that add up to 100 when the counts sum to lines;
    ''' zero lines give three zeros. Each share is rounded to two decimals, then converted by CInt,
    ''' which rounds halves to even. On a total of 99 the share with the largest fractional part
    ''' gains one; on 101 the one with the smallest loses one. Other totals are left as they are.
    ''' </summary>
    Private Sub AdjustPercentages(ByVal code As Integer, ByVal comments As Integer, ByVal blank As Integer, ByVal lines As Integer, ByRef codePercentage As Integer, ByRef commentsPercentage As Integer, ByRef blankPercentage As Integer)
        If lines = 0 Then
            codePercentage = 0
            commentsPercentage = 0
            blankPercentage = 0
        Else
            Dim decimalsCode As Double = Math.Round(CDbl(code * 100) / lines, 2)
            Dim decimalsComments As Double = Math.Round(CDbl(comments * 100) / lines, 2)
            Dim decimalsBlank As Double = Math.Round(CDbl(blank * 100) / lines, 2)
            Dim decimalsSumCode As Double
            Dim decimalsSumComments As Double
            Dim decimalsSumBlank As Double

            codePercentage = CInt(decimalsCode)
            commentsPercentage = CInt(decimalsComments)
            blankPercentage = CInt(decimalsBlank)
            decimalsSumCode = decimalsCode - Math.Floor(decimalsCode)
            decimalsSumComments = decimalsComments - Math.Floor(decimalsComments)
            decimalsSumBlank = decimalsBlank - Math.Floor(decimalsBlank)

            ' Example: 1, 1 and 1 of 3 lines give 33.33 each, which round to 33 and sum to 99. The
            ' fractions tie, and ties favour code, so the result is 34, 33, 33.
            Select Case codePercentage + commentsPercentage + blankPercentage
                Case 100
                    ' Nothing to do
                Case 99
                    If decimalsSumCode >= decimalsSumComments Then
                        If decimalsSumCode >= decimalsSumBlank Then
                            codePercentage += 1
                        Else
                            blankPercentage += 1
                        End If
                    Else
                        If decimalsSumComments >= decimalsSumBlank Then
                            commentsPercentage += 1
                        Else
                            blankPercentage += 1
                        End If
                    End If
                ' Example: 2, 2 and 3 of 7 lines give 28.57, 28.57 and 42.86, which round to 29,
                ' 29 and 43, summing to 101. Code and comments tie on the smallest fraction and
                ' ties favour code, so the result is 28, 29, 43.
                Case 101
                    If decimalsSumCode <= decimalsSumComments Then
                        If decimalsSumCode <= decimalsSumBlank Then
                            codePercentage -= 1
                        Else
                            blankPercentage -= 1
                        End If
                    Else
                        If decimalsSumComments <= decimalsSumBlank Then
                            commentsPercentage -= 1
                        Else
                            blankPercentage -= 1
                        End If
                    End If
            End Select
        End If
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Ignored while IsBusy is true; SortOrder.None leaves the direction to ComputeSortOrder inside
    ''' SortByColumn.
    ''' </summary>
    Private Sub ResultsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ResultsList.ColumnClick
        If IsBusy() = False Then
            SortByColumn(e.Column, SortOrder.None)
        End If
    End Sub

    Private Sub ResultsList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResultsList.MouseUp
        Dim p As Point
        Dim itemLine As ListViewItem

        ' A right-click selects and focuses the row under the pointer, if any, and shows the
        ' context menu at that point either way, so menu commands act on the clicked row.
        If IsBusy() = False Then
            If e.Button = MouseButtons.Right Then
                p = New Point(e.X, e.Y)
                itemLine = ResultsList.GetItemAt(e.X, e.Y)
                If itemLine IsNot Nothing Then
                    ListViewHelper.SelectAndFocus(itemLine)
                End If

                ResultsWindow().ShowContextMenu(ResultsList.PointToScreen(p))
            End If
        End If
    End Sub

    Private Sub ResultsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsList.SelectedIndexChanged
        ListViewHelper.ClearUnselectedFocus(ResultsList)
    End Sub

    Private Sub ResultsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsList.DoubleClick
        Dim listViewItem As ListViewItem
        Dim statisticsItem As StatisticsListItem
        Dim builder As INodeBuilder

        listViewItem = ListViewHelper.GetFirstSelectedItem(ResultsList)
        If listViewItem IsNot Nothing Then
            ' The cast holds for rows added through CreateListItem, the only place this pane adds
            ' rows; a row of any other type would throw here.
            statisticsItem = CType(listViewItem, StatisticsListItem)
            builder = statisticsItem.Builder
            If builder IsNot Nothing Then
                ' The builder given at creation decides where to go: the solution or project node
                ' builder, or the select operation for files. The pane's cached node is passed
                ' along.
                builder.GoToItem(Nothing, Nothing, _node, "", Nothing)
            End If
        End If
    End Sub

    Private Sub ResultsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultsList.KeyDown
        Select Case e.KeyCode
            Case Keys.C
                ' Copy selected items to clipboard
                If e.Control Then
                    CopyResults()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' ListViewItem with its kind and a reference to its node builder.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class StatisticsListItem
        Inherits ListViewItem

        ''' <summary>
        ''' Kind decides how SortByColumn keys the row, and Builder is what a double-click navigates
        ''' with; both are set once in the constructor.
        ''' </summary>
        Private itemBuilder As INodeBuilder
        Private itemKind As Definitions.ReferenceMessageKind

        Friend Sub New(ByVal kind As Definitions.ReferenceMessageKind, ByVal builder As INodeBuilder)
            itemKind = kind
            itemBuilder = builder
        End Sub

        Friend ReadOnly Property Kind() As Definitions.ReferenceMessageKind
            Get
                Return itemKind
            End Get
        End Property

        Friend ReadOnly Property Builder() As INodeBuilder
            Get
                Return itemBuilder
            End Get
        End Property

    End Class

#End Region

End Class
