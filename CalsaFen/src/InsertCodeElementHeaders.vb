' Inserts documentation headers on code elements, delegating each insertion to
' InsertCodeElementHeaderCommand. ConfigureOperation registers the command, CreateCommand supplies
' an InsertHeadersOptions holding the selected header kinds, and ExecuteCommand caches the
' keep-open setting that InsertCodeElemHeader later reads. ExecuteOnRange opens an undo context,
' may add a header at the statement start, then walks the element's children through
' InsertOnMember and InsertCodeElemHeader. These recurse depth-first into members and stop at the
' first failed insertion; elements that already carry header lines are skipped.
Imports EnvDTE
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Friend Class InsertHeadersCommand
    Inherits CodeOperationBase

    ''' <summary>
    ''' Copied from the options page in ExecuteCommand; InsertCodeElemHeader uses it to choose how
    ''' existing header lines are read. It is False until ExecuteCommand sets it.
    ''' </summary>
    Private _modifiedDocumentShouldBeLeftOpen As Boolean = False

    Protected Overrides Sub ConfigureOperation(ByVal command As OperationSettings)
        command.Scope = ExecutionFlags.Option2 Or ExecutionFlags.Option4
        command.Kinds = ScopeFlags.Scope4
        command.Pattern = "InsertCodeElementHeaders"
        command.Index = 115
        command.MatchMode = SearchOptions.Option1
        command.Includes = AddInSupport.CommandFlags2.Flag2 Or AddInSupport.CommandFlags2.Flag4
        command.Excludes = AddInSupport.CommandFlags2.Flag29
        command.Mode = Definitions.AvailabilityKind.CodeWindow

        ' The displayed command text comes from the host's localized strings.
        command.Replacement = Me.Host.GetString("TextCommandInsertCodeElementHeaders")
    End Sub

    Protected Overrides Function CreateCommand(ByVal context As ContextualOperation) As CodeCommand
        ' Each call returns a fresh options object, starting from the default header kinds set in
        ' InsertHeadersOptions.
        Return New InsertHeadersOptions(Me)
    End Function

    Protected Overrides Sub ExecuteCommand(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal reason As Definitions.ActivationReason, ByRef handled As Boolean)
        ' Get the "Keep modified document open" option
        Dim oOptions As ConfigReader = Me.Host.OptionsManager.GetPage(Of ConfigReader)()
        _modifiedDocumentShouldBeLeftOpen = oOptions.KeepModifiedDocumentOpen
    End Sub

    ''' <summary>
    ''' Insert a documentation header on each selected element
    ''' </summary>
    ''' <param name="context">The operation context</param>
    ''' <param name="command">The command that holds the options</param>
    ''' <param name="codeElement">The current code element</param>
    ''' <param name="ePFirstNonWhiteSpaceCharOfStatement">The beginning of the statement, where the header is added</param>
    ''' <param name="ePStartOfBody">The start of the body of the code</param>
    ''' <param name="designerHost">The designer host</param>
    ''' <remarks>The code is added only if it doesn't already exists.</remarks>
    Protected Overrides Sub ExecuteOnRange(ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal codeElement As ProjectItemWrapper, ByVal ePFirstNonWhiteSpaceCharOfStatement As EditPoint, ByVal ePStartOfBody As EditPoint, ByVal designerHost As IDesignerHost, ByRef handled As Boolean)
        Dim fileCodeModelWasOpen As Boolean

        Try
            codeElement.Prepare(ScopeFlags.Scope1)

            Dim codeElements As List(Of CodeModelItem)
            Dim currentHeaderLines As List(Of String)
            Dim options As InsertHeadersOptions
            Dim fileCodeModel As DocumentWrapper
            Dim commandCaption As String

            fileCodeModel = codeElement.Document
            options = DirectCast(command, InsertHeadersOptions)
            ' Accelerator markers are stripped so the caption passed to the undo context is plain
            ' text.
            commandCaption = StringHelpers.RemoveAccelerators(Me.GetToolName())

            ' The flag records whether the undo context was already open and is passed back to
            ' CloseUndoContext at the end.
            EditHelper.OpenUndoContextIfNeeded(Me.Host, commandCaption, fileCodeModelWasOpen)

            ' Get current doc. header
            If (options.HeaderKinds And AddInSupport.HeaderKinds.Kind1) <> 0 Then
                ' Reads any header block already above the statement; the insert below runs only
                ' when this yields Nothing or no lines, so a second run does not add a duplicate.
                currentHeaderLines = EditHelper.CollectBlockLines(Me.Host, ePFirstNonWhiteSpaceCharOfStatement, codeElement.Language, Definitions.ElementQuery.Standard, Definitions.ClearMode.Standard, 1)

                ' Now add the documentation if it doesn't already exist
                If currentHeaderLines Is Nothing OrElse currentHeaderLines.Count = 0 Then
                    ' handled becomes True when the insert fails, which skips the member walk
                    ' below.
                    handled = Not InsertHeader(fileCodeModel, ePFirstNonWhiteSpaceCharOfStatement)
                End If
            End If

            If Not handled Then
                ' Add the documentation below children
                codeElements = codeElement.CodeElements
                If codeElements IsNot Nothing Then
                    ' The same inversion applies: a failure anywhere in the recursive walk marks
                    ' the range handled.
                    handled = Not InsertOnMember(fileCodeModel, codeElements, options.HeaderKinds)
                End If
            End If

            EditHelper.CloseUndoContext(Me.Host, fileCodeModelWasOpen)

        Catch myEx As Exception
            ' Any exception marks the range handled and is shown through the host instead of
            ' propagating.
            handled = True
            Me.Host.ShowException(myEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: each element's header is tried before its members, for example a class and then
    ''' its methods. An element whose kind is not selected still returns True, so its members are
    ''' still visited. The function returns True for Nothing or an empty list, and False as soon as
    ''' any insertion fails, which ends the loop at every level.
    ''' </summary>
    Private Function InsertOnMember(ByVal cm As DocumentWrapper, ByVal codeElements As List(Of CodeModelItem), ByVal kinds As AddInSupport.HeaderKinds) As Boolean
        Dim result As Boolean = True

        If (codeElements IsNot Nothing) Then
            For Each codeElement As CodeModelItem In codeElements
                result = InsertCodeElemHeader(cm, codeElement, kinds)
                If result Then
                    Dim members As List(Of CodeModelItem) = codeElement.GetChildren(AddInSupport.SearchScope.Standard, Definitions.ChildQuery.Members)
                    result = InsertOnMember(cm, members, kinds)
                End If
                If Not result Then
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True when there is nothing to do (Nothing, an unselected kind or an existing
    ''' header), so only a failed insert stops the walk.
    ''' </summary>
    Private Function InsertCodeElemHeader(ByVal cm As DocumentWrapper, ByVal codeElement As CodeModelItem, ByVal kinds As AddInSupport.HeaderKinds) As Boolean
        Dim result As Boolean = True

        If codeElement IsNot Nothing Then
            Dim elementKind As AddInSupport.HeaderKinds = InsertCodeElementHeaderCommand.GetHeaderKind(codeElement)

            ' The element is processed only when its kind shares a bit with the selected
            ' kinds. A namespace (kind File) is treated like the file, whose header
            ' ExecuteOnRange has already put at the file's top.
            If elementKind <> AddInSupport.HeaderKinds.None AndAlso elementKind <> AddInSupport.HeaderKinds.File AndAlso (kinds And elementKind) <> 0 Then
                Dim currentHeaderLines As List(Of String)
                ' With keep-open set and an element spanning several lines, existing header lines
                ' are read with the Extended clear mode and a count of 1; otherwise the b mode is
                ' used.
                If _modifiedDocumentShouldBeLeftOpen AndAlso codeElement.IsMultiLineRange(Definitions.ErrorPolicy.Normal) Then
                    currentHeaderLines = codeElement.GetTextLines(Definitions.ElementQuery.Standard, Definitions.ClearMode.Extended, 1)
                Else
                    currentHeaderLines = codeElement.GetTextLines(Definitions.ElementQuery.Standard, Definitions.ClearMode.b)
                End If

                If currentHeaderLines Is Nothing OrElse currentHeaderLines.Count = 0 Then
                    ' The header goes at the element start that InsertCodeElementHeaderCommand
                    ' reports, not at the statement start used for the top-level header.
                    Dim startLine As EditPoint = InsertCodeElementHeaderCommand.GetElementStart(codeElement)
                    result = InsertHeader(cm, startLine)
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns whatever InsertTemplate returns; callers treat False as a failed insertion.
    ''' </summary>
    Private Function InsertHeader(ByVal cm As DocumentWrapper, ByVal startLine As EditPoint) As Boolean
        Dim header As CodeMethod = InsertCodeElementHeaderCommand.CreateArgs(cm, startLine)

        Return Me.Host.GetCommand(Of InsertCodeElementHeaderCommand)().InsertTemplate(header)
    End Function

End Class

Friend Class InsertHeadersOptions
    Inherits CodeCommand

    ''' <summary>
    ''' Defaults to Kind2 through Kind20. Kind1, which ExecuteOnRange tests before adding the
    ''' statement-level header, is left out, so that header is added only if the page turns it on.
    ''' </summary>
    Private _documentationOptions As AddInSupport.HeaderKinds = AddInSupport.HeaderKinds.Kind2 Or AddInSupport.HeaderKinds.Kind3 Or AddInSupport.HeaderKinds.Kind4 Or AddInSupport.HeaderKinds.Kind5 Or AddInSupport.HeaderKinds.Kind6 Or AddInSupport.HeaderKinds.Kind7 Or AddInSupport.HeaderKinds.Kind8 Or AddInSupport.HeaderKinds.Kind9 Or AddInSupport.HeaderKinds.Kind10 Or AddInSupport.HeaderKinds.Kind11 Or AddInSupport.HeaderKinds.Kind12 Or AddInSupport.HeaderKinds.Kind13 Or AddInSupport.HeaderKinds.Kind14 Or AddInSupport.HeaderKinds.Kind15 Or AddInSupport.HeaderKinds.Kind16 Or AddInSupport.HeaderKinds.Kind17 Or AddInSupport.HeaderKinds.Kind18 Or AddInSupport.HeaderKinds.Kind19 Or AddInSupport.HeaderKinds.Kind20

    Friend Sub New(ByVal command As InsertHeadersCommand)
        MyBase.New(command, ResultCode.Succeeded, OptionFlags.Option8, DisplayMode.Default)
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' The page fills itself from this object in its Connect handler and writes the checked
        ' kinds back in Apply.
        Return New InsertHeadersPage()
    End Function

    Protected Overrides ReadOnly Property Title() As String
        Get
            Return Me.Host.GetString("TextCodeElementsToInsertHeader")
        End Get
    End Property

    Friend Property HeaderKinds() As AddInSupport.HeaderKinds
        Get
            Return _documentationOptions
        End Get
        Set(ByVal value As AddInSupport.HeaderKinds)
            _documentationOptions = value
        End Set
    End Property
End Class
