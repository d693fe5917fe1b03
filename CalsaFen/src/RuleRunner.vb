Imports System.Windows.Forms

''' <summary>
''' Runs the review a rule belongs to, over the solution, after showing the rule. The results go
''' to the quality review results window as for any review run.
''' </summary>
Friend Class RuleRunner
    Inherits Form

    Private ReadOnly _runButton As New Button()
    Private ReadOnly _closeButton As New Button()
    Private ReadOnly _buttons As New Panel()

    Public Sub New()
        MyBase.New()
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False

        _buttons.Dock = DockStyle.Bottom
        _buttons.Height = 40
        _closeButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _closeButton.DialogResult = DialogResult.Cancel
        _runButton.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        _runButton.DialogResult = DialogResult.OK
        _buttons.Controls.Add(_runButton)
        _buttons.Controls.Add(_closeButton)
        Me.AcceptButton = _runButton
        Me.CancelButton = _closeButton
    End Sub

    ''' <summary>
    ''' Shows the rule in its editor (read-only) and, when the user confirms, runs the review whose
    ''' settings page is of type pageType with that review alone selected.
    ''' </summary>
    ''' <param name="ruleType">The type of the rule editor, a RuleEditor.</param>
    ''' <param name="conditionTypes">The kind of the rules.</param>
    Friend Sub Run(ByVal host As AddInHost, ByVal pageType As Type, ByVal rule As RuleNode, ByVal ruleType As Type, ByVal conditionTypes As Definitions.ConditionTypes)
        Dim command As ElementCommand = TryCast(host.GetCommand("ReviewQuality"), ElementCommand)
        If command Is Nothing Then Return
        Dim reviewCommand As ReviewQualityCommand = TryCast(command.Source, ReviewQualityCommand)
        If reviewCommand Is Nothing Then Return

        Dim review As ReviewItem = Nothing
        For Each candidate As ReviewItem In reviewCommand.GetRules().Values
            If candidate.CreatePage().GetType() Is pageType Then
                review = candidate
                Exit For
            End If
        Next
        If review Is Nothing Then Return

        Dim editor As RuleEditor = DirectCast(Activator.CreateInstance(ruleType), RuleEditor)
        editor.Dock = DockStyle.Fill
        Me.ClientSize = New Drawing.Size(editor.Width, editor.Height + _buttons.Height)
        Me.Text = review.Title
        _runButton.Text = StringHelpers.RemoveAccelerators(host.GetString("TextCommandReviewQuality"))
        _runButton.AutoSize = True
        _closeButton.Text = host.GetString("TextCancel")
        _closeButton.Location = New Drawing.Point(Me.ClientSize.Width - _closeButton.Width - 8, 8)
        _runButton.Location = New Drawing.Point(_closeButton.Left - _runButton.PreferredSize.Width - 8, 8)
        Me.Controls.Add(editor)
        Me.Controls.Add(_buttons)
        editor.LoadRule(host, rule, True)

        If Me.ShowDialog() = DialogResult.OK Then
            Dim selection As New QualityReviewSelection(reviewCommand, AddInSupport.ActivationState.Active)
            selection.SelectedReviews.Add(review)
            reviewCommand.RunCommandOnCurrent(selection)
        End If
    End Sub

End Class
