<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComponentDefaultPropertiesPropertyPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ApplyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ModifierComboBox As OwnerDrawComboBox
    Friend WithEvents ApplyComboBox As OwnerDrawComboBox
    Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
    Friend WithEvents PropertyEditor As CollectionEditorControl
    Friend WithEvents PropertyGroup As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ApplyCheckBox = New System.Windows.Forms.CheckBox
        Me.ModifierComboBox = New CalsaFen.OwnerDrawComboBox
        Me.ApplyComboBox = New CalsaFen.OwnerDrawComboBox
        Me.ExplanationLabel = New System.Windows.Forms.Label
        Me.PropertyGroup = New System.Windows.Forms.GroupBox
        Me.PropertyEditor = New CalsaFen.CollectionEditorControl
        Me.PropertyGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ApplyCheckBox
        '
        Me.ApplyCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ApplyCheckBox.Location = New System.Drawing.Point(0, 479)
        Me.ApplyCheckBox.Name = "CheckBoxApplyComponentDefaultModifier"
        Me.ApplyCheckBox.Size = New System.Drawing.Size(169, 20)
        Me.ApplyCheckBox.TabIndex = 2
        '
        'ModifierComboBox
        '
        Me.ModifierComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ModifierComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModifierComboBox.Location = New System.Drawing.Point(176, 477)
        Me.ModifierComboBox.Name = "ComboBoxComponentDefaultModifier"
        Me.ModifierComboBox.Size = New System.Drawing.Size(208, 21)
        Me.ModifierComboBox.TabIndex = 3
        '
        'ApplyComboBox
        '
        Me.ApplyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ApplyComboBox.Location = New System.Drawing.Point(392, 2)
        Me.ApplyComboBox.Name = "ComboBoxApplyDefaultProperties"
        Me.ApplyComboBox.Size = New System.Drawing.Size(62, 21)
        Me.ApplyComboBox.TabIndex = 5
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Location = New System.Drawing.Point(0, 0)
        Me.ExplanationLabel.Name = "LabelApplyDefaultProperties"
        Me.ExplanationLabel.Size = New System.Drawing.Size(352, 23)
        Me.ExplanationLabel.TabIndex = 4
        Me.ExplanationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PropertyGroup
        '
        Me.PropertyGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGroup.Controls.Add(Me.PropertyEditor)
        Me.PropertyGroup.Location = New System.Drawing.Point(0, 28)
        Me.PropertyGroup.Name = "GroupBoxDefaultProperties"
        Me.PropertyGroup.Size = New System.Drawing.Size(808, 436)
        Me.PropertyGroup.TabIndex = 6
        Me.PropertyGroup.TabStop = False
        '
        'PropertyEditor
        '
        Me.PropertyEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyEditor.BackColor = System.Drawing.SystemColors.Control
        Me.PropertyEditor.Location = New System.Drawing.Point(11, 21)
        Me.PropertyEditor.Name = "CollectionEditorWithToolbarDefaultProperties"
        Me.PropertyEditor.Size = New System.Drawing.Size(786, 401)
        Me.PropertyEditor.TabIndex = 0
        '
        'ComponentDefaultPropertiesPropertyPage
        '
        Me.Controls.Add(Me.PropertyGroup)
        Me.Controls.Add(Me.ApplyComboBox)
        Me.Controls.Add(Me.ExplanationLabel)
        Me.Controls.Add(Me.ApplyCheckBox)
        Me.Controls.Add(Me.ModifierComboBox)
        Me.Name = "ComponentDefaultPropertiesAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(808, 504)
        Me.PropertyGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
