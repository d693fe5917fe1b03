<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class ControlExplorerPanel
    Inherits AssistantUserControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            Me.m_propertyGrid.SelectedObject = Nothing
            Me.m_propertyGrid.Site = Nothing

            Me.m_propertyGrid.Dispose()

            If Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Me.MostUsedPanel = New System.Windows.Forms.Panel
        Me.CustomizeButton = New System.Windows.Forms.Button
        Me.MostUsedLabel = New System.Windows.Forms.Label
        Me.InfoTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainSplitter = New System.Windows.Forms.SplitContainer
        Me.ButtonStrip = New System.Windows.Forms.ToolStrip
        Me.MostUsedPanel.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        Me.SuspendLayout()
        '
        'MostUsedPanel
        '
        Me.MostUsedPanel.Controls.Add(Me.CustomizeButton)
        Me.MostUsedPanel.Controls.Add(Me.MostUsedLabel)
        Me.MostUsedPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MostUsedPanel.Location = New System.Drawing.Point(0, 0)
        Me.MostUsedPanel.Name = "PanelMostUsedProperties"
        Me.MostUsedPanel.Size = New System.Drawing.Size(256, 32)
        Me.MostUsedPanel.TabIndex = 0
        '
        'CustomizeButton
        '
        Me.CustomizeButton.Location = New System.Drawing.Point(152, 1)
        Me.CustomizeButton.Name = "ButtonCustomize"
        Me.CustomizeButton.Size = New System.Drawing.Size(104, 22)
        Me.CustomizeButton.TabIndex = 1
        '
        'MostUsedLabel
        '
        Me.MostUsedLabel.Location = New System.Drawing.Point(6, 4)
        Me.MostUsedLabel.Name = "LabelMostUsedProperties"
        Me.MostUsedLabel.Size = New System.Drawing.Size(146, 20)
        Me.MostUsedLabel.TabIndex = 0
        '
        'MainSplitter
        '
        Me.MainSplitter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainSplitter.Location = New System.Drawing.Point(0, 28)
        Me.MainSplitter.Name = "SplitContainer"
        Me.MainSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.MainSplitter.Panel1MinSize = 100
        Me.MainSplitter.Panel2.Controls.Add(Me.MostUsedPanel)
        Me.MainSplitter.Panel2MinSize = 100
        Me.MainSplitter.Size = New System.Drawing.Size(256, 508)
        Me.MainSplitter.SplitterDistance = 217
        Me.MainSplitter.SplitterWidth = 6
        Me.MainSplitter.TabIndex = 2
        '
        'ButtonStrip
        '
        Me.ButtonStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ButtonStrip.Location = New System.Drawing.Point(0, 0)
        Me.ButtonStrip.Name = "ToolStripButtons"
        Me.ButtonStrip.Size = New System.Drawing.Size(256, 25)
        Me.ButtonStrip.TabIndex = 3
        '
        'ControlExplorer
        '
        Me.Controls.Add(Me.ButtonStrip)
        Me.Controls.Add(Me.MainSplitter)
        Me.Name = "ControlExplorer"
        Me.Size = New System.Drawing.Size(256, 536)
        Me.MostUsedPanel.ResumeLayout(False)
        Me.MainSplitter.Panel2.ResumeLayout(False)
        Me.MainSplitter.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents InfoTip As System.Windows.Forms.ToolTip
    Friend WithEvents MostUsedPanel As System.Windows.Forms.Panel
    Friend WithEvents MostUsedLabel As System.Windows.Forms.Label
    Friend WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents CustomizeButton As System.Windows.Forms.Button
    Friend WithEvents ButtonStrip As System.Windows.Forms.ToolStrip

End Class
