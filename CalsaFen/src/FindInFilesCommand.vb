Imports System.ComponentModel.Design
Imports System.Text.RegularExpressions
Imports EnvDTE

''' <summary>
''' Find text: searches the chosen scope (solution, projects, files...) for a text and lists each
''' line found in the text find results window, where the found texts can then be replaced.
''' The text is the selection of the active document, else the word at the caret; the user
''' confirms or types it.
''' </summary>
Friend NotInheritable Class FindInFilesCommand
    Inherits CommandBase3
    Implements TextFindHandler

    Protected Overrides Sub DefineCommand(ByVal settings As OperationSettings)
        settings.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        settings.Kinds = ScopeFlags.Scope4
        settings.Index = 138
        settings.Pattern = AppConstants.FindTextCommand
        settings.MatchMode = SearchOptions.Option1 Or SearchOptions.Option2
        settings.Includes = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project
        settings.Excludes = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project
        settings.Mode = Definitions.AvailabilityKind.SolutionOpen
        settings.Label = AppConstants.ViewTextFindResultsCommand
        settings.TargetType = GetType(TextFindResultPane)
        settings.Flags = Definitions.FlagGroup.ShowResults Or Definitions.FlagGroup.AllowCancel
        settings.Replacement = Me.Host.GetString("TextCommandFindText")
    End Sub

    ''' <summary>
    ''' Returns Nothing when the user cancels or gives no text.
    ''' </summary>
    Protected Overrides Function CreateSelectionResult(ByVal context As ContextualOperation) As CodeCommand
        Dim proposal As String = ""
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(Me.Host, Definitions.ElementSource.ActiveDocument, Me.Scope, Definitions.ErrorPolicy.Silent)
        If document IsNot Nothing Then
            proposal = EditHelper.GetSelectedText(Me.Host, document, Definitions.SelectionPart.b)
            ' Only a selection within one line is proposed.
            If proposal Is Nothing OrElse proposal.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) <> -1 Then proposal = ""
            If proposal = "" Then proposal = EditHelper.GetWordAtCursor(Me.Host, document)
        End If

        Dim searchText As String = Microsoft.VisualBasic.Interaction.InputBox( _
            Me.Host.GetString("TextSearchedText"), StringHelpers.RemoveAccelerators(Me.Host.GetString("TextCommandFindText")), proposal)
        If searchText = "" Then Return Nothing

        Dim options As New FindInFilesOptions(Me, AddInSupport.ActivationState.Active)
        options.SearchText = searchText
        options.SearchFlags = AddInSupport.FindOption.Literal
        options.CommentHandling = AddInSupport.CommentHandling.None
        options.LiteralHandling = AddInSupport.ContentFilter.None
        Return options
    End Function

    Protected Overrides Sub QueryStatusWithHost(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal designerHost As IDesignerHost, ByRef handled As Boolean)
        QueryStatus(context, result, item, startPoint, endPoint, handled)
    End Sub

    ''' <summary>
    ''' Searches one range. Wildcards (* and ?) become a regular expression; plain text is
    ''' searched as it is. Excluding comments or literals searches the code only.
    ''' </summary>
    Protected Overrides Sub QueryStatus(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByRef handled As Boolean)
        Dim options As FindInFilesOptions = DirectCast(result, FindInFilesOptions)
        Dim flags As AddInSupport.FindOption = options.SearchFlags
        Dim pattern As String = options.SearchText

        If (flags And AddInSupport.FindOption.Wildcards) <> 0 Then
            pattern = Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".")
            flags = flags And Not AddInSupport.FindOption.Literal
        ElseIf (flags And AddInSupport.FindOption.RegularExpression) <> 0 Then
            flags = flags And Not AddInSupport.FindOption.Literal
        Else
            flags = flags Or AddInSupport.FindOption.Literal
        End If
        If options.CommentHandling = AddInSupport.CommentHandling.SkipComments OrElse options.LiteralHandling = AddInSupport.ContentFilter.SkipStrings Then
            flags = flags Or AddInSupport.FindOption.CodeOnly
        End If

        ' handled is the inverse of what RunSearch returns: True stops the run.
        handled = Not RunSearch(startPoint, endPoint, item, context, options, pattern, flags, options.CommentHandling, options.LiteralHandling)
    End Sub

    ''' <summary>
    ''' Every match is listed, with the trimmed text of its line.
    ''' </summary>
    Protected Overrides Function TryResolveExpression(ByVal context As ContextualOperation, ByVal result As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal pattern As String, ByVal flags As AddInSupport.FindOption, ByVal commentHandling As AddInSupport.CommentHandling, ByVal contentFilter As AddInSupport.ContentFilter, ByVal matchedText As String, ByVal replacementText As String, ByVal element As CodeModelItem, ByRef message As String, ByRef visibility As Definitions.CommandVisibility) As Boolean
        message = replacementText
        visibility = Definitions.CommandVisibility.Normal
        Return True
    End Function

    ''' <summary>
    ''' The search the results window's "Find text" button starts again.
    ''' </summary>
    Private Function GetOperation() As TextFindOperation Implements TextFindHandler.GetOperation
        Return New TextFindOperation(Me)
    End Function

End Class

''' <summary>
''' What starts a text search from the text find results window.
''' </summary>
Friend Interface TextFindHandler
    Function GetOperation() As TextFindOperation
End Interface

''' <summary>
''' A new text search with the find command, as when the command is run from its menu.
''' </summary>
Friend NotInheritable Class TextFindOperation

    Private ReadOnly _command As FindInFilesCommand

    Friend Sub New(ByVal command As FindInFilesCommand)
        _command = command
    End Sub

    Friend Sub Find()
        _command.Execute(Definitions.ActivationReason.Command)
    End Sub

End Class
