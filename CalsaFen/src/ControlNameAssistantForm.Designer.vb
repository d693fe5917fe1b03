<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlNameAssistantForm
    Inherits AssistantUserControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents AssistantPanel As System.Windows.Forms.Panel
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents TextLabel As System.Windows.Forms.Label
    Friend WithEvents ScrollablePanel As System.Windows.Forms.Panel
    Friend WithEvents ContentSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents GenerateNameCheckBox As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AssistantPanel = New System.Windows.Forms.Panel
        Me.NameLabel = New System.Windows.Forms.Label
        Me.TextLabel = New System.Windows.Forms.Label
        Me.ScrollablePanel = New System.Windows.Forms.Panel
        Me.GenerateNameCheckBox = New System.Windows.Forms.CheckBox
        Me.ContentSplitter = New System.Windows.Forms.SplitContainer
        Me.AssistantPanel.SuspendLayout()
        Me.ScrollablePanel.SuspendLayout()
        Me.ContentSplitter.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelAssistant
        '
        Me.AssistantPanel.Controls.Add(Me.NameLabel)
        Me.AssistantPanel.Controls.Add(Me.TextLabel)
        Me.AssistantPanel.Controls.Add(Me.ScrollablePanel)
        Me.AssistantPanel.Controls.Add(Me.GenerateNameCheckBox)
        Me.AssistantPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AssistantPanel.Location = New System.Drawing.Point(0, 0)
        Me.AssistantPanel.Name = "PanelAssistant"
        Me.AssistantPanel.Size = New System.Drawing.Size(492, 476)
        Me.AssistantPanel.TabIndex = 0
        '
        'LabelName
        '
        Me.NameLabel.Location = New System.Drawing.Point(238, 33)
        Me.NameLabel.Name = "LabelName"
        Me.NameLabel.Size = New System.Drawing.Size(207, 20)
        Me.NameLabel.TabIndex = 6
        '
        'LabelText
        '
        Me.TextLabel.Location = New System.Drawing.Point(1, 33)
        Me.TextLabel.Name = "LabelText"
        Me.TextLabel.Size = New System.Drawing.Size(128, 20)
        Me.TextLabel.TabIndex = 5
        '
        'PanelScrollable
        '
        Me.ScrollablePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ScrollablePanel.AutoScroll = True
        Me.ScrollablePanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ScrollablePanel.Controls.Add(Me.ContentSplitter)
        Me.ScrollablePanel.Location = New System.Drawing.Point(1, 56)
        Me.ScrollablePanel.Name = "PanelScrollable"
        Me.ScrollablePanel.Size = New System.Drawing.Size(491, 416)
        Me.ScrollablePanel.TabIndex = 7
        '
        'CheckBoxGenerateControlNameFromControlText
        '
        Me.GenerateNameCheckBox.Checked = True
        Me.GenerateNameCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GenerateNameCheckBox.Location = New System.Drawing.Point(8, 7)
        Me.GenerateNameCheckBox.Name = "CheckBoxGenerateControlNameFromControlText"
        Me.GenerateNameCheckBox.Size = New System.Drawing.Size(480, 20)
        Me.GenerateNameCheckBox.TabIndex = 4
        '
        'SplitContainer
        '
        Me.ContentSplitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ContentSplitter.Location = New System.Drawing.Point(0, 0)
        Me.ContentSplitter.Name = "SplitContainer"
        Me.ContentSplitter.Panel1MinSize = 100
        Me.ContentSplitter.Panel2MinSize = 100
        Me.ContentSplitter.Size = New System.Drawing.Size(487, 292)
        Me.ContentSplitter.SplitterDistance = 162
        Me.ContentSplitter.SplitterWidth = 6
        Me.ContentSplitter.TabIndex = 1
        '
        'ControlNameAssistant
        '
        Me.Controls.Add(Me.AssistantPanel)
        Me.Name = "ControlNameAssistant"
        Me.Size = New System.Drawing.Size(492, 476)
        Me.AssistantPanel.ResumeLayout(False)
        Me.ScrollablePanel.ResumeLayout(False)
        Me.ContentSplitter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
