' Shows report or template text in a RichTextBox with syntax colouring, built from the IDE's
' text-editor font and "Fonts and Colors" settings. Each render builds a whole RTF document: a
' cached header holding the font table, the colour table and the tab stops, plus a body made by
' escaping the control's lines and wrapping keywords, string literals, $P[...]/$U[...] fields,
' line comments and a selected string in RTF colour tags. The needsRender flag is set by text
' changes and the public refresh methods, and cleared by Render. Render is driven by key-up, lost
' focus and the public calls. The header must be rebuilt (SetLanguage or RefreshHighlighting)
' before the styles dictionary is read, because LoadStyles fills it there.
Imports EnvDTE
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' RichTextBox control which is used to preview reports or templates.
''' </summary>
Friend Class HighlightingRichTextBox
    Inherits RichTextBox

    ''' <summary>
    ''' Type of syntax element
    ''' </summary>
    Private Enum StyleItem
        ''' <summary>Simple text</summary>
        PlainText = 0
        ''' <summary>Keyword like if, while...</summary>
        Keyword = 1
        ''' <summary>Code snippet fields</summary>
        CodeSnippetField = 2
        ''' <summary>String</summary>
        Literal = 3
        ''' <summary>Selected text</summary>
        SelectedText = 4
        ''' <summary>Comments</summary>
        Comment = 5
    End Enum

    ''' <summary>
    ''' Properties of a syntax element
    ''' </summary>
    Private Class ItemStyle
        ''' <summary>Background Color</summary>
        Friend Background As Color
        ''' <summary>Foreground Color</summary>
        Friend Foreground As Color
        ''' <summary>Bold</summary>
        Friend Bold As Boolean
        ''' <summary>Background index in the RTF colortable</summary>
        Friend HighlightIndex As String
        ''' <summary>Foreground index in the RTF colortable</summary>
        Friend ColorIndex As String
    End Class

    ''' <summary>
    ''' Used to read IDE properties, the active document kind and theme state, and to report
    ''' exceptions caught in rendering and event handlers.
    ''' </summary>
    Private host As AddInHost
    ''' <summary>
    ''' Picks the colourable item names, the reserved words and directives, and the line-comment
    ''' prefix used when building the RTF.
    ''' </summary>
    Private currentLanguage As ExecutionFlags = ExecutionFlags.None
    Private editorSettings As TextEditorSettings
    ''' <summary>
    ''' Cached RTF prefix from BuildRtfHeader; Render wraps it and a fresh body in braces, so it is
    ''' rebuilt only when language or colours change.
    ''' </summary>
    Private rtfHeader As String
    Private textIsReadOnly As Boolean
    ''' <summary>
    ''' Filled by LoadStyles on each header build; GetStyleTags and AppendStyleColors index it
    ''' directly, so a missing StyleItem key would throw.
    ''' </summary>
    Private styles As Dictionary(Of StyleItem, ItemStyle) = New Dictionary(Of StyleItem, ItemStyle)
    ''' <summary>
    ''' Dirty flag: Render returns at once while it is False. TextChanged and the refresh methods
    ''' set it, and Render clears it after replacing the RTF.
    ''' </summary>
    Private needsRender As Boolean = False

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal mode As Definitions.EditMode)
        Me.host = host

        ' Builds the header and renders once before EditorInitializer runs, so the styles and back
        ' colour are in place from the start.
        Me.ChangeContentType(language)

        EditorInitializer.Initialize(Me)

        ' IsReadOnly keeps this initial mode; later changes to the ReadOnly property do not update
        ' textIsReadOnly.
        If mode = Definitions.EditMode.ViewOnly Then
            textIsReadOnly = True
            Me.ReadOnly = True
            Me.AcceptsTab = False
        Else
            textIsReadOnly = False
            Me.ReadOnly = False
            Me.AcceptsTab = True
        End If
    End Sub

    Friend ReadOnly Property IsReadOnly() As Boolean
        Get
            Return textIsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Set template language
    ''' </summary>
    Private Sub SetLanguage(ByVal language As ExecutionFlags)
        currentLanguage = language
        ' Tab size and tab insertion are read from these settings by BuildRtfHeader and
        ' ProcessKeyMessage, so they must be loaded before the header is built.
        editorSettings = TextEditorSettings.Create(host, currentLanguage)
        rtfHeader = BuildRtfHeader()
    End Sub

    ''' <summary>
    ''' Initialize preview
    ''' </summary>
    Friend Sub ChangeContentType(ByVal language As ExecutionFlags)
        SetLanguage(language)
        ' Render does nothing unless the flag is set, so forcing it here makes the new header take
        ' effect on the current text.
        needsRender = True
        Render("", Definitions.InsertScope.None, Definitions.CursorMode.Normal)
    End Sub

    ''' <summary>
    ''' Update template colors
    ''' </summary>
    Friend Sub RefreshHighlighting()
        rtfHeader = BuildRtfHeader()
        ' The colours may have changed while the text did not, so the flag is forced before
        ' re-rendering.
        needsRender = True
        Rehighlight()
    End Sub

    ''' <summary>
    ''' Refresh without modifying caret position
    ''' </summary>
    Friend Sub Rehighlight()
        Render("", Definitions.InsertScope.None, Definitions.CursorMode.Normal)
    End Sub

    ''' <summary>
    ''' Refresh with screen updating suspended
    ''' </summary>
    Friend Sub RehighlightSuspended()
        ' Same as Rehighlight but with redraw locked, which avoids flicker while the RTF is
        ' replaced.
        Me.needsRender = True
        Render("", Definitions.InsertScope.LockUpdate, Definitions.CursorMode.Normal)
    End Sub

    ''' <summary>
    ''' Display a template
    ''' </summary>
    Friend Sub SetContentAndRender(ByVal language As ExecutionFlags, ByVal text As String, ByVal binder As DocumentationBinder, ByVal selectedText As String, ByVal mode As Definitions.CursorMode, ByVal screenUpdating As Definitions.InsertScope)
        ' The language is set before the text so that the header and keyword lists match the new
        ' content.
        SetLanguage(language)
        RenderText(text, binder, selectedText, mode, screenUpdating)
    End Sub

    ''' <summary>
    ''' Sets new text through DocumentationBinder and re-renders it, optionally highlighting
    ''' selectedText. Redraw locking and the wait cursor are handled here, not in Render.
    ''' </summary>
    Friend Sub RenderText(ByVal text As String, ByVal binder As DocumentationBinder, ByVal selectedText As String, ByVal mode As Definitions.CursorMode, ByVal screenUpdating As Definitions.InsertScope)
        Dim previousCursor As Cursor = Nothing
        Try
            If mode = Definitions.CursorMode.Wait Then
                previousCursor = System.Windows.Forms.Cursor.Current
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            End If
            ' Redraw stays locked over both the text change and the render; the Finally block
            ' unlocks it and repaints even if either step throws.
            If screenUpdating = Definitions.InsertScope.LockUpdate Then ColumnSorting.SetRedraw(Me.Handle, Definitions.PaintState.Locked)

            Me.needsRender = True
            DocumentationBinder.SetText(host, Me, text, binder)
            ' Passes InsertScope.None so Render does not lock or unlock redraw a second time
            ' inside this locked section.
            Me.Render(selectedText, Definitions.InsertScope.None, Definitions.CursorMode.Normal)
        Finally
            If screenUpdating = Definitions.InsertScope.LockUpdate Then
                ColumnSorting.SetRedraw(Me.Handle, Definitions.PaintState.Unlocked)
                MyBase.Refresh()
            End If

            If mode = Definitions.CursorMode.Wait Then
                System.Windows.Forms.Cursor.Current = previousCursor
            End If
        End Try
    End Sub

    Private Sub Render(ByVal selectedText As String, ByVal screenUpdating As Definitions.InsertScope, ByVal mode As Definitions.CursorMode)
        ' Repeated triggers (key-up, lost focus) cost nothing when no text or style change has
        ' happened since the last render.
        If Not Me.needsRender Then Return

        Dim previousCursor As Cursor = Nothing
        Dim newFirstVisibleLine As Integer
        Dim firstVisibleLine As Integer

        Try
            If mode = Definitions.CursorMode.Wait Then
                previousCursor = System.Windows.Forms.Cursor.Current
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            End If
            If screenUpdating = Definitions.InsertScope.LockUpdate Then ColumnSorting.SetRedraw(Me.Handle, Definitions.PaintState.Locked)

            ' Setting Rtf resets the caret and scroll position, so the selection and first visible
            ' line are saved first and restored afterwards.
            Dim iSelStart As Integer = Me.SelectionStart
            Dim i_SelLength As Integer = MyBase.SelectionLength

            Dim rtfBody As String = BuildRtfBody(selectedText)
            Dim rtfString As String
            ' The body is rebuilt from the control's current plain text each time, so colour tags
            ' never build up across renders.
            rtfString = "{" + Me.rtfHeader + rtfBody + "}"

            ' This holds the first visible line before the Rtf is replaced.
            If Me.Multiline Then _
                firstVisibleLine = ColumnSorting.GetFirstVisibleLine(Me)
            ' This assignment fires TextChanged and sets needsRender again; the reset at the end
            ' of the method is what clears it.
            Me.Rtf = rtfString
            If Me.Multiline Then
                newFirstVisibleLine = ColumnSorting.GetFirstVisibleLine(Me)
                ' Scrolls back only when replacing the RTF moved the view, so the user keeps their
                ' place in a long text.
                If firstVisibleLine <> newFirstVisibleLine Then
                    ColumnSorting.ScrollToLine(Me, firstVisibleLine)
                End If
            End If

            Me.SelectionStart = iSelStart
            MyBase.SelectionLength = i_SelLength
        Catch ex As Exception
            ' Errors in rendering are shown to the user rather than passed on; the flag is still
            ' cleared below, so the same failing render is not retried on every key.
            host.ShowException(ex, "")
        Finally
            If screenUpdating = Definitions.InsertScope.LockUpdate Then
                ColumnSorting.SetRedraw(Me.Handle, Definitions.PaintState.Unlocked)
                MyBase.Refresh()
            End If

            If mode = Definitions.CursorMode.Wait Then
                System.Windows.Forms.Cursor.Current = previousCursor
            End If
        End Try

        Me.needsRender = False
    End Sub

    ''' <summary>
    ''' Maps a syntax element to the name of its entry in the IDE's FontsAndColorsItems collection;
    ''' CreateStyle looks the entry up by this name.
    ''' </summary>
    Private Function GetColorableItemName(ByVal type As StyleItem, ByVal language As ExecutionFlags) As String
        Dim itemName As String = Nothing

        Select Case type
            Case StyleItem.PlainText
                Select Case language
                    ' Only the plain-text name depends on the language flag; the keyword and
                    ' comment names depend on the IDE's active document kind instead.
                    Case ExecutionFlags.Option2048
                        itemName = "XAML Text"
                    Case Else
                        itemName = "Plain Text"
                End Select
            Case StyleItem.Keyword
                Select Case host.Ide.ActiveDocumentKind
                    Case PageKindRequest.Css
                        itemName = "User Keywords"
                    Case Else
                        itemName = "Keyword"
                End Select
            Case StyleItem.CodeSnippetField
                itemName = "Code Snippet Field"
            Case StyleItem.Literal
                itemName = "String"
            Case StyleItem.SelectedText
                itemName = "Selected Text"
            Case StyleItem.Comment
                Select Case host.Ide.ActiveDocumentKind
                    Case PageKindRequest.Css
                        itemName = "CSS Comment"
                    Case Else
                        itemName = "Comment"
                End Select
        End Select
        Return itemName
    End Function

    ''' <summary>
    ''' Builds the RTF header from the editor font, the style colours and tab stops derived from the
    ''' font's average character width. As a side effect it reloads the styles and sets the
    ''' control's back colour.
    ''' </summary>
    Private Function BuildRtfHeader() As String
        'Font name and size can be retrieved from the "FontsAndColors", "TextEditor" category
        Dim fontName As String = Nothing
        Dim fontSize As Single
        Dim item As FontsAndColorsItems = Nothing
        Call GetFontSettings(fontName, fontSize, item)

        'Colors are retrieved from the "Fonts and Colors" options page and RTF is computed
        Dim sb As StringBuilder = New StringBuilder
        ' Must run before any lookup in styles, since it clears the dictionary and adds every
        ' StyleItem again.
        Call LoadStyles(item)

        Dim textStyle As ItemStyle = Me.styles(StyleItem.PlainText)
        Me.BackColor = textStyle.Background

        sb.Append("\rtf1")
        sb.Append("\ansi")
        sb.Append("\deff0")
        sb.Append("{\fonttbl")
        sb.Append("{\f0")
        sb.Append("\fnil")
        sb.Append("\fcharset0 ")
        sb.Append(fontName)
        sb.Append(";}")
        sb.Append("}")
        ' The leading ";" makes colour-table entry 0 the automatic colour, so the pairs below take
        ' indices 1 to 12 in this order: background then foreground for PlainText, Keyword,
        ' Comment, Literal, SelectedText, CodeSnippetField. This order must match the index pairs
        ' given to AddStyle in LoadStyles.
        sb.Append("{\colortbl ;")
        AppendStyleColors(sb, StyleItem.PlainText)
        AppendStyleColors(sb, StyleItem.Keyword)
        AppendStyleColors(sb, StyleItem.Comment)
        AppendStyleColors(sb, StyleItem.Literal)
        AppendStyleColors(sb, StyleItem.SelectedText)
        AppendStyleColors(sb, StyleItem.CodeSnippetField)
        sb.Append("}")
        sb.Append("\viewkind4")
        sb.Append("\uc1")
        sb.Append("\pard")

        Dim gr As Graphics = Me.CreateGraphics()
        Dim ft As Font
        Dim stringSize As Integer
        Dim sAlphaNumericString As String = _
          "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
        Using gr
            ft = New Font(fontName, fontSize)
            Using ft
                stringSize = ColumnSorting.MeasureTextWidth(gr, sAlphaNumericString, ft)
            End Using
        End Using
        ' Average width over the 52 letters; for example a 416-pixel string gives 416 / 52 = 8
        ' pixels per character.
        Dim averageCharSizeInPixels As Integer = CInt(stringSize / sAlphaNumericString.Length)
        Dim PixelsPerInch As Integer = ColumnSorting.GetPixelsPerInch()
        ' Converts pixels to twips (1440 per inch); at 96 pixels per inch, 8 pixels gives 8 / 96 *
        ' 1440 = 120 twips.
        Dim averageCharSizeInTwips As Integer = CInt(averageCharSizeInPixels / PixelsPerInch * 1440)

        ' Tab width in twips: with TabSize 4 and 120 twips per character, tx is 480, and the loop
        ' below emits stops at 480, 960 and so on up to 32 * 480.
        Dim tx As Integer = editorSettings.TabSize * averageCharSizeInTwips
        Dim i As Integer
        For i = 0 To 31
            sb.Append("\tx" + ((i + 1) * tx).ToString())
        Next

        sb.Append("\cf" + textStyle.ColorIndex)
        sb.Append("\f0") 'font
        ' RTF \fs is in half-points, so a 10-point font is written as \fs20.
        sb.Append("\fs" + CInt(fontSize * 2).ToString() + " ") 'size
        If textStyle.Bold Then
            sb.Append("\b ") ' bold
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Get colored RTF
    ''' </summary>
    ''' <param name="selectedText">Text to highlight</param>
    Private Function BuildRtfBody(ByVal selectedText As String) As String
        ' Builds the RTF body: each line is escaped and ended with \par and a carriage return,
        ' then the highlighting passes wrap matches in style tags. The order of the passes
        ' matters, because later passes strip keyword tags inside literals, fields and comments.
        Dim sb As StringBuilder = New StringBuilder
        Dim s As String
        Dim keywords As List(Of String)
        Dim userKeywords As List(Of String)

        ' Empty text still gives a single paragraph, so the RTF document stays well formed.
        If MyBase.Text = "" Then
            sb.Append("\par")
            s = sb.ToString()
        Else
            'Replace invalid RTF characters
            For Each line As String In Me.Lines
                line = EscapeRtf(line)
                sb.Append(line)
                sb.Append("\par")
                ' The carriage return after \par is what HighlightDelimited uses as the end marker
                ' for line comments.
                sb.Append(vbCr)
            Next

            s = sb.ToString()

            Dim colorChangeStart As String = ""
            Dim colorChangeEnd As String = ""

            'Render keywords
            Call GetStyleTags(StyleItem.Keyword, colorChangeStart, colorChangeEnd)

            ' Replace code element keywords
            keywords = LanguageSyntax.GetPreprocessorDirectives(currentLanguage)
            ' An empty start tag means the keyword style looks the same as plain text, so both
            ' keyword passes are skipped.
            If colorChangeStart <> "" Then
                For Each keyword As String In keywords
                    s = s.Replace(keyword, colorChangeStart + keyword + colorChangeEnd)
                Next
            End If

            ' Replace keywords as whole words
            userKeywords = LanguageSyntax.GetReservedWords(currentLanguage)
            If colorChangeStart <> "" Then
                For Each keyword As String In userKeywords
                    ' Whole-word matching, so a reserved word inside a longer identifier is left
                    ' uncoloured, unlike the plain Replace used for the directives above.
                    s = Regex.Replace(s, "\b" & keyword & "\b", colorChangeStart + keyword + colorChangeEnd)
                Next
            End If

            'Render string literals
            Dim startTag As String = Nothing
            Dim endTag As String = Nothing
            Call GetStyleTags(StyleItem.Literal, startTag, endTag)
            ' Keyword tags are passed as removeStart/removeEnd so keywords inside quoted strings
            ' take the literal colour instead.
            If startTag <> "" Then
                s = HighlightDelimited(s, """", """", startTag, endTag, colorChangeStart, colorChangeEnd)
            End If

            'Render placeholders
            Call GetStyleTags(StyleItem.CodeSnippetField, startTag, endTag)
            If startTag <> "" Then
                ' Both field forms run from the marker up to the next "]". A marker with no
                ' closing bracket colours the rest of the text.
                s = HighlightDelimited(s, "$P[", "]", startTag, endTag, colorChangeStart, colorChangeEnd)
                s = HighlightDelimited(s, "$U[", "]", startTag, endTag, colorChangeStart, colorChangeEnd)
            End If

            'Render comments
            Dim commentStartMarker As String = LanguageSyntax.GetLineCommentPrefix(currentLanguage)
            If commentStartMarker <> "" Then
                Call GetStyleTags(StyleItem.Comment, startTag, endTag)
                If startTag <> "" Then
                    ' Comments run from the prefix to the carriage return placed after each line's
                    ' \par, so they end at the end of the line.
                    s = HighlightDelimited(s, commentStartMarker, vbCr, startTag, endTag, colorChangeStart, colorChangeEnd)
                End If
            End If

            'Highlight selection
            If selectedText <> "" Then
                Call GetStyleTags(StyleItem.SelectedText, startTag, endTag)
                If startTag <> "" Then
                    ' Plain replacement on the RTF string: every occurrence of selectedText is
                    ' highlighted, including any inside tags added by the passes above.
                    s = s.Replace(selectedText, startTag & selectedText & endTag)
                End If
            End If
        End If
        Return s
    End Function

    ''' <summary>
    ''' Get colors from options and initialize syntax element properties
    ''' </summary>
    Private Sub LoadStyles(ByVal item As FontsAndColorsItems)
        ' Clearing is needed because AddStyle uses Dictionary.Add, which throws on a duplicate
        ' key.
        Me.styles.Clear()

        ' Text
        Dim textStyle As ItemStyle = Me.AddStyle(StyleItem.PlainText, item, Color.White, Color.Black, 1, 2)

        ' Keywords
        Me.AddStyle(StyleItem.Keyword, item, textStyle.Background, textStyle.Foreground, 3, 4)

        ' Comments
        Me.AddStyle(StyleItem.Comment, item, textStyle.Background, textStyle.Foreground, 5, 6)

        ' String
        Me.AddStyle(StyleItem.Literal, item, textStyle.Background, textStyle.Foreground, 7, 8)

        ' Selection
        Dim selectionStyle As ItemStyle = Me.AddStyle(StyleItem.SelectedText, item, textStyle.Background, textStyle.Foreground, 9, 10)
        ' The selection style keeps the IDE background but always uses a white foreground.
        selectionStyle.Foreground = Color.White

        ' Fields
        Me.AddStyle(StyleItem.CodeSnippetField, item, textStyle.Background, textStyle.Foreground, 11, 12)
    End Sub

    ''' <summary>
    ''' Creates a style from the IDE colours and records its colour-table indices as strings, ready
    ''' to be joined into \highlightN and \cfN control words.
    ''' </summary>
    Private Function AddStyle(ByVal type As StyleItem, ByVal item As FontsAndColorsItems, ByVal backCol As Color, ByVal foreCol As Color, ByVal highlightIndex As Integer, ByVal colorIndex As Integer) As ItemStyle
        Dim element As ItemStyle = Me.CreateStyle(type, item, backCol, foreCol)
        element.HighlightIndex = highlightIndex.ToString()
        element.ColorIndex = colorIndex.ToString()
        Me.styles.Add(type, element)

        Return element
    End Function

    ''' <summary>
    ''' Get font name and size and current object
    ''' </summary>
    Private Sub GetFontSettings(ByRef fontName As String, ByRef fontSize As Single, ByRef item As FontsAndColorsItems)
        ' Font family, size and colourable items all come from the IDE's
        ' "FontsAndColors"/"TextEditor" properties page.
        Dim prop As [Properties] = CType(host.Ide.Dte, _DTE).Properties("FontsAndColors", "TextEditor")

        Dim value As Object
        value = prop.Item("FontFamily").Value
        fontName = value.ToString()
        value = prop.Item("FontSize").Value
        fontSize = CSng(value)
        value = prop.Item("FontsAndColorsItems").Object
        item = CType(value, FontsAndColorsItems)
    End Sub

    ''' <summary>
    ''' Writes one colour-table entry as \redR\greenG\blueB; so pure red becomes
    ''' \red255\green0\blue0;.
    ''' </summary>
    Private Sub AppendColor(ByVal sb As StringBuilder, ByVal color As Color)
        sb.Append("\red")
        sb.Append(color.R.ToString())
        sb.Append("\green")
        sb.Append(color.G.ToString())
        sb.Append("\blue")
        sb.Append(color.B.ToString())
        sb.Append(";")
        sb.Append(vbCr)
    End Sub

    ''' <summary>
    ''' Adds two colour-table entries, background then foreground; this pairing is what makes the
    ''' odd/even indices in LoadStyles line up.
    ''' </summary>
    Private Sub AppendStyleColors(ByVal sb As StringBuilder, ByVal type As StyleItem)
        Dim element As ItemStyle = Me.styles(type)
        Me.AppendColor(sb, element.Background)
        Me.AppendColor(sb, element.Foreground)
    End Sub

    ''' <summary>
    ''' Builds the RTF control words that switch to a style and back to plain text, only for the
    ''' attributes that differ. For example, a keyword whose only change is its foreground gives
    ''' start "\cf4 " and end "\cf2 ". Identical styles give empty tags, which callers use to skip a
    ''' pass.
    ''' </summary>
    Private Sub GetStyleTags(ByVal type As StyleItem, ByRef colorChangeStart As String, ByRef colorChangeEnd As String)
        colorChangeStart = ""
        colorChangeEnd = ""

        Dim elementText As ItemStyle = styles(StyleItem.PlainText)
        Dim elementSyntax As ItemStyle = styles(type)

        If elementSyntax.Background.Equals(elementText.Background) = False Then
            colorChangeStart += "\highlight" & elementSyntax.HighlightIndex & " "
            colorChangeEnd += "\highlight" & elementText.HighlightIndex & " "
        End If

        If elementSyntax.Foreground.Equals(elementText.Foreground) = False Then
            colorChangeStart += "\cf" & elementSyntax.ColorIndex & " "
            colorChangeEnd += "\cf" & elementText.ColorIndex & " "
        End If

        ' Bold is switched only when it differs, and the end tag always restores the plain-text
        ' weight.
        If elementSyntax.Bold <> elementText.Bold Then
            If elementSyntax.Bold Then
                colorChangeStart += "\b "
                colorChangeEnd += "\b0 "
            Else
                colorChangeStart += "\b0 "
                colorChangeEnd += "\b "
            End If
        End If
    End Sub

    Private Function EscapeRtf(ByVal s As String) As String
        Dim ch As Char
        Dim sb As StringBuilder = New StringBuilder
        Dim v As UInt32

        For Each ch In s
            If ch = "\" OrElse ch = "{" OrElse ch = "}" Then
                sb.Append("\" & ch)
            Else
                v = Convert.ToUInt32(ch)
                If v <= 127 Then
                    sb.Append(ch)
                Else
                    sb.Append("\u" & v & "?")
                End If
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Surround delimited parts of a text with tags
    ''' </summary>
    ''' <param name="text">Text to process</param>
    ''' <param name="startMarker">Start Marker</param>
    ''' <param name="endMarker">End Marker</param>
    ''' <param name="startTag">Start Tag</param>
    ''' <param name="endTag">End Tag</param>
    ''' <param name="removeStart">Tag removed from the delimited parts</param>
    ''' <param name="removeEnd">Tag removed from the delimited parts</param>
    Private Function HighlightDelimited(ByVal text As String, ByVal startMarker As String, ByVal endMarker As String, _
                       ByVal startTag As String, ByVal endTag As String, ByVal removeStart As String, ByVal removeEnd As String) As String
        ' Copies the text, wrapping each span from startMarker through the next endMarker in
        ' startTag/endTag and removing the removeStart/removeEnd tags inside the span. Text
        ' outside the spans is copied unchanged.
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim position As Integer
        Dim endPosition As Integer

        Dim sb As StringBuilder = New StringBuilder

        position = 0

        Do While position < text.Length
            ' Example: for text a "b" c with quote markers, "a " is copied, then "b" with its
            ' quotes is wrapped, then scanning resumes after the closing quote.
            startIndex = text.IndexOf(startMarker, position)
            If startIndex = -1 Then
                'No start marker anymore
                sb.Append(text.Substring(position))
                Exit Do
            Else
                If startIndex > position Then sb.Append(text.Substring(position, startIndex - position))

                endPosition = startIndex + startMarker.Length
                ' A start marker at the very end of the text has nothing after it, so it is
                ' treated as unterminated.
                If endPosition < text.Length Then
                    endIndex = text.IndexOf(endMarker, endPosition)
                Else
                    endIndex = -1
                End If

                ' With no end marker, everything from the start marker to the end of the text is
                ' wrapped as one span and scanning stops.
                If endIndex = -1 Then
                    'No close marker
                    Dim s As String = text.Substring(startIndex)
                    If removeStart <> "" Then
                        s = s.Replace(removeStart, "")
                        s = s.Replace(removeEnd, "")
                    End If
                    If startTag <> "" Then sb.Append(startTag)
                    sb.Append(s)
                    If endTag <> "" Then sb.Append(endTag)

                    Exit Do
                Else
                    Dim s As String = text.Substring(startIndex, endIndex - startIndex + endMarker.Length)
                    If removeStart <> "" Then
                        s = s.Replace(removeStart, "")
                        s = s.Replace(removeEnd, "")
                    End If
                    If startTag <> "" Then sb.Append(startTag)
                    sb.Append(s)
                    If endTag <> "" Then sb.Append(endTag)

                    ' Scanning resumes after the end marker, so a closing quote is never reused as
                    ' the opening quote of the next span.
                    position = endIndex + endMarker.Length
                End If

            End If
        Loop

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Converts an OLE colour value to a Color.
    ''' </summary>
    Private Function ToForegroundColor(ByVal rgb As UInt32, ByVal defColor As Color) As Color
        Dim iRgb As Integer
        iRgb = Convert.ToInt32(rgb)
        Return System.Drawing.ColorTranslator.FromOle(iRgb)
    End Function

    Private Function ToBackgroundColor(ByVal rgb As UInt32, ByVal defColor As Color) As Color
        Dim iRgb As Integer = Convert.ToInt32(rgb)
        Dim col As Color = System.Drawing.ColorTranslator.FromOle(iRgb)
        ' Black from the settings means "use the default" unless the default is black too.
        If col = Color.Black And col <> defColor Then
            'Black stands for the default color
            col = defColor
        ElseIf host.ThemeManager.IsThemingEnabled Then
            'Theme background colors that stand for the default color
            Select Case col.ToArgb()
                ' With theming on, this value is treated as the default under a light theme, and
                ' -1 is treated as the default under a dark theme.
                Case -14803426
                    If host.ThemeManager.IsDarkTheme = False Then
                        col = defColor
                    End If
                Case -1
                    If host.ThemeManager.IsDarkTheme Then
                        col = defColor
                    End If
            End Select
        End If
        Return col
    End Function

    ''' <summary>
    ''' Get the RGB colors of this element from the Option settings
    ''' The RGB colors depend on the selected color theme (light, dark, light blue, etc.)
    ''' </summary>
    ''' <param name="type">Element type</param>
    ''' <param name="item">FontsAndColorsItem from which the values are taken</param>
    Private Function CreateStyle(ByVal type As StyleItem, ByVal item As FontsAndColorsItems, ByVal defaultBackground As Color, ByVal defaultForeground As Color) As ItemStyle
        ' Reads bold and colours for one element from the IDE colourable item named by
        ' GetColorableItemName.
        Dim ci As ColorableItems
        Dim element As ItemStyle = New ItemStyle

        Dim typeName As String = Me.GetColorableItemName(type, currentLanguage)
        ci = item.Item(typeName)

        element.Bold = ci.Bold
        element.Background = Me.ToBackgroundColor(ci.Background, defaultBackground)
        element.Foreground = Me.ToForegroundColor(ci.Foreground, defaultForeground)

        Return element
    End Function

    ''' <summary>
    ''' Any edit, including the Rtf assignment in Render, marks the control as needing a new render.
    ''' </summary>
    Private Sub HighlightingRichTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        needsRender = True
    End Sub

    Private Sub HighlightingRichTextBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        Try
            ' Only editable controls re-render on keys; view-only content is rendered through the
            ' explicit calls.
            If Me.ReadOnly = False Then
                Select Case e.KeyCode
                    Case Keys.Return, Keys.Space
                        Render("", Definitions.InsertScope.LockUpdate, Definitions.CursorMode.Normal)
                    ' For both key groups, Render itself returns at once when nothing has changed
                    ' since the last render.
                    Case Keys.PageUp, Keys.PageDown, Keys.Up, Keys.Down
                        If Me.needsRender Then
                            Render("", Definitions.InsertScope.LockUpdate, Definitions.CursorMode.Normal)
                        End If
                End Select
            End If
        Catch ex As Exception
            host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the control flushes any pending highlighting, with a wait cursor since a long text
    ''' can take a while.
    ''' </summary>
    Private Sub HighlightingRichTextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
        Try
            Render("", Definitions.InsertScope.LockUpdate, Definitions.CursorMode.Wait)
        Catch ex As Exception
            host.ShowException(ex, "")
        End Try
    End Sub

    Protected Overrides Function ProcessKeyMessage(ByRef m As Message) As Boolean
        ' Replacement character sent for each tab column when the settings ask for no tab
        ' characters.
        Dim param As IntPtr = New IntPtr(32)
        Dim wParam As IntPtr

        If m.Msg = &H102 Then 'WM_CHAR
            wParam = m.WParam
            If wParam.ToInt32() = 9 Then 'VK_TAB
                ' Instead of a tab, TabSize WM_CHAR messages carrying param are sent, and
                ' returning True stops the tab itself from being inserted.
                If editorSettings.InsertTabs = False Then
                    Dim i As Integer
                    For i = 1 To editorSettings.TabSize
                        ColumnSorting.SendMessage(Me.Handle, &H102, param, m.LParam)
                    Next
                    Return True
                End If
            End If
        End If
        Return MyBase.ProcessKeyMessage(m)
    End Function

    ''' <summary>
    ''' Gives line breaks as CR LF: for example "a" LF "b" becomes "a" CR LF "b". The second
    ''' replacement turns a CR CR produced from an existing CR LF back into a single CR.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Dim s As String = MyBase.Text()
            s = s.Replace(vbLf, vbCrLf)
            s = s.Replace(vbCr & vbCr, vbCr)
            Return s
        End Get
        Set(ByVal value As String)
            MyBase.Text() = value
        End Set
    End Property

End Class
