<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XslDocumentationOptionsPage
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

    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents FileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsEditor As DocumentationOptionsEditor
    Friend WithEvents FileGroupBox As System.Windows.Forms.GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ExplanationLabel = New System.Windows.Forms.Label
        Me.FileTextBox = New System.Windows.Forms.TextBox
        Me.FileGroupBox = New System.Windows.Forms.GroupBox
        Me.OptionsEditor = New DocumentationOptionsEditor
        Me.FileGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'BrowseButton
        '
        Me.BrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseButton.Location = New System.Drawing.Point(568, 79)
        Me.BrowseButton.Name = "ButtonFile"
        Me.BrowseButton.Size = New System.Drawing.Size(24, 24)
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "..."
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExplanationLabel.Location = New System.Drawing.Point(8, 20)
        Me.ExplanationLabel.Name = "LabelXSLFileExplanation"
        Me.ExplanationLabel.Size = New System.Drawing.Size(576, 50)
        Me.ExplanationLabel.TabIndex = 0
        '
        'FileTextBox
        '
        Me.FileTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileTextBox.Location = New System.Drawing.Point(8, 81)
        Me.FileTextBox.Name = "TextBoxFile"
        Me.FileTextBox.Size = New System.Drawing.Size(552, 20)
        Me.FileTextBox.TabIndex = 1
        '
        'FileGroupBox
        '
        Me.FileGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileGroupBox.Controls.Add(Me.ExplanationLabel)
        Me.FileGroupBox.Controls.Add(Me.FileTextBox)
        Me.FileGroupBox.Controls.Add(Me.BrowseButton)
        Me.FileGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.FileGroupBox.Name = "GroupBoxXSLFile"
        Me.FileGroupBox.Size = New System.Drawing.Size(600, 110)
        Me.FileGroupBox.TabIndex = 5
        Me.FileGroupBox.TabStop = False
        '
        'OptionsEditor
        '
        Me.OptionsEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsEditor.Location = New System.Drawing.Point(0, 118)
        Me.OptionsEditor.Name = "AutomaticDocumentationOptionsEditor"
        Me.OptionsEditor.Size = New System.Drawing.Size(600, 139)
        Me.OptionsEditor.TabIndex = 6
        '
        'XslDocumentationOptionsPage
        '
        Me.Controls.Add(Me.OptionsEditor)
        Me.Controls.Add(Me.FileGroupBox)
        Me.Name = "HTMLDocumentationGenerationAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(600, 272)
        Me.FileGroupBox.ResumeLayout(False)
        Me.FileGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
