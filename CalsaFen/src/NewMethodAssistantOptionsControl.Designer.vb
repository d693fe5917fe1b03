<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewMethodAssistantOptionsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NewMethodExampleLabel = New System.Windows.Forms.Label
        Me.ResultVariableTextBox = New System.Windows.Forms.TextBox
        Me.ResultVariableLabel = New System.Windows.Forms.Label
        Me.FieldAbovePropertyCheckBox = New System.Windows.Forms.CheckBox
        Me.ResultVariableInsertButton = New System.Windows.Forms.Button
        Me.FieldInsertButton = New System.Windows.Forms.Button
        Me.FieldNomenclatureTextBox = New System.Windows.Forms.TextBox
        Me.FieldNomenclatureLabel = New System.Windows.Forms.Label
        Me.ValueParameterInsertButton = New System.Windows.Forms.Button
        Me.ValueParameterTextBox = New System.Windows.Forms.TextBox
        Me.ValueParameterLabel = New System.Windows.Forms.Label
        Me.OptionsTabControl = New System.Windows.Forms.TabControl
        Me.NewMethodTabPage = New System.Windows.Forms.TabPage
        Me.NewPropertyTabPage = New System.Windows.Forms.TabPage
        Me.NewPropertyExampleLabel = New System.Windows.Forms.Label
        Me.OptionsTabControl.SuspendLayout()
        Me.NewMethodTabPage.SuspendLayout()
        Me.NewPropertyTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'NewMethodExampleLabel
        '
        Me.NewMethodExampleLabel.Location = New System.Drawing.Point(6, 33)
        Me.NewMethodExampleLabel.Name = "LabelExampleNewMethod"
        Me.NewMethodExampleLabel.Size = New System.Drawing.Size(299, 18)
        Me.NewMethodExampleLabel.TabIndex = 10
        '
        'ResultVariableTextBox
        '
        Me.ResultVariableTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultVariableTextBox.Location = New System.Drawing.Point(62, 7)
        Me.ResultVariableTextBox.Name = "TextBoxResultVariableNomenclature"
        Me.ResultVariableTextBox.Size = New System.Drawing.Size(263, 20)
        Me.ResultVariableTextBox.TabIndex = 5
        '
        'ResultVariableLabel
        '
        Me.ResultVariableLabel.Location = New System.Drawing.Point(6, 6)
        Me.ResultVariableLabel.Name = "LabelResultVariableNomenclature"
        Me.ResultVariableLabel.Size = New System.Drawing.Size(53, 21)
        Me.ResultVariableLabel.TabIndex = 4
        Me.ResultVariableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FieldAbovePropertyCheckBox
        '
        Me.FieldAbovePropertyCheckBox.Location = New System.Drawing.Point(6, 6)
        Me.FieldAbovePropertyCheckBox.Name = "CheckBoxFieldDeclarationAbovePropertyDeclaration"
        Me.FieldAbovePropertyCheckBox.Size = New System.Drawing.Size(400, 23)
        Me.FieldAbovePropertyCheckBox.TabIndex = 0
        '
        'ResultVariableInsertButton
        '
        Me.ResultVariableInsertButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultVariableInsertButton.Location = New System.Drawing.Point(331, 7)
        Me.ResultVariableInsertButton.Name = "ButtonResultVariableInsert"
        Me.ResultVariableInsertButton.Size = New System.Drawing.Size(88, 23)
        Me.ResultVariableInsertButton.TabIndex = 6
        '
        'FieldInsertButton
        '
        Me.FieldInsertButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FieldInsertButton.Location = New System.Drawing.Point(322, 36)
        Me.FieldInsertButton.Name = "ButtonFieldInsert"
        Me.FieldInsertButton.Size = New System.Drawing.Size(88, 23)
        Me.FieldInsertButton.TabIndex = 3
        '
        'FieldNomenclatureTextBox
        '
        Me.FieldNomenclatureTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FieldNomenclatureTextBox.Location = New System.Drawing.Point(62, 36)
        Me.FieldNomenclatureTextBox.Name = "TextBoxFieldNomenclature"
        Me.FieldNomenclatureTextBox.Size = New System.Drawing.Size(248, 20)
        Me.FieldNomenclatureTextBox.TabIndex = 2
        '
        'FieldNomenclatureLabel
        '
        Me.FieldNomenclatureLabel.Location = New System.Drawing.Point(6, 35)
        Me.FieldNomenclatureLabel.Name = "LabelFieldNomenclature"
        Me.FieldNomenclatureLabel.Size = New System.Drawing.Size(53, 21)
        Me.FieldNomenclatureLabel.TabIndex = 1
        Me.FieldNomenclatureLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ValueParameterInsertButton
        '
        Me.ValueParameterInsertButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueParameterInsertButton.Location = New System.Drawing.Point(322, 66)
        Me.ValueParameterInsertButton.Name = "ButtonValueParameterInsert"
        Me.ValueParameterInsertButton.Size = New System.Drawing.Size(88, 23)
        Me.ValueParameterInsertButton.TabIndex = 9
        '
        'ValueParameterTextBox
        '
        Me.ValueParameterTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueParameterTextBox.Location = New System.Drawing.Point(62, 66)
        Me.ValueParameterTextBox.Name = "TextBoxValueParameterNomenclature"
        Me.ValueParameterTextBox.Size = New System.Drawing.Size(248, 20)
        Me.ValueParameterTextBox.TabIndex = 8
        '
        'ValueParameterLabel
        '
        Me.ValueParameterLabel.Location = New System.Drawing.Point(6, 65)
        Me.ValueParameterLabel.Name = "LabelValueParameterNomenclature"
        Me.ValueParameterLabel.Size = New System.Drawing.Size(53, 21)
        Me.ValueParameterLabel.TabIndex = 7
        Me.ValueParameterLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OptionsTabControl
        '
        Me.OptionsTabControl.Controls.Add(Me.NewMethodTabPage)
        Me.OptionsTabControl.Controls.Add(Me.NewPropertyTabPage)
        Me.OptionsTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsTabControl.Location = New System.Drawing.Point(0, 0)
        Me.OptionsTabControl.Name = "TabControlNewMethodAssistant"
        Me.OptionsTabControl.SelectedIndex = 0
        Me.OptionsTabControl.Size = New System.Drawing.Size(433, 284)
        Me.OptionsTabControl.TabIndex = 11
        '
        'NewMethodTabPage
        '
        Me.NewMethodTabPage.Controls.Add(Me.NewMethodExampleLabel)
        Me.NewMethodTabPage.Controls.Add(Me.ResultVariableInsertButton)
        Me.NewMethodTabPage.Controls.Add(Me.ResultVariableTextBox)
        Me.NewMethodTabPage.Controls.Add(Me.ResultVariableLabel)
        Me.NewMethodTabPage.Location = New System.Drawing.Point(4, 22)
        Me.NewMethodTabPage.Name = "TabPageNewMethod"
        Me.NewMethodTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.NewMethodTabPage.Size = New System.Drawing.Size(425, 258)
        Me.NewMethodTabPage.TabIndex = 0
        Me.NewMethodTabPage.UseVisualStyleBackColor = True
        '
        'NewPropertyTabPage
        '
        Me.NewPropertyTabPage.Controls.Add(Me.NewPropertyExampleLabel)
        Me.NewPropertyTabPage.Controls.Add(Me.FieldAbovePropertyCheckBox)
        Me.NewPropertyTabPage.Controls.Add(Me.ValueParameterInsertButton)
        Me.NewPropertyTabPage.Controls.Add(Me.ValueParameterTextBox)
        Me.NewPropertyTabPage.Controls.Add(Me.FieldInsertButton)
        Me.NewPropertyTabPage.Controls.Add(Me.ValueParameterLabel)
        Me.NewPropertyTabPage.Controls.Add(Me.FieldNomenclatureLabel)
        Me.NewPropertyTabPage.Controls.Add(Me.FieldNomenclatureTextBox)
        Me.NewPropertyTabPage.Location = New System.Drawing.Point(4, 22)
        Me.NewPropertyTabPage.Name = "TabPageNewProperty"
        Me.NewPropertyTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.NewPropertyTabPage.Size = New System.Drawing.Size(425, 258)
        Me.NewPropertyTabPage.TabIndex = 1
        Me.NewPropertyTabPage.UseVisualStyleBackColor = True
        '
        'NewPropertyExampleLabel
        '
        Me.NewPropertyExampleLabel.Location = New System.Drawing.Point(6, 92)
        Me.NewPropertyExampleLabel.Name = "LabelExampleNewProperty"
        Me.NewPropertyExampleLabel.Size = New System.Drawing.Size(299, 18)
        Me.NewPropertyExampleLabel.TabIndex = 11
        '
        'NewMethodAssistantOptionsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.OptionsTabControl)
        Me.Name = "LanguageNewMethodAssistantAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(433, 284)
        Me.OptionsTabControl.ResumeLayout(False)
        Me.NewMethodTabPage.ResumeLayout(False)
        Me.NewMethodTabPage.PerformLayout()
        Me.NewPropertyTabPage.ResumeLayout(False)
        Me.NewPropertyTabPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NewMethodExampleLabel As System.Windows.Forms.Label
    Friend WithEvents ResultVariableTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ResultVariableLabel As System.Windows.Forms.Label
    Friend WithEvents FieldAbovePropertyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ResultVariableInsertButton As System.Windows.Forms.Button
    Friend WithEvents FieldInsertButton As System.Windows.Forms.Button
    Friend WithEvents FieldNomenclatureTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FieldNomenclatureLabel As System.Windows.Forms.Label
    Friend WithEvents ValueParameterInsertButton As System.Windows.Forms.Button
    Friend WithEvents ValueParameterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ValueParameterLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents NewMethodTabPage As System.Windows.Forms.TabPage
    Friend WithEvents NewPropertyTabPage As System.Windows.Forms.TabPage
    Friend WithEvents NewPropertyExampleLabel As System.Windows.Forms.Label

End Class
