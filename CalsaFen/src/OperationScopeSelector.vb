''' <summary>
''' User control to set an operation scope
''' </summary>
''' <remarks></remarks>
Partial Class OperationScopeSelector
    Implements ICommandHost

    ''' <summary>
    ''' Set by Connect from the operation and used by every lookup, message and string call below,
    ''' so no other member works before Connect has run with a non-null operation.
    ''' </summary>
    Dim m_host As AddInHost
    Dim m_operation As CodeOperationBase
    ''' <summary>
    ''' Holds the files picked in the files dialog. SetScope, SelectInitialScope and the dialog all
    ''' fill this same list, and ApplyScope hands this list itself to the command rather than a
    ''' copy.
    ''' </summary>
    Dim m_selectedProjectItems As List(Of ProjectItemWrapper) = New List(Of ProjectItemWrapper)
    ''' <summary>
    ''' Holds the projects picked in the projects dialog, filled and handed on the same way as the
    ''' file list above.
    ''' </summary>
    Dim m_selectedProjects As List(Of ProjectInfo) = New List(Of ProjectInfo)

    '*******************************************************************************
    'Purpose:  Connect the control to an operation
    '*******************************************************************************
    Friend Sub Connect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Connect
        ' A null operation leaves the control unconnected: no fields are set, no options are
        ' applied and no scope is chosen.
        If operation IsNot Nothing Then
            ' The host and operation must be stored first, because ApplyOptions, LocalizeCaptions
            ' (through UpdateCaptions) and SelectInitialScope all read m_host and m_operation.
            m_host = operation.Host
            m_operation = operation
            ' Options are applied before the initial scope is picked, so the height and enabled
            ' radio buttons are settled before any radio button is checked or a dialog opens.
            ApplyOptions(command.Options)
            Me.LocalizeCaptions()
            SelectInitialScope(command)
        End If
    End Sub

    '*******************************************************************************
    'Purpose:  Select a scope
    '*******************************************************************************
    Friend Sub SetScope(ByVal scope As AddInSupport.OperationScope, ByVal value As Object)
        ' Checks the radio button for the given scope. Only SelectedProjects, SelectedFiles and
        ' FilesMatchingRegEx read value; the other cases ignore it.
        Select Case scope
            Case AddInSupport.OperationScope.Solution
                RadioSolution.Checked = True
            Case AddInSupport.OperationScope.CurrentProject
                RadioCurrentProject.Checked = True
            Case AddInSupport.OperationScope.SelectedProjects
                RadioProjects.Checked = True
                ' The value must be a ProjectInfo. It replaces the whole project selection, then
                ' PerformClick opens the projects dialog on that list.
                m_selectedProjects.Clear()
                m_selectedProjects.Add(CType(value, ProjectInfo))
                ButtonProjects.PerformClick()
            Case AddInSupport.OperationScope.CurrentFile
                RadioCurrentFile.Checked = True
            ' The value must be an ProjectItemWrapper. It replaces the whole selection before
            ' the files dialog opens.
            Case AddInSupport.OperationScope.SelectedFiles
                RadioFiles.Checked = True
                m_selectedProjectItems.Clear()
                m_selectedProjectItems.Add(CType(value, ProjectItemWrapper))
                ButtonFiles.PerformClick()
            Case AddInSupport.OperationScope.OpenFiles
                RadioOpenFiles.Checked = True
            Case AddInSupport.OperationScope.FilesMatchingRegEx
                RadioFilesMatchingRegEx.Checked = True
                ' The value cannot be Nothing here, because ToString on Nothing throws; its text
                ' becomes the pattern that ApplyScope later reads.
                TextFileNamePattern.Text = value.ToString()
            Case AddInSupport.OperationScope.CurrentClass
                RadioCurrentClass.Checked = True
            Case AddInSupport.OperationScope.CurrentMethod
                RadioCurrentMethod.Checked = True
            Case AddInSupport.OperationScope.SelectedText
                RadioSelectedText.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Chooses the radio button to show first from the kind of command that opened the control. For
    ''' Projects and Files, the command's own item lists are copied into the selection only when the
    ''' host reports Solution Explorer as the command source.
    ''' </summary>
    Private Sub SelectInitialScope(ByVal command As CodeCommand)
        Dim codeElement As CodeModelItem
        Dim project As ProjectInfo
        Dim projectItem As ProjectItemWrapper

        Select Case command.Kind
            Case Definitions.CommandKind.CurrentClass
                RadioCurrentClass.Checked = True
            Case Definitions.CommandKind.CurrentMethod
                RadioCurrentMethod.Checked = True
            Case Definitions.CommandKind.Projects
                ' A Projects command started from Solution Explorer preselects its projects and
                ' opens the dialog. From anywhere else the current project is used instead.
                If m_host.CommandSource = Definitions.CommandDefinition.SolutionExplorer Then
                    RadioProjects.Checked = True
                    m_selectedProjects.Clear()
                    For Each project In command.Projects
                        m_selectedProjects.Add(project)
                    Next
                    ButtonProjects.PerformClick()
                Else
                    RadioCurrentProject.Checked = True
                End If
            Case Definitions.CommandKind.Files
                ' The current file is the default for a Files command. When started from Solution
                ' Explorer it is overridden by the selected-files scope, seeded from the command's
                ' items.
                RadioCurrentFile.Checked = True
                If m_host.CommandSource = Definitions.CommandDefinition.SolutionExplorer Then
                    RadioFiles.Checked = True
                    m_selectedProjectItems.Clear()
                    For Each projectItem In command.Items
                        m_selectedProjectItems.Add(projectItem)
                    Next
                    ButtonFiles.PerformClick()
                End If
            Case Definitions.CommandKind.SelectedText
                RadioSelectedText.Checked = True
            Case Else
                ' Solution is the fallback. When Option2 is set in the command's options and a
                ' method is found at the cursor, the current method wins instead; the lookup is
                ' silent, so failing to find one shows no message here.
                RadioSolution.Checked = True
                If (command.Options And OptionFlags.Option2) <> 0 Then
                    codeElement = GetCurrentMethod(Definitions.ErrorPolicy.Silent)
                    If codeElement IsNot Nothing Then
                        RadioCurrentMethod.Checked = True
                    End If
                End If
        End Select
    End Sub

    '*******************************************************************************
    'Purpose:  Get the current project
    'Outputs:  a ProjectInfo or Nothing if no project found
    '*******************************************************************************
    Private Function GetCurrentProject(ByVal errorPolicy As Definitions.ErrorPolicy) As ProjectInfo
        ' Reads the active document; with no document the result is Nothing, and any message
        ' depends on the given error policy.
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(m_host, Definitions.ElementSource.ActiveDocument, ExecutionFlags.Option1, errorPolicy)
        Dim project As ProjectInfo
        Dim result As ProjectInfo = Nothing

        If document IsNot Nothing Then
            project = document.GetProject()
            ' A document with no project counts as unsupported. A project that IsEnabledFor
            ' rejects for the operation's scope also gives Nothing, but without a message.
            If project Is Nothing Then
                If errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
                    m_host.ShowMessage(m_host.GetString("MsgProjectNotSupported"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf project.IsEnabledFor(m_operation.Scope) Then
                result = project
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tries four sources in a fixed order: Solution Explorer, the active designer, the active code
    ''' window, then the active document. The first that yields an item wins. Only the last lookup
    ''' uses the caller's error policy, so at most one lookup message can appear.
    ''' </summary>
    Private Function GetCurrentProjectItem(ByVal errorPolicy As Definitions.ErrorPolicy) As ProjectItemWrapper
        Dim projectItem As ProjectItemWrapper = FindProjectItem(Definitions.ElementSource.SolutionExplorer, m_operation.Scope, m_operation.ActionFlags, ScopeFlags.Scope2, Definitions.ErrorPolicy.Silent)
        If projectItem Is Nothing Then
            projectItem = FindProjectItem(Definitions.ElementSource.ActiveDesigner, m_operation.Scope, m_operation.ActionFlags, ScopeFlags.Scope4, Definitions.ErrorPolicy.Silent)
        End If
        If projectItem Is Nothing Then
            projectItem = FindProjectItem(Definitions.ElementSource.ActiveCodeWindow, m_operation.Scope, m_operation.ActionFlags, ScopeFlags.Scope8, Definitions.ErrorPolicy.Silent)
        End If
        If projectItem Is Nothing Then
            projectItem = FindProjectItem(Definitions.ElementSource.ActiveDocument, m_operation.Scope, m_operation.ActionFlags, ScopeFlags.Scope1, errorPolicy)
        End If

        Dim result As ProjectItemWrapper = Nothing
        If projectItem IsNot Nothing Then
            ' The item found must still match the operation's action flags and target setting.
            ' Otherwise the result is Nothing, and a message is shown only under ShowMessage.
            If projectItem.MatchesScope(m_operation.ActionFlags, m_operation.TargetSetting, Definitions.FileOptions.Silent) Then
                result = projectItem
            ElseIf errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
                m_host.ShowMessage(m_host.GetString("MsgFileNotSupported"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True as soon as a selection object is obtained from the active code window's
    ''' document; the length of the selected text is not examined.
    ''' </summary>
    Private Function HasSelectedText(ByVal errorPolicy As Definitions.ErrorPolicy) As Boolean
        Dim result As Boolean = False
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(m_host, Definitions.ElementSource.ActiveCodeWindow, ExecutionFlags.Option1, errorPolicy)

        If document IsNot Nothing Then
            Dim selection As EnvDTE.TextSelection = EditHelper.GetSelection(m_host, document)
            If selection IsNot Nothing Then
                result = True
            End If
        End If

        Return result
    End Function

    Private Function GetCurrentClass(ByVal errorPolicy As Definitions.ErrorPolicy) As CodeModelItem
        Dim result As CodeModelItem

        ' Searches outward from the cursor for the nearest containing declaration that is a class,
        ' module or structure.
        result = CodeModelItem.FindElementAt(m_host, m_operation.Scope, errorPolicy, Definitions.ElementKind.Any, AddInSupport.SearchScope.Containing, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module, AddInSupport.DeclarationKind.Structure})

        Return result
    End Function

    Private Function GetCurrentMethod(ByVal errorPolicy As Definitions.ErrorPolicy) As CodeModelItem
        Dim result As CodeModelItem

        ' The first lookup is always silent, so a miss here never shows a message. Only the
        ' FindMethodForDocument fallback uses the caller's error policy.
        result = CodeModelItem.FindElementAt(m_host, m_operation.Scope, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Any, AddInSupport.SearchScope.Containing, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.Method})
        If result Is Nothing Then
            result = EditHelper.FindMethodForDocument(m_host, m_operation.Scope, errorPolicy, Definitions.ElementKind.Any, Definitions.LookupMode3.Enclosing)
        End If

        Return result
    End Function

    Private Sub Disconnect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Disconnect
    End Sub

    '*******************************************************************************
    'Purpose:  Store the selected scope in the command
    '*******************************************************************************
    Friend Sub ApplyScope(ByVal command As CodeCommand, ByRef cancel As Boolean, ByRef message As String) Implements ICommandHost.Apply
        ' Translates the checked radio button into a command kind plus projects, files, a code
        ' element and a pattern, then stores them with SetTarget. When a needed current item
        ' cannot be found, it sets cancel and an empty message; the lookups themselves report the
        ' reason under ShowMessage.
        Dim projectItems As List(Of ProjectItemWrapper)
        Dim classParts As List(Of CodeModelItem)
        Dim projects As List(Of ProjectInfo) = New List(Of ProjectInfo)
        projectItems = New List(Of ProjectItemWrapper)
        ' Solution is the default kind, so a path that sets no other kind targets the whole
        ' solution.
        Dim kind As Definitions.CommandKind = Definitions.CommandKind.Solution
        Dim classElement As CodeModelItem
        Dim methodElement As CodeModelItem
        Dim project As ProjectInfo
        Dim projectItem As ProjectItemWrapper
        Dim part As CodeModelItem
        Dim partItem As ProjectItemWrapper
        Dim codeElement As CodeModelItem = Nothing
        Dim fileNamePattern As String = ""

        If RadioSolution.Checked Then
            kind = Definitions.CommandKind.Solution
        ElseIf RadioCurrentProject.Checked Then
            project = Me.GetCurrentProject(Definitions.ErrorPolicy.ShowMessage)
            If project Is Nothing Then
                cancel = True
                message = ""
            Else
                kind = Definitions.CommandKind.Projects
                projects.Add(project)
            End If
        ElseIf RadioProjects.Checked Then
            kind = Definitions.CommandKind.Projects
            ' The selected lists are passed as they stand, so an empty selection reaches SetTarget
            ' as an empty list and does not cancel.
            projects = m_selectedProjects
        ElseIf RadioFiles.Checked Then
            kind = Definitions.CommandKind.Files
            projectItems = m_selectedProjectItems
        ElseIf RadioOpenFiles.Checked Then
            kind = Definitions.CommandKind.Files
            AddOpenFiles(projectItems)
        ElseIf RadioFilesMatchingRegEx.Checked Then
            ' Pattern matching uses the Solution kind; the pattern string is what narrows the
            ' files.
            kind = Definitions.CommandKind.Solution
            fileNamePattern = TextFileNamePattern.Text
        Else
            ' Current file, class, method and selected text all first need a current project item,
            ' so a missing item cancels any of these four scopes before the more specific lookup
            ' runs.
            projectItem = Me.GetCurrentProjectItem(Definitions.ErrorPolicy.ShowMessage)
            If projectItem Is Nothing Then
                cancel = True
                message = ""
            ElseIf RadioCurrentFile.Checked Then
                kind = Definitions.CommandKind.Files
                projectItems.Add(projectItem)
            ElseIf RadioCurrentClass.Checked Then
                classElement = GetCurrentClass(Definitions.ErrorPolicy.ShowMessage)
                If classElement Is Nothing Then
                    cancel = True
                    message = ""
                Else
                    kind = Definitions.CommandKind.CurrentClass
                    projectItems.Add(projectItem)
                    ' A class split over several partial parts becomes a Files target holding each
                    ' part's file, while codeElement still names the class. For example, three
                    ' parts where one has no context give two files. A single part keeps the
                    ' CurrentClass kind with just the current file.
                    classParts = classElement.GetPartialClassParts()
                    If classParts IsNot Nothing Then
                        If classParts.Count > 1 Then
                            kind = Definitions.CommandKind.Files
                            projectItems.Clear()
                            For Each part In classParts
                                partItem = part.GetContext()
                                If partItem IsNot Nothing Then
                                    projectItems.Add(partItem)
                                End If
                            Next
                        End If
                    End If
                    codeElement = classElement
                End If
            ElseIf RadioCurrentMethod.Checked Then
                methodElement = GetCurrentMethod(Definitions.ErrorPolicy.ShowMessage)
                If methodElement Is Nothing Then
                    cancel = True
                    message = ""
                Else
                    kind = Definitions.CommandKind.CurrentMethod
                    projectItems.Add(projectItem)
                    codeElement = methodElement
                End If
            ElseIf RadioSelectedText.Checked Then
                If Not Me.HasSelectedText(Definitions.ErrorPolicy.ShowMessage) Then
                    cancel = True
                    message = ""
                Else
                    kind = Definitions.CommandKind.SelectedText
                    projectItems.Add(projectItem)
                End If
            End If
        End If

        ' cancel is ByRef and is tested as it stands, so a caller that passes it in already True
        ' also prevents SetTarget.
        If Not cancel Then
            command.SetTarget(kind, fileNamePattern, projects, projectItems, codeElement)
        End If
    End Sub

    ''' <summary>
    ''' Replaces both selection lists with new empty ones. The old list objects are not cleared, so
    ''' a list already handed to a command by ApplyScope keeps its contents.
    ''' </summary>
    Friend Sub ResetSelection()
        m_selectedProjects = New List(Of ProjectInfo)
        m_selectedProjectItems = New List(Of ProjectItemWrapper)
    End Sub

    '*******************************************************************************
    'Purpose:  Show the names of the current items in the captions
    '*******************************************************************************
    Friend Sub UpdateCaptions()
        Dim classElement As CodeModelItem
        Dim methodElement As CodeModelItem
        Dim project As ProjectInfo
        Dim projectItem As ProjectItemWrapper
        Dim caption As String = m_host.GetString("TextOperationScopeCurrentProject")

        project = Me.GetCurrentProject(Definitions.ErrorPolicy.Silent)
        If project IsNot Nothing Then
            caption = caption & " (" & project.ProjectName & ")"
        End If
        FormLayout.SetCaption(RadioCurrentProject, caption)

        caption = m_host.GetString("TextOperationScopeCurrentFile")
        projectItem = Me.GetCurrentProjectItem(Definitions.ErrorPolicy.Silent)
        If projectItem IsNot Nothing Then
            caption = caption & " (" & projectItem.FileName & ")"
        End If
        FormLayout.SetCaption(RadioCurrentFile, caption)

        caption = m_host.GetString("TextOperationScopeCurrentClassOrModuleOrStruct")
        classElement = GetCurrentClass(Definitions.ErrorPolicy.Silent)
        If classElement IsNot Nothing Then
            caption = caption & " (" & classElement.Name(AddInSupport.AttributeNameKind.ShortName) & ")"
        End If
        FormLayout.SetCaption(RadioCurrentClass, caption)

        caption = m_host.GetString("TextOperationScopeCurrentMethod")
        methodElement = GetCurrentMethod(Definitions.ErrorPolicy.Silent)
        If methodElement IsNot Nothing Then
            caption = caption & " (" & methodElement.Name(AddInSupport.AttributeNameKind.ShortName) & ")"
        End If
        FormLayout.SetCaption(RadioCurrentMethod, caption)
    End Sub

    ''' <summary>
    ''' Adds the project item of each open document that has one and passes MatchesScope for the
    ''' operation. The list is filled in place, so the caller's list receives the items.
    ''' </summary>
    Private Sub AddOpenFiles(ByVal projectItems As List(Of ProjectItemWrapper))
        Dim documents As List(Of DocumentWrapper) = DocumentFactory.GetOpenDocuments(m_host)
        Dim document As DocumentWrapper
        Dim projectItem As ProjectItemWrapper

        If documents IsNot Nothing Then
            For Each document In documents
                projectItem = document.GetProjectItem()
                If projectItem IsNot Nothing Then
                    If projectItem.MatchesScope(m_operation.ActionFlags, m_operation.TargetSetting, Definitions.FileOptions.Silent, m_operation.Scope) Then
                        projectItems.Add(projectItem)
                    End If
                End If
            Next
        End If
    End Sub

    Friend Sub Release() Implements ICommandHost.Release
    End Sub

    ''' <summary>
    ''' Each option flag that is clear disables its radio buttons. Option8 governs all four
    ''' file-based scopes together, and Option2 is the same flag that lets SelectInitialScope prefer
    ''' the current method.
    ''' </summary>
    Private Sub ApplyOptions(ByVal options As OptionFlags)
        If (options And OptionFlags.Option4) = 0 Then
            m_host.ThemeManager.SetControlEnabled(RadioSelectedText, False)
        End If
        If (options And OptionFlags.Option2) = 0 Then
            m_host.ThemeManager.SetControlEnabled(RadioCurrentMethod, False)
        End If
        If (options And OptionFlags.Option1) = 0 Then
            m_host.ThemeManager.SetControlEnabled(RadioCurrentClass, False)
        End If
        If (options And OptionFlags.Option8) = 0 Then
            m_host.ThemeManager.SetControlEnabled(RadioCurrentFile, False)
            m_host.ThemeManager.SetControlEnabled(RadioFiles, False)
            m_host.ThemeManager.SetControlEnabled(RadioOpenFiles, False)
            m_host.ThemeManager.SetControlEnabled(RadioFilesMatchingRegEx, False)
        End If

        ' The control's height is set once for each radio button that is still enabled. Because
        ' the calls run in this order, the final height comes from the last enabled one. For
        ' example, with RadioSelectedText disabled, the height ends at RadioCurrentMethod.Bottom +
        ' 1.
        AdjustHeight(RadioSolution, RadioSolution.Bottom + 1)
        AdjustHeight(RadioCurrentProject, RadioCurrentProject.Bottom + 1)
        AdjustHeight(RadioProjects, RadioProjects.Bottom + 1)
        AdjustHeight(RadioCurrentFile, RadioCurrentFile.Bottom + 1)
        AdjustHeight(RadioFiles, RadioFiles.Bottom + 1)
        AdjustHeight(RadioOpenFiles, RadioOpenFiles.Bottom + 1)
        ' For the pattern scope, the text box's bottom is used instead of the radio button's, so
        ' the pattern field stays inside the control.
        AdjustHeight(RadioFilesMatchingRegEx, TextFileNamePattern.Bottom + 1)
        AdjustHeight(RadioCurrentClass, RadioCurrentClass.Bottom + 1)
        AdjustHeight(RadioCurrentMethod, RadioCurrentMethod.Bottom + 1)
        AdjustHeight(RadioSelectedText, RadioSelectedText.Bottom + 1)
    End Sub

    Private Sub AdjustHeight(ByVal radioButton As RadioButton, ByVal height As Integer)
        If radioButton.Enabled Then
            Me.Height = height
        End If
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements ICommandHost.HelpKeyword
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Caption() As String Implements ICommandHost.Caption
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Icon() As Image Implements ICommandHost.Icon
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the project item of the document found at the given source, but only if the action
    ''' flags contain every bit of requiredFlag. For example, flags holding Scope2 and Scope8 but
    ''' not Scope4 let the Solution Explorer and code window lookups succeed while the designer
    ''' lookup gives Nothing.
    ''' </summary>
    Private Function FindProjectItem(ByVal source As Definitions.ElementSource, ByVal scope As ExecutionFlags, ByVal actionFlags As ScopeFlags, ByVal requiredFlag As ScopeFlags, ByVal errorPolicy As Definitions.ErrorPolicy) As ProjectItemWrapper
        Dim document As DocumentWrapper
        Dim result As ProjectItemWrapper = Nothing

        document = DocumentFactory.GetDocument(m_host, source, scope, errorPolicy)
        If document IsNot Nothing Then
            If (actionFlags And requiredFlag) = requiredFlag Then
                result = document.GetProjectItem()
            ElseIf errorPolicy = Definitions.ErrorPolicy.ShowMessage Then
                m_host.ShowMessage(m_host.GetString("MsgFileNotSupported"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        Return result
    End Function

    Friend Sub LocalizeCaptions()
        FormLayout.SetLocalizedCaption(m_host, RadioSolution, "TextOperationScopeSolution")
        ' UpdateCaptions builds the four captions that carry current names, so they are not set by
        ' SetLocalizedCaption here.
        Me.UpdateCaptions()
        FormLayout.SetLocalizedCaption(m_host, RadioSelectedText, "TextOperationScopeSelectedText")
        FormLayout.SetLocalizedCaption(m_host, RadioProjects, "TextOperationScopeSelectedProjects")
        FormLayout.SetLocalizedCaption(m_host, RadioFiles, "TextOperationScopeSelectedFiles")
        FormLayout.SetLocalizedCaption(m_host, RadioOpenFiles, "TextOperationScopeOpenFiles")
        FormLayout.SetLocalizedCaption(m_host, RadioFilesMatchingRegEx, "TextOperationScopeFilesWithNameMatchingRegEx")

        ' Both dialog buttons are placed just right of the wider of the two radio captions, so
        ' they stay in one column and clear of either caption after localization changes its
        ' length.
        Dim buttonLeft As Integer = Math.Max(RadioFiles.Right, RadioProjects.Right)
        ButtonFiles.Left = buttonLeft
        ButtonProjects.Left = buttonLeft
        FormLayout.AlignVerticallyTo(ButtonProjects, RadioProjects)
        FormLayout.AlignVerticallyTo(ButtonFiles, RadioFiles)
    End Sub

    ''' <summary>
    ''' Checks the selected-files radio button and opens the dialog on the shared file list.
    ''' Exceptions are shown through the host instead of escaping the click handler.
    ''' </summary>
    Private Sub ButtonFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFiles.Click
        Try
            RadioFiles.Checked = True
            Using dialog As New ScopeItemsDialog()
                dialog.ShowSelection(Me.FindForm(), m_host, m_operation, m_selectedProjectItems)
            End Using
        Catch ex As Exception
            m_host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub ButtonProjects_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonProjects.Click
        Try
            ' Checks the selected-projects radio button and opens the dialog on the shared project
            ' list.
            RadioProjects.Checked = True
            Dim dialog As New ScopeItemsDialog()
            dialog.ShowSelection(Me.FindForm(), m_host, m_operation, m_selectedProjects)
            dialog.Dispose()
        Catch ex As Exception
            m_host.ShowException(ex, "")
        End Try
    End Sub

    Private Sub TextFileNamePattern_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles TextFileNamePattern.Enter
        Try
            ' Entering the pattern box selects the pattern scope, so whatever is typed there is
            ' what ApplyScope reads.
            RadioFilesMatchingRegEx.Checked = True
        Catch ex As Exception
            m_host.ShowException(ex, "")
        End Try
    End Sub
End Class
