<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TypeTagsOptionsPage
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
        Me.ComponentTagsCheckBox = New System.Windows.Forms.CheckBox()
        Me.GeneralGroupBox = New System.Windows.Forms.GroupBox()
        Me.DelegateTextBox = New System.Windows.Forms.TextBox()
        Me.DelegateLabel = New System.Windows.Forms.Label()
        Me.InterfaceTextBox = New System.Windows.Forms.TextBox()
        Me.InterfaceLabel = New System.Windows.Forms.Label()
        Me.StructTextBox = New System.Windows.Forms.TextBox()
        Me.StructLabel = New System.Windows.Forms.Label()
        Me.EnumTextBox = New System.Windows.Forms.TextBox()
        Me.EnumLabel = New System.Windows.Forms.Label()
        Me.ClassTextBox = New System.Windows.Forms.TextBox()
        Me.ClassLabel = New System.Windows.Forms.Label()
        Me.SpecificGroupBox = New System.Windows.Forms.GroupBox()
        Me.CollectionEditor = New CalsaFen.CollectionEditorControl()
        Me.GeneralGroupBox.SuspendLayout()
        Me.SpecificGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComponentTagsCheckBox
        '
        Me.ComponentTagsCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComponentTagsCheckBox.Location = New System.Drawing.Point(4, 340)
        Me.ComponentTagsCheckBox.Name = "CheckBoxUseComponentTags"
        Me.ComponentTagsCheckBox.Size = New System.Drawing.Size(518, 23)
        Me.ComponentTagsCheckBox.TabIndex = 2
        '
        'GeneralGroupBox
        '
        Me.GeneralGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GeneralGroupBox.Controls.Add(Me.DelegateTextBox)
        Me.GeneralGroupBox.Controls.Add(Me.DelegateLabel)
        Me.GeneralGroupBox.Controls.Add(Me.InterfaceTextBox)
        Me.GeneralGroupBox.Controls.Add(Me.InterfaceLabel)
        Me.GeneralGroupBox.Controls.Add(Me.StructTextBox)
        Me.GeneralGroupBox.Controls.Add(Me.StructLabel)
        Me.GeneralGroupBox.Controls.Add(Me.EnumTextBox)
        Me.GeneralGroupBox.Controls.Add(Me.EnumLabel)
        Me.GeneralGroupBox.Controls.Add(Me.ClassTextBox)
        Me.GeneralGroupBox.Controls.Add(Me.ClassLabel)
        Me.GeneralGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.GeneralGroupBox.Name = "GroupBoxGeneralTypeTags"
        Me.GeneralGroupBox.Size = New System.Drawing.Size(528, 100)
        Me.GeneralGroupBox.TabIndex = 0
        Me.GeneralGroupBox.TabStop = False
        '
        'DelegateTextBox
        '
        Me.DelegateTextBox.Location = New System.Drawing.Point(403, 32)
        Me.DelegateTextBox.Name = "TextBoxDelegateTypeTag"
        Me.DelegateTextBox.Size = New System.Drawing.Size(60, 20)
        Me.DelegateTextBox.TabIndex = 9
        '
        'DelegateLabel
        '
        Me.DelegateLabel.Location = New System.Drawing.Point(335, 30)
        Me.DelegateLabel.Name = "LabelDelegateTypeTag"
        Me.DelegateLabel.Size = New System.Drawing.Size(72, 23)
        Me.DelegateLabel.TabIndex = 8
        Me.DelegateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InterfaceTextBox
        '
        Me.InterfaceTextBox.Location = New System.Drawing.Point(235, 64)
        Me.InterfaceTextBox.Name = "TextBoxInterfaceTypeTag"
        Me.InterfaceTextBox.Size = New System.Drawing.Size(60, 20)
        Me.InterfaceTextBox.TabIndex = 7
        '
        'InterfaceLabel
        '
        Me.InterfaceLabel.Location = New System.Drawing.Point(165, 62)
        Me.InterfaceLabel.Name = "LabelInterfaceTypeTag"
        Me.InterfaceLabel.Size = New System.Drawing.Size(80, 23)
        Me.InterfaceLabel.TabIndex = 6
        Me.InterfaceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StructTextBox
        '
        Me.StructTextBox.Location = New System.Drawing.Point(235, 32)
        Me.StructTextBox.Name = "TextBoxStructTypeTag"
        Me.StructTextBox.Size = New System.Drawing.Size(60, 20)
        Me.StructTextBox.TabIndex = 5
        '
        'StructLabel
        '
        Me.StructLabel.Location = New System.Drawing.Point(165, 30)
        Me.StructLabel.Name = "LabelStructTypeTag"
        Me.StructLabel.Size = New System.Drawing.Size(56, 23)
        Me.StructLabel.TabIndex = 4
        Me.StructLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EnumTextBox
        '
        Me.EnumTextBox.Location = New System.Drawing.Point(70, 64)
        Me.EnumTextBox.Name = "TextBoxEnumTypeTag"
        Me.EnumTextBox.Size = New System.Drawing.Size(60, 20)
        Me.EnumTextBox.TabIndex = 3
        '
        'EnumLabel
        '
        Me.EnumLabel.Location = New System.Drawing.Point(8, 62)
        Me.EnumLabel.Name = "LabelEnumTypeTag"
        Me.EnumLabel.Size = New System.Drawing.Size(64, 23)
        Me.EnumLabel.TabIndex = 2
        Me.EnumLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ClassTextBox
        '
        Me.ClassTextBox.Location = New System.Drawing.Point(70, 32)
        Me.ClassTextBox.Name = "TextBoxClassTypeTag"
        Me.ClassTextBox.Size = New System.Drawing.Size(60, 20)
        Me.ClassTextBox.TabIndex = 1
        '
        'ClassLabel
        '
        Me.ClassLabel.Location = New System.Drawing.Point(8, 30)
        Me.ClassLabel.Name = "LabelClassTypeTag"
        Me.ClassLabel.Size = New System.Drawing.Size(64, 23)
        Me.ClassLabel.TabIndex = 0
        Me.ClassLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SpecificGroupBox
        '
        Me.SpecificGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpecificGroupBox.Controls.Add(Me.CollectionEditor)
        Me.SpecificGroupBox.Location = New System.Drawing.Point(0, 104)
        Me.SpecificGroupBox.Name = "GroupBoxSpecificTypeTags"
        Me.SpecificGroupBox.Size = New System.Drawing.Size(528, 232)
        Me.SpecificGroupBox.TabIndex = 1
        Me.SpecificGroupBox.TabStop = False
        '
        'CollectionEditor
        '
        Me.CollectionEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionEditor.BackColor = System.Drawing.SystemColors.Control
        Me.CollectionEditor.Location = New System.Drawing.Point(7, 24)
        Me.CollectionEditor.Name = "CollectionEditorWithToolbarTypeTags"
        Me.CollectionEditor.Size = New System.Drawing.Size(514, 200)
        Me.CollectionEditor.TabIndex = 0
        '
        'TypeTagsOptionsPage
        '
        Me.Controls.Add(Me.SpecificGroupBox)
        Me.Controls.Add(Me.GeneralGroupBox)
        Me.Controls.Add(Me.ComponentTagsCheckBox)
        Me.Name = "TypeTagsAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(528, 368)
        Me.GeneralGroupBox.ResumeLayout(False)
        Me.GeneralGroupBox.PerformLayout()
        Me.SpecificGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CollectionEditor As CollectionEditorControl
    Friend WithEvents ComponentTagsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GeneralGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SpecificGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ClassLabel As System.Windows.Forms.Label
    Friend WithEvents ClassTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EnumLabel As System.Windows.Forms.Label
    Friend WithEvents InterfaceLabel As System.Windows.Forms.Label
    Friend WithEvents StructTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StructLabel As System.Windows.Forms.Label
    Friend WithEvents DelegateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DelegateLabel As System.Windows.Forms.Label
    Friend WithEvents InterfaceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EnumTextBox As System.Windows.Forms.TextBox

End Class
