<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConditionEditorControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelValue = New System.Windows.Forms.Label()
        Me.TextBoxValue = New System.Windows.Forms.TextBox()
        Me.PanelValue = New System.Windows.Forms.Panel()
        Me.MultiValueEditor = New MultiValueEditor()
        Me.DateTimePickerValue = New System.Windows.Forms.DateTimePicker()
        Me.ComboBoxValue = New OwnerDrawComboBox()
        Me.NumericUpDownValue = New System.Windows.Forms.NumericUpDown()
        Me.ColorSelectorValue = New ColorSelector()
        Me.ListViewValues = New System.Windows.Forms.ListView()
        Me.SplitContainerOperator = New System.Windows.Forms.SplitContainer()
        Me.ComboBoxOperator = New OwnerDrawComboBox()
        Me.LabelOperator = New System.Windows.Forms.Label()
        Me.SplitContainerPropertyName = New System.Windows.Forms.SplitContainer()
        Me.LabelPropertyDescription = New System.Windows.Forms.Label()
        Me.LabelPropertyKindDescription = New System.Windows.Forms.Label()
        Me.LabelPropertyName = New System.Windows.Forms.Label()
        Me.ComboBoxPropertyName = New OwnerDrawComboBox()
        Me.PanelValue.SuspendLayout()
        CType(Me.NumericUpDownValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerOperator.Panel1.SuspendLayout()
        Me.SplitContainerOperator.Panel2.SuspendLayout()
        Me.SplitContainerOperator.SuspendLayout()
        Me.SplitContainerPropertyName.Panel1.SuspendLayout()
        Me.SplitContainerPropertyName.Panel2.SuspendLayout()
        Me.SplitContainerPropertyName.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelValue
        '
        Me.LabelValue.Location = New System.Drawing.Point(0, 8)
        Me.LabelValue.Name = "LabelValue"
        Me.LabelValue.Size = New System.Drawing.Size(109, 20)
        Me.LabelValue.TabIndex = 0
        '
        'TextBoxValue
        '
        Me.TextBoxValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxValue.Location = New System.Drawing.Point(0, 32)
        Me.TextBoxValue.Name = "TextBoxValue"
        Me.TextBoxValue.Size = New System.Drawing.Size(252, 20)
        Me.TextBoxValue.TabIndex = 1
        '
        'PanelValue
        '
        Me.PanelValue.Controls.Add(Me.MultiValueEditor)
        Me.PanelValue.Controls.Add(Me.DateTimePickerValue)
        Me.PanelValue.Controls.Add(Me.LabelValue)
        Me.PanelValue.Controls.Add(Me.ComboBoxValue)
        Me.PanelValue.Controls.Add(Me.NumericUpDownValue)
        Me.PanelValue.Controls.Add(Me.TextBoxValue)
        Me.PanelValue.Controls.Add(Me.ColorSelectorValue)
        Me.PanelValue.Controls.Add(Me.ListViewValues)
        Me.PanelValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelValue.Location = New System.Drawing.Point(0, 0)
        Me.PanelValue.Name = "PanelValue"
        Me.PanelValue.Size = New System.Drawing.Size(257, 160)
        Me.PanelValue.TabIndex = 2
        '
        'MultiValueEditor
        '
        Me.MultiValueEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MultiValueEditor.Location = New System.Drawing.Point(0, 32)
        Me.MultiValueEditor.Name = "MultiValueEditorString"
        Me.MultiValueEditor.Size = New System.Drawing.Size(257, 128)
        Me.MultiValueEditor.TabIndex = 7
        '
        'DateTimePickerValue
        '
        Me.DateTimePickerValue.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.DateTimePickerValue.Location = New System.Drawing.Point(0, 32)
        Me.DateTimePickerValue.Name = "DateTimePickerValue"
        Me.DateTimePickerValue.Size = New System.Drawing.Size(100, 20)
        Me.DateTimePickerValue.TabIndex = 6
        '
        'ComboBoxValue
        '
        Me.ComboBoxValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxValue.Location = New System.Drawing.Point(0, 32)
        Me.ComboBoxValue.Name = "ComboBoxValue"
        Me.ComboBoxValue.Size = New System.Drawing.Size(252, 21)
        Me.ComboBoxValue.TabIndex = 2
        '
        'NumericUpDownValue
        '
        Me.NumericUpDownValue.Location = New System.Drawing.Point(0, 32)
        Me.NumericUpDownValue.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.NumericUpDownValue.Minimum = New Decimal(New Integer() {10000000, 0, 0, -2147483648})
        Me.NumericUpDownValue.Name = "NumericUpDownValue"
        Me.NumericUpDownValue.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDownValue.TabIndex = 3
        '
        'ColorSelectorValue
        '
        Me.ColorSelectorValue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorSelectorValue.Location = New System.Drawing.Point(0, 32)
        Me.ColorSelectorValue.Name = "ColorSelectorPropertyValue"
        Me.ColorSelectorValue.Size = New System.Drawing.Size(252, 128)
        Me.ColorSelectorValue.TabIndex = 4
        '
        'ListViewValues
        '
        Me.ListViewValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewValues.CheckBoxes = True
        Me.ListViewValues.FullRowSelect = True
        Me.ListViewValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewValues.Location = New System.Drawing.Point(0, 32)
        Me.ListViewValues.Name = "ListViewValues"
        Me.ListViewValues.Size = New System.Drawing.Size(252, 128)
        Me.ListViewValues.TabIndex = 5
        Me.ListViewValues.UseCompatibleStateImageBehavior = False
        Me.ListViewValues.View = System.Windows.Forms.View.Details
        '
        'SplitContainerOperator
        '
        Me.SplitContainerOperator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerOperator.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerOperator.Name = "SplitContainerOperatorValue"
        '
        'SplitContainerOperator.Panel1
        '
        Me.SplitContainerOperator.Panel1.Controls.Add(Me.ComboBoxOperator)
        Me.SplitContainerOperator.Panel1.Controls.Add(Me.LabelOperator)
        Me.SplitContainerOperator.Panel1MinSize = 100
        '
        'SplitContainerOperator.Panel2
        '
        Me.SplitContainerOperator.Panel2.Controls.Add(Me.PanelValue)
        Me.SplitContainerOperator.Panel2MinSize = 100
        Me.SplitContainerOperator.Size = New System.Drawing.Size(394, 160)
        Me.SplitContainerOperator.SplitterDistance = 131
        Me.SplitContainerOperator.SplitterWidth = 6
        Me.SplitContainerOperator.TabIndex = 4
        '
        'ComboBoxOperator
        '
        Me.ComboBoxOperator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOperator.Location = New System.Drawing.Point(3, 32)
        Me.ComboBoxOperator.Name = "ComboBoxOperator"
        Me.ComboBoxOperator.Size = New System.Drawing.Size(125, 21)
        Me.ComboBoxOperator.TabIndex = 3
        '
        'LabelOperator
        '
        Me.LabelOperator.Location = New System.Drawing.Point(3, 8)
        Me.LabelOperator.Name = "LabelOperator"
        Me.LabelOperator.Size = New System.Drawing.Size(112, 20)
        Me.LabelOperator.TabIndex = 2
        '
        'SplitContainerPropertyName
        '
        Me.SplitContainerPropertyName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerPropertyName.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerPropertyName.Name = "SplitContainerPropertyName"
        '
        'SplitContainerPropertyName.Panel1
        '
        Me.SplitContainerPropertyName.Panel1.Controls.Add(Me.LabelPropertyDescription)
        Me.SplitContainerPropertyName.Panel1.Controls.Add(Me.LabelPropertyKindDescription)
        Me.SplitContainerPropertyName.Panel1.Controls.Add(Me.LabelPropertyName)
        Me.SplitContainerPropertyName.Panel1.Controls.Add(Me.ComboBoxPropertyName)
        Me.SplitContainerPropertyName.Panel1MinSize = 100
        '
        'SplitContainerPropertyName.Panel2
        '
        Me.SplitContainerPropertyName.Panel2.Controls.Add(Me.SplitContainerOperator)
        Me.SplitContainerPropertyName.Panel2MinSize = 100
        Me.SplitContainerPropertyName.Size = New System.Drawing.Size(600, 160)
        Me.SplitContainerPropertyName.SplitterDistance = 200
        Me.SplitContainerPropertyName.SplitterWidth = 6
        Me.SplitContainerPropertyName.TabIndex = 4
        '
        'LabelPropertyDescription
        '
        Me.LabelPropertyDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPropertyDescription.Location = New System.Drawing.Point(6, 88)
        Me.LabelPropertyDescription.Name = "LabelPropertyDescription"
        Me.LabelPropertyDescription.Size = New System.Drawing.Size(186, 64)
        Me.LabelPropertyDescription.TabIndex = 7
        '
        'LabelPropertyKindDescription
        '
        Me.LabelPropertyKindDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPropertyKindDescription.Location = New System.Drawing.Point(6, 56)
        Me.LabelPropertyKindDescription.Name = "LabelPropertyKindDescription"
        Me.LabelPropertyKindDescription.Size = New System.Drawing.Size(176, 23)
        Me.LabelPropertyKindDescription.TabIndex = 6
        '
        'LabelPropertyName
        '
        Me.LabelPropertyName.Location = New System.Drawing.Point(6, 8)
        Me.LabelPropertyName.Name = "LabelPropertyName"
        Me.LabelPropertyName.Size = New System.Drawing.Size(112, 20)
        Me.LabelPropertyName.TabIndex = 4
        '
        'ComboBoxPropertyName
        '
        Me.ComboBoxPropertyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxPropertyName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPropertyName.Location = New System.Drawing.Point(6, 32)
        Me.ComboBoxPropertyName.Name = "ComboBoxPropertyName"
        Me.ComboBoxPropertyName.Size = New System.Drawing.Size(188, 21)
        Me.ComboBoxPropertyName.Sorted = True
        Me.ComboBoxPropertyName.TabIndex = 5
        '
        'ConditionEditorControl
        '
        Me.Controls.Add(Me.SplitContainerPropertyName)
        Me.Name = "ConditionUIControl"
        Me.Size = New System.Drawing.Size(600, 160)
        Me.PanelValue.ResumeLayout(False)
        Me.PanelValue.PerformLayout()
        CType(Me.NumericUpDownValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerOperator.Panel1.ResumeLayout(False)
        Me.SplitContainerOperator.Panel2.ResumeLayout(False)
        Me.SplitContainerOperator.ResumeLayout(False)
        Me.SplitContainerPropertyName.Panel1.ResumeLayout(False)
        Me.SplitContainerPropertyName.Panel2.ResumeLayout(False)
        Me.SplitContainerPropertyName.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LabelValue As System.Windows.Forms.Label
    Friend WithEvents TextBoxValue As System.Windows.Forms.TextBox
    Friend WithEvents PanelValue As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxValue As OwnerDrawComboBox
    Friend WithEvents NumericUpDownValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents ColorSelectorValue As ColorSelector
    Friend WithEvents ListViewValues As System.Windows.Forms.ListView
    Friend WithEvents DateTimePickerValue As System.Windows.Forms.DateTimePicker
    Friend WithEvents SplitContainerOperator As System.Windows.Forms.SplitContainer
    Friend WithEvents ComboBoxOperator As OwnerDrawComboBox
    Friend WithEvents LabelOperator As System.Windows.Forms.Label
    Friend WithEvents SplitContainerPropertyName As System.Windows.Forms.SplitContainer
    Friend WithEvents LabelPropertyDescription As System.Windows.Forms.Label
    Friend WithEvents LabelPropertyKindDescription As System.Windows.Forms.Label
    Friend WithEvents LabelPropertyName As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPropertyName As OwnerDrawComboBox
    Friend WithEvents MultiValueEditor As MultiValueEditor
End Class
