<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsTabPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SplitView As System.Windows.Forms.SplitContainer
    Private WithEvents TreeViewFeatures As System.Windows.Forms.TreeView
    Private WithEvents PanelBottom As System.Windows.Forms.Panel
    Private WithEvents TextBoxLocation As System.Windows.Forms.TextBox
    Private WithEvents LinkLabelLocation As System.Windows.Forms.LinkLabel
    Private WithEvents CheckBoxReadOnly As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TreeViewFeatures = New System.Windows.Forms.TreeView()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.CheckBoxReadOnly = New System.Windows.Forms.CheckBox()
        Me.LinkLabelLocation = New System.Windows.Forms.LinkLabel()
        Me.TextBoxLocation = New System.Windows.Forms.TextBox()
        Me.SplitView = New System.Windows.Forms.SplitContainer()
        Me.PanelBottom.SuspendLayout()
        Me.SplitView.Panel1.SuspendLayout()
        Me.SplitView.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeViewFeatures
        '
        Me.TreeViewFeatures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewFeatures.FullRowSelect = True
        Me.TreeViewFeatures.HideSelection = False
        Me.TreeViewFeatures.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewFeatures.Name = "TreeViewFeatures"
        Me.TreeViewFeatures.ShowLines = False
        Me.TreeViewFeatures.ShowPlusMinus = False
        Me.TreeViewFeatures.Size = New System.Drawing.Size(248, 384)
        Me.TreeViewFeatures.TabIndex = 0
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.CheckBoxReadOnly)
        Me.PanelBottom.Controls.Add(Me.LinkLabelLocation)
        Me.PanelBottom.Controls.Add(Me.TextBoxLocation)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 384)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(744, 32)
        Me.PanelBottom.TabIndex = 1
        '
        'CheckBoxReadOnly
        '
        Me.CheckBoxReadOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxReadOnly.Location = New System.Drawing.Point(656, 5)
        Me.CheckBoxReadOnly.Name = "CheckBoxReadOnly"
        Me.CheckBoxReadOnly.Size = New System.Drawing.Size(80, 24)
        Me.CheckBoxReadOnly.TabIndex = 2
        '
        'LinkLabelLocation
        '
        Me.LinkLabelLocation.Location = New System.Drawing.Point(1, 5)
        Me.LinkLabelLocation.Name = "LinkLabelLocation"
        Me.LinkLabelLocation.Size = New System.Drawing.Size(64, 20)
        Me.LinkLabelLocation.TabIndex = 0
        '
        'TextBoxLocation
        '
        Me.TextBoxLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxLocation.Location = New System.Drawing.Point(88, 5)
        Me.TextBoxLocation.Name = "TextBoxLocation"
        Me.TextBoxLocation.ReadOnly = True
        Me.TextBoxLocation.Size = New System.Drawing.Size(552, 20)
        Me.TextBoxLocation.TabIndex = 1
        '
        'SplitView
        '
        Me.SplitView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitView.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitView.Location = New System.Drawing.Point(0, 0)
        Me.SplitView.Name = "SplitContainerOptions"
        '
        'SplitView.Panel1
        '
        Me.SplitView.Panel1.Controls.Add(Me.TreeViewFeatures)
        Me.SplitView.Panel1MinSize = 100
        Me.SplitView.Panel2MinSize = 100
        Me.SplitView.Size = New System.Drawing.Size(744, 384)
        Me.SplitView.SplitterDistance = 248
        Me.SplitView.SplitterWidth = 6
        Me.SplitView.TabIndex = 0
        '
        'OptionsTabPage
        '
        Me.Controls.Add(Me.SplitView)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "OptionsTabPage"
        Me.Size = New System.Drawing.Size(744, 416)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.SplitView.Panel1.ResumeLayout(False)
        Me.SplitView.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
