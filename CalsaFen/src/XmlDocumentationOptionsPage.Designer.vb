<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XmlDocumentationOptionsPage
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
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents EncodingComboBox As OwnerDrawComboBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ExecutableLabel As System.Windows.Forms.Label
    Friend WithEvents FileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FileGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OtherGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OptionsEditor As DocumentationOptionsEditor
    Friend WithEvents GenerateOnlyPublicCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EncodingLabel As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EncodingComboBox = New OwnerDrawComboBox
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ExecutableLabel = New System.Windows.Forms.Label
        Me.FileTextBox = New System.Windows.Forms.TextBox
        Me.FileGroupBox = New System.Windows.Forms.GroupBox
        Me.OtherGroupBox = New System.Windows.Forms.GroupBox
        Me.GenerateOnlyPublicCheckBox = New System.Windows.Forms.CheckBox
        Me.EncodingLabel = New System.Windows.Forms.Label
        Me.OptionsEditor = New DocumentationOptionsEditor
        Me.FileGroupBox.SuspendLayout()
        Me.OtherGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'EncodingComboBox
        '
        Me.EncodingComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EncodingComboBox.Location = New System.Drawing.Point(100, 20)
        Me.EncodingComboBox.Name = "ComboBoxEncoding"
        Me.EncodingComboBox.Size = New System.Drawing.Size(112, 21)
        Me.EncodingComboBox.TabIndex = 1
        '
        'BrowseButton
        '
        Me.BrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseButton.Location = New System.Drawing.Point(568, 78)
        Me.BrowseButton.Name = "ButtonFile"
        Me.BrowseButton.Size = New System.Drawing.Size(24, 24)
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "..."
        '
        'ExecutableLabel
        '
        Me.ExecutableLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExecutableLabel.Location = New System.Drawing.Point(8, 24)
        Me.ExecutableLabel.Name = "LabelExecutableAfterXMLDocumentation"
        Me.ExecutableLabel.Size = New System.Drawing.Size(584, 52)
        Me.ExecutableLabel.TabIndex = 0
        '
        'FileTextBox
        '
        Me.FileTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileTextBox.Location = New System.Drawing.Point(8, 80)
        Me.FileTextBox.Name = "TextBoxFile"
        Me.FileTextBox.Size = New System.Drawing.Size(552, 20)
        Me.FileTextBox.TabIndex = 1
        '
        'FileGroupBox
        '
        Me.FileGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileGroupBox.Controls.Add(Me.ExecutableLabel)
        Me.FileGroupBox.Controls.Add(Me.FileTextBox)
        Me.FileGroupBox.Controls.Add(Me.BrowseButton)
        Me.FileGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.FileGroupBox.Name = "GroupBoxExecutableAfterXMLDocumentation"
        Me.FileGroupBox.Size = New System.Drawing.Size(600, 110)
        Me.FileGroupBox.TabIndex = 0
        Me.FileGroupBox.TabStop = False
        '
        'OtherGroupBox
        '
        Me.OtherGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OtherGroupBox.Controls.Add(Me.GenerateOnlyPublicCheckBox)
        Me.OtherGroupBox.Controls.Add(Me.EncodingLabel)
        Me.OtherGroupBox.Controls.Add(Me.EncodingComboBox)
        Me.OtherGroupBox.Location = New System.Drawing.Point(0, 255)
        Me.OtherGroupBox.Name = "GroupBoxOther"
        Me.OtherGroupBox.Size = New System.Drawing.Size(600, 80)
        Me.OtherGroupBox.TabIndex = 2
        Me.OtherGroupBox.TabStop = False
        '
        'GenerateOnlyPublicCheckBox
        '
        Me.GenerateOnlyPublicCheckBox.Location = New System.Drawing.Point(10, 52)
        Me.GenerateOnlyPublicCheckBox.Name = "CheckBoxGenerateDocumentationOnlyForPublicDeclarations"
        Me.GenerateOnlyPublicCheckBox.Size = New System.Drawing.Size(241, 20)
        Me.GenerateOnlyPublicCheckBox.TabIndex = 2
        Me.GenerateOnlyPublicCheckBox.UseVisualStyleBackColor = True
        '
        'EncodingLabel
        '
        Me.EncodingLabel.Location = New System.Drawing.Point(10, 22)
        Me.EncodingLabel.Name = "LabelEncoding"
        Me.EncodingLabel.Size = New System.Drawing.Size(71, 23)
        Me.EncodingLabel.TabIndex = 0
        '
        'OptionsEditor
        '
        Me.OptionsEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsEditor.Location = New System.Drawing.Point(0, 118)
        Me.OptionsEditor.Name = "AutomaticDocumentationOptionsEditor"
        Me.OptionsEditor.Size = New System.Drawing.Size(600, 138)
        Me.OptionsEditor.TabIndex = 1
        '
        'XmlDocumentationOptionsPage
        '
        Me.Controls.Add(Me.OptionsEditor)
        Me.Controls.Add(Me.OtherGroupBox)
        Me.Controls.Add(Me.FileGroupBox)
        Me.Name = "XMLDocumentationGenerationAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(600, 340)
        Me.FileGroupBox.ResumeLayout(False)
        Me.FileGroupBox.PerformLayout()
        Me.OtherGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
