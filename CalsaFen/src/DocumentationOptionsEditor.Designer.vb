<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class DocumentationOptionsEditor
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

    Friend WithEvents DocumentationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LocationLabel As System.Windows.Forms.Label
    Friend WithEvents LocationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GenerateOnBuildCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents InsertButton As System.Windows.Forms.Button
    Friend WithEvents FolderButton As System.Windows.Forms.Button
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents HintPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ExamplesLabel As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DocumentationGroup = New System.Windows.Forms.GroupBox()
        Me.ExamplesLabel = New System.Windows.Forms.Label()
        Me.HintPictureBox = New System.Windows.Forms.PictureBox()
        Me.FolderButton = New System.Windows.Forms.Button()
        Me.InsertButton = New System.Windows.Forms.Button()
        Me.LocationTextBox = New System.Windows.Forms.TextBox()
        Me.GenerateOnBuildCheckBox = New System.Windows.Forms.CheckBox()
        Me.LocationLabel = New System.Windows.Forms.Label()
        Me.ExampleLabel = New System.Windows.Forms.Label()
        Me.DocumentationGroup.SuspendLayout()
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DocumentationGroup
        '
        Me.DocumentationGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocumentationGroup.Controls.Add(Me.ExamplesLabel)
        Me.DocumentationGroup.Controls.Add(Me.HintPictureBox)
        Me.DocumentationGroup.Controls.Add(Me.FolderButton)
        Me.DocumentationGroup.Controls.Add(Me.InsertButton)
        Me.DocumentationGroup.Controls.Add(Me.LocationTextBox)
        Me.DocumentationGroup.Controls.Add(Me.GenerateOnBuildCheckBox)
        Me.DocumentationGroup.Controls.Add(Me.LocationLabel)
        Me.DocumentationGroup.Controls.Add(Me.ExampleLabel)
        Me.DocumentationGroup.Location = New System.Drawing.Point(0, 0)
        Me.DocumentationGroup.Name = "GroupBoxDocumentationGenerationOnBuild"
        Me.DocumentationGroup.Size = New System.Drawing.Size(599, 130)
        Me.DocumentationGroup.TabIndex = 0
        Me.DocumentationGroup.TabStop = False
        '
        'ExamplesLabel
        '
        Me.ExamplesLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExamplesLabel.Location = New System.Drawing.Point(216, 90)
        Me.ExamplesLabel.Name = "LabelExamples"
        Me.ExamplesLabel.Size = New System.Drawing.Size(367, 38)
        Me.ExamplesLabel.TabIndex = 14
        '
        'HintPictureBox
        '
        Me.HintPictureBox.Location = New System.Drawing.Point(111, 90)
        Me.HintPictureBox.Name = "PictureBoxHint"
        Me.HintPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HintPictureBox.TabIndex = 13
        Me.HintPictureBox.TabStop = False
        '
        'FolderButton
        '
        Me.FolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderButton.Location = New System.Drawing.Point(568, 60)
        Me.FolderButton.Name = "ButtonFolder"
        Me.FolderButton.Size = New System.Drawing.Size(24, 24)
        Me.FolderButton.TabIndex = 3
        Me.FolderButton.Text = "..."
        '
        'InsertButton
        '
        Me.InsertButton.Location = New System.Drawing.Point(8, 86)
        Me.InsertButton.Name = "ButtonInsert"
        Me.InsertButton.Size = New System.Drawing.Size(92, 24)
        Me.InsertButton.TabIndex = 4
        '
        'LocationTextBox
        '
        Me.LocationTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LocationTextBox.Location = New System.Drawing.Point(8, 62)
        Me.LocationTextBox.Name = "TextBoxLocation"
        Me.LocationTextBox.Size = New System.Drawing.Size(552, 20)
        Me.LocationTextBox.TabIndex = 2
        '
        'GenerateOnBuildCheckBox
        '
        Me.GenerateOnBuildCheckBox.Location = New System.Drawing.Point(8, 16)
        Me.GenerateOnBuildCheckBox.Name = "CheckBoxGenerateDocumentationOnBuild"
        Me.GenerateOnBuildCheckBox.Size = New System.Drawing.Size(200, 24)
        Me.GenerateOnBuildCheckBox.TabIndex = 0
        '
        'LocationLabel
        '
        Me.LocationLabel.Location = New System.Drawing.Point(8, 41)
        Me.LocationLabel.Name = "LabelLocation"
        Me.LocationLabel.Size = New System.Drawing.Size(100, 23)
        Me.LocationLabel.TabIndex = 1
        '
        'ExampleLabel
        '
        Me.ExampleLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExampleLabel.Location = New System.Drawing.Point(136, 90)
        Me.ExampleLabel.Name = "LabelExample"
        Me.ExampleLabel.Size = New System.Drawing.Size(135, 23)
        Me.ExampleLabel.TabIndex = 5
        '
        'DocumentationOptionsEditor
        '
        Me.Controls.Add(Me.DocumentationGroup)
        Me.Name = "AutomaticDocumentationOptionsEditor"
        Me.Size = New System.Drawing.Size(600, 136)
        Me.DocumentationGroup.ResumeLayout(False)
        Me.DocumentationGroup.PerformLayout()
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
