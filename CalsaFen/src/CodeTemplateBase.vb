' Provides the shared flow for commands that expand a code template into the method at the caret.
' Execute finds the method through GetCurrentMethod and the subclass's FindMethod. InsertTemplate
' then checks CanInsert, asks the subclass for a template and passes it to ApplyToCode.
' ApplyToCode gets the insertion point from the subclass, expands the template text and hands it
' to InsertCode. InsertCode either inserts at that point or, when the text holds the method-body
' placeholder, replaces the whole body with the expanded text, with the old body substituted for
' the placeholder. The body bounds leave out a leading base-constructor call in one project kind
' and a trailing return statement in value-returning members.
Imports EnvDTE
Imports System.Windows.Forms

''' <summary>
''' Base class of the commands that insert a code template in the current method
''' </summary>
Friend MustInherit Class CodeTemplateBase
    Inherits CommandBase

    ''' <summary>
    ''' Called by GetCurrentMethod with the active document and the caret's edit point; returning
    ''' Nothing makes Execute return False without inserting anything.
    ''' </summary>
    Protected MustOverride Function FindMethod(ByVal doc As DocumentWrapper, ByVal point As EditPoint) As CodeMethod
    ''' <summary>
    ''' Reached only through CanInsert, which InsertTemplate calls with a Nothing template before
    ''' any template is fetched, so its result acts as the gate for the whole insertion.
    ''' </summary>
    Protected MustOverride Function ApplyTemplate(ByVal method As CodeMethod, Optional ByVal template As TemplateBase = Nothing) As Boolean
    ''' <summary>
    ''' A Nothing result makes InsertTemplate return False without touching the document.
    ''' </summary>
    Protected MustOverride Function GetTemplate(ByVal method As CodeMethod) As TemplateBase
    ''' <summary>
    ''' ApplyToCode calls this first and stops with False when it returns Nothing; the point is used
    ''' directly for plain insertion and ignored when the template wraps the method body.
    ''' </summary>
    Protected MustOverride Function GetInsertPoint(ByVal method As CodeMethod, ByVal template As TemplateBase) As EditPoint

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal name As String, ByVal bitmapId As Integer, ByVal barFlags As AddInSupport.CommandFlags2, ByVal commandFlags As AddInSupport.CommandFlags2)
        ' Every code-template command is registered with the same search option and the
        ' CodeTemplates category, so subclasses choose only their name, bitmap and flags.
        MyBase.New(host, name, bitmapId, barFlags, commandFlags, SearchOptions.Option1, AddInSupport.CommandCategory.CodeTemplates)
    End Sub

    Protected Overrides Function Execute() As Boolean
        ' A Nothing method is passed on as is; InsertTemplate turns it into False.
        Dim method As CodeMethod = Me.GetCurrentMethod()
        Return Me.InsertTemplate(method)
    End Function

    ''' <summary>
    ''' Insert the template of the given method
    ''' </summary>
    Friend Function InsertTemplate(ByVal method As CodeMethod) As Boolean
        Dim result As Boolean = False
        ' AndAlso keeps CanInsert from running on a Nothing method.
        If method IsNot Nothing AndAlso Me.CanInsert(method, Nothing) Then
            Dim template As TemplateBase = GetTemplate(method)
            If template IsNot Nothing Then
                ' Commands always insert on a new line here; Inline placement is reached only when
                ' a caller uses ApplyToCode directly.
                result = ApplyToCode(method, template, AddInSupport.InsertPlacement.NewLine)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Check that the language of the template matches the language of the document
    ''' </summary>
    Protected Function ValidateLanguage(ByVal doc As DocumentWrapper, ByVal language As ExecutionFlags, ByVal template As TemplateBase) As Boolean
        Dim result As Boolean = False
        ' A missing template counts as valid, so callers can check before a template has been
        ' chosen.
        If template Is Nothing Then
            result = True
        ElseIf doc IsNot Nothing Then
            ' Runs silently so that only the specific mismatch message below reaches the user.
            result = EditHelper.IsLanguageAllowed(Host, language, template.Language(), doc.GetName(), Definitions.ErrorPolicy.Silent)
            If Not result Then
                Dim languageName As String = LanguageNameMap.GetDisplayName(Host, doc.GetProjectKind(), AddInSupport.DisplayScope.FullName)
                Dim messageKey As String = "MsgCodeTemplateLanguageDoesNotMatch"
                Dim message As String
                ' Three slots, for the template description, the template name and the display
                ' name of the document's language, in that order, as the message string expects.
                Dim args(2) As String
                args(0) = template.Description()
                args(1) = template.Name()
                args(2) = languageName
                message = Host.GetString(messageKey, args)
                Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        Return result
    End Function

    Friend Function CanInsert(ByVal method As CodeMethod, Optional ByVal template As TemplateBase = Nothing) As Boolean
        Return ApplyTemplate(method, template)
    End Function

    ''' <summary>
    ''' Move the end point above the closing line and the return statement of a function
    ''' </summary>
    Private Sub SkipReturnStatement(ByVal role As AddInSupport.MemberRole, ByVal doc As DocumentWrapper, ByRef point As EditPoint)
        If doc IsNot Nothing Then
            Select Case role
                ' Only members that return a value can end in a return statement, so subs,
                ' constructors and other roles keep the end point untouched.
                Case AddInSupport.MemberRole.Function, AddInSupport.MemberRole.PropertyGet, AddInSupport.MemberRole.Operator
                    Dim isEndLine As Boolean
                    Dim closeBrace, functionEnd, operatorEnd, propertyGetEnd, lineText As String
                    ' All keywords are lowercased here and each line is lowercased before
                    ' comparing, so matching ignores case.
                    Dim returnKeyword As String = LanguageSyntax.GetReturnKeyword(doc.GetProjectKind()).ToLower()
                    functionEnd = LanguageSyntax.GetFunctionEnd(doc.GetProjectKind()).ToLower()
                    propertyGetEnd = LanguageSyntax.GetPropertyGetEnd(doc.GetProjectKind()).ToLower()
                    operatorEnd = LanguageSyntax.GetOperatorEnd(doc.GetProjectKind()).ToLower()
                    closeBrace = LanguageSyntax.CloseBrace(doc.GetProjectKind()).ToLower()
                    lineText = EditHelper.GetLineText(Host, doc, point.Line)
                    Dim trimmedText As String = lineText.Trim().ToLower()
                    isEndLine = False
                    ' On entry the point is at the start of the body's closing line; if that line
                    ' is the member's end keyword or a closing brace, the point first steps up
                    ' onto the last body line.
                    If trimmedText <> "" Then
                        If trimmedText = functionEnd Then
                            isEndLine = True
                        ElseIf trimmedText = propertyGetEnd Then
                            isEndLine = True
                        ElseIf trimmedText = operatorEnd Then
                            isEndLine = True
                        ElseIf trimmedText = closeBrace Then
                            isEndLine = True
                        End If
                    End If
                    If isEndLine Then
                        EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.PreviousLineStart)
                    End If
                    ' Walks upward past blank lines until the first non-blank line. For a body
                    ' ending in "Return x" just above "End Function", the point ends at the start
                    ' of the "Return x" line, so the wrapped body stops before the return.
                    Do
                        lineText = EditHelper.GetLineText(Host, doc, point.Line)
                        trimmedText = lineText.Trim().ToLower()
                        If trimmedText = "" Then
                            EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.PreviousLineStart)
                        Else
                            ' Any other last statement means there is no return to skip, and the
                            ' point stays where the blank-line walk left it.
                            If Not trimmedText.StartsWith(returnKeyword) Then
                                Exit Do
                            End If
                            EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.StartOfLine)
                            lineText = EditHelper.GetLineText(Host, doc, point.Line - 1)
                            ' When a blank line sits above the return, the point moves to the end
                            ' of that blank line, so the captured body also leaves the blank
                            ' separator out.
                            If lineText.Trim() = "" Then
                                EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.EndOfPreviousLine)
                            End If
                            Exit Do
                        End If
                    Loop
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Move the start point below the call to the base constructor
    ''' </summary>
    Private Sub SkipBaseConstructorCall(ByVal doc As DocumentWrapper, ByRef point As EditPoint)
        If doc IsNot Nothing Then
            ' Lowercased to match the lowercased line below; only the first non-blank body line is
            ' checked, so a base call placed after other statements is not skipped.
            Dim baseCall As String = LanguageSyntax.GetBaseConstructorCall(doc.GetProjectKind()).ToLower()
            Do
                Dim lineText As String = EditHelper.GetLineText(Host, doc, point.Line)
                lineText = lineText.Trim()
                If lineText = "" Then
                    EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.NextLineStart)
                Else
                    If Not lineText.ToLower().StartsWith(baseCall) Then
                        Exit Do
                    End If
                    ' Moving past the base call keeps it outside the wrapped text, so it stays the
                    ' first statement of the constructor.
                    EditHelper.MoveCursor(Host, point, AddInSupport.EditAction.NextLineStart)
                    Exit Do
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Get the start and end points of the body of a method
    ''' </summary>
    Private Sub GetMethodBodyBounds(ByVal doc As DocumentWrapper, ByVal element As CodeModelItem, ByRef startPoint As EditPoint, ByRef endPoint As EditPoint)
        ' Both outputs are cleared first so callers can rely on a Nothing check when the element
        ' has no body points.
        startPoint = Nothing
        endPoint = Nothing
        If element IsNot Nothing Then
            startPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
            endPoint = element.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Body)
            If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                Dim role As AddInSupport.MemberRole = element.GetMemberKind()
                If doc.GetProjectKind() = ExecutionFlags.Option2 AndAlso role = AddInSupport.MemberRole.Constructor Then
                    SkipBaseConstructorCall(doc, startPoint)
                End If
                ' Skips one blank line at the top of the body, which is left outside the selection
                ' and not wrapped.
                If EditHelper.GetLineText(Host, doc, startPoint.Line).Trim() = "" Then
                    EditHelper.MoveCursor(Host, startPoint, AddInSupport.EditAction.NextLineStart)
                End If
                ' The end point is pulled back to the start of its line so the closing line is not
                ' part of the body text that gets replaced.
                EditHelper.MoveCursor(Host, endPoint, AddInSupport.EditAction.StartOfLine)
                SkipReturnStatement(role, doc, endPoint)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Insert the text, replacing the body of the method when the text contains its marker
    ''' </summary>
    Private Function InsertCode(ByVal doc As DocumentWrapper, ByVal element As CodeModelItem, ByVal point As EditPoint, ByVal text As String, ByVal placement As AddInSupport.InsertPlacement, ByVal undoName As String) As Boolean
        Dim result As Boolean = False
        Dim endPoint As EditPoint = Nothing, startPoint As EditPoint = Nothing
        If doc IsNot Nothing Then
            ' The presence of the method-body placeholder name anywhere in the expanded text
            ' switches from plain insertion to wrapping the existing body.
            If text.IndexOf(Host.Placeholders()(Definitions.ExpressionItemId.MethodBody).Name) >= 0 Then
                ' Wrapping needs a method element. ApplyToCode sets element only when its
                ' UsesCodeElementVariables check returns True, so otherwise a template with the marker
                ' ends at this message.
                If element Is Nothing OrElse element.GetKind() <> AddInSupport.DeclarationKind.Method Then
                    Host.ShowMessage(Host.GetString("MsgLineDoesNotBelongToMethod"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    GetMethodBodyBounds(doc, element, startPoint, endPoint)
                    ' If the body bounds cannot be found, the result stays False and no message is
                    ' shown.
                    If startPoint IsNot Nothing And endPoint IsNot Nothing Then
                        Dim bodyText As String = EditHelper.GetTextRange(Host, startPoint, endPoint)
                        ' The current body text is put in place of the placeholder without further
                        ' expansion, so any template syntax inside the body is kept literally.
                        text = Host.ReplacePlaceholder(text, Definitions.ExpressionItemId.MethodBody, bodyText, Definitions.ExpansionMode.None)
                        ' Selecting the body first makes the insertion below replace it instead of
                        ' adding text next to it.
                        EditHelper.SelectRange(Host, doc, startPoint.Line, startPoint.LineCharOffset, endPoint.Line, endPoint.LineCharOffset, Definitions.FieldState.Normal)
                        result = EditHelper.InsertCodeAtSelection(Host, doc, startPoint, text, placement, undoName)
                    End If
                End If
            Else
                result = EditHelper.InsertCodeAtSelection(Host, doc, point, text, placement, undoName)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Expand the template and insert it in the code of the method
    ''' </summary>
    Friend Function ApplyToCode(ByVal method As CodeMethod, ByVal template As TemplateBase, ByVal placement As AddInSupport.InsertPlacement) As Boolean
        Dim element As CodeModelItem = Nothing
        ' Kept outside the Try so the Finally block can always restore the previous cursor, even
        ' when expansion returns early or throws.
        Dim previousCursor As Cursor = Nothing
        Dim found As Boolean
        Dim result As Boolean = False
        Dim doc As DocumentWrapper
        Dim insertPoint As EditPoint = GetInsertPoint(method, template)
        If insertPoint IsNot Nothing Then
            doc = method.GetDocument()
            If doc IsNot Nothing AndAlso template IsNot Nothing Then
                Try
                    previousCursor = Cursor.Current
                    Cursor.Current = Cursors.WaitCursor
                    Dim item As ProjectItemWrapper = doc.GetProjectItem()
                    Dim text As String = template.Text()
                    ' The active code element is looked up only when the template refers to
                    ' element variables; otherwise element stays Nothing for both expansion and
                    ' insertion.
                    found = EditHelper.UsesCodeElementVariables(Host, text)
                    If found Then
                        element = method.FindActiveCodeElement()
                    End If
                    text = EditHelper.ExpandTemplate(Host, Definitions.TemplateSource.CodeTemplate, template.Name(), text, item, element)
                    ' An empty expansion is treated as a failure or a cancel; Exit Try still runs
                    ' the Finally block before returning False.
                    If text = "" Then
                        result = False
                        Exit Try
                    End If
                    ' Text that spans several lines cannot go inline, so it is moved to a new
                    ' line.
                    If placement = AddInSupport.InsertPlacement.Inline AndAlso Host.IsMultiLine(text) Then
                        placement = AddInSupport.InsertPlacement.NewLine
                    End If
                    ' The command caption, without its accelerator marks, names the undo step the
                    ' insertion creates.
                    Dim undoName As String = StringHelpers.RemoveAccelerators(Caption())
                    result = InsertCode(doc, element, insertPoint, text, placement, undoName)
                Finally
                    Cursor.Current = previousCursor
                End Try
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Get the method at the cursor of the active document
    ''' </summary>
    Friend Function GetCurrentMethod() As CodeMethod
        Dim result As CodeMethod = Nothing
        Dim point As EditPoint
        ' Shows its own message when there is no usable active document, so callers only see
        ' Nothing.
        Dim doc As DocumentWrapper = DocumentFactory.GetDocument(Host, Definitions.ElementSource.ActiveDocument, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If doc IsNot Nothing Then
            Dim selection As TextSelection = doc.GetTextSelection()
            If selection IsNot Nothing Then
                ' The method is looked up from the selection's active point, not from the start of
                ' the selection.
                point = EditHelper.GetActiveEditPoint(Host, selection)
                result = FindMethod(doc, point)
            End If
        End If
        Return result
    End Function

End Class
