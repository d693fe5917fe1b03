#Region "Imports"

Imports EnvDTE
Imports EnvDTE80

#End Region

Friend NotInheritable Class SplitLinesCommand
    Inherits LineJoiningCommandBase

#Region "Constants"

    Private Const NotFound As Integer = -1

#End Region

#Region "Methods"

    Protected Overrides Sub ConfigureOperation(ByVal newCommand As OperationSettings)

        newCommand.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        newCommand.Kinds = ScopeFlags.Scope4
        newCommand.Pattern = "SplitLines"
        newCommand.Index = 119
        newCommand.MatchMode = SearchOptions.Option1
        newCommand.Includes = AddInSupport.CommandFlags2.AllowBackgroundChangesOnCodeAnalysisFile Or AddInSupport.CommandFlags2.AllowBackgroundChangesOnDesignerFile
        newCommand.Excludes = AddInSupport.CommandFlags2.GeneratedCode
        newCommand.Mode = Definitions.AvailabilityKind.TextEditor
        newCommand.Replacement = Me.Host.GetString("TextCommandSplitLines")

    End Sub

    Protected Overrides Function ResolveElement() As ContextualOperation

        Return New LineSplitOptions(Me, Definitions.ResourceProvider.Main)

    End Function

    Protected Overrides Function CreateCommand(ByVal options As ContextualOperation) As CodeCommand

        Return New LineJoiningCommandButton(Me, "Split_Lines", Me.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(42))

    End Function

    Protected Overrides Function JoinRange(ByVal selectionStart As EnvDTE.EditPoint, ByVal selectionEnd As EnvDTE.EditPoint, ByVal operation As ContextualOperation, ByVal language As ExecutionFlags, ByVal editorSettings As TextEditorSettings) As Boolean

        Dim result As Boolean

        Dim options = CType(operation, LineSplitOptions)
        ' Splitting runs only when the join succeeded.
        result = MyBase.JoinLines(selectionStart, selectionEnd, language)
        If result Then

            result = SplitLongLines(selectionStart, selectionEnd, language, options.MaxCharactersPerLine, editorSettings)

        End If

        Return result

    End Function

#Region "Line splitting"

    ''' <summary>Splits the lines longer than maxLength characters</summary>
    Private Function SplitLongLines( _
     ByVal selectionStart As EditPoint, _
     ByVal selectionEnd As EditPoint, _
     ByVal language As ExecutionFlags, _
     ByVal maxLength As Integer, _
     ByVal editorSettings As TextEditorSettings) As Boolean

        Dim result As Boolean
        Dim lineLen As Integer
        Dim breakPos As Integer
        Dim startPoint As EditPoint
        Dim endPoint As EditPoint
        Dim curLine As String
        Dim restOfLine As String
        Dim firstLineBeginning As String
        Dim linesBeginning As String
        Dim continuation As String
        Dim trimmedContinuation As String

        ' Get the line continuation suffix of the language
        continuation = LanguageSyntax.GetContinuationSuffix(language)
        ' Used when the previous piece already ends in a space; a suffix such as " _" becomes "_".
        trimmedContinuation = continuation.Trim

        ' Start with the first line of the scope
        startPoint = EditHelper.CreateEditPoint(Me.Host, selectionStart)
        ' startPoint stays where the line was read while endPoint moves to its end, so the
        ' replacement covers that line.
        endPoint = EditHelper.CreateEditPoint(Me.Host, selectionStart)
        result = True
        While True

            ' Get the text of the current line and move to its end
            curLine = EditHelper.GetLines(endPoint, 1)
            ' On an empty line the cursor is not moved and result keeps its previous value.
            If curLine <> "" Then result = EditHelper.MoveCursor(Me.Host, endPoint, AddInSupport.EditAction.EndOfLine)
            ' Blank lines and lines holding only a comment are never split.
            If result AndAlso curLine.Trim.Length > 0 AndAlso Not LanguageSyntax.IsCommentLine(language, curLine.Trim) Then

                ' Remove the trailing comment
                Dim codeWithoutComment As String = EditHelper.StripTrailingComment(language, curLine)

                ' Keep the trailing comment to append it at the end
                If curLine.Length > codeWithoutComment.Length Then
                    ' The comment keeps the whitespace in front of it and is appended after the
                    ' last piece.
                    restOfLine = curLine.Substring(codeWithoutComment.Length)
                    curLine = curLine.Substring(0, codeWithoutComment.Length)
                Else
                    restOfLine = ""
                End If

                ' Is there something to cut from this line
                If codeWithoutComment.Length > maxLength Then

                    ' Reevaluate length available to compensate for tabs depending on the language
                    Call GetAvailableTextLength(curLine, maxLength, editorSettings, lineLen, firstLineBeginning, linesBeginning)

                    ' Zero or less when the indentation alone uses up maxLength; such lines are
                    ' left unchanged.
                    If lineLen > 0 Then

                        ' Get rid of tab/beginning of lines
                        curLine = curLine.Trim

                        ' Split lines until the maximum length is reached
                        Dim insertedText = ""
                        Dim nextLine = curLine
                        Do
                            Dim firstLine As String
                            If nextLine.Length <= lineLen Then

                                ' Nothing left to split
                                firstLine = nextLine
                                nextLine = ""

                            Else

                                ' Get maximum length starting just before a comma, or at a space. Split on function arguments in priority
                                breakPos = GetFirstCharacterBeforeMaxLength(nextLine, lineLen, " ", ",")
                                If breakPos = -1 Then

                                    ' No comma or space, too bad, cut abruptly
                                    firstLine = nextLine
                                    ' The whole remainder becomes one piece, longer than lineLen.
                                    nextLine = ""

                                Else

                                    ' Copy including the comma or the space
                                    firstLine = nextLine.Substring(0, breakPos + 1)
                                    ' The remainder is trimmed so the next piece never starts with
                                    ' a space; e.g. "F(a, b)" split at the comma gives "F(a," and
                                    ' "b)".
                                    nextLine = nextLine.Substring(breakPos + 1).Trim
                                End If
                            End If

                            ' Append the continuation to the previous line, without doubling a trailing space
                            If insertedText.Length = 0 Then
                                insertedText = ""
                            ElseIf insertedText.EndsWith(" ") Then
                                ' A piece split at a space already ends with one, so the suffix is
                                ' added without its surrounding spaces.
                                insertedText &= trimmedContinuation & vbCrLf
                            Else
                                insertedText &= continuation & vbCrLf
                            End If
                            If insertedText = "" Then
                                insertedText &= firstLineBeginning & firstLine
                            Else
                                insertedText &= linesBeginning & firstLine
                            End If
                        Loop While nextLine.Length > 0

                        ' Anything to insert?
                        If insertedText <> "" Then

                            ' If there is something left of the line, add it at the end
                            If restOfLine <> "" Then insertedText &= restOfLine

                            ' Replace the entire line
                            result = EditHelper.ReplaceTextBetween(Me.Host, startPoint, endPoint, insertedText, Definitions.ReplaceFlags.None)
                        End If
                    End If
                End If
            End If
            If result Then
                ' Only a result of -1 keeps the loop going; it is checked at the end of the
                ' current line and again after moving to the next one.
                If EditHelper.ComparePoints(endPoint, selectionEnd) <> -1 Then Exit While
                result = EditHelper.MoveCursor(Me.Host, endPoint, AddInSupport.EditAction.NextLineStart)
                If result Then
                    If EditHelper.ComparePoints(endPoint, selectionEnd) <> -1 Then Exit While
                    ' startPoint follows endPoint onto the next line before that line is read.
                    startPoint = EditHelper.CreateEditPoint(Me.Host, endPoint)
                End If
            End If
            ' The first failing step ends the loop and its result is returned.
            If Not result Then Exit While
        End While

        Return result

    End Function

    Private Sub GetAvailableTextLength( _
     ByVal line As String, _
     ByVal maxLength As Integer, _
     ByVal editorSettings As TextEditorSettings, _
     ByRef realMaxLength As Integer, _
     ByRef firstLineBeginning As String, _
     ByRef linesBeginning As String)

        realMaxLength = maxLength
        firstLineBeginning = ""
        linesBeginning = ""

        ' Is there a tab
        Dim firstNonTabCharPos As Integer = line.IndexOf(line.TrimStart)
        If firstNonTabCharPos > 0 Then

            ' Remember tab string
            firstLineBeginning = line.Substring(0, firstNonTabCharPos)

            ' The tab string of the next lines will be one indent longer than on the continued line
            linesBeginning = firstLineBeginning & New String(" "c, editorSettings.IndentSize)

            ' Compute the length of the strings "as if" the file contained the total number of tabSize spaces instead of the tab character(s)
            Dim numberOfTabsInLine As Integer = StringHelpers.CountOccurrences(firstLineBeginning, vbTab)
            Dim numberOfCharsInTabBeforeFirstNonTabChar As Integer = firstNonTabCharPos - numberOfTabsInLine
            Dim tabsWidth As Integer = numberOfTabsInLine * editorSettings.TabSize

            ' Subtract the width of the leading whitespace from the maximum length
            realMaxLength = maxLength - (numberOfCharsInTabBeforeFirstNonTabChar + tabsWidth)
        End If

    End Sub
#End Region

#Region "Word processing"

    Private Function GetFirstCharacterBeforeMaxLength(ByVal text As String, ByVal maxLength As Integer, ByVal ParamArray characters As String()) As Integer

        ' Search backward first
        Dim position = GetFirstCharacterPositionBeforeMaxLength(SearchDirection.Backward, text, maxLength, characters)
        ' The forward search runs only when nothing is found at or before maxLength, and then
        ' yields a piece longer than maxLength.
        If position = -1 Then

            ' Not found, search forward
            position = GetFirstCharacterPositionBeforeMaxLength(SearchDirection.Forward, text, maxLength, characters)
        End If

        Return position

    End Function

    ''' <summary>Direction of the search for a split position</summary>
    Private Enum SearchDirection
        Backward = 1
        Forward = 2
    End Enum

    ''' <summary>Get the split position for a set of characters.
    ''' </summary>
    ''' <param name="direction">Defines if the search goes backward or forward from the maximum length.</param>
    ''' <param name="text">Text used for the search.</param>
    ''' <param name="maxLength">Position after which we have to split a string</param>
    ''' <param name="characters">Array of characters to look for. Ex: characters used for splitting</param>
    ''' <returns>The last position found when searching backward, the first one when searching forward,
    ''' or -1 if not found</returns>
    Private Function GetFirstCharacterPositionBeforeMaxLength(ByVal direction As SearchDirection, ByVal text As String, ByVal maxLength As Integer, ByVal ParamArray characters As String()) As Integer

        Dim charPos As Integer
        Dim result As Integer = -1

        For Each character In characters
            charPos = GetCharacterPositionBeforeMaxLength(direction, text, maxLength, character)
            If charPos <> -1 Then

                Select Case direction

                    Case SearchDirection.Backward

                        ' Get last occurence instead
                        If charPos > result Then result = charPos

                    Case SearchDirection.Forward
                        If result = -1 Then

                            ' First character pos found
                            result = charPos
                        Else

                            ' Get the smallest position of found characters, starting at 0
                            If charPos < result Then result = charPos
                        End If
                End Select
            End If
        Next

        Return result

    End Function

    ''' <summary>Returns the position of a character outside string literals, searching from the maximum length.</summary>
    Private Function GetCharacterPositionBeforeMaxLength(ByVal direction As SearchDirection, ByVal text As String, ByVal maxLength As Integer, ByVal character As String) As Integer

        Dim charPos As Integer
        Dim realCharPos As Integer = -1

        Dim startPos As Integer = GetStringDelimiterPosition(direction, text, maxLength)
        If startPos <> -1 Then

            Select Case direction
                Case SearchDirection.Backward
                    ' LastIndexOf includes startPos itself, so a match at maxLength gives a piece
                    ' of maxLength + 1 characters.
                    charPos = text.LastIndexOf(character, startPos)
                Case SearchDirection.Forward
                    charPos = text.IndexOf(character, startPos)
            End Select

            ' If the character is found and an even number of quotation marks precedes it, return that character position
            If charPos <> -1 AndAlso StringHelpers.CountOccurrences(text.Substring(0, charPos + 1), """") Mod 2 = 0 Then realCharPos = charPos
        End If

        Return realCharPos

    End Function

    ''' <summary>Returns the position from which to search so that a string literal is not split.
    ''' </summary>
    ''' <param name="direction">Defines if the position is before or after the string open at the maximum length.</param>
    ''' <param name="text">Text used for the search. Ex: a variable declaration</param>
    ''' <param name="maxLength">Position after which we have to split a string</param>
    ''' <returns>maxLength if no string is open at the maximum length; otherwise the position before the opening quotation mark
    ''' or after the closing one, -1 if there is none.</returns>
    Private Function GetStringDelimiterPosition(ByVal direction As SearchDirection, ByVal text As String, ByVal maxLength As Integer) As Integer

        Dim charPos As Integer
        Dim result As Integer = -1

        ' Callers only pass text longer than maxLength, so this Substring stays in range.
        Dim firstMaxLengthChars = text.Substring(0, maxLength)

        ' If there are an odd number of quotation marks, a string is open at the maximum length
        If StringHelpers.CountOccurrences(firstMaxLengthChars, """") Mod 2 = 1 Then

            Select Case direction

                Case SearchDirection.Backward

                    ' Return the position before the opening quotation mark
                    charPos = firstMaxLengthChars.LastIndexOf(""""c)
                    ' An opening quote at position 0 gives -1, which the caller treats as no
                    ' position.
                    If charPos <> -1 Then result = charPos - 1

                Case SearchDirection.Forward

                    ' Get string after the maximum length
                    charPos = text.IndexOf(""""c, maxLength)
                    If charPos <> -1 Then

                        ' Return -1 if the closing quote is at the end of the line
                        If charPos = text.Length - 1 Then

                            result = -1
                        Else

                            ' Return one place after the closing quotation mark
                            result = charPos + 1
                        End If
                    End If
            End Select
        Else

            ' No open string
            result = maxLength
        End If

        Return result

    End Function

#End Region

#End Region

End Class
