' Records a text selection in a document so that it can be found and selected again later. The
' constructor stores the selected text, its line and column bounds, the full text of those lines,
' and the lines' offsets from the header of the enclosing code element. StoreRanges keeps the text
' of any extra ranges. Execute calls FindTextLocation, which opens the item again and calls
' FindTextLocationIn. That method tries the recorded position first, then the same offsets from
' the element's current header, and finally a text search inside the element's body.
Imports System.Windows.Forms

Friend Class TextRangeOperation
    Inherits ScopedOperationBase

    Private mStartLine As Integer
    Private mEndLine As Integer
    Private mStartOffset As Integer
    Private mEndOffset As Integer
    Private mStartColumn As Integer
    Private mEndColumn As Integer
    Private mRanges As List(Of String)
    Private mElementFullName As String
    Private mElementDeclaration As String
    Private mText As String
    Private mLinesText As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal text As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal textRanges As EnvDTE.TextRanges)
        MyBase.New(host, project, item, ScopeFlags.Scope8)
        ' A column of 0 is stored as 1.
        If startColumn = 0 Then
            startColumn = 1
        End If
        If endColumn = 0 Then
            endColumn = 1
        End If
        mText = text
        mStartLine = startLine
        mEndLine = endLine
        mStartColumn = startColumn
        mEndColumn = endColumn

        ' The document comes from the item or, failing that, from its Scope8 window. Without
        ' either, no lines or element details are stored, so the element-based searches are never
        ' attempted later.
        Dim document As EnvDTE.TextDocument = item.TextDocument()
        If document Is Nothing Then
            Dim window As WindowWrapper = item.GetWindow(Me.Kind, Definitions.ErrorPolicy.ShowMessage, Definitions.LookupMode.Default)
            If window IsNot Nothing Then
                document = window.ActiveTextDocument()
            End If
        End If
        If document IsNot Nothing Then
            StoreLines(document, element)
        End If
        StoreRanges(textRanges)
    End Sub

    ''' <summary>
    ''' TextRanges is indexed from 1 and only the ranges from index 2 onward are kept. With 3
    ''' ranges, indexes 2 and 3 are stored. With 0 or 1 ranges, mRanges stays Nothing rather than an
    ''' empty list.
    ''' </summary>
    Private Sub StoreRanges(ByVal textRanges As EnvDTE.TextRanges)
        If textRanges IsNot Nothing Then
            Dim count As Integer = textRanges.Count
            Select Case count
                Case 0, 1
                Case Else
                    mRanges = New List(Of String)()
                    For index As Integer = 2 To count
                        Dim range As EnvDTE.TextRange = textRanges.Item(index)
                        Dim rangeText As String = EditHelper.GetTextBetween(Me.Host, range.StartPoint, range.EndPoint)
                        mRanges.Add(rangeText)
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Nothing is stored when mStartLine is 0 or less.
    ''' </summary>
    Private Sub StoreLines(ByVal document As EnvDTE.TextDocument, ByVal element As CodeModelItem)
        If mStartLine > 0 Then
            Dim point As EnvDTE.EditPoint
            Dim linesText As String
            If document IsNot Nothing Then
                linesText = EditHelper.GetLinesText(Me.Host, document, mStartLine, mEndLine)
                mStartOffset = 0
                mEndOffset = 0
                If element IsNot Nothing Then
                    mElementFullName = element.FullName()
                    mElementDeclaration = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
                    Try
                        point = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
                        If point IsNot Nothing Then
                            mStartOffset = mStartLine - point.Line
                            mEndOffset = mEndLine - point.Line
                        End If
                    Catch ex As Exception
                        ' A failure to get the header point is ignored unless it is fatal. The
                        ' offsets then stay 0, while the name and declaration are still kept.
                        If FilterHelper.IsFatalException(ex) Then
                            Throw
                        End If
                    End Try
                End If
            Else
                linesText = ""
            End If
            mLinesText = linesText
        End If
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean = False
        Dim endLine As Integer
        Dim endColumn As Integer
        Dim startLine As Integer
        Dim startColumn As Integer
        Dim documentWrapper As DocumentWrapper
        Dim document As EnvDTE.TextDocument = Nothing
        Dim window As WindowWrapper = Nothing
        Dim foundText As String = Nothing

        FindTextLocation(window, startLine, startColumn, endLine, endColumn, foundText)
        ' A start line of 0 means that no location was found.
        If startLine <> 0 Then
            window.SelectRange(startLine, startColumn, endLine, endColumn)
            If processor IsNot Nothing Then
                documentWrapper = window.Document()
                If documentWrapper IsNot Nothing Then
                    document = documentWrapper.GetTextDocument()
                End If
                ' The processor gets the located bounds together with the recorded text mText. The
                ' document passed is Nothing when the window has none.
                processor.InvokeExecuteInDocument(context, command, text, document, mText, startLine, startColumn, endLine, endColumn, arguments)
            End If
            result = True
        End If
        Return result
    End Function

    Friend Sub FindTextLocation(ByRef window As WindowWrapper, ByRef startLine As Integer, ByRef startColumn As Integer, ByRef endLine As Integer, ByRef endColumn As Integer, ByRef foundText As String)
        Cursor.Current = Cursors.WaitCursor
        Dim item As ProjectItemWrapper = Nothing
        If TryGetSymbol(item, window) Then
            FindTextLocationIn(item, window, Definitions.ComparisonMode.Exact, startLine, startColumn, endLine, endColumn, foundText)
            If startLine = 0 Then
                window.Activate()
                ' FindTextLocationIn always sets foundText to the recorded text, and the message
                ' shows it trimmed.
                Me.Host.ShowMessage(Me.Host.GetString("MsgLineWithTextNotFound", New String() {foundText.Trim()}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        Cursor.Current = Cursors.Default
    End Sub

    Friend Sub FindTextLocationIn(ByVal item As ProjectItemWrapper, ByVal window As WindowWrapper, ByVal mode As Definitions.ComparisonMode, ByRef startLine As Integer, ByRef startColumn As Integer, ByRef endLine As Integer, ByRef endColumn As Integer, ByRef foundText As String)
        ' All outputs start at 0, so callers test startLine = 0 to detect failure.
        startLine = 0
        startColumn = 0
        endLine = 0
        endColumn = 0
        foundText = mText

        Dim found As Boolean
        Dim element As CodeModelItem
        Dim matchEnd As EnvDTE.EditPoint = Nothing
        Dim matchStart As EnvDTE.EditPoint = Nothing
        Dim rangeEnd As EnvDTE.EditPoint = Nothing
        Dim rangeStart As EnvDTE.EditPoint = Nothing

        If mText <> "" AndAlso item IsNot Nothing Then
            Dim point As EnvDTE.EditPoint
            Dim document As EnvDTE.TextDocument = window.ActiveTextDocument()
            ' The first check compares the recorded lines and columns with the document using the
            ' given mode. The later steps run only when this check fails and both the element's
            ' full name and its declaration were recorded.
            If document IsNot Nothing AndAlso Not EditHelper.MatchesTextRange(Me.Host, document, mText, mLinesText, mStartLine, mStartColumn, mEndLine, mEndColumn, mode, startLine, startColumn, endLine, endColumn) AndAlso (mElementFullName <> "" And mElementDeclaration <> "") Then
                element = item.FindCodeElement(mElementFullName, mElementDeclaration)
                If element IsNot Nothing Then
                    point = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Header)
                    If point IsNot Nothing AndAlso Not EditHelper.MatchesTextRange(Me.Host, document, mText, mLinesText, point.Line + mStartOffset, mStartColumn, point.Line + mEndOffset, mEndColumn, mode, startLine, startColumn, endLine, endColumn) Then
                        Dim textRanges As EnvDTE.TextRanges = Nothing
                        ' The last resort searches the element body case-sensitively for the
                        ' recorded lines, then searches only inside that hit for mText. The found
                        ' flag is reused for both searches, and textRanges is reset between them.
                        If EditHelper.FindPatternInElement(Me.Host, element, AddInSupport.ElementPart.Body, mLinesText, AddInSupport.FindOption.MatchCase, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, rangeStart, rangeEnd, textRanges, found) Then
                            If found Then
                                textRanges = Nothing
                                If EditHelper.FindPatternInRange(Me.Host, rangeStart, rangeEnd, mText, AddInSupport.FindOption.MatchCase, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, item.Language(), matchStart, matchEnd, textRanges, found) Then
                                    ' The outputs are set only when both match points exist.
                                    ' Otherwise they all stay 0.
                                    If found AndAlso (matchStart IsNot Nothing And matchEnd IsNot Nothing) Then
                                        startLine = matchStart.Line
                                        startColumn = matchStart.LineCharOffset
                                        endLine = matchEnd.Line
                                        endColumn = matchEnd.LineCharOffset
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing unless more than one text range was passed to the constructor.
    ''' </summary>
    Friend ReadOnly Property Ranges() As List(Of String)
        Get
            Return mRanges
        End Get
    End Property
End Class
