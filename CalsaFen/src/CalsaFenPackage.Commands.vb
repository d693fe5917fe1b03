' Implements three editor commands on CommandBase: one reorders the declarations of the active
' code document, one sorts the selected lines, and one swaps the two sides of assignments in the
' selected lines. The declaration sort first rejects duplicate imports and preprocessor If
' directives outside methods, then deletes region marker lines. It builds a SortItem tree whose
' nodes hold the document's text, sorts each level with SortItemComparer, regroups items into
' regions named by the options' rules, and replaces the whole document with the text written back
' from the tree, all inside one undo context. The two line commands hand a callback to
' SelectedLinesHelper.ProcessSelectedLines that rewrites the list of lines it receives in place
' and sets the undo text.
Imports System.Windows.Forms
Imports EnvDTE


''' <summary>
''' Command that rewrites the active code document with its declarations reordered. Every helper
''' below is Shared and takes the host explicitly, and BuildTree, SortNodes and
''' FindIfDirectiveOutsideMethod are Friend, so they can be called without an instance of this
''' command.
''' </summary>
Friend Class SortCodeElementsCommand : Inherits CommandBase
    Friend Sub New(ByVal host As AddInHost)
        ' Passes None where the two selection-based commands below pass RequiresSelection, because
        ' this command works on the whole active document rather than on a selection.
        MyBase.New(host, "SortCodeElements", 133, AddInSupport.CommandFlags2.CodeWindowMenu Or AddInSupport.CommandFlags2.CodeWindowToolbar Or AddInSupport.CommandFlags2.KeyboardShortcut, AddInSupport.CommandFlags2.None, SearchOptions.Option1, AddInSupport.CommandCategory.Editing)
    End Sub

    ''' <summary>
    ''' The display text uses the same resource key that SortDocument uses as the title of its undo
    ''' context.
    ''' </summary>
    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host().GetString("TextCommandSortCodeElements")
        End Get
    End Property

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, returning False: a code document
    ''' must be active, no preprocessor If may sit outside a method, and EditHelper.TryInsertSpace
    ''' must succeed. Only then are the sort options for the document's project kind read and
    ''' SortDocument called, so these early failures happen before any undo context is opened.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim Success As Boolean = False

        ' Get the selected code definition
        Dim codeDef As DocumentWrapper = DocumentFactory.GetDocument(Me.Host(), Definitions.ElementSource.ActiveCodeDocument, ExecutionFlags.Option2 Or ExecutionFlags.Option4, Definitions.ErrorPolicy.ShowMessage)

        If codeDef Is Nothing Then
            Return Success
        End If

        ' Perform some additional validations
        If FindIfDirectiveOutsideMethod(Me.Host(), codeDef, Definitions.ErrorPolicy.ShowMessage) Then
            ' FindIfDirectiveOutsideMethod returns True when it finds such a directive; it has
            ' already selected the directive and shown the message, so the command just ends with
            ' False.
            Exit Function
        End If

        Success = EditHelper.TryInsertSpace(Me.Host(), codeDef)
        If Not Success Then
            Exit Function
        End If

        ' Get codeElement settings
        Dim cesi As SortCodeElementsAdminOptionsPage = Me.Host().OptionsManager.GetPage(Of SortCodeElementsAdminOptionsPage)()
        ' The admin page keeps one options set per project kind; the set chosen here drives both
        ' the comparer's ordering and, through comparer.Options, the region rules applied in
        ' SortNodes.
        Dim ces As SortOptionsBase = cesi.GetPage(codeDef.GetProjectKind())

        Dim ccCompare As New SortItemComparer(ces)
        Success = SortDocument(codeDef, ccCompare)

        Return Success
    End Function

    ''' <summary>
    ''' Only import statements are checked. The first repeated FullName among them shows an error
    ''' naming it and makes the result False, which stops SortDocument before any region lines are
    ''' deleted. Other kinds may repeat freely, and a Nothing list counts as having no duplicates.
    ''' Example: imports A, B, A fail at the second A.
    ''' </summary>
    Private Function CheckDuplicatedElements(ByVal elements As List(Of CodeModelItem)) As Boolean

        Dim Success As Boolean = True
        Dim names As New List(Of String)

        If elements IsNot Nothing Then
            For Each ce As CodeModelItem In elements
                If ce.GetKind() = AddInSupport.DeclarationKind.ImportStatement Then
                    If names.Contains(ce.FullName()) Then
                        Success = False
                        Me.Host().ShowMessage(Me.Host().GetString("MsgDuplicatedCodeElement", ce.FullName()), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit For
                    Else
                        names.Add(ce.FullName())
                    End If
                End If
            Next
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Performs every edit inside one undo context: duplicate check, removal of region marker
    ''' lines, tree build, sorting, deletion of the whole text and insertion of the rebuilt text.
    ''' Any step that fails or throws leaves Success False, and the Finally block then runs
    ''' Edit.Undo so the edits grouped in that context are undone. Returns True only when every step
    ''' succeeded.
    ''' </summary>
    Private Function SortDocument(ByVal codeDef As DocumentWrapper, ByVal comparer As SortItemComparer) As Boolean
        Dim Success As Boolean = False
        Dim previous As Boolean

        Try
            EditHelper.OpenUndoContextIfNeeded(Me.Host(), Me.Host().GetString("TextCommandSortCodeElements"), previous)
            ' Get info from codeDef
            Dim modInfo As ProjectItemWrapper = codeDef.GetProjectItem()
            If modInfo IsNot Nothing Then
                Dim members As List(Of CodeModelItem) = modInfo.CodeElements()
                Success = CheckDuplicatedElements(members)
                ' Region marker lines go first because the tree is built with RegionMode.Ignore
                ' and carries no region nodes; any regions in the output are the ones SortNodes
                ' creates from the option rules. RemoveRegions signals failure by throwing, which
                ' the Catch turns into False.
                If Success Then
                    ' Remove the region lines
                    Success = RemoveRegions(Me.Host(), codeDef, members)
                End If

                ' Full mode stores every line of the document in the tree's leading and trailing
                ' texts and throws if two sibling items are not on adjacent lines, so the text
                ' written back from the tree can replace the document.
                If Success Then
                    ' Build code element items tree
                    Dim toplevel As SortItem = BuildTree(Me.Host(), codeDef, AddInSupport.TreeBuildMode.Full, AddInSupport.RegionMode.Ignore)

                    ' Sort code element items
                    SortNodes(toplevel, comparer)

                    ' The file size serves only to preallocate the builder. A size beyond the
                    ' Integer range makes CInt throw an OverflowException, which the Catch reports
                    ' and the Finally undoes.
                    Dim capacity As Integer = CInt(FileHelper.GetFileSize(Me.Host(), modInfo.GetPath(Definitions.NameKind.FullPath)))
                    Dim newCode As New System.Text.StringBuilder(capacity)

                    ' Delete old code
                    Success = EditHelper.TryDeleteTo(Me.Host(), codeDef.GetStartEditPoint(), codeDef.GetEndEditPoint())
                    ' The delete covers everything between the document's start and end edit
                    ' points; the rebuilt text is inserted at the start point only when that
                    ' delete succeeded.
                    If Success Then
                        ' Build new code
                        WriteItem(toplevel, newCode, codeDef.GetProjectKind())

                        ' Write new code to module
                        EditHelper.TryInsertText(Me.Host(), codeDef.GetStartEditPoint(), newCode.ToString())
                    End If
                End If
            End If
        Catch ex As Exception
            Success = False
            Me.Host().ShowException(ex, "")
        Finally
            EditHelper.CloseUndoContext(Me.Host(), previous)
            ' Edit.Undo runs only after a failure and only when the command is currently
            ' available; with Success True the sorted text stays.
            If (Not Success) AndAlso CommandBarHelper.IsCommandAvailableByName(Me.Host(), "Edit.Undo") Then
                CommandBarHelper.ExecuteCommandByName(Me.Host(), "Edit.Undo", Definitions.ErrorPolicy.ShowMessage)
            End If
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Empty text adds nothing, not even a line break, so an item with no leading or trailing text
    ''' leaves no empty line behind.
    ''' </summary>
    Private Shared Sub AppendTextLine(ByVal text As String, ByVal builder As System.Text.StringBuilder)
        If text <> "" Then
            builder.Append(text)
            builder.Append(vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether WriteChildren puts an empty line between two siblings. Nothing is added
    ''' while the builder is still empty, and an item not backed by a CodeModelItem, such as a
    ''' region node, always gets one. Imports are always packed together. Fields, constants, events,
    ''' delegates, external declarations and enum members are packed after a sibling of the same
    ''' kind and separated when the kind changes or their leading text starts with a line comment.
    ''' Any other kind gets an empty line unless its parent is an enum.
    ''' </summary>
    Private Shared Function NeedsBlankLineBefore(ByVal parent As SortItem, ByVal current As SortItem, ByVal previous As SortItem, ByVal language As ExecutionFlags, ByVal builder As System.Text.StringBuilder) As Boolean

        Dim x As Boolean = False

        If builder.Length > 0 Then

            x = True

            If TypeOf (current.Source()) Is CodeModelItem Then

                Dim ces As CodeModelItem = CType(current.Source(), CodeModelItem)
                Dim t As AddInSupport.DeclarationKind = ces.GetKind()

                Select Case t
                    Case AddInSupport.DeclarationKind.ImportStatement
                        x = False
                    Case AddInSupport.DeclarationKind.Field, AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.StructField, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.Event, AddInSupport.DeclarationKind.Delegate, AddInSupport.DeclarationKind.ExternalDeclaration, AddInSupport.DeclarationKind.EnumMember
                        ' Example: a Field after a Field with no comment gives False, and a Field
                        ' after a Constant gives True. When the previous sibling is a region node,
                        ' the kind test is skipped and only the comment test applies.
                        If (TypeOf (previous.Source()) Is CodeModelItem) AndAlso _
                            (CType(previous.Source(), CodeModelItem).GetKind() <> t) Then
                            x = True
                        ElseIf (current.LeadingComment().TrimStart.StartsWith(LanguageSyntax.GetLineCommentPrefix(language))) Then
                            x = True
                        Else
                            x = False
                        End If
                    Case Else
                        x = True

                        If (parent IsNot Nothing) AndAlso (TypeOf (parent.Source()) Is CodeModelItem) Then
                            Dim p As AddInSupport.DeclarationKind = CType(parent.Source(), CodeModelItem).GetKind()
                            Select Case p
                                Case AddInSupport.DeclarationKind.Enum
                                    x = False
                            End Select
                        End If
                End Select
            End If
        End If

        Return x
    End Function

    ''' <summary>
    ''' Only an item with children gets a line between its header text and its first child, and only
    ''' once the builder holds text. The root ProjectItemWrapper always gets one and an enum never
    ''' does. Other declarations get one for ExecutionFlags.Option2 and none for Option4, and any
    ''' other language value leaves the result False.
    ''' </summary>
    Private Shared Function NeedsBlankLineAfterHeader(ByVal item As SortItem, ByVal language As ExecutionFlags, ByVal builder As System.Text.StringBuilder) As Boolean

        Dim x As Boolean = False

        If (builder.Length > 0) AndAlso (item IsNot Nothing) AndAlso (item.Children().Count > 0) Then

            If (TypeOf (item.Source()) Is ProjectItemWrapper) Then
                x = True
            ElseIf TypeOf (item.Source()) Is CodeModelItem Then
                Dim CodeElement As CodeModelItem = CType(item.Source(), CodeModelItem)
                Dim cet As AddInSupport.DeclarationKind = CodeElement.GetKind()

                Select Case cet
                    Case AddInSupport.DeclarationKind.Enum
                        x = False
                    Case Else
                        Select Case language
                            Case ExecutionFlags.Option4
                                x = False
                            Case ExecutionFlags.Option2
                                x = True
                        End Select
                End Select
            End If
        End If

        Return x
    End Function

    ''' <summary>
    ''' Mirrors NeedsBlankLineAfterHeader for the closing side. The CodeModelItem test excludes the
    ''' root ProjectItemWrapper, so the root never gets a line before its trailing text.
    ''' </summary>
    Private Shared Function NeedsBlankLineBeforeFooter(ByVal item As SortItem, ByVal language As ExecutionFlags, ByVal builder As System.Text.StringBuilder) As Boolean

        Dim x As Boolean = False

        If (builder.Length > 0) AndAlso (item IsNot Nothing) AndAlso (item.Children().Count > 0) AndAlso (TypeOf (item.Source()) Is CodeModelItem) Then
            Dim CodeElement As CodeModelItem = CType(item.Source(), CodeModelItem)
            Dim cet As AddInSupport.DeclarationKind = CodeElement.GetKind()

            Select Case cet
                Case AddInSupport.DeclarationKind.Enum
                    x = False
                Case Else
                    Select Case language
                        Case ExecutionFlags.Option4
                            x = False
                        Case ExecutionFlags.Option2
                            x = True
                    End Select
            End Select
        End If

        Return x
    End Function

    ''' <summary>
    ''' A region node writes a new start marker: the language's region keyword, a space, its name in
    ''' double quotes, then an empty line. Any other node writes its stored leading text. For a
    ''' leaf, that text is its whole declaration; for a node with children, it is the lines before
    ''' its first child.
    ''' </summary>
    Private Shared Sub WriteHeader(ByVal item As SortItem, ByVal builder As System.Text.StringBuilder, ByVal language As ExecutionFlags)
        If TypeOf (item.Source()) Is CodeElementRange Then
            Dim key As String = LanguageSyntax.RegionStart(language)
            builder.Append(key)
            builder.Append(" ")
            builder.Append(""""c)
            builder.Append(item.Name())
            builder.Append(""""c)
            builder.Append(vbCrLf)
            builder.Append(vbCrLf)
        Else
            AppendTextLine(item.LeadingComment(), builder)

            If NeedsBlankLineAfterHeader(item, language, builder) Then
                builder.Append(vbCrLf)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes what WriteHeader opened. A region node gets an empty line and the language's end
    ''' marker. Any other node writes its trailing text, the lines after its last child, preceded by
    ''' an empty line when NeedsBlankLineBeforeFooter allows one.
    ''' </summary>
    Private Shared Sub WriteFooter(ByVal item As SortItem, ByVal builder As System.Text.StringBuilder, ByVal language As ExecutionFlags)
        If TypeOf (item.Source()) Is CodeElementRange Then
            builder.Append(vbCrLf)
            Dim key As String = LanguageSyntax.RegionEnd(language)
            builder.Append(key)
            builder.Append(vbCrLf)
        Else
            If NeedsBlankLineBeforeFooter(item, language, builder) Then
                builder.Append(vbCrLf)
            End If

            AppendTextLine(item.TrailingComment(), builder)
        End If
    End Sub

    Private Shared Sub WriteChildren(ByVal item As SortItem, ByVal builder As System.Text.StringBuilder, ByVal language As ExecutionFlags)

        Dim prev As SortItem = Nothing
        Dim i As Integer
        For i = 0 To item.Children().Count - 1

            Dim cur As SortItem = item.Children()(i)

            ' The first child never gets a leading empty line, so prev is always set whenever
            ' NeedsBlankLineBefore is called.
            If (i <> 0) AndAlso NeedsBlankLineBefore(item, cur, prev, language, builder) Then
                builder.Append(vbCrLf)
            End If

            WriteItem(cur, builder, language)

            prev = cur
        Next

    End Sub

    ''' <summary>
    ''' Writes the header, then the children recursively through WriteChildren, then the footer.
    ''' Called on the root, this reproduces the whole document in tree order.
    ''' </summary>
    Private Shared Sub WriteItem(ByVal item As SortItem, ByVal builder As System.Text.StringBuilder, ByVal language As ExecutionFlags)
        WriteHeader(item, builder, language)
        WriteChildren(item, builder, language)
        WriteFooter(item, builder, language)
    End Sub

    Private Shared Function RemoveRegionLines(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal pattern As String, ByVal members As List(Of CodeModelItem)) As Boolean
        Dim x As Boolean = False

        ' Get end point

        Dim ep As EditPoint = codeDef.GetEndEditPoint()
        If ep Is Nothing Then
            Return x
        End If

        x = True
        Dim matchEnd As EditPoint = Nothing
        Dim epNameStart As EditPoint = Nothing
        Dim Found As Boolean

        Do

            If Not EditHelper.FindPatternInRange(host, Nothing, ep, pattern, AddInSupport.FindOption.LineStart Or AddInSupport.FindOption.Backwards, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, codeDef.GetProjectKind(), epNameStart, matchEnd, Nothing, Found) Then
                x = False
                Exit Do
            End If

            If Not Found Then
                Exit Do
            End If

            ' The Then branch is empty on purpose: a hit inside an element that the code model
            ' lists as a Region is skipped rather than deleted.
            If CodeModelItem.FindElementInList(members, epNameStart, Definitions.ElementKind.Default, AddInSupport.SearchScope.Members, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Region}) IsNot Nothing Then
            Else
                Dim strOutsideLine As String = EditHelper.GetLines(epNameStart, 1)
                strOutsideLine = strOutsideLine.TrimStart(ChrW(9), " "c)

                If strOutsideLine.StartsWith(pattern) Then
                    ' Delete the region line
                    x = EditHelper.TryDeleteLine(host, epNameStart)
                End If
            End If

            If x Then
                If epNameStart.Line = 1 Then
                    Exit Do
                Else
                    ' The next backward search starts from the line just found or deleted.
                    x = EditHelper.TryMoveTo(ep, epNameStart.Line, epNameStart.LineCharOffset)
                End If
            End If

        Loop While x

        Return x
    End Function

    ''' <summary>
    ''' End markers are removed before start markers, each in its own backward pass. A failure in
    ''' either pass is raised as an ApplicationException rather than returned, so a caller needs a
    ''' handler, as SortDocument has.
    ''' </summary>
    Private Shared Function RemoveRegions(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal members As List(Of CodeModelItem)) As Boolean

        Dim x As Boolean = False

        Dim beginRegion As String = LanguageSyntax.RegionStart(codeDef.GetProjectKind())
        Dim endRegion As String = LanguageSyntax.RegionEnd(codeDef.GetProjectKind())

        x = RemoveRegionLines(host, codeDef, endRegion, members)

        If Not x Then
            Throw New ApplicationException("Error removing end lines of regions")
        End If

        x = RemoveRegionLines(host, codeDef, beginRegion, members)

        If Not x Then
            Throw New ApplicationException("Error removing start lines of regions")
        End If

        Return x
    End Function

    ''' <summary>
    ''' Tells AddChildItems whether a node's members become child items. A node that gets False
    ''' stays a leaf, and its text is written back verbatim with nothing reordered inside it. The
    ''' root and other non-CodeModelItem nodes get True, as do enums, interfaces, modules,
    ''' namespaces and union blocks. A class or structure gets False when any attribute's full text
    ''' contains StructLayout, so its member order is kept; with no attribute list it gets True.
    ''' Every other declaration kind gets False.
    ''' </summary>
    Private Shared Function CanSortChildren(ByVal item As SortItem) As Boolean

        Dim x As Boolean = True

        If TypeOf (item.Source()) Is CodeModelItem Then
            Dim ce As CodeModelItem = CType(item.Source(), CodeModelItem)

            If ce IsNot Nothing Then
                Dim ct As AddInSupport.DeclarationKind = ce.GetKind()

                Select Case ct
                    Case AddInSupport.DeclarationKind.Enum, AddInSupport.DeclarationKind.Interface, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Namespace, AddInSupport.DeclarationKind.UnionBlock
                        x = True
                    Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure
                        Dim oChildItems As List(Of CodeModelItem) = ce.GetAttributes()
                        If oChildItems Is Nothing Then
                            Return x
                        End If

                        For Each ceChild As CodeModelItem In oChildItems
                            Dim sDeclaration As String = ceChild.Name(AddInSupport.AttributeNameKind.FullText)
                            If sDeclaration.IndexOf("StructLayout") >= 0 Then
                                x = False
                            End If
                        Next
                    Case Else
                        x = False
                End Select
            End If
        End If

        Return x
    End Function


    ''' <summary>
    ''' Returns True only when both declarations have a start point on the same line. A Nothing
    ''' previous gives False, so the first member is always kept; AddChildItems uses this to add
    ''' only the first of several members declared on one line.
    ''' </summary>
    Private Shared Function IsOnSameLine(ByVal element As CodeModelItem, ByVal previous As CodeModelItem) As Boolean

        Dim x As Boolean = False

        If previous IsNot Nothing Then
            Dim p As EditPoint = previous.FindDeclarationStart(Definitions.ElementKind.Default)

            If p IsNot Nothing Then
                Dim p1 As EditPoint = element.FindDeclarationStart(Definitions.ElementKind.Default)

                If (p1 IsNot Nothing) AndAlso (p.Line = p1.Line) Then
                    x = True
                End If
            End If
        End If

        Return x

    End Function

    ''' <summary>
    ''' Searches forward from the document start for the language's preprocessor If keyword as a
    ''' whole word at a line start, outside comments and strings, and checks whether each hit lies
    ''' inside a method. The first hit with no enclosing method is selected, reported with its line
    ''' number when errorPolicy is ShowMessage, and makes the result True. The result is False when
    ''' the document or its end point is missing, the language has no such keyword, every hit lies
    ''' inside a method, or a search fails.
    ''' </summary>
    Friend Shared Function FindIfDirectiveOutsideMethod(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal errorPolicy As Definitions.ErrorPolicy) As Boolean
        Dim Found As Boolean
        Dim Success As Boolean = False

        If codeDef Is Nothing Then
            Return Success
        End If

        Dim language As ExecutionFlags = codeDef.GetProjectKind()
        Dim ifKeyword As String = LanguageSyntax.GetPreprocessorIf(language)

        If ifKeyword = "" Then
            Return Success
        End If

        ' Loop on begin/end points
        Dim parentBegin As EditPoint = codeDef.GetStartEditPoint()
        Dim parentEnd As EditPoint = codeDef.GetEndEditPoint()
        Dim epNameStart As EditPoint = Nothing
        Dim epNameEnd As EditPoint = Nothing

        If parentEnd Is Nothing Then
            Return Success
        End If

        While parentBegin IsNot Nothing

            If Not EditHelper.FindPatternInRange(host, parentBegin, parentEnd, ifKeyword, AddInSupport.FindOption.LineStart Or AddInSupport.FindOption.MatchWholeWord, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, language, epNameStart, epNameEnd, Nothing, Found) Then
                Exit While
            End If

            If Not Found Then
                Exit While
            End If

            Dim method As CodeModelItem = EditHelper.FindMethodAtPoint(host, epNameStart, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Default, Definitions.LookupMode3.Default)
            If method Is Nothing Then
                Success = True
                EditHelper.SelectRange(host, codeDef, epNameStart.Line, epNameStart.LineCharOffset, epNameEnd.Line, epNameEnd.LineCharOffset, Definitions.FieldState.Selected)
                If errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
                    host.ShowMessage(host.GetString("MsgConditionalIfNotAllowedOutsideMethod", epNameStart.Line.ToString()), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Exit While
            End If

            ' The next search starts at the end of this hit, so the same hit is not found again.
            parentBegin = epNameEnd

        End While

        Return Success
    End Function

    ''' <summary>
    ''' Returns the first region node in L whose name equals regionName exactly, or Nothing.
    ''' Declaration items with the same name do not match.
    ''' </summary>
    Private Shared Function FindRegionItem(ByVal L As List(Of SortItem), ByVal regionName As String) As SortItem
        Dim result As SortItem = Nothing

        For Each ce As SortItem In L
            If (TypeOf (ce.Source()) Is CodeElementRange) AndAlso (ce.Name() = regionName) Then
                result = ce
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sorts each level of the tree depth-first with the comparer, then regroups this level's items
    ''' whose matching rule has a name into region nodes of that name. Each child is sorted and
    ''' recursed into before the regrouping, so items moved into a region are already in their final
    ''' order, and the new region nodes are not themselves sorted against their siblings.
    ''' </summary>
    Friend Shared Sub SortNodes(ByVal node As SortItem, ByVal comparer As SortItemComparer)

        Dim L As List(Of SortItem) = node.Children()
        L.Sort(comparer)

        For Each ce As SortItem In L
            SortNodes(ce, comparer)
        Next

        Dim li As Integer

        ' Walks backwards, so removals and the in-place replacement at li only shift entries
        ' already handled. The last-positioned item of a rule is replaced by a new region node,
        ' and earlier items of the same rule are removed and inserted at the front of that region,
        ' keeping their sorted order. Example: [A(r), B, C(r)] becomes [A, B, R] with R=[C], then
        ' [B, R] with R=[A, C].
        For li = L.Count - 1 To 0 Step -1

            Dim ce As SortItem = L(li)
            Dim srAttrib As TextChildCodeElement = comparer.Options().FindMatchingRule(ce)
            Dim k As String

            If srAttrib Is Nothing Then
                k = ""
            Else
                k = srAttrib.Name()
            End If

            If k <> "" Then
                Dim dfFound As SortItem = FindRegionItem(L, k)

                If dfFound Is Nothing Then
                    dfFound = New SortItem(New CodeElementRange(k))
                    L.Insert(li, dfFound)
                    L.RemoveAt(li + 1)
                Else
                    L.RemoveAt(li)
                End If

                dfFound.Children().Insert(0, ce)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no document or project item. The root wraps the project item,
    ''' and AddChildItems fills it recursively according to mode. Only with RegionMode.Include are
    ''' the region markers collected, paired with their ends and inserted as region nodes around the
    ''' items they enclose; if collection fails, the tree is returned without them.
    ''' </summary>
    Friend Shared Function BuildTree(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal mode As AddInSupport.TreeBuildMode, ByVal regions As AddInSupport.RegionMode) As SortItem
        Dim L As New List(Of CodeElementRange)
        Dim result As SortItem = Nothing

        If codeDef Is Nothing Then
            Return result
        End If

        Dim projectItem As ProjectItemWrapper = codeDef.GetProjectItem()
        If projectItem Is Nothing Then
            Return result
        End If

        result = New SortItem(projectItem)

        AddChildItems(host, projectItem, result, codeDef.GetTextDocument(), mode)
        If regions = AddInSupport.RegionMode.Include AndAlso CollectRegions(host, codeDef, projectItem.CodeElements(), L) Then
            For Each tc As CodeElementRange In L
                InsertRegion(tc, result)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns an edit point at column 1 of line, or Nothing when the document is missing or the
    ''' move fails.
    ''' </summary>
    Private Shared Function GetLineStart(ByVal host As AddInHost, ByVal document As TextDocument, ByVal line As Integer) As EditPoint
        Dim result As EditPoint = Nothing

        If document Is Nothing Then
            Return result
        End If

        result = EditHelper.CreateStartEditPoint(host, document)

        If result IsNot Nothing Then
            If Not EditHelper.TryMoveTo(result, line, 1) Then
                result = Nothing
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns an edit point at the start of the line after line, or at the end of the document
    ''' when there is no next line, so a range ending here includes all of line. Returns Nothing
    ''' when the document is missing or both moves fail.
    ''' </summary>
    Private Shared Function GetLineEnd(ByVal host As AddInHost, ByVal document As TextDocument, ByVal line As Integer) As EditPoint
        Dim result As EditPoint = Nothing

        If document Is Nothing Then
            Return result
        End If

        result = EditHelper.CreateStartEditPoint(host, document)

        If result IsNot Nothing Then
            If Not EditHelper.TryMoveTo(result, line, 1) Then
                result = Nothing
            Else
                If Not EditHelper.MoveCursor(host, result, AddInSupport.EditAction.NextLineStart) AndAlso Not EditHelper.MoveCursor(host, result, AddInSupport.EditAction.EndOfDocument) Then
                    result = Nothing
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds a node's children from the code model, recursing into each child, and in Full mode
    ''' attaches the node's own text. Members that share a start line with the previous member are
    ''' skipped. The first top-level item is created with DocumentationMode.WithoutDocumentation and
    ''' every other item with Normal.
    ''' </summary>
    Private Shared Sub AddChildItems(ByVal host As AddInHost, ByVal projectItem As ProjectItemWrapper, ByVal node As SortItem, ByVal document As TextDocument, ByVal mode As AddInSupport.TreeBuildMode)

        If CanSortChildren(node) Then

            Dim colMembers As List(Of CodeModelItem) = Nothing

            If TypeOf (node.Source()) Is ProjectItemWrapper Then
                ' Top level
                colMembers = projectItem.CodeElements()
            ElseIf TypeOf (node.Source()) Is CodeModelItem Then
                Dim ce As CodeModelItem = CType(node.Source(), CodeModelItem)
                colMembers = ce.GetChildren(AddInSupport.SearchScope.Members, Definitions.ChildQuery.All)
            End If

            If colMembers IsNot Nothing Then

                Dim Success As Boolean
                Dim ceLast As CodeModelItem = Nothing
                For Each m As CodeModelItem In colMembers

                    ' Skip members declared on the same line as the previous one
                    Success = Not IsOnSameLine(m, ceLast)
                    If Success Then
                        Dim position As AddInSupport.DocumentationMode
                        If TypeOf (node.Source()) Is ProjectItemWrapper AndAlso node.Children().Count = 0 Then
                            position = AddInSupport.DocumentationMode.WithoutDocumentation
                        Else
                            position = AddInSupport.DocumentationMode.Normal
                        End If
                        Dim toAdd As New SortItem(m, position)

                        ' Check that the code items are contiguous
                        If (mode = AddInSupport.TreeBuildMode.Full) AndAlso (node.Children().Count > 0) Then
                            Dim ciPrev As SortItem = node.Children()(node.Children().Count - 1)
                            If toAdd.StartLine() <> (ciPrev.EndLine() + 1) Then
                                Throw New ApplicationException("In file " & projectItem.Name & " the start line (" & CStr(toAdd.StartLine()) & ") of code item " & toAdd.Name() & " is not contiguous to end line (" & CStr(ciPrev.EndLine()) & ") of last code item " & ciPrev.Name())
                            End If
                        End If

                        node.Children().Add(toAdd)

                        ' Recursive call
                        AddChildItems(host, projectItem, toAdd, document, mode)
                    End If

                    ceLast = m

                Next

            End If

        End If

        ' A leaf keeps all its lines, from StartLine through EndLine, as leading text with empty
        ' trailing text, so its contents are copied back unchanged.
        If mode = AddInSupport.TreeBuildMode.Full Then
            If node.Children().Count = 0 Then
                Dim begin As EditPoint = GetLineStart(host, document, node.StartLine())
                Dim [end] As EditPoint = GetLineEnd(host, document, node.EndLine())
                node.SetLeadingComment(EditHelper.GetTextRange(host, begin, [end]))
                node.SetTrailingComment("")
            Else
                Dim lineMinDeclaration As Integer = -1
                Dim lineMaxDeclaration As Integer = -1
                Dim code As SortItem
                For Each code In node.Children()
                    If lineMinDeclaration = -1 Then
                        lineMinDeclaration = code.StartLine()
                    ElseIf code.StartLine() < lineMinDeclaration Then
                        lineMinDeclaration = code.StartLine()
                    End If
                    If lineMaxDeclaration = -1 Then
                        lineMaxDeclaration = code.EndLine()
                    ElseIf code.EndLine() > lineMaxDeclaration Then
                        lineMaxDeclaration = code.EndLine()
                    End If
                Next

                Dim begin As EditPoint = GetLineStart(host, document, node.StartLine())
                Dim [end] As EditPoint = GetLineStart(host, document, lineMinDeclaration)
                node.SetLeadingComment(EditHelper.GetTextRange(host, begin, [end]))
                begin = GetLineStart(host, document, (lineMaxDeclaration + 1))
                [end] = GetLineEnd(host, document, node.EndLine())
                node.SetTrailingComment(EditHelper.GetTextRange(host, begin, [end]))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds region start markers at line starts, outside comments and strings, going forward from
    ''' the document start. For each marker the code model does not list as a Region element, it
    ''' adds a CodeElementRange holding the region name, line text and start line. The name is the
    ''' text after the marker keyword, trimmed and with every double quote removed, so a quoted
    ''' Fields becomes Fields. End lines are then collected and paired, and the result is True only
    ''' if all three stages succeed.
    ''' </summary>
    Private Shared Function CollectRegions(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal members As List(Of CodeModelItem), ByVal regions As List(Of CodeElementRange)) As Boolean

        Dim Success As Boolean
        Dim Found As Boolean
        Dim regionEndLines As New List(Of Integer)

        Success = False

        Dim tc As CodeElementRange
        Dim matchEnd As EditPoint = Nothing

        Dim searchStart As EditPoint = codeDef.GetStartEditPoint()
        Dim matchStart As EditPoint = Nothing
        Dim Pattern As String = LanguageSyntax.RegionStart(codeDef.GetProjectKind())

        If searchStart IsNot Nothing Then

            Success = True

            Do

                If Not EditHelper.FindPatternInRange(host, searchStart, Nothing, Pattern, AddInSupport.FindOption.LineStart, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, codeDef.GetProjectKind(), matchStart, matchEnd, Nothing, Found) Then
                    Success = False
                    Exit Do
                End If

                If Not Found Then
                    Exit Do
                End If

                If CodeModelItem.FindElementInList(members, matchStart, Definitions.ElementKind.Default, AddInSupport.SearchScope.Members, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Region}) IsNot Nothing Then
                Else
                    Dim strOutsideLine As String = EditHelper.GetLines(matchStart, 1)
                    Dim trimmedLine As String = strOutsideLine.Trim(ChrW(9), " "c)
                    Dim idx As Integer = trimmedLine.IndexOf(Pattern)
                    idx += Pattern.Length
                    Dim regionName As String = trimmedLine.Substring(idx).Trim
                    regionName = regionName.Replace("""", "")
                    tc = New CodeElementRange(regionName)
                    tc.SetText(strOutsideLine)
                    tc.SetStartLine(matchStart.Line)
                    regions.Add(tc)
                End If

                ' Moves to the next line so the same marker is not matched again; a failed move
                ' ends the loop with Success False.
                Success = EditHelper.TryMoveTo(searchStart, matchStart.Line + 1, 1)

            Loop While Success

        End If

        If Success Then

            Success = CollectRegionEndLines(host, codeDef, members, regionEndLines)

            If Success Then

                Success = MatchRegionEnds(regions, regionEndLines)

            End If

        End If

        Return Success
    End Function


    ''' <summary>
    ''' Collects the line numbers of region end markers in document order, skipping those the code
    ''' model lists as Region elements. A failed move to the next line counts as normal completion
    ''' only when the marker sits on the document's last line; otherwise the result is False.
    ''' </summary>
    Private Shared Function CollectRegionEndLines(ByVal host As AddInHost, ByVal codeDef As DocumentWrapper, ByVal members As List(Of CodeModelItem), ByVal endLines As List(Of Integer)) As Boolean

        Dim Success As Boolean = False
        Dim Found As Boolean

        Dim epNameEnd As EditPoint = Nothing
        Dim searchStart As EditPoint = codeDef.GetStartEditPoint()
        Dim epNameStart As EditPoint = Nothing
        Dim Pattern As String = LanguageSyntax.RegionEnd(codeDef.GetProjectKind())

        If searchStart IsNot Nothing Then

            Success = True

            Do

                If Not EditHelper.FindPatternInRange(host, searchStart, Nothing, Pattern, AddInSupport.FindOption.LineStart, AddInSupport.CommentHandling.SkipComments, AddInSupport.ContentFilter.SkipStrings, codeDef.GetProjectKind(), epNameStart, epNameEnd, Nothing, Found) Then
                    Success = False
                    Exit Do
                End If

                If Not Found Then
                    Exit Do
                End If

                If CodeModelItem.FindElementInList(members, epNameStart, Definitions.ElementKind.Default, AddInSupport.SearchScope.Members, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Region}) IsNot Nothing Then
                Else
                    endLines.Add(epNameStart.Line)
                End If

                If Not EditHelper.TryMoveTo(searchStart, epNameStart.Line + 1, 1) Then
                    If codeDef.GetEndEditPoint().Line <> epNameStart.Line Then
                        Success = False
                    End If
                    Exit Do
                End If

            Loop While Success

        End If

        Return Success

    End Function

    Private Shared Function MatchRegionEnds(ByVal regions As List(Of CodeElementRange), ByVal endLines As List(Of Integer)) As Boolean

        Dim Success As Boolean = False

        If regions.Count = endLines.Count Then
            Success = True

            For i As Integer = 0 To endLines.Count - 1

                Dim currentLine As Integer = endLines(i)

                Dim j As Integer = regions.Count - 1
                Dim ciFound As Boolean = False
                Do While (j >= 0) And Not ciFound
                    Dim ci As CodeElementRange = regions(j)
                    If (ci.StartLine() < currentLine) AndAlso (ci.EndLine() = 0) Then
                        ci.SetEndLine(currentLine)
                        ciFound = True
                    End If
                    j -= 1
                Loop
            Next
        End If

        Return Success
    End Function


    ''' <summary>
    ''' Descends to the deepest child whose lines strictly enclose the region, taking the first
    ''' enclosing child at each level. Nothing means no child of node encloses it.
    ''' </summary>
    Private Shared Function FindRegionParent(ByVal region As CodeElementRange, ByVal node As SortItem) As SortItem

        Dim x As SortItem = Nothing

        For Each ce As SortItem In node.Children()
            If (ce.StartLine() < region.StartLine()) And (region.EndLine() < ce.EndLine()) Then
                x = FindRegionParent(region, ce)
                If x Is Nothing Then
                    x = ce
                End If
                Return x
            End If
        Next

        Return x
    End Function

    Private Shared Sub InsertRegion(ByVal region As CodeElementRange, ByVal node As SortItem)
        Dim L As List(Of SortItem)
        Dim ciNew As SortItem = New SortItem(region)
        Dim ciParent As SortItem = FindRegionParent(region, node)

        If ciParent Is Nothing Then
            ciParent = node
        End If

        L = ciParent.Children()
        Dim ce As SortItem
        Dim j As Integer = -1
        Dim i As Integer
        If L IsNot Nothing Then
            For i = 0 To L.Count - 1
                ce = L(i)
                If ce.EndLine() >= region.StartLine() Then
                    j = i
                    Exit For
                End If
            Next
        End If

        If j = -1 Then
            L.Add(ciNew)
        Else
            L.Insert(j, ciNew)
            ' The scan also covers the new node at index j, which stays where it is because its
            ' start equals the region's start.
            For i = L.Count - 1 To j Step -1
                ce = L(i)
                If (region.StartLine() < ce.StartLine()) And (ce.EndLine() < region.EndLine()) Then
                    ciNew.Children().Insert(0, ce)
                    L.RemoveAt(i)
                End If
            Next
        End If
    End Sub

End Class

''' <summary>
''' Sorts the selected lines of the active text document through a callback that reorders the list
''' of lines in place.
''' </summary>
Friend Class SortSelectedLinesCommand : Inherits CommandBase
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "SortSelectedLines", 134, AddInSupport.CommandFlags2.CodeWindowMenu Or AddInSupport.CommandFlags2.CodeWindowToolbar Or AddInSupport.CommandFlags2.KeyboardShortcut, AddInSupport.CommandFlags2.RequiresSelection, SearchOptions.Option1, AddInSupport.CommandCategory.Editing)
    End Sub

    Protected Overrides Function Execute() As Boolean

        Dim Success As Boolean = False
        Dim d As DocumentWrapper = DocumentFactory.GetDocument(Me.Host(), Definitions.ElementSource.ActiveTextDocument, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If d IsNot Nothing Then
            Success = SelectedLinesHelper.ProcessSelectedLines(Me.Host(), d, AddressOf SortLines)
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Reorders the lines with CaseInsensitiveComparer and sets the undo step's name.
    ''' </summary>
    Private Sub SortLines(ByVal document As DocumentWrapper, ByVal lines As List(Of String), ByRef undoText As String)
        lines.Sort(New CaseInsensitiveComparer)
        undoText = Me.Host().GetString("TextCommandSortSelectedLines")

    End Sub


    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host().GetString("TextCommandSortSelectedLines")
        End Get
    End Property

End Class

''' <summary>
''' Swaps the two sides of assignment statements in the selected lines of the active code document.
''' </summary>
Friend Class SwitchAssignmentCommand : Inherits CommandBase
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "SwitchAssignment", 121, AddInSupport.CommandFlags2.CodeWindowMenu Or AddInSupport.CommandFlags2.CodeWindowToolbar Or AddInSupport.CommandFlags2.KeyboardShortcut, AddInSupport.CommandFlags2.RequiresSelection, SearchOptions.Option1, AddInSupport.CommandCategory.Editing)
    End Sub


    Protected Overrides Function Execute() As Boolean
        Dim Success As Boolean = False
        Dim doc As DocumentWrapper = DocumentFactory.GetDocument(Me.Host(), Definitions.ElementSource.ActiveCodeDocument, ExecutionFlags.Option2 Or ExecutionFlags.Option4, Definitions.ErrorPolicy.ShowMessage)
        If doc IsNot Nothing Then
            Success = SelectedLinesHelper.ProcessSelectedLines(Me.Host(), doc, AddressOf SwitchLines)
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Looks up the comment prefix and statement terminator for the document's language and
    ''' rewrites each line through SwitchLine. The undo text is set before the Nothing checks, so
    ''' the step is named even when no line changes.
    ''' </summary>
    Private Sub SwitchLines(ByVal document As DocumentWrapper, ByVal lines As List(Of String), ByRef undoText As String)
        undoText = Me.Host().GetString("TextCommandSwitchAssignment")

        If (document IsNot Nothing) AndAlso (lines IsNot Nothing) Then
            Dim cet As ExecutionFlags = document.GetProjectKind()
            Dim Prefix As String = LanguageSyntax.GetLineCommentPrefix(cet)
            Dim Suffix As String = LanguageSyntax.StatementTerminator(cet)

            For i As Integer = 0 To lines.Count - 1
                Dim Line As String = lines(i)
                Dim NewLine As String = SwitchLine(Line, Prefix, Suffix)
                ' A line SwitchLine cannot split comes back as an empty string, and such a
                ' line is kept as it was.
                If NewLine <> "" Then
                    lines(i) = NewLine
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Splits at the first equal sign, keeps the whitespace on each side of it, and moves any
    ''' trailing comment and statement terminator to the end of the new line. Example with prefix //
    ''' and terminator ;: "a = b;  // c" gives member a, code b, terminator ; and a comment preceded
    ''' by two spaces, producing "b = a;  // c". Returns an empty string when the line is empty, has
    ''' no equal sign, starts with one, or has a blank side.
    ''' </summary>
    Private Function SwitchLine(ByVal line As String, ByVal commentPrefix As String, ByVal terminator As String) As String

        Dim Index As Integer
        Const ConstEquals As String = "="

        Dim prefix As String = ""     ' New left side
        Dim tmp As String = ""        ' New right side
        Dim code As String = ""       ' Assigned expression
        Dim leadingWS As String = ""  ' Whitespace before the equal sign
        Dim postfix As String = ""    ' Whitespace after the equal sign
        Dim tmp2 As String = ""
        Dim tmp3 As String = ""

        Dim result As String = ""
        Dim spacing As String
        Dim member As String
        Dim trailingComment As String = ""
        Dim terminatorText As String = ""

        If line = "" Then
            Return result
        End If

        Index = line.IndexOf(ConstEquals)

        If Index <= 0 Then
            Return result
        End If

        tmp2 = line.Substring(0, Index).TrimStart
        member = tmp2.Trim
        If member.Length <> tmp2.Length Then
            leadingWS = tmp2.Substring(member.Length)
        End If

        ' Get the code part
        tmp3 = line.Substring(Index + ConstEquals.Length).TrimEnd()
        code = tmp3.Trim

        If code.Length <> tmp3.Length Then
            postfix = tmp3.Substring(0, tmp3.Length - code.Length)
        End If

        If (member = "") OrElse (code = "") Then
            Return result
        End If


        ' Look for a comment

        If commentPrefix <> "" Then

            ' Takes the last occurrence of the prefix. A prefix at index 0, where the whole right
            ' side is a comment, is not split off. spacing holds one space for each whitespace
            ' character that preceded the comment.
            Index = code.LastIndexOf(commentPrefix)

            If Index > 0 Then
                spacing = New String(" "c, code.Substring(0, Index).Length - code.Substring(0, Index).Trim.Length)
                trailingComment = spacing & code.Substring(Index)

                code = code.Substring(0, Index).Trim()

            End If

        End If

        ' Whitespace between the expression and the terminator is kept in terminatorText: "b ;"
        ' gives code b and terminatorText " ;".
        If (terminator <> "") AndAlso (code <> "") AndAlso code.EndsWith(terminator) Then
            ' Statement terminator
            code = code.Substring(0, code.Length - terminator.Length)
            spacing = code.Substring(code.Trim.Length)
            code = code.Trim
            terminatorText = spacing & terminator
        End If

        prefix = code
        tmp = member & terminatorText & trailingComment
        ' The old right side comes first, then the whitespace that preceded the equal sign, the
        ' sign itself, the whitespace that followed it, and the old left side followed by the
        ' terminator and the comment.
        result = prefix & leadingWS & ConstEquals & postfix & tmp

        Return result
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host().GetString("TextCommandSwitchAssignment")
        End Get
    End Property
End Class
