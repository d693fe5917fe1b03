<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OperationScopeSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RadioFiles As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCurrentProject As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCurrentMethod As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSelectedText As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCurrentFile As System.Windows.Forms.RadioButton
    Friend WithEvents RadioProjects As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSolution As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonFiles As System.Windows.Forms.Button
    Friend WithEvents ButtonProjects As System.Windows.Forms.Button
    Friend WithEvents RadioOpenFiles As System.Windows.Forms.RadioButton
    Friend WithEvents RadioFilesMatchingRegEx As System.Windows.Forms.RadioButton
    Friend WithEvents TextFileNamePattern As System.Windows.Forms.TextBox
    Friend WithEvents RadioCurrentClass As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonFiles = New System.Windows.Forms.Button()
        Me.RadioFiles = New System.Windows.Forms.RadioButton()
        Me.RadioCurrentProject = New System.Windows.Forms.RadioButton()
        Me.RadioCurrentMethod = New System.Windows.Forms.RadioButton()
        Me.RadioSelectedText = New System.Windows.Forms.RadioButton()
        Me.RadioCurrentFile = New System.Windows.Forms.RadioButton()
        Me.RadioProjects = New System.Windows.Forms.RadioButton()
        Me.RadioSolution = New System.Windows.Forms.RadioButton()
        Me.ButtonProjects = New System.Windows.Forms.Button()
        Me.RadioOpenFiles = New System.Windows.Forms.RadioButton()
        Me.RadioFilesMatchingRegEx = New System.Windows.Forms.RadioButton()
        Me.TextFileNamePattern = New System.Windows.Forms.TextBox()
        Me.RadioCurrentClass = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'ButtonFiles
        '
        Me.ButtonFiles.Location = New System.Drawing.Point(240, 96)
        Me.ButtonFiles.Name = "ButtonFiles"
        Me.ButtonFiles.Size = New System.Drawing.Size(24, 20)
        Me.ButtonFiles.TabIndex = 6
        Me.ButtonFiles.Text = "..."
        '
        'RadioFiles
        '
        Me.RadioFiles.Location = New System.Drawing.Point(8, 96)
        Me.RadioFiles.Name = "RadioButtonFiles"
        Me.RadioFiles.Size = New System.Drawing.Size(226, 23)
        Me.RadioFiles.TabIndex = 5
        '
        'RadioCurrentProject
        '
        Me.RadioCurrentProject.Location = New System.Drawing.Point(8, 27)
        Me.RadioCurrentProject.Name = "RadioButtonCurrentProject"
        Me.RadioCurrentProject.Size = New System.Drawing.Size(316, 23)
        Me.RadioCurrentProject.TabIndex = 1
        '
        'RadioCurrentMethod
        '
        Me.RadioCurrentMethod.Location = New System.Drawing.Point(8, 214)
        Me.RadioCurrentMethod.Name = "RadioButtonCurrentMethod"
        Me.RadioCurrentMethod.Size = New System.Drawing.Size(316, 23)
        Me.RadioCurrentMethod.TabIndex = 11
        '
        'RadioSelectedText
        '
        Me.RadioSelectedText.Location = New System.Drawing.Point(8, 237)
        Me.RadioSelectedText.Name = "RadioButtonSelectedText"
        Me.RadioSelectedText.Size = New System.Drawing.Size(316, 23)
        Me.RadioSelectedText.TabIndex = 12
        '
        'RadioCurrentFile
        '
        Me.RadioCurrentFile.Location = New System.Drawing.Point(8, 73)
        Me.RadioCurrentFile.Name = "RadioButtonCurrentFile"
        Me.RadioCurrentFile.Size = New System.Drawing.Size(316, 23)
        Me.RadioCurrentFile.TabIndex = 4
        '
        'RadioProjects
        '
        Me.RadioProjects.Location = New System.Drawing.Point(8, 50)
        Me.RadioProjects.Name = "RadioButtonProjects"
        Me.RadioProjects.Size = New System.Drawing.Size(186, 23)
        Me.RadioProjects.TabIndex = 2
        '
        'RadioSolution
        '
        Me.RadioSolution.Checked = True
        Me.RadioSolution.Location = New System.Drawing.Point(8, 4)
        Me.RadioSolution.Name = "RadioButtonSolution"
        Me.RadioSolution.Size = New System.Drawing.Size(130, 23)
        Me.RadioSolution.TabIndex = 0
        Me.RadioSolution.TabStop = True
        '
        'ButtonProjects
        '
        Me.ButtonProjects.Location = New System.Drawing.Point(208, 50)
        Me.ButtonProjects.Name = "ButtonProjects"
        Me.ButtonProjects.Size = New System.Drawing.Size(24, 20)
        Me.ButtonProjects.TabIndex = 3
        Me.ButtonProjects.Text = "..."
        '
        'RadioOpenFiles
        '
        Me.RadioOpenFiles.Location = New System.Drawing.Point(8, 119)
        Me.RadioOpenFiles.Name = "RadioButtonOpenFiles"
        Me.RadioOpenFiles.Size = New System.Drawing.Size(184, 23)
        Me.RadioOpenFiles.TabIndex = 7
        '
        'RadioFilesMatchingRegEx
        '
        Me.RadioFilesMatchingRegEx.Location = New System.Drawing.Point(8, 143)
        Me.RadioFilesMatchingRegEx.Name = "RadioButtonFilesWithNameMatchingRegEx"
        Me.RadioFilesMatchingRegEx.Size = New System.Drawing.Size(368, 23)
        Me.RadioFilesMatchingRegEx.TabIndex = 8
        '
        'TextFileNamePattern
        '
        Me.TextFileNamePattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextFileNamePattern.Location = New System.Drawing.Point(24, 167)
        Me.TextFileNamePattern.Name = "TextBoxFileNameRegularExpression"
        Me.TextFileNamePattern.Size = New System.Drawing.Size(370, 20)
        Me.TextFileNamePattern.TabIndex = 9
        Me.TextFileNamePattern.Text = ""
        '
        'RadioCurrentClass
        '
        Me.RadioCurrentClass.Location = New System.Drawing.Point(8, 191)
        Me.RadioCurrentClass.Name = "RadioButtonCurrentClass"
        Me.RadioCurrentClass.Size = New System.Drawing.Size(316, 23)
        Me.RadioCurrentClass.TabIndex = 10
        '
        'OperationScopeSelector
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RadioCurrentClass, Me.TextFileNamePattern, Me.RadioFilesMatchingRegEx, Me.RadioOpenFiles, Me.ButtonProjects, Me.ButtonFiles, Me.RadioCurrentMethod, Me.RadioCurrentFile, Me.RadioSelectedText, Me.RadioFiles, Me.RadioProjects, Me.RadioSolution, Me.RadioCurrentProject})
        Me.Name = "OperationScopeSelector"
        Me.Size = New System.Drawing.Size(400, 264)
        Me.ResumeLayout(False)

    End Sub

End Class
