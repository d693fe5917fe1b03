''' <summary>
''' Result pane with a command to show code elements
''' </summary>
''' <remarks></remarks>
Partial Class ShowCodeElementsOption

    ''' <summary>
    ''' Key under which the toggle is registered and later looked up, both to read its checked state
    ''' and to set it.
    ''' </summary>
    Friend Const ShowCodeElementsCommandName As String = "ID_SHOW_CODE_ELEMENTS"

    '*******************************************************************************
    'Purpose: Register the commands
    '*******************************************************************************
    Protected Overrides Sub RegisterCommands()
        MyBase.RegisterCommands()
        ' Adds a toolbar toggle that starts unchecked. LoadTreeData later sets its checked state
        ' to match the tree's command.
        Me.ResultsWindow().Commands.AddCommand(ShowCodeElementsCommandName, "TextShowCodeElements", 7, Definitions.CheckState3.Unchecked, Definitions.CommandGroup.Toolbar, Definitions.CommandFlags.Toggle, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides Sub QueryCommandState(ByVal commandName As String, ByRef enabled As Boolean)
        Dim tree As ResultTreeView

        Select Case commandName
            ' The toggle is enabled only while a result tree exists; otherwise enabled keeps
            ' whatever value the caller passed in.
            Case ShowCodeElementsCommandName
                tree = Me.GetTreeView()
                If tree IsNot Nothing Then
                    enabled = True
                End If

            Case Else
                MyBase.QueryCommandState(commandName, enabled)
        End Select
    End Sub

    Protected Overrides Sub ExecuteCommand(ByVal commandName As String)
        Dim isChecked As Boolean
        Dim tree As ResultTreeView
        Dim configurable As ConfigurableCommandBase

        Select Case commandName
            Case ShowCodeElementsCommandName
                tree = Me.GetTreeView()
                If tree IsNot Nothing Then
                    ' The tree's command must be a ConfigurableCommandBase, or CType throws. The
                    ' toggle's checked state picks the CodeElements or Normal insert mode.
                    configurable = CType(tree.Command(), ConfigurableCommandBase)
                    isChecked = Me.ResultsWindow().Commands.Item(ShowCodeElementsCommandName).Checked
                    If isChecked Then
                        configurable.InsertMode = AddInSupport.InsertMode.CodeElements
                    Else
                        configurable.InsertMode = AddInSupport.InsertMode.Normal
                    End If
                    ' Refreshes the shown item so the new insert mode takes effect at once.
                    Me.ShowSelectedItem()
                End If

            Case Else
                MyBase.ExecuteCommand(commandName)
        End Select
    End Sub

    Protected Overrides Sub LoadTreeData(ByVal operation As ContextualOperation, ByVal command As CommandBase2, ByVal reason As Definitions.ActivationReason)
        MyBase.LoadTreeData(operation, command, reason)
        ' After the base class loads the tree, the toggle is synced to the command's insert mode,
        ' so its check mark reflects the current tree.
        If IsShowingCodeElements() Then
            Me.ResultsWindow().Commands.Item(ShowCodeElementsCommandName).Checked = True
        Else
            Me.ResultsWindow().Commands.Item(ShowCodeElementsCommandName).Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there is no tree; otherwise True only when the tree's command is in
    ''' CodeElements insert mode.
    ''' </summary>
    Private Function IsShowingCodeElements() As Boolean
        Dim result As Boolean = False
        Dim tree As ResultTreeView = Me.GetTreeView()

        If tree IsNot Nothing Then
            Dim configurable As ConfigurableCommandBase = CType(tree.Command(), ConfigurableCommandBase)
            If configurable.InsertMode = AddInSupport.InsertMode.CodeElements Then
                result = True
            Else
                result = False
            End If
        End If

        Return result
    End Function

End Class
