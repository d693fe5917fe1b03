<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextFindResultPane
    Inherits CalsaFen.ShowCodeElementsOption

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents ReplacePanel As System.Windows.Forms.Panel
    Friend WithEvents KeepOpenCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NewLineRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewTextRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ChangeAllButton As System.Windows.Forms.Button
    Friend WithEvents ChangeSelectedButton As System.Windows.Forms.Button
    Friend WithEvents ComposeButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceWithCombo As CalsaFen.OwnerDrawComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ReplacePanel = New System.Windows.Forms.Panel
        Me.KeepOpenCheckBox = New System.Windows.Forms.CheckBox
        Me.NewLineRadio = New System.Windows.Forms.RadioButton
        Me.NewTextRadio = New System.Windows.Forms.RadioButton
        Me.ChangeAllButton = New System.Windows.Forms.Button
        Me.ChangeSelectedButton = New System.Windows.Forms.Button
        Me.ComposeButton = New System.Windows.Forms.Button
        Me.ReplaceWithCombo = New CalsaFen.OwnerDrawComboBox
        Me.PanelStatusBar.SuspendLayout()
        Me.ReplacePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ResultTabs
        '
        Me.ResultTabs.ItemSize = New System.Drawing.Size(0, 18)
        Me.ResultTabs.Size = New System.Drawing.Size(808, 231)
        '
        'StatusStripFindResult
        '
        Me.StatusStripFindResult.Location = New System.Drawing.Point(0, 306)
        Me.StatusStripFindResult.Size = New System.Drawing.Size(808, 22)
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Size = New System.Drawing.Size(800, 16)
        '
        'PanelStatusBar
        '
        Me.PanelStatusBar.Location = New System.Drawing.Point(0, 282)
        Me.PanelStatusBar.Size = New System.Drawing.Size(808, 24)
        '
        'ReplacePanel
        '
        Me.ReplacePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReplacePanel.Controls.Add(Me.KeepOpenCheckBox)
        Me.ReplacePanel.Controls.Add(Me.NewLineRadio)
        Me.ReplacePanel.Controls.Add(Me.NewTextRadio)
        Me.ReplacePanel.Controls.Add(Me.ChangeAllButton)
        Me.ReplacePanel.Controls.Add(Me.ChangeSelectedButton)
        Me.ReplacePanel.Controls.Add(Me.ComposeButton)
        Me.ReplacePanel.Controls.Add(Me.ReplaceWithCombo)
        Me.ReplacePanel.Location = New System.Drawing.Point(4, 150)
        Me.ReplacePanel.Name = "PanelReplace"
        Me.ReplacePanel.Size = New System.Drawing.Size(801, 76)
        Me.ReplacePanel.TabIndex = 0
        '
        'KeepOpenCheckBox
        '
        Me.KeepOpenCheckBox.Location = New System.Drawing.Point(410, 54)
        Me.KeepOpenCheckBox.Name = "CheckBoxKeepModifiedDocumentOpen"
        Me.KeepOpenCheckBox.Size = New System.Drawing.Size(310, 20)
        Me.KeepOpenCheckBox.TabIndex = 6
        '
        'NewLineRadio
        '
        Me.NewLineRadio.Location = New System.Drawing.Point(8, 28)
        Me.NewLineRadio.Name = "RadioButtonNewLine"
        Me.NewLineRadio.Size = New System.Drawing.Size(288, 20)
        Me.NewLineRadio.TabIndex = 2
        '
        'NewTextRadio
        '
        Me.NewTextRadio.Checked = True
        Me.NewTextRadio.Location = New System.Drawing.Point(8, 3)
        Me.NewTextRadio.Name = "RadioButtonNewText"
        Me.NewTextRadio.Size = New System.Drawing.Size(288, 20)
        Me.NewTextRadio.TabIndex = 0
        Me.NewTextRadio.TabStop = True
        '
        'ChangeAllButton
        '
        Me.ChangeAllButton.Location = New System.Drawing.Point(204, 52)
        Me.ChangeAllButton.Name = "ButtonChangeAllNodes"
        Me.ChangeAllButton.Size = New System.Drawing.Size(200, 23)
        Me.ChangeAllButton.TabIndex = 5
        '
        'ChangeSelectedButton
        '
        Me.ChangeSelectedButton.Location = New System.Drawing.Point(1, 52)
        Me.ChangeSelectedButton.Name = "ButtonChangeSelectedNode"
        Me.ChangeSelectedButton.Size = New System.Drawing.Size(200, 23)
        Me.ChangeSelectedButton.TabIndex = 4
        '
        'ComposeButton
        '
        Me.ComposeButton.Location = New System.Drawing.Point(308, 26)
        Me.ComposeButton.Name = "ButtonComposeNewLine"
        Me.ComposeButton.Size = New System.Drawing.Size(224, 23)
        Me.ComposeButton.TabIndex = 3
        '
        'ReplaceWithCombo
        '
        Me.ReplaceWithCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReplaceWithCombo.DropDownWidth = 124
        Me.ReplaceWithCombo.Location = New System.Drawing.Point(308, 1)
        Me.ReplaceWithCombo.Name = "ComboBoxReplaceWith"
        Me.ReplaceWithCombo.Size = New System.Drawing.Size(492, 21)
        Me.ReplaceWithCombo.TabIndex = 1
        '
        'TextFindResultPane
        '
        Me.Controls.Add(Me.ReplacePanel)
        Me.Name = "TextFindResultPane"
        Me.Size = New System.Drawing.Size(808, 328)
        Me.Controls.SetChildIndex(Me.ResultTabs, 0)
        Me.Controls.SetChildIndex(Me.StatusStripFindResult, 0)
        Me.Controls.SetChildIndex(Me.PanelStatusBar, 0)
        Me.Controls.SetChildIndex(Me.ReplacePanel, 0)
        Me.PanelStatusBar.ResumeLayout(False)
        Me.ReplacePanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
