' Implements the text command that inserts a header for the code element under the cursor, or a
' file header when the cursor is in no element. The base class drives the flow: FindMethod builds
' a CodeMethod for the cursor position, ApplyTemplate checks that the cursor sits inside a
' declaration, GetTemplate picks a configured template, and GetInsertPoint decides where the
' header text goes. GetTemplate, GetInsertPoint and the dialog captions each map the active
' element through GetHeaderKind, so filtering templates, labelling dialogs and placing the header
' all rely on that one mapping.
Imports System.Windows.Forms
Imports EnvDTE
Imports CalsaFen.AddInSupport

''' <summary>
''' Text command used to insert a code element header (Function, Property, etc.), based on the code element that the cursor
''' is currently located in.
''' </summary>
Friend Class InsertCodeElementHeaderCommand
    Inherits CodeTemplateBase

#Region "Constructor"

    ''' <summary>
    ''' Registers the command under its internal name; the flags enable it whenever an insertion
    ''' cursor exists, keep its key binding usable during block selection and add it to the popup
    ''' menu.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "InsertCodeElementHeader", 103, _
                   CommandFlags2.IsEnabledWithInsertionCursor Or _
                   CommandFlags2.AllowKeyBindingWhenBlockSelectionIsActive, _
                   CommandFlags2.AddToPopupMenu)
    End Sub

#End Region

#Region "Method overrides from base class"


    ''' <summary>
    ''' The caption comes from the host's localized string table rather than a literal.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host.GetString("TextCommandInsertCodeElementHeader")
        End Get
    End Property

    ''' <summary>
    ''' The search scope restricts the lookup to the cursor position itself, so
    ''' FindActiveCodeElement later resolves the element at the caret. Shared so other code can
    ''' build the same arguments this command uses.
    ''' </summary>
    Friend Shared Function CreateArgs(ByVal document As DocumentWrapper, ByVal point As EditPoint) As CodeMethod
        Return New CodeMethod(document, point, SearchScope.SearchOnlyAtCurrentCursorPosition)
    End Function

    Protected Overrides Function FindMethod(ByVal document As DocumentWrapper, ByVal point As EditPoint) As CodeMethod
        Return CreateArgs(document, point)
    End Function

    ''' <summary>
    ''' Decides whether the command may proceed; whenever the result is False, a warning naming the
    ''' cursor position is shown before returning.
    ''' </summary>
    Protected Overrides Function ApplyTemplate(ByVal args As CodeMethod, Optional ByVal options As TemplateBase = Nothing) As Boolean
        Dim ok As Boolean = False
        ' A failed language check leaves ok False, so the cursor warning below is shown in that
        ' case too.
        If Me.ValidateLanguage(args.GetDocument(), args.GetLanguage(), options) Then
            Dim elementKind As DeclarationKind
            Dim activeCe As CodeModelItem = args.FindActiveCodeElement()
            ' Outside any code element only the first line of the file is accepted, which is where
            ' a file header belongs.
            If activeCe Is Nothing Then
                If args.GetOriginalEditPoint().Line = 1 Then
                    ok = True
                End If
            Else
                elementKind = activeCe.GetKind()
                Select Case elementKind
                    ' For these container and member kinds the cursor must fall between the start
                    ' of the declaration and the end of the whole element, body included; any
                    ' other kind is accepted without a range check.
                    Case DeclarationKind.Class, DeclarationKind.Structure, DeclarationKind.Module, _
                        DeclarationKind.Interface, DeclarationKind.Enum, DeclarationKind.Event, _
                        DeclarationKind.Property, DeclarationKind.Method
                        Dim endCodeElement, cursorPoint As EditPoint
                        Dim headerStartPoint As EditPoint = GetElementStart(activeCe)
                        endCodeElement = GetElementEnd(activeCe)
                        ' If the code model cannot supply either boundary, the range check is
                        ' skipped and the command is allowed.
                        If headerStartPoint Is Nothing OrElse endCodeElement Is Nothing Then
                            ok = True
                        Else
                            cursorPoint = args.GetOriginalEditPoint()
                            ' Both tests use a strict greater-than, so a cursor exactly on the
                            ' declaration start or exactly on the element end is still accepted.
                            If EditHelper.ComparePoints(headerStartPoint, cursorPoint) > 0 Then
                                ok = False
                            ElseIf EditHelper.ComparePoints(cursorPoint, endCodeElement) > 0 Then
                                ok = False
                            Else
                                ok = True
                            End If
                        End If
                    Case Else
                        ok = True
                End Select

            End If
        End If
        If Not ok Then
            Dim cp As String
            ' The position is formatted as (line, column) for the localized message, with a
            ' placeholder when the cursor point is missing.
            If args.GetOriginalEditPoint() Is Nothing Then
                cp = "<null>"
            Else
                cp = "(" & args.GetOriginalEditPoint().Line.ToString() & ", " & args.GetOriginalEditPoint().LineCharOffset.ToString() & ")"
            End If
            Me.Host.ShowMessage(Me.Host.GetString("MsgCursorPositionDoesNotBelongToCodeElementDeclaration", cp), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Return the end point of this code element
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function GetElementEnd(ByVal activeCodeElement As CodeModelItem) As EditPoint
        ' Uses the Whole part so the end covers the entire element including its body; together
        ' with GetElementStart this forms the range ApplyTemplate tests the cursor against.
        Return activeCodeElement.GetEditPoint(Definitions.BoundaryKind.EndPoint, ElementPart.Whole)
    End Function

    ''' <summary>
    ''' Return the start point of the declaration of this code element
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function GetElementStart(ByVal activeCodeElement As CodeModelItem) As EditPoint
        ' Measured from the Declaration part and paired with GetElementEnd in ApplyTemplate's
        ' range check.
        Return activeCodeElement.GetEditPoint(Definitions.BoundaryKind.StartPoint, ElementPart.Declaration)
    End Function

    ''' <summary>
    ''' Returns Nothing when the user cancels the options dialog while no templates are available,
    ''' or when the selection dialog yields no choice.
    ''' </summary>
    Protected Overrides Function GetTemplate(ByVal args As CodeMethod) As TemplateBase
        Dim items As List(Of TemplateInfo)
        ' Retries until at least one template matches. Each empty result shows an explanation and
        ' opens the options pages so the user can add templates. Only Cancel ends the loop with an
        ' empty list; any other dialog result fetches the list again.
        Do
            items = Me.RetrieveTrackedCodeElements(args)
            If (items.Count <= 0) Then
                Me.DisplayZeroCodeElementMessage(args)
                If Me.Host.ShowOptions(Me.Host, GetType(ConfigReader), Nothing, ReportMode.Default, Nothing, Nothing) = DialogResult.Cancel Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        Dim result As TemplateInfo = Nothing
        ' Count 0 can only be reached here after the user cancelled the options dialog.
        Select Case items.Count
            Case 0
                ' nothing
            Case 1
                ' No need to display the selection form if only 1 item can be chosen
                result = items(0)
            Case Else
                ' More than one choice, select the item using a selection form
                result = Me.SelectCodeElement(items, args)
                ' Processes pending window messages after the selection dialog closes, before
                ' control returns to the caller.
                FilterHelper.PumpMessages()
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Return the edit point where the standard template should be inserted, based on the text command settings and data
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Function GetInsertPoint(ByVal args As CodeMethod, ByVal options As TemplateBase) As EditPoint
        ' Nothing is returned for header kinds that take no header, such as imports, attribute
        ' blocks or property and event accessors.
        Dim result As EditPoint = Nothing
        Select Case Me.GetKindOf(args)
            Case HeaderKinds.None
                ' Do nothing
            Case HeaderKinds.File
                ' A file header goes at the start of the text document regardless of the cursor;
                ' GetHeaderKind also returns File for a cursor in no element, in a namespace, or
                ' in any unmapped kind.
                result = EditHelper.CreateStartEditPoint(Me.Host, args.GetDocument().GetTextDocument())
            Case Else
                Dim activeCodeElement As CodeModelItem = args.FindActiveCodeElement()
                If activeCodeElement IsNot Nothing Then
                    Dim codeElementSettings As ConfigReader = Me.Host.OptionsManager.GetPage(Of ConfigReader)()
                    ' With HeaderBelowDeclaration set, a multi-line element gets its header at the
                    ' start of its body, below the declaration; a single-line element, or any
                    ' element when the setting is off, gets it at its declaration start.
                    Dim declarationFinal As Boolean = codeElementSettings.HeaderBelowDeclaration
                    Dim headerEndPoint As TextPoint
                    If declarationFinal AndAlso activeCodeElement.IsMultiLineRange(Definitions.ErrorPolicy.Silent) Then
                        headerEndPoint = activeCodeElement.GetEditPoint(Definitions.BoundaryKind.StartPoint, ElementPart.Body)
                    Else
                        headerEndPoint = activeCodeElement.GetEditPoint(Definitions.BoundaryKind.StartPoint, ElementPart.Declaration)
                    End If
                    If headerEndPoint IsNot Nothing Then
                        result = EditHelper.CreateEditPoint(Me.Host, headerEndPoint)
                        ' The insert point is moved to the first non-blank character of its line,
                        ' so the header starts at the element's indentation.
                        EditHelper.MoveCursor(Me.Host, result, EditAction.FirstNonBlank)
                    End If
                End If
        End Select
        Return result
    End Function

    ' Return the display name of a header kind
    Friend Shared Function GetKindName(ByVal host As AddInHost, ByVal kind As HeaderKinds) As String
        ' Maps each header kind to localized display text used in dialog titles and messages;
        ' HeaderKinds.None and any unlisted kind return an empty string. Properties and indexers
        ' append an English access suffix, so ReadOnlyIndexer yields the indexer text followed by
        ' " (Read-Only)".
        Dim result As String = ""
        Select Case kind
            Case HeaderKinds.File
                result = host.GetString("TextFile")
            Case HeaderKinds.ClassType
                result = CodeModelItem.GetKindText(host, DeclarationKind.Class, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.StructureType
                result = CodeModelItem.GetKindText(host, DeclarationKind.Structure, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.InterfaceType
                result = CodeModelItem.GetKindText(host, DeclarationKind.Interface, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.EventMember
                result = CodeModelItem.GetKindText(host, DeclarationKind.Event, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.EnumType
                result = CodeModelItem.GetKindText(host, DeclarationKind.Enum, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.SubDelegate
                result = CodeModelItem.GetDelegateTextKind(host, DelegateTextKind.SubDelegate)
            Case HeaderKinds.FunctionDelegate
                result = CodeModelItem.GetDelegateTextKind(host, DelegateTextKind.FunctionDelegate)
            Case HeaderKinds.ModuleType
                result = CodeModelItem.GetKindText(host, DeclarationKind.Module, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.ExternalDeclaration
                result = CodeModelItem.GetKindText(host, DeclarationKind.ExternalDeclaration, ExecutionFlags.None, MemberRole.None)
            Case HeaderKinds.Constant
                result = host.GetString("TextCodeElementKindConstant")
            Case HeaderKinds.Field
                result = host.GetString("TextCodeElementKindField")
            Case HeaderKinds.ReadWriteProperty
                result = CodeModelItem.GetKindText(host, DeclarationKind.Property, ExecutionFlags.None, MemberRole.None) & " (Read-Write)"
            Case HeaderKinds.ReadOnlyProperty
                result = CodeModelItem.GetKindText(host, DeclarationKind.Property, ExecutionFlags.None, MemberRole.None) & " (Read-Only)"
            Case HeaderKinds.WriteOnlyProperty
                result = CodeModelItem.GetKindText(host, DeclarationKind.Property, ExecutionFlags.None, MemberRole.None) & " (Write-Only)"
            Case HeaderKinds.ReadWriteIndexer
                result = host.GetString("TextCodeElementKindIndexer") & " (Read-Write)"
            Case HeaderKinds.ReadOnlyIndexer
                result = host.GetString("TextCodeElementKindIndexer") & " (Read-Only)"
            Case HeaderKinds.WriteOnlyIndexer
                result = host.GetString("TextCodeElementKindIndexer") & " (Write-Only)"
            Case HeaderKinds.Subroutine
                result = CodeModelItem.GetMemberKindText(host, MemberRole.Sub, ExecutionFlags.None)
            Case HeaderKinds.FunctionProcedure
                result = CodeModelItem.GetMemberKindText(host, MemberRole.Function, ExecutionFlags.None)
        End Select
        Return result
    End Function

    ' Return the header kind of the active code element
    Friend Shared Function GetHeaderKind(ByVal activeCodeElement As CodeModelItem) As HeaderKinds
        Dim elementKind As DeclarationKind
        ' The default is File, so a Nothing element and any declaration kind not listed below both
        ' map to a file header.
        Dim result As HeaderKinds = HeaderKinds.File
        If activeCodeElement IsNot Nothing Then
            elementKind = activeCodeElement.GetKind()
            Dim memberKind As MemberRole
            Select Case elementKind

                ' Imports, Inherits, Implements and attribute blocks get no header of their own.
                Case DeclarationKind.ImportStatement, DeclarationKind.InheritsStatement, _
                    DeclarationKind.ImplementsStatement, DeclarationKind.AttributeBlock
                    result = HeaderKinds.None

                Case DeclarationKind.Namespace
                    result = HeaderKinds.File

                Case DeclarationKind.Class
                    result = HeaderKinds.ClassType

                Case DeclarationKind.Structure
                    result = HeaderKinds.StructureType

                Case DeclarationKind.Event
                    result = HeaderKinds.EventMember

                Case DeclarationKind.Interface
                    result = HeaderKinds.InterfaceType

                Case DeclarationKind.Enum
                    result = HeaderKinds.EnumType

                Case DeclarationKind.Module
                    result = HeaderKinds.ModuleType

                Case DeclarationKind.ExternalDeclaration
                    result = HeaderKinds.ExternalDeclaration

                ' A delegate counts as a Sub delegate only when its member kind is Sub; every
                ' other member kind is treated as a Function delegate.
                Case DeclarationKind.Delegate
                    memberKind = activeCodeElement.GetMemberKind()
                    If memberKind = MemberRole.Sub Then
                        result = HeaderKinds.SubDelegate
                    Else
                        result = HeaderKinds.FunctionDelegate
                    End If

                Case DeclarationKind.Constant, DeclarationKind.ModuleConstant, DeclarationKind.StructConstant
                    result = HeaderKinds.Constant

                Case DeclarationKind.Field, DeclarationKind.ModuleField, DeclarationKind.StructField
                    result = HeaderKinds.Field

                Case DeclarationKind.Property
                    ' Write-only is tested before read-write, and anything that passes neither
                    ' test is classed as read-only; the same order applies to indexers and
                    ' ordinary properties.
                    If activeCodeElement.IsIndexer() Then
                        If activeCodeElement.IsWriteOnlyProperty() Then
                            result = HeaderKinds.WriteOnlyIndexer
                        ElseIf activeCodeElement.IsReadWriteProperty() Then
                            result = HeaderKinds.ReadWriteIndexer
                        Else
                            result = HeaderKinds.ReadOnlyIndexer
                        End If
                    Else
                        If activeCodeElement.IsWriteOnlyProperty() Then
                            result = HeaderKinds.WriteOnlyProperty
                        ElseIf activeCodeElement.IsReadWriteProperty() Then
                            result = HeaderKinds.ReadWriteProperty
                        Else
                            result = HeaderKinds.ReadOnlyProperty
                        End If
                    End If

                Case DeclarationKind.Method
                    memberKind = activeCodeElement.GetMemberKind()
                    Select Case memberKind
                        ' Event and property accessors belong to a larger element and get no
                        ' header; constructors, shared constructors, destructors and declared subs
                        ' count as subroutines, and every remaining method kind becomes a function
                        ' procedure.
                        Case MemberRole.EventAdd, MemberRole.EventRemove, MemberRole.EventRaise
                            result = HeaderKinds.None
                        Case MemberRole.PropertyGet, MemberRole.PropertySet, MemberRole.PropertyLet
                            result = HeaderKinds.None
                        Case MemberRole.Sub, MemberRole.Constructor, MemberRole.SharedConstructor, MemberRole.Destructor, MemberRole.DeclareSub
                            result = HeaderKinds.Subroutine
                        Case Else
                            result = HeaderKinds.FunctionProcedure
                    End Select

                Case Else
                    ' Do nothing

            End Select
        End If
        Return result
    End Function


    Friend Function GetKindOf(ByVal args As CodeMethod) As HeaderKinds
        ' A Nothing argument yields None, while an argument whose cursor is in no element yields
        ' File through GetHeaderKind.
        Dim result As HeaderKinds = HeaderKinds.None
        If args IsNot Nothing Then
            Dim activeCodeElement As CodeModelItem = args.FindActiveCodeElement()
            result = GetHeaderKind(activeCodeElement)
        End If
        Return result
    End Function

    ' Retrieve all the possible code element type for the selection dialog
    Private Function RetrieveTrackedCodeElements(ByVal args As CodeMethod) As List(Of TemplateInfo)
        ' Templates come from the ConfigReader options page, filtered by the header kind at the
        ' cursor and the document's language, so the same element kind may yield different lists
        ' in documents of different languages.
        Dim result As List(Of TemplateInfo)
        Dim containingCodeElement As HeaderKinds = HeaderKinds.None
        containingCodeElement = Me.GetKindOf(args)
        Dim elementsFilter As ConfigReader = Me.Host.OptionsManager.GetPage(Of ConfigReader)()
        result = elementsFilter.RetrieveTemplates(containingCodeElement, args.GetLanguage())
        Return result
    End Function

    ' Display the code element selection dialog and wait for the user to select a code element
    Private Function SelectCodeElement(ByVal tracedCodeElements As List(Of TemplateInfo), ByVal args As CodeMethod) As TemplateInfo
        ' The title gets the context appended only when GetNameOfContainingCodeElement returns
        ' text; for a class whose full name is Shapes.Circle it becomes the selection title, ": ",
        ' the localized class kind text and " (Shapes.Circle)".
        Dim result As TemplateInfo = Nothing
        Dim title As String = Me.Host.GetString("TextCodeElementHeaderSelection")
        Dim elt As String = Me.GetNameOfContainingCodeElement(args)
        If elt <> "" Then
            title &= ": " & elt
        End If
        ' The Using block disposes the dialog once Show returns; result starts as Nothing and is
        ' returned as Show leaves it.
        Using selectForm As New SelectionDialog
            selectForm.Show(Of TemplateInfo)(Me.Host, GetType(ConfigReader), tracedCodeElements, _
                title, 30, 18, "Insert_Code_Element_Header", result)
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Return the kind name of the containing code element, followed by its full name if the text belongs to a code element
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetNameOfContainingCodeElement(ByVal args As CodeMethod) As String
        ' With no active element the kind is File and only the file text is returned; for an
        ' element whose kind maps to None the kind text is empty, so the result starts with " ("
        ' followed by the full name.
        Dim kind As HeaderKinds = Me.GetKindOf(args)
        Dim result As String = GetKindName(Me.Host, kind)
        Dim activeCodeElement As CodeModelItem = args.FindActiveCodeElement()
        If activeCodeElement IsNot Nothing Then
            result &= " (" & activeCodeElement.FullName() & ")"
        End If
        Return result
    End Function

    ' Display a message explaining the user why no code element header can be inserted
    Private Sub DisplayZeroCodeElementMessage(ByVal args As CodeMethod)
        ' The message is built in this order: the no-headers notice naming the language's long
        ' display name, then the context from GetNameOfContainingCodeElement, then a note that the
        ' options window opens next, each separated by a blank line; GetTemplate opens that window
        ' right after this returns.
        Dim settingsName As String = LanguageNameMap.GetDisplayName(Me.Host, args.GetLanguage(), DisplayScope.Long)

        Dim strMessage As String = Me.Host.GetString("MsgNoCodeElementHeadersAvailable", settingsName)
        Dim cet As String = Me.GetNameOfContainingCodeElement(args)
        strMessage &= vbCrLf & vbCrLf & Me.Host.GetString("MsgContext", cet)
        strMessage &= vbCrLf & vbCrLf & Me.Host.GetString("MsgOptionsWindowWillBeOpenedNow")
        Me.Host.ShowMessage(strMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub


#End Region


End Class
