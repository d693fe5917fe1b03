' Adds a command to the results pane that opens the violation behind a selected result node.
' RegisterCommands adds the command, and QueryCommandState enables it only when the selected tree
' node's tag is a RuleNode. ExecuteCommand repeats that check before ViewRuleViolation finds the
' matching review by the node's prefix. If that review is a ViolationHandler, it is asked to show
' the violation. Other command names go to the base pane.
Imports System.Windows.Forms

Partial Friend Class RuleViolationResultPane
    Inherits MultiTreeResultPane

    Private Const csViewRuleViolation As String = "ID_VIEW_RULE_VIOLATION"

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub RegisterCommands()
        MyBase.RegisterCommands()

        ' The command needs an active source code document, appears as both a button and a menu
        ' item, and starts unchecked.
        Me.ResultsWindow().Commands.AddCommand(csViewRuleViolation, "TextViewRuleViolation", _
            11, _
            Definitions.CheckState3.Unchecked, _
            Definitions.CommandGroup.ButtonAndMenu, _
            Definitions.CommandFlags.NeedsActiveDocument Or Definitions.CommandFlags.NeedsSourceCodeDocument, _
            AddInSupport.CommandCategory.Custom)
    End Sub

    ''' <summary>
    ''' enabled is only ever set to True here; otherwise it keeps the value the caller passed in.
    ''' </summary>
    Protected Overrides Sub QueryCommandState(ByVal commandName As String, ByRef enabled As Boolean)
        Select Case commandName
            Case csViewRuleViolation
                Dim treeView As ResultTreeView = Me.GetTreeView()
                If treeView IsNot Nothing Then
                    Dim selectedNode As TreeNode = treeView.SelectedNode
                    If selectedNode IsNot Nothing Then
                        Dim symbolNode As SymbolTreeNode = DirectCast(selectedNode, SymbolTreeNode)
                        If symbolNode IsNot Nothing Then
                            If TypeOf symbolNode.GetTag() Is RuleNode Then
                                enabled = True
                            End If
                        End If
                    End If
                End If
            Case Else
                MyBase.QueryCommandState(commandName, enabled)
        End Select
    End Sub

    Protected Overrides Sub ExecuteCommand(ByVal commandName As String)
        Select Case commandName
            Case csViewRuleViolation
                Dim treeView As ResultTreeView = Me.GetTreeView()
                If treeView IsNot Nothing Then
                    Dim selectedNode As TreeNode = treeView.SelectedNode
                    If selectedNode IsNot Nothing Then
                        Dim symbolNode As SymbolTreeNode = DirectCast(selectedNode, SymbolTreeNode)
                        If symbolNode IsNot Nothing Then
                            If TypeOf symbolNode.GetTag() Is RuleNode Then
                                ViewRuleViolation(symbolNode, treeView.Context(), CType(treeView.Command(), CodeCommand))
                            End If
                        End If
                    End If
                End If
            Case Else
                MyBase.ExecuteCommand(commandName)
        End Select
    End Sub

    Private Sub ViewRuleViolation( _
                ByVal symbolNode As SymbolTreeNode, _
                ByVal operation As ContextualOperation, _
                ByVal commandResult As CodeCommand)

        If symbolNode IsNot Nothing Then
            If TypeOf symbolNode.GetTag() Is RuleNode Then
                Dim reviewCommand As ReviewQualityCommand
                Dim review As ReviewItem
                Dim rule As RuleNode = CType(symbolNode.GetTag(), RuleNode)
                reviewCommand = CType(Me.CurrentOperation(), ReviewQualityCommand)
                ' The node's prefix selects the review within the command result's rule set; a
                ' review that is not a ViolationHandler leads to no action.
                review = reviewCommand.FindRuleInSet(symbolNode.GetPrefix(), commandResult)
                If TypeOf review Is ViolationHandler Then
                    Dim handler As ViolationHandler = CType(review, ViolationHandler)
                    handler.ShowViolation(rule, operation)
                End If
            End If
        End If
    End Sub

End Class
