' Checks the spelling of text users see: designer control texts, string literals in message box
' calls, and Description attribute values. It does this by driving a Word instance through
' late-bound COM reflection. BeginSession starts Word, creates one scratch document, caches its
' content range and that range's spelling-error collection, and confirms a dictionary for the page
' language. ValidateText then writes each text into the range, applies a language id and reads the
' error count. Failing texts go to the results tree with their language id as data. The fix
' methods hand that id to CheckSpelling, which runs Word's spelling dialog and writes the
' corrected text back; TerminateWord releases Word at session end.
Option Strict On
Option Explicit On
Imports EnvDTE
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Review rule whose Word fields stay valid only between InitializeWordInterop and TerminateWord,
''' so every check method depends on the session having started successfully.
''' </summary>
Friend Class WordSpellChecker
    Inherits ReviewItem

    ' Constants
    Const PROGID_WORD As String = "Word.Application"
    Private Const SECTION_NAME As String = "SpellChecker"
    ''' <summary>
    ''' A control whose Tag contains this text is skipped by CheckControl. Being Friend, other code
    ''' in the assembly can use the same marker.
    ''' </summary>
    Friend Const SkipSpellCheckProperty As String = "SkipCalsaFenSpellChecker"

    ' Variables to interact with WORD
    Private WordAppType As Type
    ''' <summary>
    ''' Word application object from CreateObject. TerminateWord sets it to Nothing after quitting,
    ''' which also stops a second termination from quitting again.
    ''' </summary>
    Private WordApp As Object
    Private DocumentType As Type
    ''' <summary>
    ''' Scratch document added in InitializeWordInterop. ValidateText checks only this field, so
    ''' once it is Nothing every text is treated as correctly spelled.
    ''' </summary>
    Private DocumentObj As Object
    Private ProofReadingErrorsType As Type
    ''' <summary>
    ''' SpellingErrors collection taken once from the content range. ValidateText reads its Count
    ''' after each text write, expecting it to reflect the range's current content.
    ''' </summary>
    Private ProofReadingErrorsObj As Object
    Private DocType As Type
    ''' <summary>
    ''' Whole-document content range; every checked or corrected text is written here and read back
    ''' from here.
    ''' </summary>
    Private DocObj As Object
    ''' <summary>
    ''' Set per designer by CheckElementFilter; when True, CheckControl checks in the designer
    ''' culture's LCID instead of the page language.
    ''' </summary>
    Private LocalizableObjects As Boolean
    Private LCID As Integer
    ''' <summary>
    ''' Maps language id to Word's local language name, used in result messages. Ids are added only
    ''' after Word reports an active dictionary, and lookups index it directly, so an id must pass
    ''' AddSpellingDictionaryIfNeeded first.
    ''' </summary>
    Private SpellingDictionaries As Dictionary(Of Integer, String)

    ' Related to UI

    Protected Overrides Sub ConfigureRule(ByVal builder As RuleBuilder)
        builder.SetName(SECTION_NAME)
        builder.SetTitleKey("TextSpellChecker")
        ' Scope4 is the flag CheckItemPath tests before scanning code files for message box
        ' literals.
        builder.SetScope(ScopeFlags.Scope2 Or ScopeFlags.Scope4)
        builder.SetImageIndex(42)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        ' Every page this class receives is DirectCast to SpellCheckContext, which holds only
        ' because this is the context type created here.
        Return New SpellCheckContext(Me)
    End Function

    ' Events
    Protected Overrides Sub BeginSession(ByVal page As OptionsPageBase, ByRef Cancel As Boolean)
        Try
            ' Without Word nothing can be checked, so the whole session is cancelled;
            ' InitializeWordInterop has already told the user why.
            If Not InitializeWordInterop() Then
                Cancel = True
                Return
            End If

            ' Created only after Word is running, because filling it means asking Word for each
            ' language.
            SpellingDictionaries = New Dictionary(Of Integer, String)
            Dim settings As SpellCheckContext = DirectCast(page, SpellCheckContext)

            ' The page language must have a Word dictionary up front, since CheckElement and
            ' message box checks use it without adding it on demand.
            If Not AddSpellingDictionaryIfNeeded(settings.LanguageId) Then
                Cancel = True
            End If
        Catch ex As Exception
            Cancel = True
            Me.Host.ShowException(ex, "")
        End Try
    End Sub

    Protected Overrides Sub EndSession(ByVal page As OptionsPageBase, ByRef Cancel As Boolean)
        ' EndSession and CloseSession both terminate Word. A repeated call is harmless because
        ' TerminateWord tests WordApp and SpellingDictionaries for Nothing first.
        TerminateWord()
    End Sub

    Protected Overrides Sub CloseSession(ByVal context As SymbolNodeBase)
        TerminateWord()
    End Sub

    Protected Overrides Sub CheckItemPath(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByRef Cancel As Boolean)
        Try
            Dim document As DocumentWrapper
            Dim startPoint As EditPoint
            Dim endPoint As EditPoint
            Dim settings As SpellCheckContext = DirectCast(page, SpellCheckContext)

            ' Texts inside MessageBox calls
            If settings.LookInMessageBox AndAlso item.MatchesScope(ScopeFlags.Scope4, Definitions.AvailabilityKind.CodeFiles, Definitions.FileOptions.SkipGenerated) Then
                document = item.Document()
                If document IsNot Nothing Then
                    startPoint = document.GetStartEditPoint()
                    endPoint = document.GetEndEditPoint()
                    If Not startPoint Is Nothing And Not endPoint Is Nothing Then
                        ' Matches MessageBox.Show( followed by a quoted text and a closing
                        ' parenthesis, e.g. MessageBox.Show("Saved") but not MessageBox.Show(msg).
                        ' The greedy .* can span several literals on one line, which
                        ' ProcessTextFromMessageBox then rejects.
                        Dim regexString As String = "MessageBox.Show\("".*""\)"
                        ' ForEachMatch returns False when a callback asks to stop, so Cancel ends
                        ' the rule when adding a result fails.
                        Cancel = Not EditHelper.ForEachMatch(Me.Host, startPoint, endPoint, item, page, Nothing, regexString, AddInSupport.FindOption.RegularExpression, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.None, AddInSupport.InsertMode.Keep, AddressOf ProcessTextFromMessageBox)

                        ' The MsgBox pattern is scanned only when the first pass did not cancel
                        ' and the item's language is Option2.
                        If Not Cancel AndAlso item.Language() = ExecutionFlags.Option2 Then
                            regexString = "MsgBox\("".*""\)"
                            Cancel = Not EditHelper.ForEachMatch(Me.Host, startPoint, endPoint, item, page, Nothing, regexString, AddInSupport.FindOption.RegularExpression, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.None, AddInSupport.InsertMode.Keep, AddressOf ProcessTextFromMessageBox)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Cancel = True
            Me.Host.ShowException(ex, "")
        End Try
    End Sub

    Protected Overrides Sub CheckElementFilter(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal designer As DesignerContext, ByVal components As NamedItemList, ByRef Cancel As Boolean)
        Dim mustContinue As Boolean = True
        ' Reset for each designer so a previous form's Localizable value does not carry over.
        Me.LocalizableObjects = False

        If designer IsNot Nothing Then
            Dim culture As CultureInfo
            Dim rootControl As ControlWrapper = designer.RootComponent
            If rootControl IsNot Nothing Then
                Dim localizableValue As Object = rootControl.GetPropertyValueByName("Localizable")

                If localizableValue IsNot Nothing Then
                    ' Assumes the Localizable property holds a Boolean; any other type throws
                    ' here.
                    Me.LocalizableObjects = DirectCast(localizableValue, Boolean)

                    culture = designer.GetCulture
                    If culture IsNot Nothing Then
                        Me.LCID = culture.LCID
                        ' Only the root control is checked from here, and only when it exposes
                        ' Localizable and the designer has a culture.
                        CheckControl(page, item, designer, rootControl, Cancel)
                    End If
                End If
            End If
        End If
        If Not mustContinue Then
            Cancel = True
        End If

    End Sub

    Protected Overrides Sub CheckControl(ByVal page As OptionsPageBase, _
                                                ByVal item As ProjectItemWrapper, _
                                                ByVal designer As DesignerContext, _
                                                ByVal control As ControlWrapper, _
                                                ByRef Cancel As Boolean)
        Try
            Dim MustProcess As Boolean
            Dim languageId As Integer
            Dim settings As SpellCheckContext = DirectCast(page, SpellCheckContext)

            MustProcess = True

            ' Check specific tag
            If control.TagContains(SkipSpellCheckProperty) Then
                MustProcess = False
            End If

            ' Look in control text
            If MustProcess AndAlso settings.LookInCode Then
                Dim text As String = control.GetTextValue

                ' Remove "&" characters
                text = text.Replace("&", "")
                ' Colons are stripped as well, so "&Name:" is checked as "Name" and mnemonic
                ' markers or label colons are not counted as misspellings.
                text = text.Replace(":", "")
                ' Localizable forms are checked in their own culture; that language's dictionary
                ' is added on first use, and a missing one cancels the rule.
                If LocalizableObjects Then
                    If AddSpellingDictionaryIfNeeded(Me.LCID) Then
                        languageId = Me.LCID
                    Else
                        Cancel = True
                    End If
                Else
                    languageId = settings.LanguageId
                End If
                ' When Cancel was just set no language id was chosen, so validation is skipped.
                If Not Cancel AndAlso Not ValidateText(text, languageId) Then
                    Dim message As String
                    Dim languageName As String
                    ' The id is in the map here, added by BeginSession for the page language or by
                    ' the call above for the designer LCID.
                    languageName = SpellingDictionaries(languageId)
                    message = Me.Host.GetString("MsgTextWithSpellingErrors", New String() {text, languageName})
                    ' The language id goes in as result data so ApplySpellingFix can check the
                    ' correction in the same language.
                    Cancel = Not Me.Operation.ResultsTree.AddControlResult(Me.Name, item, control, message, languageId)
                End If
            End If

        Catch ex As Exception
            Cancel = True
            Me.Host.ShowException(ex, "")
        End Try
    End Sub

    Protected Overrides Sub CheckElement(ByVal page As OptionsPageBase, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal parentElement As CodeModelItem, ByRef Cancel As Boolean)
        Dim textFound As Boolean
        Dim languageId As Integer
        Dim editPointEnd As EditPoint
        Dim editPointStart As EditPoint
        Dim text As String

        Try
            ' Only attributes whose written name is Description or DescriptionAttribute are
            ' checked, in either form.
            If element.GetKind = AddInSupport.DeclarationKind.Attribute Then
                Dim attributeName As String = element.Name(AddInSupport.AttributeNameKind.AsWritten)
                If attributeName = "Description" OrElse attributeName = "DescriptionAttribute" Then
                    Dim settings As SpellCheckContext = DirectCast(page, SpellCheckContext)
                    If settings.LookInDescriptions Then
                        ' The value comes back as source text, so a literal still carries its
                        ' surrounding quotes.
                        text = element.GetAttributeValue

                        ' Check if it's a string: text = starts and ends with "
                        If text.Length >= 2 And text.StartsWith("""") And text.EndsWith("""") Then
                            ' Calculate real text
                            text = text.Substring(1, text.Length - 2)

                            ' With quotes stripped, a value written as "Nmae" (6 characters with
                            ' quotes) becomes Nmae through Substring(1, 4). Attribute texts always
                            ' use the page language, never a designer culture.
                            languageId = settings.LanguageId
                            ' The case-sensitive search for the first occurrence of the unquoted
                            ' text in the arguments only serves to get edit points for the result
                            ' range.
                            If Not ValidateText(text, languageId) Then
                                ' Search the position of the text
                                If EditHelper.FindPatternInElement(Me.Host, element, AddInSupport.ElementPart.Arguments, text, AddInSupport.FindOption.MatchCase, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.First, editPointStart, editPointEnd, Nothing, textFound) Then
                                    ' A result is recorded only when the text was located, since
                                    ' its position is needed for the later replacement.
                                    If textFound Then
                                        ' The text read between the points becomes the old value
                                        ' that ApplyTextFix later replaces.
                                        Dim rangeText As String = EditHelper.GetTextRange(Me.Host, editPointStart, editPointEnd)
                                        Dim message As String
                                        Dim languageName As String
                                        languageName = SpellingDictionaries(languageId)
                                        message = Me.Host.GetString("MsgTextWithSpellingErrors", New String() {text, languageName})
                                        Cancel = Not Me.Operation.ResultsTree.AddTextResult(Me.Name, item, element, message, Definitions.CommandVisibility.Normal, rangeText, editPointStart.Line, editPointStart.LineCharOffset, editPointEnd.Line, editPointEnd.LineCharOffset, Nothing, languageId)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Cancel = True
            Me.Host.ShowException(ex, "")
        End Try
    End Sub

    Protected Overrides Sub ApplySpellingFix(ByVal page As OptionsPageBase, ByVal control As ControlWrapper, ByVal data As Object)
        Dim languageId As Integer
        Dim oldValue As String = ""
        Try
            If control IsNot Nothing Then
                ' Data is the boxed language id stored with the control result, unboxed by
                ' DirectCast.
                languageId = DirectCast(data, Integer)

                oldValue = control.GetTextValue
                ' CheckSpelling returns the input unchanged when Word cannot start or fails, so
                ' the comparison below then skips the update.
                Dim value As String = CheckSpelling(languageId, oldValue)
                If value <> oldValue Then
                    Try
                        ' Replace Text
                        control.SetTextValue(value, Definitions.UpdateMode.Transaction)
                        ' Refreshed only after a real change; a failure in setting the text is
                        ' swallowed and leaves the control as it was.
                        Me.Operation.ResultsTree.Refresh()
                    Catch
                        ' Ignore
                    End Try
                End If
            End If
        Catch ex As Exception
            Me.Host.ShowException(ex, "")
        End Try
    End Sub

    ' Replace text in a File
    Protected Overrides Sub ApplyTextFix(ByVal page As OptionsPageBase, ByVal Document As TextDocument, ByVal oldValue As String, ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer, ByVal data As Object)
        Dim languageId As Integer

        Try
            ' Same boxed language id as for controls, here stored by AddTextResult.
            languageId = DirectCast(data, Integer)
            Dim value As String = CheckSpelling(languageId, oldValue)
            If value <> oldValue Then
                Try
                    ' ReplaceInRange works on the stored line and column range, with the Undoable
                    ' flag; the tree is refreshed only when it reports success.
                    If EditHelper.ReplaceInRange(Me.Host, Document, startLine, startColumn, endLine, endColumn, value, Definitions.ReplaceFlags.Undoable) Then
                        Me.Operation.ResultsTree.Refresh()
                    End If
                Catch
                    ' Nothing to do
                End Try
            End If
        Catch ex As Exception
            Me.Host.ShowException(ex, "")
        End Try
    End Sub


    ' Related to Spell Checking
    ' Word Object model: http://msdn.microsoft.com/en-us/library/kw65a0we(en-us,VS.80).aspx

    Private Function ValidateText(ByVal text As String, ByVal languageId As Integer) As Boolean
        ' Starts as True, so a missing scratch document means the text is treated as correct.
        Dim Result As Boolean
        Dim params(0) As Object

        Result = True
        If Me.DocumentObj IsNot Nothing Then
            Try
                ' Prepare object to check
                params(0) = text
                ' Setting Text on the whole-document range replaces whatever an earlier check left
                ' there.
                Me.DocType.InvokeMember("Text", _
                                        BindingFlags.SetProperty, _
                                        Nothing, _
                                        Me.DocObj, _
                                        params)


                params(0) = languageId
                ' The language is applied after the text is written, so it covers the range
                ' holding the new text.
                Me.DocType.InvokeMember("LanguageID", _
                                        BindingFlags.SetProperty, _
                                        Nothing, _
                                        Me.DocObj, _
                                        params)

                ' Get number of spelling errors
                Dim count As Integer = CInt(Me.ProofReadingErrorsType.InvokeMember("Count", _
                                                                           BindingFlags.GetProperty, _
                                                                           Nothing, _
                                                                           Me.ProofReadingErrorsObj, _
                                                                           Nothing))
                ' Any error at all fails the text; one misspelled word in "teh cat" is enough.
                If count > 0 Then
                    Result = False
                End If
            Catch ex As Exception
                ' A Word failure also counts as a misspelling, so the text still appears in the
                ' results.
                Result = False
                Me.Host.ShowException(ex, "")
            End Try
        End If
        Return Result
    End Function


    ''' <summary>
    ''' Starts its own Word instance, and the Finally block terminates it. Each fix therefore costs
    ''' a Word start-up and shutdown, and it also empties SpellingDictionaries.
    ''' </summary>
    Private Function CheckSpelling(ByVal languageId As Integer, ByVal text As String) As String
        Dim params() As Object
        Dim result As Object
        Dim CheckedText As String = text

        params = New Object(0) {}
        If InitializeWordInterop() Then
            Try
                ' Window state and visibility are set before the spelling dialog is opened.
                params(0) = 2
                WordAppType.InvokeMember("WindowState", _
                        BindingFlags.SetProperty, _
                        Nothing, _
                        WordApp, _
                        params)

                params(0) = 1
                WordAppType.InvokeMember("Visible", _
                        BindingFlags.SetProperty, _
                        Nothing, _
                        WordApp, _
                        params)
                ' Prepare object to check
                params(0) = text
                ' Text first, then language, in the same order as ValidateText.
                DocType.InvokeMember("Text", _
                                     BindingFlags.SetProperty, _
                                     Nothing, _
                                     DocObj, _
                                     params)


                params(0) = languageId
                DocType.InvokeMember("LanguageID", _
                                     BindingFlags.SetProperty, _
                                     Nothing, _
                                     DocObj, _
                                     params)


                ' CheckSpelling
                DocumentType.InvokeMember("CheckSpelling", BindingFlags.InvokeMethod, Nothing, DocumentObj, Nothing)

                ' Get corrected text
                result = DocType.InvokeMember("Text", _
                                              BindingFlags.GetProperty, _
                                              Nothing, _
                                              DocObj, _
                                              Nothing)

                ' The range text read back may include the user's corrections from the dialog.
                CheckedText = CStr(result)
                ' Remove the last CR
                If CheckedText.EndsWith(vbCr) Then
                    ' A carriage return at the end of the read-back text is dropped, so that when
                    ' no correction was made the result still equals the caller's oldValue.
                    CheckedText = CheckedText.Substring(0, CheckedText.Length - 1)
                End If
            Catch ex As Exception
                Me.Host.ShowException(ex, "")
            Finally
                TerminateWord()
            End Try
        End If

        ' On any failure this is still the original text, which callers read as nothing to change.
        Return CheckedText
    End Function

    ''' <summary>
    ''' Callback for ForEachMatch; returning False stops the scan, because the caller negates the
    ''' result into Cancel.
    ''' </summary>
    Private Function ProcessTextFromMessageBox(ByVal page As OptionsPageBase, ByVal command As CodeCommand, ByVal item As ProjectItemWrapper, ByVal startPoint As EditPoint, ByVal endPoint As EditPoint, ByVal pattern As String, ByVal findOption As AddInSupport.FindOption, ByVal commentHandling As AddInSupport.CommentHandling, ByVal mode As AddInSupport.ContentFilter, ByVal codeData As String, ByVal ranges As TextRanges, ByVal replaceText As String, ByVal element As CodeModelItem, ByVal indentation As String, ByVal visibility As Definitions.CommandVisibility) As Boolean
        Dim Result As Boolean

        Result = True
        If codeData <> "" Then
            ' Exactly two quotes means one simple literal; MessageBox.Show("a" & "b") has four and
            ' is skipped.
            If StringHelpers.CountOccurrences(codeData, """") = 2 Then
                ' Matches that span more than one line are skipped.
                If startPoint.Line = endPoint.Line Then
                    ' Calculate literal
                    Dim literal As String
                    literal = StringHelpers.TextBetween(codeData, """", """")
                    If literal <> "" Then
                        Dim message As String
                        Dim pos As Integer
                        Dim StartLine As Integer, StartColumn As Integer, _
                            EndLine As Integer, EndColumn As Integer
                        Dim languageId As Integer

                        ' Message box literals always use the page language.
                        languageId = DirectCast(page, SpellCheckContext).LanguageId

                        If ValidateText(literal, languageId) = False Then
                            ' Move the edit points inside the quotes
                            pos = codeData.IndexOf(""""c)
                            ' If the points bound the match, for MessageBox.Show("Hi") (21 chars,
                            ' quotes at 16 and 19) the start moves 17 columns to the H.
                            EditHelper.TryMoveTo(startPoint, startPoint.Line, startPoint.LineCharOffset + pos + 1)
                            pos = codeData.LastIndexOf(""""c)
                            ' The end moves back codeData.Length - pos = 21 - 19 = 2 columns, onto
                            ' the closing quote, so the range covers exactly Hi.
                            EditHelper.TryMoveTo(endPoint, endPoint.Line, endPoint.LineCharOffset - (codeData.Length - pos))

                            ' Calculate parameters
                            StartLine = startPoint.Line
                            StartColumn = startPoint.LineCharOffset
                            EndLine = endPoint.Line
                            EndColumn = endPoint.LineCharOffset

                            Dim languageName As String = SpellingDictionaries(languageId)
                            message = Me.Host.GetString("MsgTextWithSpellingErrors", New String() {literal, languageName})

                            ' The literal is the old value for ApplyTextFix. AddTextResult's
                            ' return decides whether the scan continues.
                            Result = Me.Operation.ResultsTree.AddTextResult(Me.Name, item, element, message, Definitions.CommandVisibility.Normal, literal, StartLine, StartColumn, EndLine, EndColumn, Nothing, languageId)
                        End If
                    End If
                End If
            End If
        End If
        Return Result
    End Function

    Private Function InitializeWordInterop() As Boolean
        Dim Result As Boolean

        Result = False
        Try
            ' Word is started by its ProgId through the VB runtime (Type.GetTypeFromProgID needs COM).
            ' WordAppType stays Nothing when Word is not there. The user is told, and False is returned.
            WordAppType = Nothing : Try : WordApp = CreateObject(PROGID_WORD) : WordAppType = WordApp.GetType() : Catch ex As Exception : End Try
            If WordAppType Is Nothing Then
                Dim message As String = Me.Host.GetString("MsgMicrosoftWordNotInstalled")
                Me.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else

                'Get a reference to the Documents collection.

                Dim documentsObj As Object = WordAppType.InvokeMember("Documents", _
                                        BindingFlags.GetProperty, _
                                        Nothing, _
                                        WordApp, _
                                        Nothing)


                'Add a new document.
                DocumentObj = documentsObj.GetType.InvokeMember("Add", _
                                                                BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly Or BindingFlags.InvokeMethod, _
                                                                Nothing, _
                                                                documentsObj, _
                                                                Nothing)
                ' The Documents collection is needed only to add the scratch document, so its
                ' reference is dropped straight away.
                documentsObj = Nothing

                ' All later late-bound calls on the document use this runtime type.
                DocumentType = Me.DocumentObj.GetType

                ' Content is the whole-document range that ValidateText and CheckSpelling write to
                ' and read from.
                Me.DocObj = Me.DocumentType.InvokeMember("Content", _
                              BindingFlags.GetProperty, _
                              Nothing, _
                              Me.DocumentObj, _
                              Nothing)

                Me.DocType = Me.DocObj.GetType

                ' The content range of the document has the collection of its spelling errors
                Me.ProofReadingErrorsObj = Me.DocType.InvokeMember("SpellingErrors", _
                                                BindingFlags.GetProperty, _
                                                Nothing, _
                                                Me.DocObj, _
                                                Nothing)

                ' True is returned only after the whole chain from application to error collection
                ' has been built.
                Me.ProofReadingErrorsType = Me.ProofReadingErrorsObj.GetType

                Result = True
            End If
        Catch ex As Exception
            Me.Host.ShowException(ex, "")
        End Try
        Return Result
    End Function


    Private Function AddSpellingDictionaryIfNeeded(ByVal languageId As Integer) As Boolean
        Dim found As Boolean = False
        Dim params(0) As Object


        ' A cached id is accepted without calling Word again.
        If Me.SpellingDictionaries.ContainsKey(languageId) Then
            found = True
        ElseIf Me.WordAppType IsNot Nothing Then

            Dim languages As Object
            Dim language As Object
            Dim dictionary As Object

            Try

                languages = WordAppType.InvokeMember("Languages", _
                                              BindingFlags.GetProperty, _
                                              Nothing, _
                                              Me.WordApp, _
                                              Nothing)

                ' Get the language
                params(0) = languageId
                ' Languages is indexed by the numeric language id; an unknown id throws and is
                ' reported by the Catch below.
                language = languages.GetType.InvokeMember("Item", _
                                                          BindingFlags.InvokeMethod, _
                                                          Nothing, _
                                                          languages, _
                                                          params)

                ' Search ActiveSpellingDictionary
                dictionary = language.GetType.InvokeMember("ActiveSpellingDictionary", _
                                                           BindingFlags.GetProperty, _
                                                           Nothing, _
                                                           language, _
                                                           Nothing)

                ' A language Word knows but without an active dictionary is treated as not found.
                If dictionary IsNot Nothing Then
                    ' Language found
                    found = True

                    ' Add the language to the list
                    Dim obj As Object

                    ' NameLocal is stored as the display name used in result messages.
                    obj = language.GetType.InvokeMember("NameLocal", _
                                                         BindingFlags.GetProperty, _
                                                         Nothing, _
                                                         language, _
                                                         Nothing)

                    Me.SpellingDictionaries.Add(languageId, obj.ToString)
                Else
                    ' Language not found in Word
                    DisplayWordLanguageNotFound(languageId)
                End If
            Catch ex As Exception
                ' Language not found in Word
                DisplayWordLanguageNotFound(languageId)
            Finally
                ' Local COM references are dropped whether or not the lookup succeeded.
                dictionary = Nothing
                language = Nothing
                languages = Nothing
            End Try
        End If
        Return found
    End Function

    Private Sub DisplayWordLanguageNotFound(ByVal languageId As Integer)
        Dim culture As CultureInfo
        Dim message As String
        ' The id is shown in hex, e.g. 1033 gives "0x409".
        Dim name As String = "0x" & languageId.ToString("X")
        Try
            ' CultureInfo throws for ids unknown to .NET; only the hex form is shown then.
            culture = New CultureInfo(languageId)
            name = name & " (" & culture.NativeName & ")"
        Catch
            ' Nothing to do
        End Try

        message = Me.Host.GetString("MsgMicrosoftWordLanguageNotInstalled", New String() {name})
        Me.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub TerminateWord()
        Dim params(0) As Object
        ' Dismiss the dictionary array.
        If Me.SpellingDictionaries IsNot Nothing Then
            ' Cleared here so the next session rebuilds the map for a new Word instance.
            Me.SpellingDictionaries.Clear()
            Me.SpellingDictionaries = Nothing
        End If
        If WordApp IsNot Nothing Then
            Try
                If Me.DocumentObj IsNot Nothing Then
                    ' Close Document
                    params(0) = 0
                    ' The scratch document is closed with a single argument before Word quits.
                    Me.DocumentType.InvokeMember("Close", _
                                                  BindingFlags.InvokeMethod, _
                                                  Nothing, _
                                                  Me.DocumentObj, _
                                                  params)
                End If
                Me.DocObj = Nothing
                Me.ProofReadingErrorsObj = Nothing
                Me.DocumentObj = Nothing
                ' Close Word
                WordAppType.InvokeMember("Quit", _
                 BindingFlags.InvokeMethod, _
                 Nothing, _
                 WordApp, _
                 Nothing)
            Catch ex As Exception
                Me.Host.ShowException(ex, "")
            Finally
                ' WordApp is set to Nothing even if Close or Quit failed, so a later TerminateWord
                ' does not try to quit the same instance again.
                Me.WordApp = Nothing
            End Try
        End If
    End Sub
End Class
