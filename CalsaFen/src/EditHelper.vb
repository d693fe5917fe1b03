' Reads and edits text in the IDE's code documents through EnvDTE edit points, text selections and
' the add-in's code model. Most callers start from the active document's selection, move copies of
' edit points with MoveCursor and TryMoveTo, read text with GetLines, GetTextRange and
' GetLinesText, and change it with the Try and Replace methods. Those methods catch non-fatal
' exceptions and turn them into a False result or a message shown through fm. FindPatternInRange
' is the search core: ForEachMatch loops over it, and the comment and string tests
' (IsInsideComment, HasUnclosedQuote) filter its matches. InsertCodeAtSelection pairs
' OpenUndoContextIfNeeded with CloseUndoContext so that one insertion can be undone as a single
' step.
Imports EnvDTE
Imports System.Windows.Forms

''' <summary>
''' Holds only Shared members; the Private constructor keeps it from being instantiated.
''' </summary>
Friend Class EditHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Collects the comment lines found above an EditPoint, moving the EditPoint upwards
    ''' </summary>
    ''' <param name="oEp">EditPoint where to start the search</param>
    ''' <param name="nGetLast">Number of lines to return. Default is -1, ie all the lines</param>
    ''' <returns>List of the lines</returns>
    Friend Shared Function CollectLinesAbove(ByVal fm As AddInHost, ByVal oEp As EditPoint, ByVal oLang As ExecutionFlags, ByVal eAttribute As Definitions.ElementQuery, Optional ByVal nGetLast As Integer = -1) As List(Of String)
        Dim bIsFirstEmptyLine As Boolean
        Dim oList As New List(Of String)()
        If oEp IsNot Nothing Then
            Dim nNbBlankLine As Integer = 0
            bIsFirstEmptyLine = True
            Do While Not oEp.Line = 1
                If MoveCursor(fm, oEp, AddInSupport.EditAction.PreviousLineStart) = False Then Exit Do

                ' Only leading blanks are trimmed, so indented comment lines are still recognised.
                Dim sLine As String = GetLines(oEp, 1).TrimStart()
                ' bIsFirstEmptyLine stays True only until the first non-blank line. After a
                ' comment has been read, a later blank line goes to the comment test below instead
                ' of this branch.
                If sLine = "" And bIsFirstEmptyLine Then
                    ' An empty line right above ends the search
                    nNbBlankLine += 1
                    If nNbBlankLine > 0 Then Exit Do
                Else
                    bIsFirstEmptyLine = False
                    ' A line that LanguageSyntax.IsCommentLine rejects ends the block, and that
                    ' line itself is not added.
                    If Not LanguageSyntax.IsCommentLine(oLang, sLine) Then
                        Exit Do
                    Else
                        ' With ElementQuery.b the comment prefix and the spaces after it are
                        ' removed, so the list holds bare text. Otherwise each line keeps its
                        ' prefix.
                        If eAttribute = Definitions.ElementQuery.b Then sLine = LanguageSyntax.StripCommentPrefix(oLang, sLine).TrimStart()
                        oList.Insert(0, sLine)
                        ' nGetLast defaults to -1, which a count never equals, so by default every
                        ' line of the block is collected.
                        If oList.Count = nGetLast Then Exit Do
                    End If
                End If
            Loop
        End If
        Return oList
    End Function

    ''' <summary>
    ''' Collects the comment lines found from an EditPoint downwards
    ''' </summary>
    ''' <param name="oEp">EditPoint where to start the search (Not changed)</param>
    ''' <param name="nGetLast">Number of lines to return. Default is -1, ie all the lines</param>
    ''' <returns>List of the lines</returns>
    Friend Shared Function CollectBlockLines(ByVal fm As AddInHost, ByVal oEp As EditPoint, ByVal oLang As ExecutionFlags, ByVal eAttribute As Definitions.ElementQuery, ByVal eMissingClosingComment As Definitions.ClearMode, Optional ByVal nGetLast As Integer = -1) As List(Of String)
        ' Reads downward from a copy of oEp, so the caller's point stays where it is, and the
        ' first line read is oEp's own line. Lines are appended, so the list keeps document order.
        ' The loop also ends when NextLineStart fails, and a block ended that way is kept.
        Dim bIsFirstEmptyLine As Boolean
        Dim oList As New List(Of String)()
        If oEp IsNot Nothing Then
            Dim nNbBlankLine As Integer = 0
            bIsFirstEmptyLine = True
            Dim oEpCurrent As EditPoint = CreateEditPoint(fm, oEp)
            Do
                Dim sLine As String = GetLines(oEpCurrent, 1).TrimStart()
                ' The counter never resets, and blank lines after the first comment go to the else
                ' branch. As a result, two blank lines before any comment end the search with an
                ' empty list.
                If sLine = "" And bIsFirstEmptyLine Then
                    ' Skip empty lines between declaration and comments (not more than 1)
                    nNbBlankLine += 1
                    If nNbBlankLine > 1 Then Exit Do
                Else
                    bIsFirstEmptyLine = False
                    If LanguageSyntax.IsCommentLine(oLang, sLine) Then
                        If eAttribute = Definitions.ElementQuery.b Then sLine = LanguageSyntax.StripCommentPrefix(oLang, sLine).TrimStart()
                        oList.Add(sLine)
                        If oList.Count = nGetLast Then Exit Do
                    Else
                        ' A non-comment line that is empty just ends the block. A non-empty one,
                        ' meaning code, ends it too, and with ClearMode.b it also discards what
                        ' was gathered. So under ClearMode.b a comment block that runs straight
                        ' into code yields an empty list.
                        If sLine <> "" Then
                            If eMissingClosingComment = Definitions.ClearMode.b Then oList.Clear()
                        End If
                        Exit Do
                    End If
                End If
            Loop While MoveCursor(fm, oEpCurrent, AddInSupport.EditAction.NextLineStart)
        End If
        Return oList
    End Function

    ''' <summary>
    ''' Searches the code element related to a point, first among the children of a method, then in a list
    ''' </summary>
    Private Shared Function GetTopLevelCommentItem(ByVal oMethod As CodeModelItem, ByVal oList As List(Of CodeModelItem), ByVal p As TextPoint, ByVal eHow As Definitions.ElementKind, ByVal eLocation As AddInSupport.SearchScope) As CodeModelItem
        ' oMethod serves as a first guess. When the point still lies inside it, only its children
        ' are searched, with the caller's eLocation, and oMethod itself is the fallback. The full
        ' list is scanned only when there is no guess or the point has left it. Both searches
        ' accept only DeclarationKind.a.
        Dim oComment As CodeModelItem = Nothing
        If oMethod IsNot Nothing AndAlso oMethod.ContainsPoint(p, eHow) Then
            oComment = CodeModelItem.FindElementInList(oMethod.GetChildren(AddInSupport.SearchScope.b, Definitions.ChildQuery.b), p, eHow, eLocation, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.a})
            If oComment Is Nothing Then
                oComment = oMethod
            End If
        End If
        ' The list search always uses SearchScope.b, whatever eLocation the caller passed for the
        ' child search.
        If oComment Is Nothing AndAlso oList IsNot Nothing Then
            oComment = CodeModelItem.FindElementInList(oList, p, eHow, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.a})
        End If

        Return oComment
    End Function

    ''' <summary>
    ''' Calls the handler for each occurrence of the pattern between the start point and the end point
    ''' </summary>
    Friend Shared Function ForEachMatch(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint, ByVal oItem As ProjectItemWrapper, ByVal oScope As OptionsPageBase, ByVal oCR As CodeCommand, ByVal sSearch As String, ByVal nFindOptions As AddInSupport.FindOption, ByVal eMultiline As AddInSupport.CommentHandling, ByVal eMatchCase As AddInSupport.ContentFilter, ByVal eRelatedItem As AddInSupport.InsertMode, ByVal oHandler As MatchHandler) As Boolean
        ' Returns False when a search raised an error or the handler asked to stop. Returns True
        ' when the range was exhausted, or when there is nothing to search because oItem is
        ' Nothing or sSearch is empty.
        Dim bMethodAsBeenSearched As Boolean = False
        Dim bContinue As Boolean = True
        Dim bFound As Boolean
        Dim oMethods As List(Of CodeModelItem) = Nothing
        Dim oRanges As TextRanges = Nothing
        Dim eVisibility As Definitions.CommandVisibility
        Dim oLang As ExecutionFlags
        Dim oCommentItemRelated As CodeModelItem = Nothing
        Dim oSearchStart As EditPoint
        Dim oMatchEnd As EditPoint = Nothing
        ' Carries the element found for the previous match into the next lookup, where
        ' GetTopLevelCommentItem tries it first.
        Dim oCommentItemRelatedForNext As CodeModelItem = Nothing
        Dim oMatchStart As EditPoint = Nothing
        If oItem IsNot Nothing Then
            oLang = oItem.Language()
            If sSearch <> "" Then
                oSearchStart = CreateEditPoint(fm, oStart)
                If oSearchStart IsNot Nothing Then
                    ' Each round searches from oSearchStart to oEnd and resumes at the end of the
                    ' match. FindPatternInRange never reports an empty match, so the start moves
                    ' forward every round and the loop ends once it reaches oEnd.
                    Do While ComparePoints(oSearchStart, oEnd) = -1
                        ' A failed search stops everything with a False result; a search that
                        ' simply finds nothing only leaves the loop.
                        If Not FindPatternInRange(fm, oSearchStart, oEnd, sSearch, nFindOptions, eMultiline, eMatchCase, oLang, oMatchStart, oMatchEnd, oRanges, bFound) Then
                            bContinue = False
                            Exit Do
                        End If
                        If Not bFound Then Exit Do

                        ' The handler gets the exact matched text and also the whole line on which
                        ' the match starts.
                        Dim sMatchText As String = GetTextRange(fm, oMatchStart, oMatchEnd)
                        Dim sLine As String = GetLines(oMatchStart, 1)
                        Dim sExtra As String = ""
                        ' With InsertMode.b each match is tied to its enclosing code element. The
                        ' document's element list is fetched on the first match and reused for the
                        ' rest.
                        If eRelatedItem = AddInSupport.InsertMode.b Then
                            If Not bMethodAsBeenSearched Then
                                oMethods = oItem.CodeElements()
                                bMethodAsBeenSearched = True
                            End If
                            oCommentItemRelated = GetTopLevelCommentItem(oCommentItemRelatedForNext, oMethods, oMatchStart, Definitions.ElementKind.a, AddInSupport.SearchScope.b)
                        End If
                        ' The handler's return value decides whether the loop goes on and becomes
                        ' this method's result.
                        bContinue = oHandler.Invoke(oScope, oCR, oItem, oMatchStart, oMatchEnd, sSearch, nFindOptions, eMultiline, eMatchCase, sMatchText, oRanges, sLine, oCommentItemRelated, sExtra, eVisibility)
                        If Not bContinue Then Exit Do

                        oCommentItemRelatedForNext = oCommentItemRelated
                        ' The match end becomes the next start, so overlapping matches are not
                        ' reported. The out values are cleared before the next FindPatternInRange
                        ' call.
                        oSearchStart = oMatchEnd
                        oMatchStart = Nothing
                        oMatchEnd = Nothing
                        oRanges = Nothing
                    Loop
                End If
            End If
        End If
        Return bContinue
    End Function

    ''' <summary>
    ''' Compares two points: -1 if the first is before the second, 1 if after, 0 if equal
    ''' </summary>
    Friend Shared Function ComparePoints(ByVal p1 As TextPoint, ByVal p2 As TextPoint) As Integer
        ' Lines decide first, then LineCharOffset within the same line; for example, (5,10)
        ' against (6,1) gives -1. When either point is Nothing the result is 0, the same as for
        ' equal points, so a test for -1 treats a missing point as not before.
        Dim nResult As Integer = 0
        If p1 IsNot Nothing And p2 IsNot Nothing Then
            If p1.Line < p2.Line Then
                nResult = -1
            ElseIf p1.Line > p2.Line Then
                nResult = 1
            ElseIf p1.LineCharOffset < p2.LineCharOffset Then
                nResult = -1
            ElseIf p1.LineCharOffset > p2.LineCharOffset Then
                nResult = 1
            End If
        End If
        Return nResult
    End Function

    ''' <summary>
    ''' Advances ep line by line from its current line. It stops at the first blank line, at a
    ''' failed move, or at the first line that contains sStartMark. On that line, if the line ends
    ''' with sEndMark, ep goes to the next line. If it contains sEndMark and ends with sLineEnd, ep
    ''' is put just past the next sEndMark. Otherwise ep skips two lines down, past the marked line
    ''' and the one after it.
    ''' </summary>
    Friend Shared Sub SeekMarkedLine(ByVal ep As EditPoint, ByVal sStartMark As String, ByVal sEndMark As String, ByVal sLineEnd As String)
        Dim bOk As Boolean = True
        Do
            Dim sLine As String = GetLines(ep, 1).Trim()
            If sLine = "" Then Exit Do
            If sLine.IndexOf(sStartMark) >= 0 Then
                If sLine.EndsWith(sEndMark) Then
                    TryMoveTo(ep, ep.Line + 1, 1)
                ElseIf sLine.IndexOf(sEndMark) >= 0 AndAlso sLine.EndsWith(sLineEnd) Then
                    Dim oFoundEnd As EditPoint = Nothing
                    Dim oRanges As TextRanges = Nothing
                    ' EditPoint.FindPattern moves ep to the start of the match, so stepping right
                    ' by the mark's length leaves ep just past the mark.
                    If ep.FindPattern(sEndMark, 0, oFoundEnd, oRanges) Then
                        ep.CharRight(sEndMark.Length)
                    End If
                Else
                    TryMoveTo(ep, ep.Line + 2, 1)
                End If
                Exit Do
            End If
            bOk = TryMoveTo(ep, ep.Line + 1, 1)
        Loop While bOk
    End Sub

    ''' <summary>
    ''' Returns 0 for a missing edit point, a value no real line takes because EnvDTE lines start at
    ''' 1.
    ''' </summary>
    Friend Shared Function GetLineNumber(ByVal ep As EditPoint) As Integer
        Dim nLine As Integer = 0
        If ep IsNot Nothing Then
            nLine = ep.Line
        End If
        Return nLine
    End Function

    Friend Shared Function MoveBackOverSuffix(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal sSuffix As String) As EditPoint
        Dim bOk As Boolean
        Dim oResult As EditPoint = ep
        If sSuffix <> "" Then
            Dim oCurrent As EditPoint = CreateEditPoint(fm, ep)
            If oCurrent IsNot Nothing Then
                Do
                    bOk = MoveCursor(fm, oCurrent, AddInSupport.EditAction.PreviousLineStart)
                    If bOk Then
                        Dim sLine As String = GetLines(oCurrent, 1).TrimEnd()
                        If sLine.EndsWith(sSuffix) Then
                            oResult = CreateEditPoint(fm, oCurrent)
                        Else
                            bOk = False
                        End If
                    End If
                Loop While bOk
            End If
        End If
        Return oResult
    End Function

    ''' <summary>
    ''' Finds the member at the caret of the active code document, using LookupMode3.b so that
    ''' properties and events also count, and then fetches that document as a wrapper. oMethod is
    ''' reset to Nothing when the document cannot be fetched. oFile is left untouched when no member
    ''' is found.
    ''' </summary>
    Friend Shared Function TryGetMethodAt(ByVal fm As AddInHost, ByVal oLang As ExecutionFlags, ByVal ePolicy As Definitions.ErrorPolicy, ByRef oFile As DocumentWrapper, ByRef oMethod As CodeModelItem) As Boolean
        Dim bOk As Boolean = False
        oMethod = FindMethodForDocument(fm, oLang, ePolicy, Definitions.ElementKind.a, Definitions.LookupMode3.b)
        If oMethod IsNot Nothing Then
            oFile = DocumentFactory.GetDocument(fm, Definitions.ElementSource.ActiveCodeDocument, oLang, ePolicy)
            If oFile Is Nothing Then
                oMethod = Nothing
            Else
                bOk = True
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Follows the same pattern as TryGetMethodAt, but the element at the caret must be a class,
    ''' module, structure or interface. The two out values are only filled together.
    ''' </summary>
    Friend Shared Function TryGetTypeAt(ByVal fm As AddInHost, ByVal oLang As ExecutionFlags, ByVal ePolicy As Definitions.ErrorPolicy, ByRef oFile As DocumentWrapper, ByRef oType As CodeModelItem) As Boolean
        Dim bOk As Boolean = False
        oType = CodeModelItem.FindElementAt(fm, oLang, ePolicy, Definitions.ElementKind.a, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Structure, AddInSupport.DeclarationKind.Interface})
        If oType IsNot Nothing Then
            oFile = DocumentFactory.GetDocument(fm, Definitions.ElementSource.ActiveCodeDocument, oLang, ePolicy)
            If oFile Is Nothing Then
                oType = Nothing
            Else
                bOk = True
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' With ComparisonMode.a, the full text of lines nStartLine to nEndLine must first equal
    ''' sLinesText exactly. Then the text between the two line/column points must equal sText. On
    ''' success the four coordinates are copied to the out parameters; on failure those parameters
    ''' keep whatever the caller passed in.
    ''' </summary>
    Friend Shared Function MatchesTextRange(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal sText As String, ByVal sLinesText As String, ByVal nStartLine As Integer, ByVal nStartColumn As Integer, ByVal nEndLine As Integer, ByVal nEndColumn As Integer, ByVal eMode As Definitions.ComparisonMode, ByRef nFoundStartLine As Integer, ByRef nFoundStartColumn As Integer, ByRef nFoundEndLine As Integer, ByRef nFoundEndColumn As Integer) As Boolean
        Dim bOk As Boolean
        Dim bResult As Boolean = False
        bOk = True
        If eMode = Definitions.ComparisonMode.a Then
            Dim sLines As String = GetLinesText(fm, oDoc, nStartLine, nEndLine)
            If sLines <> sLinesText Then
                bOk = False
            End If
        End If
        If bOk Then
            Dim sRange As String = GetTextBetweenLines(fm, oDoc, nStartLine, nStartColumn, nEndLine, nEndColumn)
            If sRange = sText Then
                nFoundStartLine = nStartLine
                nFoundStartColumn = nStartColumn
                nFoundEndLine = nEndLine
                nFoundEndColumn = nEndColumn
                bResult = True
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' FieldState.a leaves the view as it is, b centres the point in the pane, and c scrolls it to
    ''' the top; any other state does nothing. Non-fatal errors from TryToShow are swallowed.
    ''' </summary>
    Friend Shared Sub ShowPoint(ByVal p As TextPoint, ByVal eState As Definitions.FieldState)
        Try
            Select Case eState
                Case Definitions.FieldState.a
                Case Definitions.FieldState.b
                    p.TryToShow(vsPaneShowHow.vsPaneShowCentered)
                Case Definitions.FieldState.c
                    p.TryToShow(vsPaneShowHow.vsPaneShowTop)
            End Select
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Moves a copy of ep with eAction and returns the text between the copy and ep; ep itself does
    ''' not move. With StartOfLine this is the text of the line before ep, and with CharRight it is
    ''' the one character after ep. GetTextRange orders the two points, so moves in either direction
    ''' work. An empty string comes back for a missing point, a failed move, or a move that goes
    ''' nowhere.
    ''' </summary>
    Friend Shared Function GetTextMoved(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal eAction As AddInSupport.EditAction) As String
        Dim oMoved As EditPoint
        Dim sText As String = ""
        If ep IsNot Nothing Then
            oMoved = CreateEditPoint(fm, ep)
            If oMoved IsNot Nothing AndAlso MoveCursor(fm, oMoved, eAction) Then
                sText = GetTextRange(fm, oMoved, ep)
            End If
        End If
        Return sText
    End Function

    ''' <summary>
    ''' True when ep lies in a field or constant declaration among oItem's children and the text
    ''' from the line start up to ep contains "=". For example, with ep after the value in "Private
    ''' x As Integer = 5" the result is True; with ep before the "=" it is False.
    ''' </summary>
    Friend Shared Function IsAssignmentLine(ByVal fm As AddInHost, ByVal oItem As CodeModelItem, ByVal ep As EditPoint) As Boolean
        Dim bResult As Boolean = False
        If ep IsNot Nothing AndAlso oItem IsNot Nothing Then
            Dim oElement As CodeModelItem
            Dim sText As String
            oElement = CodeModelItem.FindElementInList(oItem.GetChildren(AddInSupport.SearchScope.a, Definitions.ChildQuery.b), ep, Definitions.ElementKind.a, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.ClassConstant, AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.StructField, AddInSupport.DeclarationKind.ModuleConstant, AddInSupport.DeclarationKind.ModuleField})
            If oElement IsNot Nothing Then
                sText = GetTextMoved(fm, ep, AddInSupport.EditAction.StartOfLine)
                If sText <> "" AndAlso sText.IndexOf("=") >= 0 Then
                    bResult = True
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Uses the element's start and end boundary points for part b. Both comparisons are strict, so
    ''' a point exactly on either boundary counts as outside. A missing boundary also gives False.
    ''' </summary>
    Friend Shared Function IsWithinElement(ByVal oItem As CodeModelItem, ByVal ep As EditPoint) As Boolean
        Dim bResult As Boolean = False
        If ep IsNot Nothing AndAlso oItem IsNot Nothing Then
            Dim oEnd As EditPoint
            Dim oStart As EditPoint = oItem.GetEditPoint(Definitions.BoundaryKind.a, AddInSupport.ElementPart.b)
            oEnd = oItem.GetEditPoint(Definitions.BoundaryKind.b, AddInSupport.ElementPart.b)
            If (oStart IsNot Nothing And oEnd IsNot Nothing) AndAlso (ComparePoints(oStart, ep) = -1 And ComparePoints(ep, oEnd) = -1) Then
                bResult = True
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' The line-comment test runs first and only reads the text before ep. The block test, which
    ''' searches the whole document, runs only when the first test fails.
    ''' </summary>
    Friend Shared Function IsInsideComment(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal oLang As ExecutionFlags) As Boolean
        Dim bResult As Boolean = IsInLineComment(fm, ep, oLang)
        If Not bResult Then
            bResult = IsInBlockComment(fm, ep, oLang)
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Works on the text from the line start up to ep. That text first passes through
    ''' StringHelpers.ReplaceLastBetween, with double quotes as both delimiters and an empty
    ''' replacement. After that, the line-comment prefix may occur anywhere, while the REM-style
    ''' prefix counts only at the start of the trimmed text. An empty prefix from LanguageSyntax
    ''' disables that test, and ep at column 1 gives empty text and so False.
    ''' </summary>
    Friend Shared Function IsInLineComment(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal oLang As ExecutionFlags) As Boolean
        Dim bResult As Boolean = False
        Dim sPrefix As String
        Dim sText As String = GetTextMoved(fm, ep, AddInSupport.EditAction.StartOfLine)
        If sText <> "" Then
            sText = StringHelpers.ReplaceLastBetween(sText, """", """", "")
            sPrefix = LanguageSyntax.GetLineCommentPrefix(oLang)
            If sPrefix <> "" AndAlso sText.IndexOf(sPrefix) >= 0 Then
                bResult = True
            End If
            If Not bResult Then
                sPrefix = LanguageSyntax.GetRemCommentPrefix(oLang)
                If sPrefix <> "" AndAlso sText.TrimStart().StartsWith(sPrefix) Then
                    bResult = True
                End If
            End If
        End If
        Return bResult
    End Function

    Private Shared Function IsInBlockComment(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal oLang As ExecutionFlags) As Boolean
        Dim bResult As Boolean = False
        Dim bFound As Boolean
        Dim oDocEnd As EditPoint
        Dim oDocStart As EditPoint
        Dim oOpenEnd As EditPoint = Nothing
        Dim oCloseEnd As EditPoint = Nothing
        Dim oOpenStart As EditPoint = Nothing
        Dim oCloseStart As EditPoint = Nothing
        If ep IsNot Nothing Then
            Dim sStartTag As String = LanguageSyntax.GetBlockCommentStart(oLang)
            If sStartTag <> "" Then
                oDocStart = CreateEditPoint(fm, ep)
                If oDocStart IsNot Nothing AndAlso MoveCursor(fm, oDocStart, AddInSupport.EditAction.StartOfDocument) Then
                    Dim sEndTag As String
                    Dim oRanges As TextRanges = Nothing
                    ' Only oOpenEnd is used afterwards, as the starting point of the forward
                    ' search for the closer.
                    If FindPatternInRange(fm, oDocStart, ep, sStartTag, AddInSupport.FindOption.Backwards, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.SkipStrings, oLang, oOpenStart, oOpenEnd, oRanges, bFound) Then
                        If bFound Then
                            sEndTag = LanguageSyntax.GetBlockCommentEnd(oLang)
                            If sEndTag <> "" Then
                                oDocEnd = CreateEditPoint(fm, ep)
                                If MoveCursor(fm, oDocEnd, AddInSupport.EditAction.EndOfDocument) Then
                                    oRanges = Nothing
                                    If FindPatternInRange(fm, oOpenEnd, oDocEnd, sEndTag, AddInSupport.FindOption.None, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.SkipStrings, oLang, oCloseStart, oCloseEnd, oRanges, bFound) Then
                                        If bFound AndAlso (ComparePoints(oOpenEnd, ep) = -1 And ComparePoints(ep, oCloseStart) = -1) Then
                                            bResult = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Counts double quotes in the text from the line start to ep; an odd count means ep sits
    ''' inside a string literal. For example, for the text x = "a" &amp; "b the count is 3, so the
    ''' result is True. An escape character followed by a quote is removed before counting. This
    ''' removal is skipped when the language's verbatim prefix occurs anywhere in that text.
    ''' </summary>
    Friend Shared Function HasUnclosedQuote(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal oLang As ExecutionFlags) As Boolean
        Dim bCheckEscapes As Boolean
        Dim bResult As Boolean = False
        bCheckEscapes = True
        Dim sEscape As String
        Dim sText As String = GetTextMoved(fm, ep, AddInSupport.EditAction.StartOfLine)
        If sText <> "" Then
            sEscape = LanguageSyntax.EscapeCharacter(oLang)
            Dim sVerbatim As String = LanguageSyntax.VerbatimPrefix(oLang)
            If sVerbatim <> "" AndAlso sText.IndexOf(sVerbatim) >= 0 Then
                bCheckEscapes = False
            End If
            If bCheckEscapes AndAlso sEscape <> "" Then
                sText = sText.Replace(sEscape & """", "")
            End If
            If StringHelpers.CountOccurrences(sText, """") Mod 2 = 1 Then
                bResult = True
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Inserts at ep and returns False for a missing point or a non-fatal error; the error is also
    ''' shown through fm.ShowException. Fatal exceptions are rethrown.
    ''' </summary>
    Friend Shared Function TryInsertText(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal sText As String) As Boolean
        Dim bOk As Boolean = False
        If ep IsNot Nothing Then
            Try
                ep.Insert(sText)
                bOk = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                fm.ShowException(ex, "")
            End Try
        End If
        Return bOk
    End Function

    Friend Shared Function GetEditPointInColumns(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal nLine As Integer, ByVal nColumn As Integer) As EditPoint
        Dim ep As EditPoint = Nothing
        If oDoc IsNot Nothing Then
            ep = CreateStartEditPoint(fm, oDoc)
            If ep IsNot Nothing AndAlso Not TryMoveTo(ep, nLine, nColumn) Then
                ep = Nothing
            End If
        End If
        Return ep
    End Function

    ''' <summary>
    ''' Deletes the whole line of an EditPoint
    ''' </summary>
    Friend Shared Function TryDeleteLine(ByVal fm As AddInHost, ByVal ep As EditPoint) As Boolean
        ' The span is built on two copies of ep. It runs from column 1 of ep's line to column 1 of
        ' the next line, so the line break is deleted too. On the last line, which has no next
        ' line, it runs only to the end of that line.
        Dim bOk As Boolean
        Dim epBefore As EditPoint = CreateEditPoint(fm, ep)
        Dim epAfter As EditPoint = CreateEditPoint(fm, ep)
        bOk = MoveCursor(fm, epBefore, AddInSupport.EditAction.StartOfLine)
        If bOk Then
            bOk = MoveCursor(fm, epAfter, AddInSupport.EditAction.EndOfLine)
            If bOk Then
                If Not epAfter.AtEndOfDocument Then
                    bOk = MoveCursor(fm, epAfter, AddInSupport.EditAction.NextLineStart)
                End If
            End If
            If bOk Then
                Try
                    epBefore.Delete(epAfter)
                Catch ex As Exception
                    bOk = False
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Inserting then deleting a space leaves the text as it was; False means the insert threw.
    ''' When the FileHelper.IsReadOnlyFile check fails nothing is tried and True is returned.
    ''' </summary>
    Friend Shared Function TryInsertSpace(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper) As Boolean
        ' The space goes in at the document start. The code then steps left one character and
        ' deletes one character, removing the space it just added.
        Dim bOk As Boolean = True
        If FileHelper.IsReadOnlyFile(fm, oFile.GetFullName(), Definitions.FileOptions.b, Definitions.LookupOption.a) Then
            Dim ep As EditPoint = CreateStartEditPoint(fm, oFile.GetTextDocument())
            Try
                ep.Insert(" ")
            Catch ex As Exception
                bOk = False
            End Try
            If bOk Then
                ep.CharLeft(1)
                ep.Delete(1)
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' The report is suppressed when the document passes the FileHelper.IsReadOnlyFile check with
    ''' FileOptions.a. Without an edit point, text document or document, the error is always
    ''' reported.
    ''' </summary>
    Private Shared Sub ReportEditError(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal ex As Exception)
        Dim bReport As Boolean = True
        If ep IsNot Nothing Then
            Dim oDocument As Document
            ' The file name is reached through the point's parent TextDocument and then that
            ' document's parent Document.
            Dim oTextDoc As TextDocument = ep.Parent
            If oTextDoc IsNot Nothing Then
                oDocument = oTextDoc.Parent
                If oDocument IsNot Nothing AndAlso FileHelper.IsReadOnlyFile(fm, oDocument.FullName, Definitions.FileOptions.a, Definitions.LookupOption.a) Then
                    bReport = False
                End If
            End If
        End If
        If bReport Then
            fm.ShowException(ex, "")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the text from oStart to oEnd. A non-fatal failure returns False and goes through
    ''' ReportEditError instead of being shown directly.
    ''' </summary>
    Friend Shared Function TryDeleteTo(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint) As Boolean
        Dim bOk As Boolean = False
        Try
            oStart.Delete(oEnd)
            bOk = True
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            ReportEditError(fm, oStart, ex)
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' Get the identifier in which the cursor is
    ''' </summary>
    ''' <returns>String containing the current identifier</returns>
    Friend Shared Function GetWordAtCursor(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper) As String
        ' Grows a word in both directions from the caret over letters A to Z, digits, Ñ, Ç and
        ' underscores, compared after upper-casing. nCol is the zero-based index of the character
        ' just after the caret. The first pass reads leftwards from nCol - 1 and prepends; the
        ' second reads rightwards from nCol and appends. For example, in "Dim abc = 1" with the
        ' caret at offset 6, before "b", the result is "abc". Nothing is returned for an empty
        ' line or when no word character touches the caret.
        Dim sWord As String = Nothing
        Dim xCol As Integer
        Dim nDirection As Integer
        Dim nCol As Integer
        Dim oEP As EditPoint = GetSelectionStart(fm, oFile)
        If oEP IsNot Nothing Then
            Dim current As String
            Dim currentLine As String = GetLines(oEP, 1)
            If Not currentLine = "" Then
                ' Scan backwards, then forwards, from the cursor
                nCol = oEP.LineCharOffset - 1
                For nDirection = 1 To 2
                    If nDirection = 1 Then
                        xCol = nCol - 1
                    Else
                        xCol = nCol
                    End If
                    While True
                        ' Bounds are checked first so the scan stops at either end of the line
                        ' without an out-of-range Substring.
                        If xCol < 0 Or xCol >= currentLine.Length Then Exit While
                        current = currentLine.Substring(xCol, 1)
                        If current = "" Then Exit While
                        Select Case current.ToUpper
                            Case "A" To "Z", "0" To "9", "Ñ", "Ç", "_"
                                ' OK
                            Case Else
                                Exit While
                        End Select
                        If nDirection = 1 Then
                            sWord = current & sWord
                        Else
                            sWord &= current
                        End If
                        If nDirection = 1 Then
                            xCol = xCol - 1
                        Else
                            xCol = xCol + 1
                        End If
                    End While
                Next
            End If
        End If
        Return sWord
    End Function

    ''' <summary>
    ''' Moves the selection to the start point without extending, then extends it to the end point,
    ''' so the result spans the two points whatever was selected before. The end is applied only
    ''' when the first move succeeded.
    ''' </summary>
    Friend Shared Sub SelectRange(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal nStartLine As Integer, ByVal nStartColumn As Integer, ByVal nEndLine As Integer, ByVal nEndColumn As Integer, ByVal eShow As Definitions.FieldState)
        If oFile IsNot Nothing Then
            Dim oSelection As TextSelection = oFile.GetTextSelection()
            If oSelection IsNot Nothing AndAlso MoveSelectionTo(fm, oSelection, nStartLine, nStartColumn, Definitions.SelectionEnd.a, eShow) Then
                MoveSelectionTo(fm, oSelection, nEndLine, nEndColumn, Definitions.SelectionEnd.b, eShow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passing the same point as start and end leaves an empty selection, which places the caret at
    ''' nLine/nColumn without scrolling. A column of 0 means the end of the line.
    ''' </summary>
    Friend Shared Sub SelectLines(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal nLine As Integer, ByVal nColumn As Integer)
        SelectRange(fm, oFile, nLine, nColumn, nLine, nColumn, Definitions.FieldState.a)
    End Sub

    ''' <summary>
    ''' Places the caret at p's line and character offset; a missing p does nothing.
    ''' </summary>
    Friend Shared Sub SelectToPoint(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal p As TextPoint)
        If p IsNot Nothing Then
            SelectLines(fm, oFile, p.Line, p.LineCharOffset)
        End If
    End Sub

    ''' <summary>
    ''' SelectionEnd.a moves the caret alone, and b extends the selection from its anchor. The
    ''' selection first goes to column 1 of nLine and then to nColumn, where 0 means the end of the
    ''' line. Any non-fatal error returns False, so a failed first move stops SelectRange before it
    ''' extends.
    ''' </summary>
    Private Shared Function MoveSelectionTo(ByVal fm As AddInHost, ByVal oSelection As TextSelection, ByVal nLine As Integer, ByVal nColumn As Integer, ByVal eEnd As Definitions.SelectionEnd, ByVal eShow As Definitions.FieldState) As Boolean
        Dim bExtend As Boolean
        Dim bOk As Boolean = False
        Select Case eEnd
            Case Definitions.SelectionEnd.a
                bExtend = False
            Case Definitions.SelectionEnd.b
                bExtend = True
        End Select
        If oSelection IsNot Nothing Then
            Try
                oSelection.MoveToLineAndOffset(nLine, 1, bExtend)
                If nColumn = 0 Then
                    oSelection.EndOfLine(bExtend)
                Else
                    oSelection.MoveToLineAndOffset(nLine, nColumn, bExtend)
                End If
                Dim ep As EditPoint = CreateEditPoint(fm, oSelection.TopPoint)
                If eShow = Definitions.FieldState.c AndAlso ep.Line >= 4 Then
                    Try
                        ep.MoveToLineAndOffset(ep.Line - 3, 1)
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then Throw
                    End Try
                End If
                bOk = True
                ShowPoint(ep, eShow)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' SelectionPart.b returns text only for a selection within one line, cut from that line by
    ''' turning the 1-based offsets into a Substring. For example, offsets 5 and 9 give Substring(4,
    ''' 4). Any other part returns the full text from the top of the selection to its bottom. An
    ''' empty string comes back when no selection or edges are available, and for part b on a
    ''' multi-line selection.
    ''' </summary>
    Friend Shared Function GetSelectedText(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal ePart As Definitions.SelectionPart) As String
        Dim oEnd As EditPoint = Nothing
        Dim oStart As EditPoint = Nothing
        Dim oSelection As TextSelection
        Dim sLine As String
        Dim sSelectedText As String = ""
        oSelection = GetSelection(fm, oFile)
        If oSelection IsNot Nothing AndAlso GetSelectionEdges(fm, oSelection, oStart, oEnd) AndAlso (oStart IsNot Nothing And oEnd IsNot Nothing) Then
            If ePart = Definitions.SelectionPart.b Then
                If oStart.Line = oEnd.Line Then
                    sLine = GetLines(oStart, 1)
                    If sLine <> "" Then
                        sSelectedText = sLine.Substring(oStart.LineCharOffset - 1, oEnd.LineCharOffset - oStart.LineCharOffset)
                    End If
                End If
            Else
                sSelectedText = GetTextRange(fm, oStart, oEnd)
            End If
        End If
        Return sSelectedText
    End Function

    ''' <summary>
    ''' Cuts at the first place where a space, or failing that a tab, is followed by the
    ''' line-comment prefix. The cut is made only when the text left of it has an even number of
    ''' double quotes, meaning that place is not inside a string. For a prefix ', "x = 1 ' note"
    ''' becomes "x = 1". For s = "a ' b", the left part holds one quote and the text is returned
    ''' whole, because later occurrences are not examined.
    ''' </summary>
    Friend Shared Function StripTrailingComment(ByVal oLang As ExecutionFlags, ByVal sRTrimText As String) As String
        Dim nIndexOfTrimChar As Integer
        Dim sTrimChar As String
        Dim sRTrimTextAfterSpace As String = sRTrimText
        sTrimChar = LanguageSyntax.GetLineCommentPrefix(oLang)
        If sTrimChar <> "" Then
            nIndexOfTrimChar = sRTrimText.IndexOf(" " & sTrimChar)
            If nIndexOfTrimChar < 0 Then
                nIndexOfTrimChar = sRTrimText.IndexOf(vbTab & sTrimChar)
            End If
            If nIndexOfTrimChar >= 0 Then
                Dim sOnTheLeft As String = sRTrimText.Substring(0, nIndexOfTrimChar)
                ' Trim only if number of doublequotes is even on the left
                If StringHelpers.CountOccurrences(sOnTheLeft, """") Mod 2 = 0 Then
                    sRTrimTextAfterSpace = sOnTheLeft.TrimEnd()
                Else
                    sRTrimTextAfterSpace = sRTrimText
                End If
            End If
        End If
        Return sRTrimTextAfterSpace
    End Function

    ''' <summary>
    ''' Inserts sCode at the caret of the document chosen by eSource, with InsertPlacement.a and
    ''' sUndoName as the undo name. With Placement.b the caret must lie inside a method, otherwise
    ''' nothing is inserted. All non-fatal exceptions are swallowed, so the caller gets no result
    ''' either way.
    ''' </summary>
    Friend Shared Sub ApplyTemplate(ByVal fm As AddInHost, ByVal sCode As String, ByVal eSource As Definitions.ElementSource, ByVal oLang As ExecutionFlags, ByVal ePlacement As Definitions.Placement, ByVal sUndoName As String)
        Dim bOk As Boolean
        Dim ep As EditPoint
        Dim oFile As DocumentWrapper
        Try
            oFile = DocumentFactory.GetDocument(fm, eSource, oLang, Definitions.ErrorPolicy.ShowMessage)
            If oFile IsNot Nothing Then
                ep = GetSelectionStart(fm, oFile)
                If ep IsNot Nothing Then
                    bOk = True
                    If ePlacement = Definitions.Placement.b Then
                        If CodeModelItem.FindElementInDocument(fm, ep, Definitions.ErrorPolicy.ShowMessage, Definitions.ElementKind.a, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Method}) Is Nothing Then
                            bOk = False
                        End If
                    End If
                    If bOk Then
                        InsertCodeAtSelection(fm, oFile, ep, sCode, AddInSupport.InsertPlacement.a, sUndoName)
                    End If
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of line nLine, or an empty string when the move fails or a non-fatal error
    ''' occurs, so an empty line and a failure look the same.
    ''' </summary>
    Friend Shared Function GetLineText(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal nLine As Integer) As String
        Dim ep As EditPoint
        Dim sLine As String = ""
        Try
            ep = CreateStartEditPoint(fm, oFile.GetTextDocument())
            If TryMoveTo(ep, nLine, 1) Then
                sLine = GetLines(ep, 1)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return sLine
    End Function

    ''' <summary>
    ''' Replaces the current selection, if any, with sCode inserted at oEp, re-formats the inserted
    ''' block and places the caret. Placeholder v of fm.Placeholders marks the caret spot: it is
    ''' commented out before insertion, found again after SmartFormat and deleted, and the caret
    ''' lands where it was. Returns True for an empty sCode without touching the document. Otherwise
    ''' returns True only when the caret steps completed. A failed deletion of the selection skips
    ''' the insert entirely.
    ''' </summary>
    Friend Shared Function InsertCodeAtSelection(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByVal oEp As EditPoint, ByVal sCode As String, ByVal ePlacement As AddInSupport.InsertPlacement, ByVal sUndoName As String) As Boolean
        Dim bOk As Boolean
        Dim bResult As Boolean = False
        Dim bFound As Boolean
        Dim bWasOpen As Boolean
        Dim oCursor As EditPoint = Nothing
        Dim oFoundEnd As EditPoint = Nothing
        Dim oInsertPoint As EditPoint
        Dim oSelEnd As EditPoint = Nothing
        Dim oSelStart As EditPoint = Nothing
        Dim oFoundStart As EditPoint = Nothing
        Dim oSelection As TextSelection
        Dim sCommentPrefix As String
        Dim sMarker As String
        Dim sCommentedMarker As String = Nothing
        Dim sSelectedText As String = ""
        bOk = True
        If sCode = "" Then
            bResult = True
        ElseIf oFile IsNot Nothing Then
            ' An undo context opened here is closed at the end; one that was already open stays
            ' open.
            If sUndoName <> "" Then
                OpenUndoContextIfNeeded(fm, sUndoName, bWasOpen)
            End If
            oSelection = oFile.GetTextSelection()
            ' InsertPlacement.b keeps the top of the selection as captured before the insert;
            ' otherwise the cursor goes to the first non-blank line from oEp downwards, or stays on
            ' the last line when every line below is blank.
            If oSelection IsNot Nothing AndAlso ePlacement = AddInSupport.InsertPlacement.b Then
                oCursor = CreateEditPoint(fm, oSelection.TopPoint)
            End If
            oInsertPoint = CreateEditPoint(fm, oEp)
            ' A non-empty selection is read and then deleted. Its text goes into
            ' fm.ExpandSelection together with the code.
            GetSelectionBounds(fm, oFile, oSelStart, oSelEnd)
            If (oSelStart IsNot Nothing And oSelEnd IsNot Nothing) AndAlso ComparePoints(oSelStart, oSelEnd) <> 0 Then
                sSelectedText = GetTextRange(fm, oSelStart, oSelEnd)
                bOk = TryDeleteTo(fm, oSelStart, oSelEnd)
            End If
            If bOk Then
                sMarker = fm.Placeholders()(Definitions.ExpressionItemId.v).Name
                sCode = fm.ExpandSelection(sCode, sSelectedText, oFile.GetProjectKind())
                ' Multi-line code that begins with the marker just loses it; sCommentedMarker then
                ' stays Nothing, which VB compares equal to "", so the marker search below does
                ' nothing. In every other case each marker gets the line-comment prefix in front
                ' of it, so it reads as a comment in the inserted code and can later be found by
                ' its exact text.
                If sCode.Contains(vbCrLf) AndAlso sCode.StartsWith(sMarker) Then
                    sCode = sCode.Substring(sMarker.Length)
                Else
                    sCommentPrefix = LanguageSyntax.GetLineCommentPrefix(oFile.GetProjectKind())
                    sCommentedMarker = sCommentPrefix & sMarker
                    sCode = sCode.Replace(sMarker, sCommentedMarker)
                End If
                Try
                    ' A non-fatal insert failure is swallowed here, and the steps below still run.
                    oInsertPoint.Insert(sCode)
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
                Try
                    If ePlacement <> AddInSupport.InsertPlacement.b Then
                        oCursor = CreateEditPoint(fm, oEp)
                        Do While GetLineText(fm, oFile, oCursor.Line) = ""
                            If Not MoveCursor(fm, oCursor, AddInSupport.EditAction.NextLineStart) Then Exit Do
                        Loop
                    End If
                    ' SmartFormat re-formats from oEp to oInsertPoint, the span the code was
                    ' inserted into. The marker search below is limited to the same span and is
                    ' case-sensitive.
                    oEp.SmartFormat(oInsertPoint)
                    Dim oRanges As TextRanges = Nothing
                    If FindPatternInRange(fm, oEp, oInsertPoint, sCommentedMarker, AddInSupport.FindOption.MatchCase, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, oFile.GetProjectKind(), oFoundStart, oFoundEnd, oRanges, bFound) Then
                        If bFound Then
                            ' The start of the deleted marker becomes the caret position,
                            ' whichever InsertPlacement was chosen.
                            TryDeleteTo(fm, oFoundStart, oFoundEnd)
                            oCursor = oFoundStart
                        End If
                    End If
                    ' The caret is pushed past leading spaces and tabs before the selection is
                    ' collapsed onto it.
                    MoveCursor(fm, oCursor, AddInSupport.EditAction.FirstNonBlank)
                    oSelection.MoveToPoint(oCursor, False)
                    bResult = True
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    fm.ShowException(ex, "")
                End Try
            End If
            ' Closes only a context that OpenUndoContextIfNeeded opened above, including when
            ' deleting the selection failed.
            If sUndoName <> "" Then
                CloseUndoContext(fm, bWasOpen)
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' bWasOpen reports the state before the call and must be passed to CloseUndoContext, which
    ''' only closes what this call opened.
    ''' </summary>
    Friend Shared Sub OpenUndoContextIfNeeded(ByVal fm As AddInHost, ByVal sUndoName As String, ByRef bWasOpen As Boolean)
        Try
            bWasOpen = fm.Ide.UndoContext.IsOpen
            If sUndoName <> "" AndAlso Not bWasOpen Then
                fm.Ide.UndoContext.Open(sUndoName, False)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Non-fatal errors from Close are swallowed, so callers cannot tell whether the context really
    ''' closed.
    ''' </summary>
    Friend Shared Sub CloseUndoContext(ByVal fm As AddInHost, ByVal bWasOpen As Boolean)
        Try
            If Not bWasOpen Then
                fm.Ide.UndoContext.Close()
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns the line/column coordinates into two edit points, each created at the document start
    ''' and then moved, and hands them to ReplaceTextBetween. A failed creation or move returns
    ''' False without changing the text.
    ''' </summary>
    Friend Shared Function ReplaceInRange(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal nStartLine As Integer, ByVal nStartColumn As Integer, ByVal nEndLine As Integer, ByVal nEndColumn As Integer, ByVal sText As String, ByVal eFlags As Definitions.ReplaceFlags) As Boolean
        Dim bOk As Boolean = False
        If oDoc IsNot Nothing Then
            Dim oEnd As EditPoint
            Dim oStart As EditPoint = CreateStartEditPoint(fm, oDoc)
            If oStart IsNot Nothing Then
                oEnd = CreateStartEditPoint(fm, oDoc)
                If oEnd IsNot Nothing AndAlso TryMoveTo(oStart, nStartLine, nStartColumn) AndAlso TryMoveTo(oEnd, nEndLine, nEndColumn) Then
                    bOk = ReplaceTextBetween(fm, oStart, oEnd, sText, eFlags)
                End If
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Each ReplaceFlags bit maps to its EnvDTE counterpart, and with neither flag eOptions stays 0
    ''' for a plain replace. Errors go through ReportEditError and give False.
    ''' </summary>
    Friend Shared Function ReplaceTextBetween(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint, ByVal sText As String, ByVal eFlags As Definitions.ReplaceFlags) As Boolean
        Dim bOk As Boolean = False
        Dim eOptions As vsEPReplaceTextOptions
        If oStart IsNot Nothing AndAlso oEnd IsNot Nothing Then
            Try
                If (eFlags And Definitions.ReplaceFlags.Autoformat) <> 0 Then
                    eOptions = eOptions Or vsEPReplaceTextOptions.vsEPReplaceTextAutoformat
                End If
                If (eFlags And Definitions.ReplaceFlags.KeepMarkers) <> 0 Then
                    eOptions = eOptions Or vsEPReplaceTextOptions.vsEPReplaceTextKeepMarkers
                End If
                oStart.ReplaceText(oEnd, sText, CInt(eOptions))
                bOk = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                ReportEditError(fm, oStart, ex)
            End Try
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Each bit maps on its own, and no bits gives 0, the plain search. FindOption.Backwards is also
    ''' read directly by FindPatternInRange to choose where the search starts.
    ''' </summary>
    Friend Shared Function ToFindOptions(ByVal nFindOptions As AddInSupport.FindOption) As vsFindOptions
        Dim eOptions As vsFindOptions
        If (nFindOptions And AddInSupport.FindOption.Wildcards) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsWildcards
        End If
        If (nFindOptions And AddInSupport.FindOption.MatchCase) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsMatchCase
        End If
        If (nFindOptions And AddInSupport.FindOption.MatchWholeWord) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsMatchWholeWord
        End If
        If (nFindOptions And AddInSupport.FindOption.RegularExpression) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsRegularExpression
        End If
        If (nFindOptions And AddInSupport.FindOption.MatchInHiddenText) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsMatchInHiddenText
        End If
        If (nFindOptions And AddInSupport.FindOption.FromStart) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsFromStart
        End If
        If (nFindOptions And AddInSupport.FindOption.Backwards) <> 0 Then
            eOptions = eOptions Or vsFindOptions.vsFindOptionsBackwards
        End If
        Return eOptions
    End Function

    ''' <summary>
    ''' Searches a pattern between two points, skipping matches in comments or strings when asked
    ''' </summary>
    ''' <returns>False if the search failed</returns>
    Friend Shared Function FindPatternInRange(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint, ByVal sPattern As String, ByVal nFindOptions As AddInSupport.FindOption, ByVal eMultiline As AddInSupport.CommentHandling, ByVal eMatchCase As AddInSupport.ContentFilter, ByVal oLang As ExecutionFlags, ByRef oMatchStart As EditPoint, ByRef oMatchEnd As EditPoint, ByRef oRanges As TextRanges, ByRef bFound As Boolean) As Boolean
        ' Returns False only for a search error, which is also shown. bFound tells whether a match
        ' was accepted, and only then are oMatchStart, oMatchEnd and oRanges written. The search
        ' point oCurrent is a copy of oStart when going forwards, or of oEnd when going backwards,
        ' and the other end becomes oLimit. Each FindPattern call moves oCurrent to the start of
        ' the hit and sets oFoundEnd to its end.
        Dim oFoundRanges As TextRanges = Nothing
        Dim oFoundEnd As EditPoint = Nothing
        Dim oCurrent As EditPoint = Nothing
        Dim bAccepted As Boolean
        Dim bBackwards As Boolean
        Dim bOk As Boolean = True
        bFound = False
        If sPattern <> "" Then
            bBackwards = False
            If (nFindOptions And AddInSupport.FindOption.Backwards) <> 0 Then
                bBackwards = True
            End If
            Dim eVsOptions As vsFindOptions
            Dim oLimit As EditPoint
            If bBackwards Then
                If oEnd IsNot Nothing Then
                    oCurrent = CreateEditPoint(fm, oEnd)
                End If
                oLimit = oStart
            Else
                If oStart IsNot Nothing Then
                    oCurrent = CreateEditPoint(fm, oStart)
                End If
                oLimit = oEnd
            End If
            If oCurrent IsNot Nothing Then
                Do
                    Try
                        oFoundEnd = Nothing
                        eVsOptions = ToFindOptions(nFindOptions)
                        ' No further hit ends the loop with oFoundEnd still Nothing and bOk still
                        ' True.
                        If Not oCurrent.FindPattern(sPattern, eVsOptions, oFoundEnd, oFoundRanges) Then
                            Exit Do
                        End If
                    Catch ex As NullReferenceException
                    Catch ex As Exception
                        ' A NullReferenceException is caught above without action; oFoundEnd was
                        ' cleared before the call, so the next block leaves the loop with no match
                        ' and no error. For other errors, a regex or wildcard search shows a
                        ' message naming the pattern and the error text, while a plain search
                        ' shows the exception.
                        If FilterHelper.IsFatalException(ex) Then Throw
                        bOk = False
                        If (nFindOptions And AddInSupport.FindOption.RegularExpression) <> 0 Or (nFindOptions And AddInSupport.FindOption.Wildcards) <> 0 Then
                            fm.ShowMessage(fm.GetString("MsgErrorInFindPattern", New String() {sPattern, ex.Message}), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Else
                            fm.ShowException(ex, "")
                        End If
                        Exit Do
                    End Try
                    Try
                        If oFoundEnd Is Nothing Then Exit Do
                        bAccepted = True
                        If ShouldSkipMatch(fm, oCurrent, oFoundEnd, eMultiline, eMatchCase, oLang) Then
                            bAccepted = False
                        End If
                        If bAccepted Then Exit Do
                        ' A rejected hit inside the bounds restarts the search. Going forwards it
                        ' restarts from the hit's end, so the same text is not found again. Going
                        ' backwards it restarts from the hit's start, where FindPattern already
                        ' left oCurrent. A rejected hit beyond the limit ends the search without a
                        ' match.
                        If IsMatchInBounds(oCurrent, oFoundEnd, oLimit, bBackwards) Then
                            If Not bBackwards Then
                                oCurrent = oFoundEnd
                            End If
                        Else
                            oFoundEnd = Nothing
                            Exit Do
                        End If
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then Throw
                        bOk = False
                        fm.ShowException(ex, "")
                        Exit Do
                    End Try
                Loop
                ' An accepted hit must be non-empty and, when a limit exists, inside it; otherwise
                ' bFound stays False and the out parameters keep their values.
                If oFoundEnd IsNot Nothing AndAlso ComparePoints(oCurrent, oFoundEnd) <> 0 Then
                    If oLimit Is Nothing Then
                        bFound = True
                    ElseIf IsMatchInBounds(oCurrent, oFoundEnd, oLimit, bBackwards) Then
                        bFound = True
                    End If
                    If bFound Then
                        oMatchStart = oCurrent
                        oMatchEnd = oFoundEnd
                        oRanges = oFoundRanges
                    End If
                End If
            End If
        End If
        Return bOk
    End Function

    Private Shared Function IsMatchInBounds(ByVal oMatchStart As EditPoint, ByVal oMatchEnd As EditPoint, ByVal oLimit As EditPoint, ByVal bBackwards As Boolean) As Boolean
        Dim bOk As Boolean = False
        If bBackwards Then
            If ComparePoints(oMatchStart, oLimit) <> -1 Then
                bOk = True
            End If
        ElseIf ComparePoints(oMatchEnd, oLimit) <= 0 Then
            bOk = True
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' CommentHandling.SkipComments rejects a hit whose start or end lies inside a comment.
    ''' ContentFilter.SkipStrings rejects a hit whose start or end has an odd quote count before it
    ''' on its line. The string test runs only when the comment test did not already reject the hit.
    ''' </summary>
    Private Shared Function ShouldSkipMatch(ByVal fm As AddInHost, ByVal oMatchStart As EditPoint, ByVal oMatchEnd As EditPoint, ByVal eMultiline As AddInSupport.CommentHandling, ByVal eMatchCase As AddInSupport.ContentFilter, ByVal oLang As ExecutionFlags) As Boolean
        Dim bSkip As Boolean = False
        If eMultiline = AddInSupport.CommentHandling.SkipComments Then
            If IsInsideComment(fm, oMatchStart, oLang) Then
                bSkip = True
            ElseIf IsInsideComment(fm, oMatchEnd, oLang) Then
                bSkip = True
            End If
        End If
        If Not bSkip AndAlso eMatchCase = AddInSupport.ContentFilter.SkipStrings Then
            If HasUnclosedQuote(fm, oMatchStart, oLang) Then
                bSkip = True
            ElseIf HasUnclosedQuote(fm, oMatchEnd, oLang) Then
                bSkip = True
            End If
        End If
        Return bSkip
    End Function

    ''' <summary>
    ''' The start is the element's start boundary for ePart, falling back to the start of part c
    ''' when that part has no point; the end is always the end boundary of part c. The element's own
    ''' language drives the comment and string filters. False, with bFound False, comes back for a
    ''' missing element or boundary.
    ''' </summary>
    Friend Shared Function FindPatternInElement(ByVal fm As AddInHost, ByVal oItem As CodeModelItem, ByVal ePart As AddInSupport.ElementPart, ByVal sPattern As String, ByVal nFindOptions As AddInSupport.FindOption, ByVal eMultiline As AddInSupport.CommentHandling, ByVal eMatchCase As AddInSupport.ContentFilter, ByRef oMatchStart As EditPoint, ByRef oMatchEnd As EditPoint, ByRef oRanges As TextRanges, ByRef bFound As Boolean) As Boolean
        Dim bOk As Boolean = False
        bFound = False
        If oItem IsNot Nothing Then
            Dim oStart As EditPoint = oItem.GetEditPoint(Definitions.BoundaryKind.a, ePart)
            If oStart Is Nothing Then
                oStart = oItem.GetEditPoint(Definitions.BoundaryKind.a, AddInSupport.ElementPart.c)
            End If
            Dim oEnd As EditPoint = oItem.GetEditPoint(Definitions.BoundaryKind.b, AddInSupport.ElementPart.c)
            If oStart IsNot Nothing And oEnd IsNot Nothing Then
                bOk = FindPatternInRange(fm, oStart, oEnd, sPattern, nFindOptions, eMultiline, eMatchCase, oItem.GetLanguage(), oMatchStart, oMatchEnd, oRanges, bFound)
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Passing Nothing to TextDocument.CreateEditPoint gives a point at the start of the document.
    ''' A non-fatal error is shown and gives Nothing.
    ''' </summary>
    Friend Shared Function CreateStartEditPoint(ByVal fm As AddInHost, ByVal oDoc As TextDocument) As EditPoint
        Dim ep As EditPoint = Nothing
        If oDoc IsNot Nothing Then
            Try
                ep = oDoc.CreateEditPoint(Nothing)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                fm.ShowException(ex, "")
            End Try
        End If
        Return ep
    End Function

    ''' <summary>
    ''' Creates a separate edit point at p, so callers can move it without moving p. Errors are
    ''' shown and give Nothing.
    ''' </summary>
    Friend Shared Function CreateEditPoint(ByVal fm As AddInHost, ByVal p As TextPoint) As EditPoint
        Dim ep As EditPoint = Nothing
        If p IsNot Nothing Then
            Try
                ep = p.CreateEditPoint()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                fm.ShowException(ex, "")
            End Try
        End If
        Return ep
    End Function

    Friend Shared Function GetCurrentMethodLine(ByVal fm As AddInHost, ByVal oItem As ProjectItemWrapper) As String
        Dim oFile As DocumentWrapper
        Dim oWindow As WindowWrapper
        Dim sText As String = Nothing
        If oItem IsNot Nothing Then
            oFile = oItem.Document()
            If oFile IsNot Nothing Then
                sText = GetLinesText(fm, oFile.GetTextDocument(), 1, oFile.GetEndEditPoint().Line)
            Else
                oWindow = oItem.GetWindow(ScopeFlags.Scope8, Definitions.ErrorPolicy.Silent, Definitions.LookupMode.a)
                oFile = oWindow.Document()
                sText = GetLinesText(fm, oFile.GetTextDocument(), 1, oFile.GetEndEditPoint().Line)
                oWindow.CloseWindow(AddInSupport.CloseMode.a)
            End If
        End If
        Return sText
    End Function

    Friend Shared Function GetSelection(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper) As TextSelection
        Dim oSelection As TextSelection = Nothing
        If oFile IsNot Nothing Then
            oSelection = oFile.GetTextSelection()
        End If
        Return oSelection
    End Function

    ''' <summary>
    ''' Returns a copy of the selection's active point, the end where the caret sits.
    ''' </summary>
    Friend Shared Function GetActiveEditPoint(ByVal fm As AddInHost, ByVal oSelection As TextSelection) As EditPoint
        Dim ep As EditPoint = Nothing
        If oSelection IsNot Nothing Then
            Try
                ep = CreateEditPoint(fm, oSelection.ActivePoint)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return ep
    End Function

    ''' <summary>
    ''' Chains three lookups: the active code document, the caret from GetSelectionStart, and then
    ''' FindMethodAtPoint. ePolicy goes to both the document lookup and the member lookup, so with
    ''' ShowMessage either failure can be reported.
    ''' </summary>
    Friend Shared Function FindMethodForDocument(ByVal fm As AddInHost, ByVal oLang As ExecutionFlags, ByVal ePolicy As Definitions.ErrorPolicy, ByVal eHow As Definitions.ElementKind, ByVal eMode As Definitions.LookupMode3) As CodeModelItem
        Dim p As TextPoint
        Dim oMethod As CodeModelItem = Nothing
        Dim oFile As DocumentWrapper = DocumentFactory.GetDocument(fm, Definitions.ElementSource.ActiveCodeDocument, oLang, ePolicy)
        If oFile IsNot Nothing Then
            p = GetSelectionStart(fm, oFile)
            If p IsNot Nothing Then
                oMethod = FindMethodAtPoint(fm, p, ePolicy, eHow, eMode)
            End If
        End If
        Return oMethod
    End Function

    ''' <summary>
    ''' Returns the top and bottom of the selection in document order, whichever end the caret is
    ''' on. Both out values start as Nothing and stay Nothing when the selection or its points
    ''' cannot be read.
    ''' </summary>
    Friend Shared Sub GetSelectionBounds(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper, ByRef oStart As EditPoint, ByRef oEnd As EditPoint)
        oStart = Nothing
        oEnd = Nothing
        Dim oSelection As TextSelection = GetSelection(fm, oFile)
        Dim oBottom As VirtualPoint = Nothing
        Dim oTop As VirtualPoint = Nothing
        If oSelection IsNot Nothing Then
            Try
                oTop = oSelection.TopPoint
                oBottom = oSelection.BottomPoint
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            If oTop IsNot Nothing AndAlso oTop IsNot Nothing Then
                oStart = CreateEditPoint(fm, oTop)
                oEnd = CreateEditPoint(fm, oBottom)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the active point rather than the top. For a selection made upwards this is its
    ''' start, and for one made downwards it is its end.
    ''' </summary>
    Friend Shared Function GetSelectionStart(ByVal fm As AddInHost, ByVal oFile As DocumentWrapper) As EditPoint
        Dim ep As EditPoint = Nothing
        Dim oSelection As TextSelection = GetSelection(fm, oFile)
        If oSelection IsNot Nothing Then
            ep = GetActiveEditPoint(fm, oSelection)
        End If
        Return ep
    End Function

    ''' <summary>
    ''' LookupMode3.b also accepts kinds k and j besides l, and the element must pass
    ''' IsMemberLike. With ErrorPolicy.ShowMessage a missing method is reported to the user.
    ''' </summary>
    Friend Shared Function FindMethodAtPoint(ByVal fm As AddInHost, ByVal p As TextPoint, ByVal ePolicy As Definitions.ErrorPolicy, ByVal eHow As Definitions.ElementKind, ByVal eMode As Definitions.LookupMode3) As CodeModelItem
        ' The element lookups run with ErrorPolicy.Silent, so the message below is the only
        ' report. The ShowPoint call after it uses FieldState.a, which does not scroll.
        Dim oElement As CodeModelItem
        Dim oMethod As CodeModelItem = Nothing
        If p IsNot Nothing Then
            If eMode = Definitions.LookupMode3.b Then
                oElement = CodeModelItem.FindElementInDocument(fm, p, Definitions.ErrorPolicy.Silent, eHow, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Property, AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.Event})
            Else
                oElement = CodeModelItem.FindElementInDocument(fm, p, Definitions.ErrorPolicy.Silent, eHow, AddInSupport.SearchScope.b, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Method})
            End If
            If oElement IsNot Nothing AndAlso oElement.IsMemberLike() Then
                oMethod = oElement
            End If
        End If
        If oMethod Is Nothing AndAlso ePolicy = Definitions.ErrorPolicy.ShowMessage Then
            fm.ShowMessage(fm.GetString("MsgLineDoesNotBelongToMethod"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ShowPoint(p, Definitions.FieldState.a)
        End If
        Return oMethod
    End Function

    Friend Shared Function MoveCursor(ByVal fm As AddInHost, ByVal ep As EditPoint, ByVal eAction As AddInSupport.EditAction) As Boolean
        Dim bOk As Boolean = False
        Dim sChar As String
        Try
            Select Case eAction
                Case AddInSupport.EditAction.StartOfDocument
                    ep.StartOfDocument()
                    bOk = True
                Case AddInSupport.EditAction.EndOfDocument
                    ep.EndOfDocument()
                    bOk = True
                Case AddInSupport.EditAction.StartOfLine
                    ep.StartOfLine()
                    bOk = True
                Case AddInSupport.EditAction.NextLineStart
                    bOk = TryMoveTo(ep, ep.Line + 1, 1)
                Case AddInSupport.EditAction.PreviousLineStart
                    bOk = TryMoveTo(ep, ep.Line - 1, 1)
                Case AddInSupport.EditAction.EndOfLine
                    ep.EndOfLine()
                    bOk = True
                Case AddInSupport.EditAction.EndOfNextLine
                    bOk = TryMoveTo(ep, ep.Line + 1, 1)
                    If bOk Then
                        bOk = MoveCursor(fm, ep, AddInSupport.EditAction.EndOfLine)
                    End If
                Case AddInSupport.EditAction.EndOfPreviousLine
                    bOk = TryMoveTo(ep, ep.Line - 1, 1)
                    If bOk Then
                        bOk = MoveCursor(fm, ep, AddInSupport.EditAction.EndOfLine)
                    End If
                Case AddInSupport.EditAction.CharLeft
                    ep.CharLeft(1)
                    bOk = True
                Case AddInSupport.EditAction.CharRight
                    ep.CharRight(1)
                    bOk = True
                Case AddInSupport.EditAction.WordLeft
                    ep.WordLeft(1)
                    bOk = True
                Case AddInSupport.EditAction.WordRight
                    ep.WordRight(1)
                    bOk = True
                ' Steps right while the next character is a space or tab. It stops at any other
                ' character, at the line break, or where CharRight yields no text, as at the end
                ' of the document.
                Case AddInSupport.EditAction.FirstNonBlank
                    Do
                        sChar = GetTextMoved(fm, ep, AddInSupport.EditAction.CharRight)
                        Select Case sChar
                            Case " ", vbTab
                                MoveCursor(fm, ep, AddInSupport.EditAction.CharRight)
                            Case Else
                                Exit Do
                        End Select
                    Loop
            End Select
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' Rejects a missing point or a line below 1 before calling MoveToLineAndOffset; any other bad
    ''' position surfaces as a non-fatal exception and gives False. nColumn is passed on unchanged
    ''' and is 1-based.
    ''' </summary>
    Friend Shared Function TryMoveTo(ByVal ep As EditPoint, ByVal nLine As Integer, ByVal nColumn As Integer) As Boolean
        Dim bOk As Boolean = False
        If ep IsNot Nothing AndAlso nLine > 0 Then
            Try
                ep.MoveToLineAndOffset(nLine, nColumn)
                bOk = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Reads the same two points as GetSelectionBounds but also reports whether both were read.
    ''' True can still come with a Nothing edge when an edit point could not be created.
    ''' </summary>
    Friend Shared Function GetSelectionEdges(ByVal fm As AddInHost, ByVal oSelection As TextSelection, ByRef oStart As EditPoint, ByRef oEnd As EditPoint) As Boolean
        Dim bOk As Boolean = False
        oStart = Nothing
        oEnd = Nothing
        Dim oBottom As VirtualPoint = Nothing
        Dim oTop As VirtualPoint = Nothing
        If oSelection IsNot Nothing Then
            Try
                oTop = oSelection.TopPoint
                oBottom = oSelection.BottomPoint
                bOk = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            If oTop IsNot Nothing Then
                oStart = CreateEditPoint(fm, oTop)
            End If
            If oBottom IsNot Nothing Then
                oEnd = CreateEditPoint(fm, oBottom)
            End If
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Returns the index of the first of the characters found outside parentheses and brackets, or -1
    ''' </summary>
    Friend Shared Function IndexOfUnnested(ByVal s As String, ByVal eDirection As Definitions.SearchDirection, ByVal ParamArray aChars() As Char) As Integer
        ' Scans s forwards for SearchDirection.a or backwards for b. It returns the first index
        ' whose upper-cased character is in aChars while the bracket depth is 0, so letters in
        ' aChars must be upper case to match. Round and square brackets share one depth counter
        ' and are not paired by type.
        Dim nIndex As Integer
        Select Case eDirection
            Case Definitions.SearchDirection.b
                nIndex = s.Length - 1
            Case Definitions.SearchDirection.a
                nIndex = 0
        End Select
        Dim bFound As Boolean
        Dim [cChar] As Char
        Dim nDepth As Integer = 0
        bFound = False
        Dim nResult As Integer
        ' An empty s ends at once with -1 in either direction.
        Do
            Select Case eDirection
                Case Definitions.SearchDirection.b
                    If nIndex = -1 Then
                        nResult = -1
                        Exit Do
                    End If
                Case Definitions.SearchDirection.a
                    If nIndex = s.Length Then
                        nResult = -1
                        Exit Do
                    End If
            End Select
            [cChar] = Char.ToUpper(s.Chars(nIndex))
            For Each cSearched As Char In aChars
                ' The match test comes before the depth update, so a searched bracket is found at
                ' depth 0 before it changes the depth.
                If [cChar] = cSearched AndAlso nDepth = 0 Then
                    bFound = True
                    Exit For
                End If
            Next
            If bFound Then
                nResult = nIndex
                Exit Do
            End If
            ' Going forwards, an opener raises the depth and a closer lowers it; going backwards
            ' the roles swap. The depth never drops below 0, so a stray closer going forwards is
            ' ignored. For example, searching forwards for "," in f(a,b),c: "(" at index 1 gives
            ' depth 1, the comma at 3 is skipped, ")" at 5 brings the depth back to 0, and the
            ' result is 6.
            Select Case [cChar]
                Case "("c, "["c
                    Select Case eDirection
                        Case Definitions.SearchDirection.b
                            If nDepth > 0 Then
                                nDepth -= 1
                            End If
                        Case Definitions.SearchDirection.a
                            nDepth += 1
                    End Select
                Case ")"c, "]"c
                    Select Case eDirection
                        Case Definitions.SearchDirection.b
                            nDepth += 1
                        Case Definitions.SearchDirection.a
                            If nDepth > 0 Then
                                nDepth -= 1
                            End If
                    End Select
            End Select
            Select Case eDirection
                Case Definitions.SearchDirection.b
                    nIndex -= 1
                Case Definitions.SearchDirection.a
                    nIndex += 1
            End Select
        Loop
        Return nResult
    End Function

    ''' <summary>
    ''' True when sText contains the text of any fm.Placeholders() entry whose kind is e, f or g; stops at
    ''' the first hit. An empty sText gives False.
    ''' </summary>
    Friend Shared Function UsesCodeElementVariables(ByVal fm As AddInHost, ByVal sText As String) As Boolean
        Dim bFound As Boolean
        Dim eKind As Definitions.DeclarationKind2
        Dim aKinds As Definitions.DeclarationKind2()
        aKinds = New Definitions.DeclarationKind2() {Definitions.DeclarationKind2.e, Definitions.DeclarationKind2.f, Definitions.DeclarationKind2.g}
        bFound = False
        If sText <> "" Then
            ' The inner Exit For only leaves the kind loop; the bFound check below it also leaves
            ' the placeholder loop.
            For Each oState As DocumentState In fm.Placeholders().Values
                eKind = oState.Level
                For Each eCandidate As Definitions.DeclarationKind2 In aKinds
                    If eKind = eCandidate AndAlso sText.IndexOf(oState.Name) >= 0 Then
                        bFound = True
                        Exit For
                    End If
                Next
                If bFound Then Exit For
            Next
        End If
        Return bFound
    End Function

    ''' <summary>
    ''' Return a formatted string to be inserted in the code
    ''' </summary>
    Friend Shared Function ExpandTemplate(ByVal fm As AddInHost, ByVal eSource As Definitions.TemplateSource, ByVal sIni As String, ByVal sParam As String, ByVal mth As ProjectItemWrapper, ByVal Comitm As CodeModelItem) As String
        ' First expands the add-in variables in sParam for the given item and element with
        ' ExpansionMode.a. Only for TemplateSource.b, and only when that result is non-empty, is
        ' the user then asked for the $U values through RetrieveString. The language passed is the
        ' item's, or ExecutionFlags.None when there is no item. A cancelled dialog turns the whole
        ' result into an empty string.
        Dim oLang As ExecutionFlags
        Dim sBack As String = fm.ExpandVariables(sParam, mth, Comitm, Definitions.ExpansionMode.a)
        If eSource = Definitions.TemplateSource.b AndAlso sBack <> "" Then
            If mth IsNot Nothing Then
                oLang = mth.Language()
            Else
                oLang = ExecutionFlags.None
            End If
            sBack = RetrieveString(fm, sIni, oLang, sBack)
        End If
        Return sBack
    End Function

    ''' <summary>
    ''' Asks the user the values of the placeholders of a text and replaces them
    ''' </summary>
    Private Shared Function RetrieveString(ByVal fm As AddInHost, ByVal sIni As String, ByVal oLang As ExecutionFlags, ByVal sParam As String) As String
        ' CommandOptions.CollectUserVariables fills oCollIni with the placeholder names, and the
        ' dialog fills oCollNewArgs with one answer per name, in the same order. Each name n is
        ' replaced wherever "$U[n]" occurs; for "Hello $U[Name]" with the answer Bob, the result
        ' is "Hello Bob". Without placeholders the text comes back unchanged and no dialog is
        ' shown.
        Dim oCollIni As List(Of String)
        Dim oCollNewArgs As List(Of String)
        Dim i As Integer
        Dim sResult As String = sParam

        oCollIni = New List(Of String)()
        CommandOptions.CollectUserVariables(sParam, oCollIni)

        ' Treat the param only if at least one placeholder was found
        If oCollIni.Count > 0 Then
            oCollNewArgs = New List(Of String)()
            Using oDialog As New TemplateDialog()
                If oDialog.AskUserVariables(fm, sIni, sParam, oLang, oCollIni, oCollNewArgs) = DialogResult.OK Then
                    For i = 0 To oCollIni.Count - 1
                        sResult = sResult.Replace("$U[" & oCollIni.Item(i) & "]", oCollNewArgs.Item(i))
                    Next
                Else
                    'To cancel all the deeper steps if ESCAPE is used
                    sResult = ""
                End If
            End Using
        End If
        Return sResult
    End Function

    Friend Shared Function GetLinesText(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal nStartLine As Integer, ByVal nEndLine As Integer) As String
        Dim ep As EditPoint
        Dim sLine As String
        Dim aLines As String()
        Dim sText As String = ""
        If oDoc IsNot Nothing Then
            ep = CreateStartEditPoint(fm, oDoc)
            If ep IsNot Nothing AndAlso TryMoveTo(ep, nStartLine, 1) Then
                sText = GetLines(ep, nEndLine - nStartLine + 1)
            End If
        End If
        If fm.RunMode = Definitions.CommandDefinition.b Then
            Dim i As Integer
            aLines = sText.Split(New Char() {ControlChars.Lf})
            For i = 0 To aLines.Length - 1
                sLine = aLines(i)
                If Not sLine.EndsWith(vbCr) AndAlso i <> aLines.Length - 1 Then
                    Throw New ApplicationException("Line doesn't end with CrLf in file " & oDoc.Parent.ProjectItem.Name & ": " & sLine)
                End If
            Next
        End If
        Return sText
    End Function

    ''' <summary>
    ''' EditPoint.GetLines takes an exclusive end line, so Line + nCount yields exactly nCount lines
    ''' starting at ep's line, wherever ep sits on it. A failure returns an empty string.
    ''' </summary>
    Friend Shared Function GetLines(ByVal ep As EditPoint, ByVal nCount As Integer) As String
        Dim sText As String = ""
        If ep IsNot Nothing Then
            Try
                sText = ep.GetLines(ep.Line, ep.Line + nCount)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return sText
    End Function

    ''' <summary>
    ''' Builds both ends from line/column coordinates. If either end cannot be placed, the result is
    ''' empty, just as for an empty range.
    ''' </summary>
    Friend Shared Function GetTextBetweenLines(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal nStartLine As Integer, ByVal nStartColumn As Integer, ByVal nEndLine As Integer, ByVal nEndColumn As Integer) As String
        Dim oEnd As EditPoint
        Dim oStart As EditPoint
        Dim sText As String = ""
        oStart = GetEditPointInLines(fm, oDoc, nStartLine, nStartColumn)
        oEnd = GetEditPointInLines(fm, oDoc, nEndLine, nEndColumn)
        If oStart IsNot Nothing And oEnd IsNot Nothing Then
            sText = GetTextRange(fm, oStart, oEnd)
        End If
        Return sText
    End Function

    ''' <summary>
    ''' Behaves like GetEditPointInColumns; a missing document makes CreateStartEditPoint return
    ''' Nothing, and so the result is Nothing too.
    ''' </summary>
    Friend Shared Function GetEditPointInLines(ByVal fm As AddInHost, ByVal oDoc As TextDocument, ByVal nLine As Integer, ByVal nColumn As Integer) As EditPoint
        Dim ep As EditPoint = CreateStartEditPoint(fm, oDoc)
        If ep IsNot Nothing AndAlso Not TryMoveTo(ep, nLine, nColumn) Then
            ep = Nothing
        End If
        Return ep
    End Function

    ''' <summary>
    ''' Reads the text through fresh copies of both points rather than the caller's own points.
    ''' </summary>
    Friend Shared Function GetTextBetween(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint) As String
        Dim oEndCopy As EditPoint
        Dim oStartCopy As EditPoint
        Dim sText As String = ""
        If oStart IsNot Nothing And oEnd IsNot Nothing Then
            oStartCopy = CreateEditPoint(fm, oStart)
            oEndCopy = CreateEditPoint(fm, oEnd)
            sText = GetTextRange(fm, oStartCopy, oEndCopy)
        End If
        Return sText
    End Function

    ''' <summary>
    ''' Puts the points in document order before calling GetText, so the arguments may be given
    ''' either way round. Errors are shown and give an empty string.
    ''' </summary>
    Friend Shared Function GetTextRange(ByVal fm As AddInHost, ByVal oStart As EditPoint, ByVal oEnd As EditPoint) As String
        Dim sText As String = ""
        If oStart IsNot Nothing And oEnd IsNot Nothing Then
            Try
                If ComparePoints(oStart, oEnd) = 1 Then
                    sText = oEnd.GetText(oStart)
                Else
                    sText = oStart.GetText(oEnd)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                fm.ShowException(ex, "")
            End Try
        End If
        Return sText
    End Function

    ''' <summary>
    ''' ExecutionFlags.Option1 as eAllowed allows every language, and ExecutionFlags.None as the
    ''' language is never allowed; otherwise any shared bit allows it. With ErrorPolicy.ShowMessage a
    ''' refusal lists the allowed languages, one per line as "- name".
    ''' </summary>
    Friend Shared Function IsLanguageAllowed(ByVal fm As AddInHost, ByVal eLanguage As ExecutionFlags, ByVal eAllowed As ExecutionFlags, ByVal sFeature As String, ByVal ePolicy As Definitions.ErrorPolicy) As Boolean
        Dim bAllowed As Boolean
        Dim sLanguageName As String
        Dim sAllowedList As String = Nothing
        If eAllowed = ExecutionFlags.Option1 Then
            bAllowed = True
        Else
            Select Case eLanguage
                Case ExecutionFlags.None
                    bAllowed = False
                Case Else
                    If (eAllowed And eLanguage) <> 0 Then
                        bAllowed = True
                    Else
                        bAllowed = False
                    End If
            End Select
        End If
        If Not bAllowed AndAlso ePolicy = Definitions.ErrorPolicy.ShowMessage Then
            sLanguageName = LanguageNameMap.GetDisplayName(fm, eLanguage, AddInSupport.DisplayScope.b)
            For Each eFlag As ExecutionFlags In [Enum].GetValues(eAllowed.GetType())
                ' A member of the enum is listed when all of its bits are in eAllowed, so a
                ' combined member whose bits are all allowed appears next to its parts.
                If eFlag <> ExecutionFlags.None AndAlso (eAllowed And eFlag) = eFlag Then
                    sAllowedList = sAllowedList & "- " & LanguageNameMap.GetDisplayName(fm, eFlag, AddInSupport.DisplayScope.b) & vbCrLf
                End If
            Next
            fm.ShowMessage(fm.GetString("MsgLanguageNotAllowed", New String() {sLanguageName, sFeature, sAllowedList}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return bAllowed
    End Function

    ''' <summary>
    ''' ForEachMatch calls this once per accepted match, and a False result stops the search.
    ''' </summary>
    Friend Delegate Function MatchHandler(ByVal oScope As OptionsPageBase, ByVal oCR As CodeCommand, ByVal oItem As ProjectItemWrapper, ByVal oMatchStart As EditPoint, ByVal oMatchEnd As EditPoint, ByVal sSearch As String, ByVal nFindOptions As AddInSupport.FindOption, ByVal eMultiline As AddInSupport.CommentHandling, ByVal eMatchCase As AddInSupport.ContentFilter, ByVal sMatchText As String, ByVal oRanges As TextRanges, ByVal sLine As String, ByVal oRelatedItem As CodeModelItem, ByVal sExtra As String, ByVal eVisibility As Definitions.CommandVisibility) As Boolean

End Class
