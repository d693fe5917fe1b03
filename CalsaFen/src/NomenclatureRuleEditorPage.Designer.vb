<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NomenclatureRuleEditorPage
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Friend WithEvents NameConditionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PrefixSuffixPanel As System.Windows.Forms.Panel
    Friend WithEvents CaseComboBox As CalsaFen.OwnerDrawComboBox
    Friend WithEvents InsertPrefix1Button As System.Windows.Forms.Button
    Friend WithEvents InsertPrefix2Button As System.Windows.Forms.Button
    Friend WithEvents Prefix1Label As System.Windows.Forms.Label
    Friend WithEvents Plus1Label As System.Windows.Forms.Label
    Friend WithEvents Prefix2Label As System.Windows.Forms.Label
    Friend WithEvents Plus2Label As System.Windows.Forms.Label
    Friend WithEvents NameCaseLabel As System.Windows.Forms.Label
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents InsertSuffix1Button As System.Windows.Forms.Button
    Friend WithEvents InsertSuffix2Button As System.Windows.Forms.Button
    Friend WithEvents Prefix2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Prefix1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents Suffix2Label As System.Windows.Forms.Label
    Friend WithEvents Suffix2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Suffix1Label As System.Windows.Forms.Label
    Friend WithEvents Suffix1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Plus4Label As System.Windows.Forms.Label
    Friend WithEvents Plus3Label As System.Windows.Forms.Label
    Friend WithEvents PrefixSuffixCaseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ConditionPanel As CalsaFen.ConditionEditorControl

    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.NameConditionRadio = New System.Windows.Forms.RadioButton
        Me.PrefixSuffixPanel = New System.Windows.Forms.Panel
        Me.CaseComboBox = New CalsaFen.OwnerDrawComboBox
        Me.InsertSuffix2Button = New System.Windows.Forms.Button
        Me.InsertSuffix1Button = New System.Windows.Forms.Button
        Me.Plus4Label = New System.Windows.Forms.Label
        Me.Plus3Label = New System.Windows.Forms.Label
        Me.Plus2Label = New System.Windows.Forms.Label
        Me.Plus1Label = New System.Windows.Forms.Label
        Me.NameCaseLabel = New System.Windows.Forms.Label
        Me.ExampleLabel = New System.Windows.Forms.Label
        Me.InsertPrefix2Button = New System.Windows.Forms.Button
        Me.InsertPrefix1Button = New System.Windows.Forms.Button
        Me.Prefix2TextBox = New System.Windows.Forms.TextBox
        Me.Prefix1TextBox = New System.Windows.Forms.TextBox
        Me.NameLabel = New System.Windows.Forms.Label
        Me.Suffix2Label = New System.Windows.Forms.Label
        Me.Suffix2TextBox = New System.Windows.Forms.TextBox
        Me.Suffix1Label = New System.Windows.Forms.Label
        Me.Suffix1TextBox = New System.Windows.Forms.TextBox
        Me.Prefix2Label = New System.Windows.Forms.Label
        Me.Prefix1Label = New System.Windows.Forms.Label
        Me.PrefixSuffixCaseRadio = New System.Windows.Forms.RadioButton
        Me.ConditionPanel = New CalsaFen.ConditionEditorControl
        Me.PrefixSuffixPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameConditionRadio
        '
        Me.NameConditionRadio.Location = New System.Drawing.Point(5, 138)
        Me.NameConditionRadio.Name = "RadioButtonNameCondition"
        Me.NameConditionRadio.Size = New System.Drawing.Size(240, 24)
        Me.NameConditionRadio.TabIndex = 2
        '
        'PrefixSuffixPanel
        '
        Me.PrefixSuffixPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrefixSuffixPanel.Controls.Add(Me.CaseComboBox)
        Me.PrefixSuffixPanel.Controls.Add(Me.InsertSuffix2Button)
        Me.PrefixSuffixPanel.Controls.Add(Me.InsertSuffix1Button)
        Me.PrefixSuffixPanel.Controls.Add(Me.Plus4Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Plus3Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Plus2Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Plus1Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.NameCaseLabel)
        Me.PrefixSuffixPanel.Controls.Add(Me.ExampleLabel)
        Me.PrefixSuffixPanel.Controls.Add(Me.InsertPrefix2Button)
        Me.PrefixSuffixPanel.Controls.Add(Me.InsertPrefix1Button)
        Me.PrefixSuffixPanel.Controls.Add(Me.Prefix2TextBox)
        Me.PrefixSuffixPanel.Controls.Add(Me.Prefix1TextBox)
        Me.PrefixSuffixPanel.Controls.Add(Me.NameLabel)
        Me.PrefixSuffixPanel.Controls.Add(Me.Suffix2Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Suffix2TextBox)
        Me.PrefixSuffixPanel.Controls.Add(Me.Suffix1Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Suffix1TextBox)
        Me.PrefixSuffixPanel.Controls.Add(Me.Prefix2Label)
        Me.PrefixSuffixPanel.Controls.Add(Me.Prefix1Label)
        Me.PrefixSuffixPanel.Location = New System.Drawing.Point(29, 25)
        Me.PrefixSuffixPanel.Name = "PanelPrefixSuffixCaseRule"
        Me.PrefixSuffixPanel.Size = New System.Drawing.Size(688, 111)
        Me.PrefixSuffixPanel.TabIndex = 1
        '
        'CaseComboBox
        '
        Me.CaseComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CaseComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CaseComboBox.Location = New System.Drawing.Point(320, 26)
        Me.CaseComboBox.Name = "ComboBoxNameCase"
        Me.CaseComboBox.Size = New System.Drawing.Size(120, 21)
        Me.CaseComboBox.TabIndex = 10
        '
        'InsertSuffix2Button
        '
        Me.InsertSuffix2Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InsertSuffix2Button.Location = New System.Drawing.Point(591, 50)
        Me.InsertSuffix2Button.Name = "ButtonInsertSuffix2"
        Me.InsertSuffix2Button.Size = New System.Drawing.Size(88, 23)
        Me.InsertSuffix2Button.TabIndex = 18
        '
        'InsertSuffix1Button
        '
        Me.InsertSuffix1Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InsertSuffix1Button.Location = New System.Drawing.Point(471, 50)
        Me.InsertSuffix1Button.Name = "ButtonInsertSuffix1"
        Me.InsertSuffix1Button.Size = New System.Drawing.Size(88, 23)
        Me.InsertSuffix1Button.TabIndex = 14
        '
        'Plus4Label
        '
        Me.Plus4Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Plus4Label.Location = New System.Drawing.Point(567, 26)
        Me.Plus4Label.Name = "LabelPlus4"
        Me.Plus4Label.Size = New System.Drawing.Size(16, 23)
        Me.Plus4Label.TabIndex = 15
        Me.Plus4Label.Text = "+"
        '
        'Plus3Label
        '
        Me.Plus3Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Plus3Label.Location = New System.Drawing.Point(447, 26)
        Me.Plus3Label.Name = "LabelPlus3"
        Me.Plus3Label.Size = New System.Drawing.Size(16, 23)
        Me.Plus3Label.TabIndex = 11
        Me.Plus3Label.Text = "+"
        '
        'Plus2Label
        '
        Me.Plus2Label.Location = New System.Drawing.Point(224, 26)
        Me.Plus2Label.Name = "LabelPlus2"
        Me.Plus2Label.Size = New System.Drawing.Size(16, 23)
        Me.Plus2Label.TabIndex = 7
        Me.Plus2Label.Text = "+"
        '
        'Plus1Label
        '
        Me.Plus1Label.Location = New System.Drawing.Point(108, 26)
        Me.Plus1Label.Name = "LabelPlus1"
        Me.Plus1Label.Size = New System.Drawing.Size(16, 23)
        Me.Plus1Label.TabIndex = 3
        Me.Plus1Label.Text = "+"
        '
        'NameCaseLabel
        '
        Me.NameCaseLabel.Location = New System.Drawing.Point(248, 26)
        Me.NameCaseLabel.Name = "LabelNameCase"
        Me.NameCaseLabel.Size = New System.Drawing.Size(74, 23)
        Me.NameCaseLabel.TabIndex = 9
        '
        'ExampleLabel
        '
        Me.ExampleLabel.Location = New System.Drawing.Point(248, 80)
        Me.ExampleLabel.Name = "LabelExample"
        Me.ExampleLabel.Size = New System.Drawing.Size(320, 23)
        Me.ExampleLabel.TabIndex = 19
        '
        'InsertPrefix2Button
        '
        Me.InsertPrefix2Button.Location = New System.Drawing.Point(128, 50)
        Me.InsertPrefix2Button.Name = "ButtonInsertPrefix2"
        Me.InsertPrefix2Button.Size = New System.Drawing.Size(88, 23)
        Me.InsertPrefix2Button.TabIndex = 6
        '
        'InsertPrefix1Button
        '
        Me.InsertPrefix1Button.Location = New System.Drawing.Point(8, 50)
        Me.InsertPrefix1Button.Name = "ButtonInsertPrefix1"
        Me.InsertPrefix1Button.Size = New System.Drawing.Size(88, 23)
        Me.InsertPrefix1Button.TabIndex = 2
        '
        'Prefix2TextBox
        '
        Me.Prefix2TextBox.Location = New System.Drawing.Point(128, 26)
        Me.Prefix2TextBox.Name = "TextBoxPrefix2"
        Me.Prefix2TextBox.Size = New System.Drawing.Size(88, 20)
        Me.Prefix2TextBox.TabIndex = 5
        '
        'Prefix1TextBox
        '
        Me.Prefix1TextBox.Location = New System.Drawing.Point(8, 26)
        Me.Prefix1TextBox.Name = "TextBoxPrefix1"
        Me.Prefix1TextBox.Size = New System.Drawing.Size(88, 20)
        Me.Prefix1TextBox.TabIndex = 1
        '
        'NameLabel
        '
        Me.NameLabel.Location = New System.Drawing.Point(248, 2)
        Me.NameLabel.Name = "LabelName"
        Me.NameLabel.Size = New System.Drawing.Size(130, 23)
        Me.NameLabel.TabIndex = 8
        '
        'Suffix2Label
        '
        Me.Suffix2Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Suffix2Label.Location = New System.Drawing.Point(591, 2)
        Me.Suffix2Label.Name = "LabelSuffix2"
        Me.Suffix2Label.Size = New System.Drawing.Size(88, 23)
        Me.Suffix2Label.TabIndex = 16
        '
        'Suffix2TextBox
        '
        Me.Suffix2TextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Suffix2TextBox.Location = New System.Drawing.Point(591, 26)
        Me.Suffix2TextBox.Name = "TextBoxSuffix2"
        Me.Suffix2TextBox.Size = New System.Drawing.Size(88, 20)
        Me.Suffix2TextBox.TabIndex = 17
        '
        'Suffix1Label
        '
        Me.Suffix1Label.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Suffix1Label.Location = New System.Drawing.Point(471, 2)
        Me.Suffix1Label.Name = "LabelSuffix1"
        Me.Suffix1Label.Size = New System.Drawing.Size(88, 23)
        Me.Suffix1Label.TabIndex = 12
        '
        'Suffix1TextBox
        '
        Me.Suffix1TextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Suffix1TextBox.Location = New System.Drawing.Point(471, 26)
        Me.Suffix1TextBox.Name = "TextBoxSuffix1"
        Me.Suffix1TextBox.Size = New System.Drawing.Size(88, 20)
        Me.Suffix1TextBox.TabIndex = 13
        '
        'Prefix2Label
        '
        Me.Prefix2Label.Location = New System.Drawing.Point(128, 2)
        Me.Prefix2Label.Name = "LabelPrefix2"
        Me.Prefix2Label.Size = New System.Drawing.Size(88, 23)
        Me.Prefix2Label.TabIndex = 4
        '
        'Prefix1Label
        '
        Me.Prefix1Label.Location = New System.Drawing.Point(8, 2)
        Me.Prefix1Label.Name = "LabelPrefix1"
        Me.Prefix1Label.Size = New System.Drawing.Size(88, 23)
        Me.Prefix1Label.TabIndex = 0
        '
        'PrefixSuffixCaseRadio
        '
        Me.PrefixSuffixCaseRadio.Checked = True
        Me.PrefixSuffixCaseRadio.Location = New System.Drawing.Point(5, 0)
        Me.PrefixSuffixCaseRadio.Name = "RadioButtonPrefixSuffixCaseRule"
        Me.PrefixSuffixCaseRadio.Size = New System.Drawing.Size(104, 24)
        Me.PrefixSuffixCaseRadio.TabIndex = 0
        Me.PrefixSuffixCaseRadio.TabStop = True
        '
        'ConditionPanel
        '
        Me.ConditionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConditionPanel.Location = New System.Drawing.Point(24, 166)
        Me.ConditionPanel.Name = "ConditionUIControlNameCondition"
        Me.ConditionPanel.Size = New System.Drawing.Size(688, 160)
        Me.ConditionPanel.TabIndex = 8
        '
        'NomenclatureRuleEditorPage
        '
        Me.Controls.Add(Me.ConditionPanel)
        Me.Controls.Add(Me.NameConditionRadio)
        Me.Controls.Add(Me.PrefixSuffixPanel)
        Me.Controls.Add(Me.PrefixSuffixCaseRadio)
        Me.Name = "NomenclatureRuleEditorPropertyPage"
        Me.Size = New System.Drawing.Size(720, 330)
        Me.PrefixSuffixPanel.ResumeLayout(False)
        Me.PrefixSuffixPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
