<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RuleEditorPropertyPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CollectionPanel = New System.Windows.Forms.Panel()
        Me.CollectionCountBox = New System.Windows.Forms.NumericUpDown()
        Me.CollectionCountOperator = New CalsaFen.OwnerDrawComboBox()
        Me.CollectionItemOperator = New CalsaFen.OwnerDrawComboBox()
        Me.CollectionItemLabel = New System.Windows.Forms.Label()
        Me.CollectionEditor = New CalsaFen.CollectionEditorControl()
        Me.CollectionItemRadio = New System.Windows.Forms.RadioButton()
        Me.CollectionCountRadio = New System.Windows.Forms.RadioButton()
        Me.ObjectPanel = New System.Windows.Forms.Panel()
        Me.ObjectLabel = New System.Windows.Forms.Label()
        Me.ObjectConditionEditor = New CalsaFen.ConditionEditorControl()
        Me.CollectionPanel.SuspendLayout()
        CType(Me.CollectionCountBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ObjectPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CollectionPanel
        '
        Me.CollectionPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.CollectionCountBox, Me.CollectionCountOperator, Me.CollectionItemOperator, Me.CollectionItemLabel, Me.CollectionEditor, Me.CollectionItemRadio, Me.CollectionCountRadio})
        Me.CollectionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CollectionPanel.Name = "PanelCollection"
        Me.CollectionPanel.Size = New System.Drawing.Size(600, 280)
        Me.CollectionPanel.TabIndex = 0
        '
        'CollectionCountBox
        '
        Me.CollectionCountBox.Location = New System.Drawing.Point(120, 49)
        Me.CollectionCountBox.Name = "NumericUpDownCollectionCount"
        Me.CollectionCountBox.Size = New System.Drawing.Size(64, 20)
        Me.CollectionCountBox.TabIndex = 9
        '
        'CollectionCountOperator
        '
        Me.CollectionCountOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CollectionCountOperator.Location = New System.Drawing.Point(24, 49)
        Me.CollectionCountOperator.Name = "ComboBoxCollectionCountOperator"
        Me.CollectionCountOperator.Size = New System.Drawing.Size(88, 21)
        Me.CollectionCountOperator.TabIndex = 7
        '
        'CollectionItemOperator
        '
        Me.CollectionItemOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CollectionItemOperator.Location = New System.Drawing.Point(24, 110)
        Me.CollectionItemOperator.Name = "ComboBoxCollectionItemConditionsOperator"
        Me.CollectionItemOperator.Size = New System.Drawing.Size(115, 21)
        Me.CollectionItemOperator.TabIndex = 5
        '
        'CollectionItemLabel
        '
        Me.CollectionItemLabel.Location = New System.Drawing.Point(144, 112)
        Me.CollectionItemLabel.Name = "LabelCollectionItem"
        Me.CollectionItemLabel.Size = New System.Drawing.Size(328, 20)
        Me.CollectionItemLabel.TabIndex = 6
        '
        'CollectionEditor
        '
        Me.CollectionEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionEditor.Location = New System.Drawing.Point(23, 136)
        Me.CollectionEditor.Name = "CollectionEditorWithToolbarCollectionItemConditions"
        Me.CollectionEditor.Size = New System.Drawing.Size(567, 138)
        Me.CollectionEditor.TabIndex = 4
        '
        'CollectionItemRadio
        '
        Me.CollectionItemRadio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionItemRadio.Location = New System.Drawing.Point(8, 80)
        Me.CollectionItemRadio.Name = "RadioButtonCollectionItem"
        Me.CollectionItemRadio.Size = New System.Drawing.Size(576, 24)
        Me.CollectionItemRadio.TabIndex = 1
        '
        'CollectionCountRadio
        '
        Me.CollectionCountRadio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionCountRadio.Checked = True
        Me.CollectionCountRadio.Location = New System.Drawing.Point(7, 5)
        Me.CollectionCountRadio.Name = "RadioButtonCollectionCount"
        Me.CollectionCountRadio.Size = New System.Drawing.Size(577, 35)
        Me.CollectionCountRadio.TabIndex = 0
        Me.CollectionCountRadio.TabStop = True
        '
        'ObjectPanel
        '
        Me.ObjectPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.ObjectLabel, Me.ObjectConditionEditor})
        Me.ObjectPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectPanel.Name = "PanelObjectProperties"
        Me.ObjectPanel.Size = New System.Drawing.Size(600, 280)
        Me.ObjectPanel.TabIndex = 3
        '
        'ObjectLabel
        '
        Me.ObjectLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectLabel.Location = New System.Drawing.Point(0, 8)
        Me.ObjectLabel.Name = "LabelObjectProperties"
        Me.ObjectLabel.Size = New System.Drawing.Size(568, 24)
        Me.ObjectLabel.TabIndex = 1
        '
        'ObjectConditionEditor
        '
        Me.ObjectConditionEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectConditionEditor.Location = New System.Drawing.Point(0, 32)
        Me.ObjectConditionEditor.Name = "ConditionUIControlObjectProperties"
        Me.ObjectConditionEditor.Size = New System.Drawing.Size(600, 248)
        Me.ObjectConditionEditor.TabIndex = 0
        '
        'RuleEditorPropertyPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ObjectPanel, Me.CollectionPanel})
        Me.Name = "ProgrammingRuleEditorPropertyPage"
        Me.Size = New System.Drawing.Size(600, 280)
        Me.CollectionPanel.ResumeLayout(False)
        CType(Me.CollectionCountBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ObjectPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CollectionPanel As System.Windows.Forms.Panel
    Friend WithEvents CollectionCountBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents CollectionCountOperator As CalsaFen.OwnerDrawComboBox
    Friend WithEvents CollectionItemOperator As CalsaFen.OwnerDrawComboBox
    Friend WithEvents CollectionItemLabel As System.Windows.Forms.Label
    Friend WithEvents CollectionEditor As CalsaFen.CollectionEditorControl
    Friend WithEvents CollectionItemRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CollectionCountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ObjectPanel As System.Windows.Forms.Panel
    Friend WithEvents ObjectLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectConditionEditor As CalsaFen.ConditionEditorControl
End Class
