' Builds the rows of a StatisticsResultPane for a code statistics command. ExecuteCommand stores
' the pane and adds a solution row, the project callbacks add folder rows, and ExecuteOnRange
' counts one file's lines and code elements, adds its row and adds the same counts to every
' ancestor row above it. Each Add* and Update* helper does nothing while m_frmCodeStatistics is
' Nothing, so rows appear only after ExecuteCommand has stored the pane. Rows are sorted on the
' first column in PrepareCommand and again in CompleteCommand. Mode supplies the StatisticsLevel
' for each new row and, when set to Files, also lets the element and child callbacks add rows.
Imports System.Windows.Forms

Friend NotInheritable Class StatisticsCommand
    Inherits TextCommandBase
    Implements IDisposable

    Private m_frmCodeStatistics As StatisticsResultPane
    ''' <summary>
    ''' Files is the default, so element and child rows are produced unless Mode is changed first.
    ''' </summary>
    Private m_reviewIn As Definitions.StatisticsLevel = Definitions.StatisticsLevel.Files
    ''' <summary>
    ''' Set at the end of every Dispose(Boolean) call, so only the first call can dispose the pane.
    ''' </summary>
    Private m_disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)
        With settings
            .Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4 Or ExecutionFlags.Option128
            .Kinds = ScopeFlags.Scope4 Or ScopeFlags.Scope8 Or ScopeFlags.Scope16
            .Includes = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project
            .Excludes = AddInSupport.CommandFlags2.MiscellaneousFiles
            .Index = 102
            .Pattern = "Statistics"
            .MatchMode = SearchOptions.Option1
            .Label = "ViewStatisticsResults"
            .Flags = Definitions.FlagGroup.Standard
            ' This names StatisticsResultPane, the type ExecuteCommand casts ResultsControl() to
            ' with DirectCast, which raises InvalidCastException for any other type.
            .TargetType = GetType(StatisticsResultPane)
            .Replacement = Me.Host.GetString("TextCommandStatistics")
        End With
    End Sub

    ''' <summary>
    ''' The ProjectNode built here is the result object handed to the other overrides, each of which
    ''' DirectCasts it back to ProjectNode.
    ''' </summary>
    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand
        Dim item As New ProjectNode(Me)
        Return item
    End Function

    Protected Overrides Sub PrepareCommand(ByVal operation As ContextualOperation, ByVal result As CodeCommand)
        ' Sorting happens here as well as in CompleteCommand, so rows already present are in
        ' first-column order before new ones are added.
        SortResults()
    End Sub

    Protected Overrides Sub ExecuteOnItem(ByVal operation As ContextualOperation, ByVal result As CodeCommand, ByVal project As ProjectInfo, ByRef cancel As Boolean)
        Dim node As ProjectNode = DirectCast(result, ProjectNode)
        ' A project row is added here whatever Mode is, unlike ExecuteChildItem, which adds one
        ' only in Files mode.
        If AddProjectItem(project, m_reviewIn) Is Nothing Then
            cancel = False
        End If
    End Sub

    Protected Overrides Sub ExecuteOnElement(ByVal operation As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByRef cancel As Boolean)
        If item IsNot Nothing Then
            Dim node As ProjectNode = DirectCast(result, ProjectNode)
            ' In Files mode the file gets a row whose counts are all zero, since a fresh
            ' StatisticsCounts starts every field at 0; in other modes nothing is added and cancel
            ' is left alone.
            If m_reviewIn = Definitions.StatisticsLevel.Files AndAlso AddFileItem(item, m_reviewIn, New StatisticsCounts()) Is Nothing Then
                cancel = True
            End If
        End If
    End Sub

    Protected Overrides Sub ExecuteChildItem(ByVal operation As ContextualOperation, ByVal result As CodeCommand, ByVal project As ProjectInfo, ByRef cancel As Boolean)
        If project IsNot Nothing Then
            Dim node As ProjectNode = DirectCast(result, ProjectNode)
            ' The project row is added only in Files mode; when the add returns Nothing, cancel is
            ' set so the operation stops.
            If m_reviewIn = Definitions.StatisticsLevel.Files AndAlso AddProjectItem(project, m_reviewIn) Is Nothing Then
                cancel = True
            End If
        End If
    End Sub

    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EnvDTE.EditPoint, ByVal endPoint As EnvDTE.EditPoint, ByVal designerHost As System.ComponentModel.Design.IDesignerHost, ByRef cancel As Boolean)
        Dim isCommentSectionStart As Boolean
        Dim inFindStartingCommentsBlock As Boolean = False
        Dim elements As List(Of CodeModelItem)
        Dim language As ExecutionFlags
        Dim i As Integer
        Dim endLine As Integer
        Dim ep As EnvDTE.EditPoint
        Dim resultItem As ListViewItem
        Dim counts As StatisticsCounts = Nothing

        If item IsNot Nothing Then
            counts = New StatisticsCounts
            Dim node As ProjectNode = DirectCast(result, ProjectNode)
            ' One file per range, so each ancestor that later receives these counts gains exactly
            ' one in its file total.
            counts.FileCount = 1

            'Count the number of lines, blank lines and comments
            If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                endLine = endPoint.Line
                language = item.Language()

                'Get the comment block characters of the language
                Dim startCommentBlock As String = LanguageSyntax.GetBlockCommentStart(language)
                Dim endCommentBlock As String = LanguageSyntax.GetBlockCommentEnd(language)

                ' If no edit point can be made, the line tallies stay zero but the element counts
                ' and the file row are still produced below.
                ep = EditHelper.CreateEditPoint(Me.Host, startPoint)
                If ep IsNot Nothing Then
                    For i = startPoint.Line To endLine
                        Dim localLine As String
                        'Get the line of code
                        localLine = StringHelpers.TrimSpacesAndTabs(ep.GetLines(i, i + 1))
                        ' Each line adds one to TotalLines and one to exactly one of BlankLines,
                        ' CommentLines or CodeLines, so those three always sum to TotalLines for
                        ' the range.
                        counts.TotalLines += 1

                        ' Blank lines are tested before any comment rule, so a blank line inside a
                        ' block comment counts as blank and leaves the block state as it was.
                        If localLine = "" Then
                            counts.BlankLines += 1
                        Else
                            isCommentSectionStart = False
                            ' A line comment matched here skips the block tests, so it can neither
                            ' open nor close a block.
                            If LanguageSyntax.IsCommentLine(language, localLine) Then
                                isCommentSectionStart = True
                            ElseIf startCommentBlock <> "" And endCommentBlock <> "" Then
                                ' While a block is open, every non-blank line counts as a comment
                                ' whatever it contains.
                                If inFindStartingCommentsBlock Then
                                    isCommentSectionStart = True
                                ElseIf localLine.StartsWith(startCommentBlock) Then
                                    isCommentSectionStart = True
                                    inFindStartingCommentsBlock = True
                                End If
                                If localLine.IndexOf(endCommentBlock) >= 0 Then
                                    inFindStartingCommentsBlock = False
                                End If
                            End If

                            If isCommentSectionStart Then
                                counts.CommentLines += 1
                            Else
                                counts.CodeLines += 1
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' Element counts come from the item's whole code model, not only the lines between
        ' startPoint and endPoint.
        elements = item.CodeElements()
        AddElementCounts(elements, counts)

        ' The file row is created with the finished counts, so it shows both the line and element
        ' tallies.
        resultItem = AddFileItem(item, m_reviewIn, counts)

        If resultItem Is Nothing Then
            cancel = True
        Else
            ' cancel becomes True when no ancestor row took the counts, including when the file
            ' row has no row above it at a lower indent level.
            cancel = Not UpdateParentTotals(resultItem, counts)
        End If
    End Sub

    Protected Overrides Sub CompleteCommand(ByVal operation As ContextualOperation, ByVal result As CodeCommand)
        ' The base work runs before sorting, so the sort also covers rows added in the last pass.
        MyBase.CompleteCommand(operation, result)
        SortResults()
    End Sub

    Protected Overrides Sub ExecuteCommand(ByVal operation As ContextualOperation, ByVal result As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef cancel As Boolean)
        ' This is the only place the pane field is assigned; until it runs every helper below
        ' returns Nothing or False.
        m_frmCodeStatistics = DirectCast(Me.ResultsControl(), StatisticsResultPane)
        If AddSolutionItem(Me.Host.SolutionManager()) Is Nothing Then
            cancel = True
        End If
    End Sub

    Private Function AddSolutionItem(ByVal solution As SolutionManager) As ListViewItem
        Dim item As ListViewItem = Nothing
        If m_frmCodeStatistics IsNot Nothing Then
            item = m_frmCodeStatistics.CreateItem(solution)
        End If
        Return item
    End Function

    Private Function AddProjectItem(ByVal project As ProjectInfo, ByVal level As Definitions.StatisticsLevel) As ListViewItem
        Dim item As ListViewItem = Nothing
        ' Returns Nothing when there is no project or no pane yet; callers treat Nothing as a
        ' failed add.
        If project IsNot Nothing AndAlso m_frmCodeStatistics IsNot Nothing Then
            item = m_frmCodeStatistics.CreateFolderItem(project, level)
        End If
        Return item
    End Function

    Private Function AddFileItem(ByVal file As ProjectItemWrapper, ByVal level As Definitions.StatisticsLevel, ByVal counts As StatisticsCounts) As ListViewItem
        Dim item As ListViewItem = Nothing
        If file IsNot Nothing AndAlso m_frmCodeStatistics IsNot Nothing Then
            item = m_frmCodeStatistics.CreateFileItem(file, counts, level)
        End If
        Return item
    End Function

    ''' <summary>
    ''' Returns False when either the row or the pane is missing, which UpdateParentTotals treats as
    ''' a failure and stops on.
    ''' </summary>
    Private Function UpdateItemTotals(ByVal item As ListViewItem, ByVal counts As StatisticsCounts) As Boolean
        Dim updated As Boolean = False
        If item IsNot Nothing AndAlso m_frmCodeStatistics IsNot Nothing Then
            updated = m_frmCodeStatistics.UpdateTotals(item, counts)
        End If
        Return updated
    End Function

    ''' <summary>
    ''' Walks upward from item and updates each row whose ColumnSorting.GetIndentLevel value is below the last
    ''' matched one. For example, with values 2, 1, 1, 0, it updates the rows with 1 and then 0 and
    ''' skips rows with an equal value. Returns False if no row was updated or an update failed.
    ''' </summary>
    Private Function UpdateParentTotals(ByVal item As ListViewItem, ByVal counts As StatisticsCounts) As Boolean
        Dim updated As Boolean = False
        If item IsNot Nothing Then
            ' Starts from the file row's own level, so only rows above it with a lower level count
            ' as ancestors.
            Dim level As Integer = ColumnSorting.GetIndentLevel(item)
            For i As Integer = item.Index - 1 To 0 Step -1
                Dim parentItem As ListViewItem = item.ListView.Items(i)
                If ColumnSorting.GetIndentLevel(parentItem) < level Then
                    updated = UpdateItemTotals(parentItem, counts)
                    If Not updated Then
                        ' Stopping at the first failed update leaves higher ancestors without
                        ' these counts and makes the function return False.
                        Exit For
                    End If
                    level = ColumnSorting.GetIndentLevel(parentItem)
                End If
            Next
        End If
        Return updated
    End Function

    Private Sub SortResults()
        If m_frmCodeStatistics IsNot Nothing Then
            ' Column 0 in ascending order is used both before and after the per-item work.
            m_frmCodeStatistics.SortByColumn(0, SortOrder.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Descends only into namespaces, classes, structures, interfaces and modules. Methods,
    ''' properties, enums and delegates are counted as leaves; other kinds are neither counted nor
    ''' searched. Each kind goes into the field the pane shows in its column (UpdateTotals).
    ''' </summary>
    Private Sub AddElementCounts(ByVal elements As List(Of CodeModelItem), ByVal counts As StatisticsCounts)
        Dim hasChildren As Boolean
        Dim children As List(Of CodeModelItem)
        Dim kind As AddInSupport.DeclarationKind

        If elements IsNot Nothing Then
            For Each element As CodeModelItem In elements
                ' Reset for each element so a leaf kind never inherits the previous element's
                ' descent.
                hasChildren = False
                kind = element.GetKind()
                Select Case kind
                    ' Namespaces are searched but not counted, since StatisticsCounts has no field
                    ' for them.
                    Case AddInSupport.DeclarationKind.[Namespace]
                        hasChildren = True
                    Case AddInSupport.DeclarationKind.[Class]
                        counts.ClassCount += 1
                        hasChildren = True
                    Case AddInSupport.DeclarationKind.[Structure]
                        counts.StructureCount += 1
                        hasChildren = True
                    Case AddInSupport.DeclarationKind.[Interface]
                        counts.InterfaceCount += 1
                        hasChildren = True
                    ' External declarations add to MethodCount, the same as ordinary methods; for
                    ' a class holding two methods and one property the totals grow by ClassCount
                    ' 1, MethodCount 2 and PropertyCount 1.
                    Case AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration
                        counts.MethodCount += 1
                    Case AddInSupport.DeclarationKind.[Property]
                        counts.PropertyCount += 1
                    Case AddInSupport.DeclarationKind.[Module]
                        counts.ModuleCount += 1
                        hasChildren = True
                    Case AddInSupport.DeclarationKind.[Enum]
                        counts.EnumCount += 1
                    Case AddInSupport.DeclarationKind.[Delegate]
                        counts.DelegateCount += 1
                End Select
                If hasChildren Then
                    ' Only direct children are fetched here, and the recursive call reaches deeper
                    ' levels one at a time, all adding into the same counts object.
                    children = element.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.All)
                    If children IsNot Nothing Then
                        AddElementCounts(children, counts)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
        ' GC.SuppressFinalize follows, since the pane has already been released on this path.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        If Not m_disposedValue Then
            ' The pane is disposed only when disposing is True and it was ever set by
            ' ExecuteCommand.
            If disposing AndAlso m_frmCodeStatistics IsNot Nothing Then
                m_frmCodeStatistics.Dispose()
            End If
        End If
        m_disposedValue = True
    End Sub

    Friend ReadOnly Property ListView() As StatisticsResultPane
        Get
            ' Nothing until ExecuteCommand has run.
            Return m_frmCodeStatistics
        End Get
    End Property

    Friend Property Mode() As Definitions.StatisticsLevel
        Get
            Return m_reviewIn
        End Get
        Set(ByVal value As Definitions.StatisticsLevel)
            ' Changes the level passed to rows created after this point; rows already added keep
            ' theirs.
            m_reviewIn = value
        End Set
    End Property

End Class
