<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class TabIndexAssistantView

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents AutomaticButton As System.Windows.Forms.Button
    Friend WithEvents TabIndexList As System.Windows.Forms.ListView
    Friend WithEvents ControlColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents TextColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabIndexColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents MarkCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.AutomaticButton = New System.Windows.Forms.Button()
        Me.TabIndexList = New System.Windows.Forms.ListView()
        Me.ControlColumn = New System.Windows.Forms.ColumnHeader()
        Me.TextColumn = New System.Windows.Forms.ColumnHeader()
        Me.TabIndexColumn = New System.Windows.Forms.ColumnHeader()
        Me.MarkCheckBox = New System.Windows.Forms.CheckBox()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.AutomaticButton)
        Me.ContentPanel.Controls.Add(Me.TabIndexList)
        Me.ContentPanel.Controls.Add(Me.MarkCheckBox)
        Me.ContentPanel.Controls.Add(Me.MoveDownButton)
        Me.ContentPanel.Controls.Add(Me.MoveUpButton)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "PanelTabIndex"
        Me.ContentPanel.Size = New System.Drawing.Size(256, 370)
        Me.ContentPanel.TabIndex = 5
        '
        'AutomaticButton
        '
        Me.AutomaticButton.Location = New System.Drawing.Point(49, 2)
        Me.AutomaticButton.Name = "ButtonAutomatic"
        Me.AutomaticButton.Size = New System.Drawing.Size(117, 22)
        Me.AutomaticButton.TabIndex = 8
        '
        'TabIndexList
        '
        Me.TabIndexList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabIndexList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ControlColumn, Me.TextColumn, Me.TabIndexColumn})
        Me.TabIndexList.FullRowSelect = True
        Me.TabIndexList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TabIndexList.HideSelection = False
        Me.TabIndexList.Location = New System.Drawing.Point(0, 49)
        Me.TabIndexList.MultiSelect = False
        Me.TabIndexList.Name = "ListViewTabIndex"
        Me.TabIndexList.Size = New System.Drawing.Size(256, 320)
        Me.TabIndexList.TabIndex = 5
        Me.TabIndexList.UseCompatibleStateImageBehavior = False
        Me.TabIndexList.View = System.Windows.Forms.View.Details
        '
        'ControlColumn
        '
        Me.ControlColumn.Text = ""
        '
        'TextColumn
        '
        Me.TextColumn.Text = ""
        '
        'TabIndexColumn
        '
        Me.TabIndexColumn.Text = ""
        '
        'MarkCheckBox
        '
        Me.MarkCheckBox.Checked = True
        Me.MarkCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MarkCheckBox.Location = New System.Drawing.Point(3, 26)
        Me.MarkCheckBox.Name = "CheckBoxMarkControlsWithWrongTabIndex"
        Me.MarkCheckBox.Size = New System.Drawing.Size(252, 20)
        Me.MarkCheckBox.TabIndex = 9
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Location = New System.Drawing.Point(25, 2)
        Me.MoveDownButton.Name = "ButtonMoveDown"
        Me.MoveDownButton.Size = New System.Drawing.Size(22, 22)
        Me.MoveDownButton.TabIndex = 7
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Location = New System.Drawing.Point(1, 2)
        Me.MoveUpButton.Name = "ButtonMoveUp"
        Me.MoveUpButton.Size = New System.Drawing.Size(22, 22)
        Me.MoveUpButton.TabIndex = 6
        '
        'TabIndexAssistantView
        '
        Me.Controls.Add(Me.ContentPanel)
        Me.Name = "TabIndexAssistant"
        Me.Size = New System.Drawing.Size(256, 370)
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
