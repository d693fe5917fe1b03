<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InsertExpressionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ExpressionList As System.Windows.Forms.ListView
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PreviousVariablesLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents VariableNameBox As System.Windows.Forms.TextBox
    Friend WithEvents VariableLabel As System.Windows.Forms.Label
    Friend WithEvents ExplanationPanel As System.Windows.Forms.Panel
    Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
    Friend WithEvents FeaturePicture As System.Windows.Forms.PictureBox
    Friend WithEvents SeparatorLine As SeparatorLine

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ExpressionList = New System.Windows.Forms.ListView()
        Me.DescriptionColumn = New System.Windows.Forms.ColumnHeader()
        Me.ValueColumn = New System.Windows.Forms.ColumnHeader()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.VariableNameBox = New System.Windows.Forms.TextBox()
        Me.VariableLabel = New System.Windows.Forms.Label()
        Me.PreviousVariablesLabel = New System.Windows.Forms.Label()
        Me.ExplanationPanel = New System.Windows.Forms.Panel()
        Me.ExplanationLabel = New System.Windows.Forms.Label()
        Me.FeaturePicture = New System.Windows.Forms.PictureBox()
        Me.SeparatorLine = New SeparatorLine()
        Me.ExplanationPanel.SuspendLayout()
        CType(Me.FeaturePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExpressionList
        '
        Me.ExpressionList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExpressionList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DescriptionColumn, Me.ValueColumn})
        Me.ExpressionList.FullRowSelect = True
        Me.ExpressionList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ExpressionList.HideSelection = False
        Me.ExpressionList.Location = New System.Drawing.Point(6, 120)
        Me.ExpressionList.MultiSelect = False
        Me.ExpressionList.Name = "ListViewExpressions"
        Me.ExpressionList.Size = New System.Drawing.Size(498, 112)
        Me.ExpressionList.TabIndex = 4
        Me.ExpressionList.UseCompatibleStateImageBehavior = False
        Me.ExpressionList.View = System.Windows.Forms.View.Details
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.Text = ""
        '
        'ValueColumn
        '
        Me.ValueColumn.Text = ""
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(413, 239)
        Me.CancelButton.Name = "ButtonCancel"
        Me.CancelButton.Size = New System.Drawing.Size(92, 24)
        Me.CancelButton.TabIndex = 6
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(317, 239)
        Me.OkButton.Name = "ButtonOK"
        Me.OkButton.Size = New System.Drawing.Size(92, 24)
        Me.OkButton.TabIndex = 5
        '
        'VariableNameBox
        '
        Me.VariableNameBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VariableNameBox.Location = New System.Drawing.Point(192, 59)
        Me.VariableNameBox.Name = "TextBoxUserDefinedVariable"
        Me.VariableNameBox.Size = New System.Drawing.Size(312, 20)
        Me.VariableNameBox.TabIndex = 2
        '
        'VariableLabel
        '
        Me.VariableLabel.Location = New System.Drawing.Point(8, 61)
        Me.VariableLabel.Name = "LabelUserDefinedVariable"
        Me.VariableLabel.Size = New System.Drawing.Size(168, 20)
        Me.VariableLabel.TabIndex = 1
        '
        'PreviousVariablesLabel
        '
        Me.PreviousVariablesLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreviousVariablesLabel.Location = New System.Drawing.Point(8, 97)
        Me.PreviousVariablesLabel.Name = "LabelPreviousUserDefinedVariables"
        Me.PreviousVariablesLabel.Size = New System.Drawing.Size(496, 20)
        Me.PreviousVariablesLabel.TabIndex = 3
        '
        'ExplanationPanel
        '
        Me.ExplanationPanel.BackColor = System.Drawing.Color.White
        Me.ExplanationPanel.Controls.Add(Me.ExplanationLabel)
        Me.ExplanationPanel.Controls.Add(Me.FeaturePicture)
        Me.ExplanationPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExplanationPanel.Location = New System.Drawing.Point(0, 0)
        Me.ExplanationPanel.Name = "PanelExplanation"
        Me.ExplanationPanel.Size = New System.Drawing.Size(512, 48)
        Me.ExplanationPanel.TabIndex = 0
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExplanationLabel.Location = New System.Drawing.Point(64, 8)
        Me.ExplanationLabel.Name = "LabelExplanation"
        Me.ExplanationLabel.Size = New System.Drawing.Size(438, 32)
        Me.ExplanationLabel.TabIndex = 0
        '
        'FeaturePicture
        '
        Me.FeaturePicture.Location = New System.Drawing.Point(11, 8)
        Me.FeaturePicture.Name = "PictureBoxFeature"
        Me.FeaturePicture.Size = New System.Drawing.Size(32, 32)
        Me.FeaturePicture.TabIndex = 0
        Me.FeaturePicture.TabStop = False
        '
        'SeparatorLine
        '
        Me.SeparatorLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeparatorLine.Location = New System.Drawing.Point(0, 48)
        Me.SeparatorLine.Name = "LineSeparator"
        Me.SeparatorLine.Size = New System.Drawing.Size(512, 2)
        Me.SeparatorLine.TabIndex = 9
        Me.SeparatorLine.TabStop = False
        '
        'InsertExpressionForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(512, 270)
        Me.Controls.Add(Me.SeparatorLine)
        Me.Controls.Add(Me.ExplanationPanel)
        Me.Controls.Add(Me.PreviousVariablesLabel)
        Me.Controls.Add(Me.VariableLabel)
        Me.Controls.Add(Me.VariableNameBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ExpressionList)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInsertExpression"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ChrW(160)
        Me.ExplanationPanel.ResumeLayout(False)
        CType(Me.FeaturePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
