' Adds, renumbers or removes numeric line labels in method bodies, and merges lines that end with
' the language's continuation suffix into one line. For numbering, LineNumberingCommandBase finds
' the code elements of a range, or the method at the selection. It moves to the start lines of
' each body and hands that span to the subclass ApplyToRange, which calls ApplyAction. The counter
' _nextLineNumber carries over between methods, and AddLineNumbersCommand resets it in
' ExecuteOnItem, ExecuteOnRange or ApplyToRange depending on ResetLevel. ExecuteCommand fills the
' pattern and keyword fields that the numbering passes read, so it must run first. Joining sends
' range and selection runs alike through JoinSelection, which widens the span to whole lines,
' opens an undo context and calls the subclass JoinRange.
Imports System.ComponentModel.Design
Imports EnvDTE

#Region "Line numbering"

#Region "LineNumberingCommandBase"

''' <summary>
''' Shared walker for the numbering commands: it gathers methods from code elements, wraps the edits
''' in one undo context and delegates each body span to ApplyToRange.
''' </summary>
Friend MustInherit Class LineNumberingCommandBase
    Inherits CodeOperationBase


#Region "Fields"

    ''' <summary>
    ''' Step between numbers, and also the value the counter restarts at once it passes 65535.
    ''' </summary>
    Private _increment As Integer
    ''' <summary>
    ''' Kept between calls, so numbering runs on from one method to the next until SetNextLineNumber
    ''' resets it.
    ''' </summary>
    Private _nextLineNumber As Integer
    Private _caseKeyword As String
    Private _directivePrefix As String
    Private _lineNumberPattern As String
    ''' <summary>
    ''' Lowercase line prefixes that keep a line unnumbered. ExecuteCommand clears and refills the
    ''' list on each run, so entries do not pile up.
    ''' </summary>
    Private _keywords As New List(Of String)
    Private _switchKeyword As String

#End Region


    ''' <summary>
    ''' Receives body start and end points already moved to their line starts. Returning False stops
    ''' ProcessItems at that method and becomes cancel in the caller.
    ''' </summary>
    Protected MustOverride Function ApplyToRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean


    ''' <summary>
    ''' Write-only: subclasses may restart the counter, and in this code always at the increment,
    ''' but they never read it.
    ''' </summary>
    Protected WriteOnly Property SetNextLineNumber() As Integer
        Set(ByVal value As Integer)
            _nextLineNumber = value
        End Set
    End Property


#Region "Overriden methods"

    Protected Overrides Sub ExecuteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef cancel As Boolean)

        ' Without an operation, _increment and TargetSetting keep whatever earlier runs set. The
        ' fields from here on are rebuilt on every call, and HasLineNumbers and AddLineNumbers
        ' depend on them.
        If operation IsNot Nothing Then

            Dim state As LineNumberingState = DirectCast(operation, LineNumberingState)

            _increment = state.Increment

            If state.ExcludeGenerated Then
                MyBase.TargetSetting = Definitions.AvailabilityKind.ExcludeGenerated
            Else
                MyBase.TargetSetting = Definitions.AvailabilityKind.All
            End If

        End If

        _lineNumberPattern = DetermineLineNumberingPattern()
        ' Keywords are lowercased because AddLineNumbers compares them with a lowercased copy of
        ' each trimmed line, which makes the tests case-insensitive.
        _caseKeyword = LanguageSyntax.CaseKeyword(ExecutionFlags.Option2).ToLower()
        _directivePrefix = "#"
        _switchKeyword = LanguageSyntax.SwitchKeyword(ExecutionFlags.Option2).ToLower()
        _keywords.Clear()
        _keywords.Add(LanguageSyntax.GetConstModifier(ExecutionFlags.Option2).ToLower())
        _keywords.Add(LanguageSyntax.StaticModifier(ExecutionFlags.Option2).ToLower())
        _keywords.Add(LanguageSyntax.GetBaseConstructorCall(ExecutionFlags.Option2).ToLower())

        'Keywords must be at the beginning of the line.
        _keywords.Add("aggregate") 'Linq statement
        _keywords.Add("ascending") 'Linq statement
        _keywords.Add("descending") 'Linq statement
        _keywords.Add("distinct") 'Linq statement
        _keywords.Add("from") 'Linq statement
        _keywords.Add("group") 'Linq statement
        _keywords.Add("join") 'Linq statement
        _keywords.Add("let") 'Linq statement
        ' Matched as one prefix, so 'Order By' needs exactly one space between the words; the line
        ' is trimmed only at its ends.
        _keywords.Add("order by") 'Linq statement
        _keywords.Add("select") 'Linq statement
        _keywords.Add("skip") 'Linq statement
        _keywords.Add("take") 'Linq statement
        _keywords.Add("where") 'Linq statement

    End Sub


    ''' <summary>
    ''' Opens the undo context only if it is not already open, and CloseUndoContext uses wasOpen so it
    ''' leaves open an undo context that was already open.
    ''' </summary>
    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef cancel As Boolean)

        Dim wasOpen As Boolean

        ' With no item or no code elements, nothing is edited and cancel keeps the value it came
        ' in with.
        If item IsNot Nothing Then

            Dim elements As List(Of CodeModelItem) = item.CodeElements

            If elements IsNot Nothing Then
                EditHelper.OpenUndoContextIfNeeded(Me.Host, StringHelpers.RemoveAccelerators(Me.GetToolName()), wasOpen)
                ' A single False from any method stops the walk and cancels the run. The undo
                ' context is closed right after, whatever ProcessItems returned.
                cancel = Not ProcessItems(operation, command, elements)
                EditHelper.CloseUndoContext(Me.Host, wasOpen)
            End If

        End If

    End Sub


    Protected Overrides Sub ExecuteOnSelection(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef cancel As Boolean)

        Dim result As Boolean = False
        Dim wasOpen As Boolean
        Dim state As LineNumberingState
        Dim element As CodeModelItem

        ' Only the innermost method around the selection start is numbered. The passed endPoint is
        ' not used; the method's own body bounds are used instead.
        element = CodeModelItem.FindElementInDocument(Me.Host, startPoint, Definitions.ErrorPolicy.ShowMessage, Definitions.ElementKind.Innermost, AddInSupport.SearchScope.All, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Method})

        If element IsNot Nothing Then

            If operation IsNot Nothing Then
                state = DirectCast(operation, LineNumberingState)
                SetNextLineNumber = state.Increment
            End If

            EditHelper.OpenUndoContextIfNeeded(Me.Host, StringHelpers.RemoveAccelerators(Me.GetToolName()), wasOpen)
            result = ProcessElement(operation, command, element)
            EditHelper.CloseUndoContext(Me.Host, wasOpen)

        End If

        ' When no method is found at the selection, result stays False and the run reports
        ' cancellation.
        cancel = Not result

    End Sub

#End Region


#Region "Add and remove line numbers"

    ''' <summary>
    ''' Recurses through containers. Namespaces, classes, modules and structures are walked by their
    ''' direct members, and events and multi-line properties by all members. Multi-line methods are
    ''' numbered and other kinds are skipped. result is never reset inside the loop, but the loop
    ''' exits on the first False, so each element starts from True. An empty or Nothing list returns
    ''' True.
    ''' </summary>
    Private Function ProcessItems(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal elements As List(Of CodeModelItem)) As Boolean

        Dim result As Boolean = True

        If elements IsNot Nothing Then

            For Each element As CodeModelItem In elements

                Select Case element.GetKind()

                    Case AddInSupport.DeclarationKind.Namespace, _
                         AddInSupport.DeclarationKind.Class, _
                         AddInSupport.DeclarationKind.Module, _
                         AddInSupport.DeclarationKind.Structure

                        result = ProcessItems(operation, command, element.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.Members))

                    Case AddInSupport.DeclarationKind.Event

                        result = ProcessItems(operation, command, element.GetChildren(AddInSupport.SearchScope.All, Definitions.ChildQuery.Members))

                    Case AddInSupport.DeclarationKind.Property

                        If element.IsMultiLineRange(Definitions.ErrorPolicy.Silent) Then
                            result = ProcessItems(operation, command, element.GetChildren(AddInSupport.SearchScope.All, Definitions.ChildQuery.Members))
                        End If

                    Case AddInSupport.DeclarationKind.Method

                        If element.IsMultiLineRange(Definitions.ErrorPolicy.Silent) Then
                            result = ProcessElement(operation, command, element)
                        End If

                End Select

                If Not result Then
                    Exit For
                End If

            Next
        End If

        Return result

    End Function


    ''' <summary>
    ''' Both body edit points are moved to their line starts before ApplyToRange, so the span covers
    ''' whole lines. False comes back when either point is missing or either move fails.
    ''' </summary>
    Private Function ProcessElement(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal element As CodeModelItem) As Boolean

        Dim result As Boolean = False

        If element IsNot Nothing Then

            Dim endPoint As EditPoint
            Dim startPoint As EditPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
            endPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Body)

            If Not startPoint Is Nothing And Not endPoint Is Nothing Then

                result = EditHelper.MoveCursor(Me.Host, startPoint, AddInSupport.EditAction.StartOfLine)

                If result Then
                    result = EditHelper.MoveCursor(Me.Host, endPoint, AddInSupport.EditAction.StartOfLine)
                End If

                If result Then
                    result = ApplyToRange(operation, command, startPoint, endPoint)
                End If

            End If

        End If

        Return result

    End Function


    ''' <summary>
    ''' True only when the search call succeeds and reports a match of the line-number pattern
    ''' anywhere in the span; a failed search counts as no numbers. Renumber uses this to skip
    ''' removal on bodies that have no labels.
    ''' </summary>
    Private Function HasLineNumbers(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean

        Dim found As Boolean
        Dim result As Boolean = False
        Dim matchEnd, matchStart As EditPoint

        If Not startPoint Is Nothing And Not endPoint Is Nothing Then

            Dim ranges As TextRanges = Nothing

            If EditHelper.FindPatternInRange(Me.Host, startPoint, endPoint, _lineNumberPattern, AddInSupport.FindOption.RegularExpression, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, ExecutionFlags.Option2, matchStart, matchEnd, ranges, found) Then
                result = found
            End If

        End If

        Return result

    End Function


    ''' <summary>
    ''' Walks the span one line at a time and prefixes each line with the counter and a colon,
    ''' except lines the checks below rule out. Those are continued lines, blank lines, directives,
    ''' comment lines, keyword-led lines, labels, and the first case after a switch header. The
    ''' checks stop at the first one that matches, and the function always returns True.
    ''' </summary>
    Private Function AddLineNumbers(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean

        Dim lineNumbered As Boolean
        Dim result As Boolean = True

        EditHelper.MoveCursor(Me.Host, startPoint, AddInSupport.EditAction.StartOfLine)

        Dim currentInsertPoint As EditPoint
        Dim lastNumberedLine As String
        Dim previousLine As String = ""

        lastNumberedLine = ""
        currentInsertPoint = EditHelper.CreateEditPoint(Me.Host, startPoint)

        Do While EditHelper.ComparePoints(endPoint, currentInsertPoint) = 1

            Dim line As String = EditHelper.GetLines(currentInsertPoint, 1)
            Dim currentLineText, lineNumber As String
            Dim trimmedLine As String = line.Trim()
            Dim trimmedKeyString As String = trimmedLine.ToLower()

            ' The trailing comment is removed before the label test, so 'Retry:' followed by a
            ' comment still counts as ending in ':'.
            currentLineText = EditHelper.StripTrailingComment(ExecutionFlags.Option2, line).TrimEnd()
            lineNumbered = True

            ' previousLine holds the prior trimmed line whether or not it was numbered, so each
            ' line of a continued statement is judged against the line just above it.
            If LanguageSyntax.NeedsLineContinuation(Me.Host, ExecutionFlags.Option2, previousLine, trimmedLine) Then
                lineNumbered = False

            ElseIf trimmedLine = "" Then
                lineNumbered = False

            ElseIf trimmedKeyString.StartsWith(_directivePrefix) Then
                lineNumbered = False

            ElseIf LanguageSyntax.IsCommentLine(ExecutionFlags.Option2, trimmedLine) Then
                lineNumbered = False

            ElseIf AddLineNumbersIncludesKeyword(trimmedKeyString) Then
                lineNumbered = False

            ElseIf currentLineText.EndsWith(":") AndAlso trimmedKeyString.IndexOf(_caseKeyword + " ") = -1 Then
                lineNumbered = False

            ElseIf lastNumberedLine.ToLower().StartsWith(_switchKeyword) AndAlso trimmedKeyString.StartsWith(_caseKeyword) Then
                lineNumbered = False
                lastNumberedLine = ""
            End If

            If lineNumbered Then

                ' Checked before inserting: with increment 10 and the counter at 65540, numbering
                ' restarts at 10.
                If _nextLineNumber > 65535 Then
                    _nextLineNumber = _increment
                End If

                lastNumberedLine = line.Trim()
                lineNumber = _nextLineNumber.ToString() + ":"
                ' Inserted at column one, before any indentation and with no space. So '    x = 1'
                ' becomes '10:    x = 1', and with increment 10 the counter moves to 20.
                currentInsertPoint.Insert(lineNumber)

                _nextLineNumber = _nextLineNumber + _increment

            End If

            previousLine = trimmedLine
            currentInsertPoint.LineDown(1)
            currentInsertPoint.StartOfLine()

        Loop

        Return result

    End Function


    ''' <summary>
    ''' Replaces every match of the line-number pattern between the points with one space rather
    ''' than deleting it, so '10:x = 1' becomes ' x = 1'. Returns True whenever both points exist,
    ''' even if nothing matched.
    ''' </summary>
    Private Function RemoveLineNumbers(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean

        Dim result As Boolean = False

        If Not startPoint Is Nothing And Not endPoint Is Nothing Then

            Dim replacePoint As EditPoint = EditHelper.CreateEditPoint(Me.Host, startPoint)
            Dim ranges As TextRanges = Nothing

            replacePoint.ReplacePattern(endPoint, _lineNumberPattern, " ", 40, ranges)
            result = True

        End If

        Return result

    End Function


    Private Function AddLineNumbersIncludesKeyword(ByVal trimmedKeyString As String) As Boolean

        Dim result As Boolean = False

        ' 'select' is in the list for query syntax, so without this guard a 'Select Case' line
        ' would be left unnumbered. The test is a plain prefix match, so a line such as 'letter =
        ' 1', which starts with 'let', is skipped too.
        If Not trimmedKeyString.StartsWith("select case") Then
            For Each keyword As String In _keywords
                If trimmedKeyString.StartsWith(keyword) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        Return result

    End Function


    ''' <summary>
    ''' Picks the line-number pattern in the regex dialect of the host's FilterMode. The DotNetRegex
    ''' pattern matches digits followed by a colon at the start of a line.
    ''' </summary>
    Private Function DetermineLineNumberingPattern() As String

        Dim result As String

        Select Case Me.Host.FilterMode
            Case Definitions.FilterMode.LegacyRegex
                result = "^:z\:"
            Case Definitions.FilterMode.DotNetRegex
                result = "^\d+\:"
        End Select

        Return result

    End Function


    ''' <summary>
    ''' Renumber strips old labels only when HasLineNumbers finds some, then numbers the span
    ''' afresh. For example, a stripped '10:x = 1' leaves ' x = 1', which becomes '20: x = 1' if the
    ''' counter is at 20. Remove only strips.
    ''' </summary>
    Protected Function ApplyAction(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal action As LineNumberAction) As Boolean

        Dim result As Boolean = True

        Select Case action

            Case LineNumberAction.Renumber

                If Me.HasLineNumbers(startPoint, endPoint) Then
                    result = RemoveLineNumbers(startPoint, endPoint)
                End If

                If result Then
                    result = AddLineNumbers(startPoint, endPoint)
                End If

            Case LineNumberAction.Remove

                result = RemoveLineNumbers(startPoint, endPoint)

        End Select

        Return result

    End Function

#End Region


    Protected Enum LineNumberAction As Integer
        Renumber = 1
        Remove = 2
    End Enum

End Class

#End Region


#Region "LineNumberingCommandButton"

''' <summary>
''' Shared by the add and remove commands, which pass the same button name and differ only in the
''' image.
''' </summary>
Friend Class LineNumberingCommandButton
    Inherits CommandButtonBase

    Friend Sub New(ByVal command As LineNumberingCommandBase, ByVal name As String, ByVal image As System.Drawing.Image)

        MyBase.New(command, ResultCode.Succeeded, OptionFlags.Option2 Or OptionFlags.Option8, DisplayMode.Default, name, image)

    End Sub

End Class

#End Region


#Region "AddLineNumbersCommand"

''' <summary>
''' Restarts the counter at the increment at the level ResetLevel picks: Tertiary in ExecuteOnItem,
''' Secondary before each range walk, Primary before each method. Take increment 10 and two methods
''' of three numbered lines each in one range. Primary numbers both methods 10 to 30, while
''' Secondary numbers the second one 40 to 60.
''' </summary>
Friend Class AddLineNumbersCommand
    Inherits LineNumberingCommandBase

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)

        settings.Scope = ExecutionFlags.Option2
        settings.Kinds = ScopeFlags.Scope4
        settings.Pattern = "AddLineNumbers"
        settings.Index = 147
        settings.MatchMode = SearchOptions.Option1
        settings.Includes = AddInSupport.CommandFlags2.CodeWindow Or AddInSupport.CommandFlags2.Selection
        ' The remove command's Excludes is None, so only adding carries the GeneratedCode
        ' exclusion.
        settings.Excludes = AddInSupport.CommandFlags2.GeneratedCode
        settings.Replacement = Me.Host.GetString("TextCommandAddLineNumbers")

    End Sub


    Protected Overrides Function ResolveElement() As ContextualOperation

        ' The LineNumberingState built here is the type that ExecuteCommand and the overrides
        ' below cast the operation to.
        Return New LineNumberingState(Me, Definitions.ResourceProvider.Default)

    End Function


    Protected Overrides Sub ExecuteOnItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal project As ProjectInfo, ByRef cancel As Boolean)

        Dim state As LineNumberingState = DirectCast(operation, LineNumberingState)

        If state.ResetLevel = ViewKind.Tertiary Then
            SetNextLineNumber = state.Increment
        End If

    End Sub


    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef cancel As Boolean)

        Dim state As LineNumberingState = DirectCast(operation, LineNumberingState)

        ' Reset before the base walk, so every range starts at the increment and the methods
        ' within it continue the sequence.
        If state.ResetLevel = ViewKind.Secondary Then
            SetNextLineNumber = state.Increment
        End If

        MyBase.ExecuteOnRange(operation, command, item, startPoint, endPoint, designerHost, cancel)

    End Sub


    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand

        Return New LineNumberingCommandButton(Me, "Add_Remove_Line_Numbers", Me.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(44))

    End Function


    Protected Overrides Function ApplyToRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean

        Dim result As Boolean
        Dim state As LineNumberingState = DirectCast(operation, LineNumberingState)

        ' Reset per method body, so each method starts at the increment.
        If state.ResetLevel = ViewKind.Primary Then
            SetNextLineNumber = state.Increment
        End If

        result = ApplyAction(startPoint, endPoint, LineNumberAction.Renumber)

        Return result

    End Function

End Class

#End Region


#Region "RemoveLineNumbersCommand"

''' <summary>
''' Always strips labels and never touches the counter, so ResetLevel plays no part here.
''' </summary>
Friend Class RemoveLineNumbersCommand
    Inherits LineNumberingCommandBase

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)

        settings.Scope = ExecutionFlags.Option2
        settings.Kinds = ScopeFlags.Scope4
        settings.Pattern = "RemoveLineNumbers"
        settings.Index = 148
        settings.MatchMode = SearchOptions.Option1
        settings.Includes = AddInSupport.CommandFlags2.CodeWindow Or AddInSupport.CommandFlags2.Selection
        settings.Excludes = AddInSupport.CommandFlags2.None
        settings.Replacement = Me.Host.GetString("TextCommandRemoveLineNumbers")

    End Sub


    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand

        Return New LineNumberingCommandButton(Me, "Add_Remove_Line_Numbers", Me.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(45))

    End Function


    Protected Overrides Function ApplyToRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint) As Boolean

        Dim result As Boolean = ApplyAction(startPoint, endPoint, LineNumberAction.Remove)
        Return result

    End Function

End Class

#End Region

#End Region


#Region "Combine lines"

#Region "LineJoiningCommandBase"

''' <summary>
''' Shared by the line-joining commands: JoinSelection prepares whole-line points and an undo
''' context, and the subclass JoinRange does the edit.
''' </summary>
Friend MustInherit Class LineJoiningCommandBase
    Inherits CodeOperationBase

    Protected MustOverride Function JoinRange(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal operation As ContextualOperation, ByVal language As ExecutionFlags, ByVal settings As TextEditorSettings) As Boolean


    ''' <summary>
    ''' Collects each run of lines ending in the continuation suffix, together with the first line
    ''' after them. It replaces the span from the run's first line start to that last line's end
    ''' with the joined text. When the language has no suffix, nothing changes and True is returned.
    ''' </summary>
    Protected Function JoinLines(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal language As ExecutionFlags) As Boolean

        Dim result As Boolean
        Dim matchStartPoint, currentPoint As EditPoint
        Dim processedText As String = ""

        result = True

        Dim textLine As String
        Dim continuationSuffix As String = LanguageSyntax.GetContinuationSuffix(language)

        If continuationSuffix <> "" Then

            matchStartPoint = EditHelper.CreateEditPoint(Me.Host, startPoint)
            currentPoint = EditHelper.CreateEditPoint(Me.Host, startPoint)

            ' A run still open when endPoint is reached is never written back, so suffixed lines
            ' at the end of the span stay as they were.
            Do While result AndAlso EditHelper.ComparePoints(endPoint, currentPoint) = 1

                textLine = EditHelper.GetLines(currentPoint, 1)

                ' A comment line breaks any run and drops its text. The next run starts on the
                ' following line.
                If LanguageSyntax.IsCommentLine(language, textLine) Then
                    processedText = ""

                    If Not EditHelper.MoveCursor(Me.Host, currentPoint, AddInSupport.EditAction.NextLineStart) Then
                        Exit Do
                    End If

                    matchStartPoint = EditHelper.CreateEditPoint(Me.Host, currentPoint)

                ElseIf textLine.EndsWith(continuationSuffix) Then

                    processedText = AddString(processedText, textLine, continuationSuffix)

                    If Not EditHelper.MoveCursor(Me.Host, currentPoint, AddInSupport.EditAction.NextLineStart) Then
                        Exit Do
                    End If

                Else

                    ' reached last line of code block to combine
                    If processedText <> "" Then
                        processedText = AddString(processedText, textLine, continuationSuffix)
                        result = EditHelper.MoveCursor(Me.Host, currentPoint, AddInSupport.EditAction.EndOfLine)
                        If result Then
                            result = EditHelper.ReplaceTextBetween(Me.Host, matchStartPoint, currentPoint, processedText, Definitions.ReplaceFlags.None)
                        End If
                        processedText = ""
                    End If

                    If result Then

                        If Not EditHelper.MoveCursor(Me.Host, currentPoint, AddInSupport.EditAction.NextLineStart) Then
                            Exit Do
                        End If

                        matchStartPoint = EditHelper.CreateEditPoint(Me.Host, currentPoint)

                    End If

                End If

                If matchStartPoint Is Nothing Then
                    result = False
                End If

            Loop

        End If

        Return result

    End Function


    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef cancel As Boolean)

        JoinSelection(operation, command, item, startPoint, endPoint, cancel)

    End Sub


    Protected Overrides Sub ExecuteOnSelection(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef cancel As Boolean)

        JoinSelection(operation, command, item, startPoint, endPoint, cancel)

    End Sub


    ''' <summary>
    ''' The start is pulled to its line start and the end pushed to its line end, so joins work on
    ''' whole lines. A failed move, or a False from JoinRange, sets cancel.
    ''' </summary>
    Private Sub JoinSelection(ByVal operation As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef cancel As Boolean)

        Dim result As Boolean = False
        Dim wasOpen As Boolean

        If item IsNot Nothing Then

            result = EditHelper.MoveCursor(Me.Host, startPoint, AddInSupport.EditAction.StartOfLine)

            ' An end point already at a line start stays there, so a selection ending at column
            ' one leaves that last line out of the join.
            If result AndAlso Not endPoint.AtStartOfLine Then
                result = EditHelper.MoveCursor(Me.Host, endPoint, AddInSupport.EditAction.EndOfLine)
            End If

            If result Then
                Dim settings As TextEditorSettings = TextEditorSettings.Create(Me.Host, item.Language)
                EditHelper.OpenUndoContextIfNeeded(Me.Host, StringHelpers.RemoveAccelerators(Me.GetToolName()), wasOpen)
                result = JoinRange(startPoint, endPoint, operation, item.Language, settings)
                EditHelper.CloseUndoContext(Me.Host, wasOpen)
            End If

            ' Only interactive runs get the span between the two points selected again afterwards.
            If result AndAlso command.Kind = Definitions.CommandKind.Interactive Then
                EditHelper.SelectRange(Me.Host, item.Document, startPoint.Line, startPoint.LineCharOffset, endPoint.Line, endPoint.LineCharOffset, Definitions.FieldState.Highlight)
            End If

        End If

        cancel = Not result

    End Sub


    ''' <summary>
    ''' A continued line loses its suffix and gains one space, and also loses its indentation unless
    ''' it opens the run. A closing line only loses its indentation. With a suffix of '_', 'a = 1 +
    ''' _' followed by '    2' gives 'a = 1 +  2', with two spaces because the space before the
    ''' suffix stays.
    ''' </summary>
    Private Function AddString(ByVal alreadyAddedText As String, ByVal removableText As String, ByVal continuationSuffix As String) As String

        If removableText.EndsWith(continuationSuffix) Then
            removableText = removableText.Substring(0, removableText.Length - continuationSuffix.Length) + " "
            If alreadyAddedText <> "" Then
                removableText = removableText.TrimStart()
            End If
        Else
            removableText = removableText.TrimStart()
        End If

        Dim result As String = alreadyAddedText + removableText
        Return result

    End Function

End Class

#End Region


#Region "LineJoiningCommandButton"

Friend Class LineJoiningCommandButton
    Inherits CommandButtonBase

    Friend Sub New(ByVal command As LineJoiningCommandBase, ByVal name As String, ByVal image As System.Drawing.Image)

        MyBase.New(command, ResultCode.Succeeded, OptionFlags.Option2 Or OptionFlags.Option4 Or OptionFlags.Option8, DisplayMode.Default, name, image)

    End Sub

End Class

#End Region


#Region "CombineLinesCommand"

''' <summary>
''' JoinRange ignores the operation and editor settings it is given and joins purely by continuation
''' suffix.
''' </summary>
Friend NotInheritable Class CombineLinesCommand
    Inherits LineJoiningCommandBase

    Protected Overrides Sub ConfigureOperation(ByVal settings As OperationSettings)

        settings.Scope = ExecutionFlags.Option2
        settings.Kinds = ScopeFlags.Scope4
        settings.Pattern = "CombineLines"
        settings.Index = 110
        settings.MatchMode = SearchOptions.Option1
        settings.Includes = AddInSupport.CommandFlags2.CodeWindow Or AddInSupport.CommandFlags2.Selection
        settings.Excludes = AddInSupport.CommandFlags2.None
        settings.Mode = Definitions.AvailabilityKind.ExcludeGenerated
        settings.Replacement = Me.Host.GetString("TextCommandCombineLines")

    End Sub


    Protected Overrides Function CreateCommand(ByVal operation As ContextualOperation) As CodeCommand

        Return New LineJoiningCommandButton(Me, "Combine_Lines", Me.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(43))

    End Function


    Protected Overrides Function JoinRange(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal operation As ContextualOperation, ByVal language As ExecutionFlags, ByVal settings As TextEditorSettings) As Boolean

        Dim result As Boolean = JoinLines(startPoint, endPoint, language)
        Return result

    End Function

End Class

#End Region

#End Region
