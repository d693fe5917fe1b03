Imports System.ComponentModel.Design
Imports EnvDTE

''' <summary>
''' A text search that lists its matches in the command's results window. A subclass defines the
''' operation, builds the run from the caret (CreateSelectionResult), starts the search on each
''' range the run covers (QueryStatus, QueryStatusWithHost, usually through RunSearch) and decides
''' for each match whether, and with which text, it is listed (TryResolveExpression).
''' </summary>
Friend MustInherit Class CommandBase3
    Inherits GuardedTextCommand

    ''' <summary>
    ''' The solution the running search lists its matches under.
    ''' </summary>
    Private _solutionName As String

    Protected MustOverride Sub DefineCommand(ByVal settings As OperationSettings)

    ''' <summary>
    ''' The run for the caret's position; Nothing when there is nothing to search for there.
    ''' </summary>
    Protected MustOverride Function CreateSelectionResult(ByVal context As ContextualOperation) As CodeCommand

    Protected MustOverride Sub QueryStatus(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef handled As Boolean)

    Protected MustOverride Sub QueryStatusWithHost(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef handled As Boolean)

    ''' <summary>
    ''' True when the match between startPoint and endPoint is listed; message is its text and
    ''' visibility how it shows.
    ''' </summary>
    Protected MustOverride Function TryResolveExpression(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal pattern As String, ByVal flags As AddInSupport.FindOption, ByVal commentHandling As AddInSupport.CommentHandling, ByVal contentFilter As AddInSupport.ContentFilter, ByVal matchedText As String, ByVal replacementText As String, ByVal element As CodeModelItem, ByRef message As String, ByRef visibility As Definitions.CommandVisibility) As Boolean

    Protected NotOverridable Overrides Sub ConfigureOperation(ByVal operationSettings As OperationSettings)
        DefineCommand(operationSettings)
    End Sub

    Protected Overrides Function CreateCommand(ByVal context As ContextualOperation) As CodeCommand
        Return CreateSelectionResult(context)
    End Function

    Protected Overrides Sub ExecuteOnSelection(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef abort As Boolean)
        QueryStatus(context, command, item, startPoint, endPoint, abort)
    End Sub

    Protected Overrides Sub ExecuteOnRange(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef abort As Boolean)
        QueryStatusWithHost(context, command, item, startPoint, endPoint, designerHost, abort)
    End Sub

    ''' <summary>
    ''' Searches the text from startPoint to endPoint for pattern with the given find options
    ''' (EditHelper.ForEachMatch). Each match goes to TryResolveExpression, with the line it is on
    ''' as replacement text and, in the command's code elements mode, the code element around it;
    ''' the matches it accepts are listed in the results window. Returns False when the search
    ''' failed or the user cancelled.
    ''' </summary>
    Protected Function RunSearch(ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal item As ProjectItemWrapper, ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal pattern As String, ByVal flags As AddInSupport.FindOption, ByVal commentHandling As AddInSupport.CommentHandling, ByVal contentFilter As AddInSupport.ContentFilter) As Boolean
        _solutionName = Me.Host.SolutionManager.GetSolutionName()
        Return EditHelper.ForEachMatch(Me.Host, startPoint, endPoint, item, context, result, pattern, flags, commentHandling, contentFilter, DirectCast(result, ConfigurableCommandBase).InsertMode, AddressOf ListMatch)
    End Function

    ''' <summary>
    ''' Adds the text of a match that was found to the message of its result.
    ''' </summary>
    Protected Shared Sub AppendFoundText(ByVal text As String, ByRef message As String)
        If message <> "" Then message &= " "
        message &= text
    End Sub

    Private Function ListMatch(ByVal scope As OptionsPageBase, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal matchStart As EditPoint, ByVal matchEnd As EditPoint, ByVal pattern As String, ByVal flags As AddInSupport.FindOption, ByVal commentHandling As AddInSupport.CommentHandling, ByVal contentFilter As AddInSupport.ContentFilter, ByVal matchedText As String, ByVal ranges As TextRanges, ByVal line As String, ByVal element As CodeModelItem, ByVal extra As String, ByVal visibility As Definitions.CommandVisibility) As Boolean
        Dim abort As Boolean = False
        Dim message As String = ""
        If TryResolveExpression(DirectCast(scope, ContextualOperation), result, item, matchStart, matchEnd, pattern, flags, commentHandling, contentFilter, matchedText, line.Trim(), element, message, visibility) Then
            Dim window As ResultsTreeViewNoTabs = Me.ResultsTree
            If window IsNot Nothing Then
                window.AddTextResult(_solutionName, item, element, message, visibility, matchedText, matchStart.Line, matchStart.LineCharOffset, matchEnd.Line, matchEnd.LineCharOffset, ranges, Nothing)
            End If
        End If
        WaitAndUpdate(abort)
        Return Not abort
    End Function

End Class
