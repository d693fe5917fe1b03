<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeadCodeReviewOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents DoNotTreatRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TreatAsDeadCodeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PublicMethodsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SkipReviewLabel As System.Windows.Forms.Label
    Friend WithEvents ExamplesTabControl As System.Windows.Forms.TabControl
    Friend WithEvents CSharpTabPage As System.Windows.Forms.TabPage
    Friend WithEvents VbNetTabPage As System.Windows.Forms.TabPage
    Friend WithEvents HintPictureBox As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DoNotTreatRadioButton = New System.Windows.Forms.RadioButton()
        Me.TreatAsDeadCodeRadioButton = New System.Windows.Forms.RadioButton()
        Me.PublicMethodsGroupBox = New System.Windows.Forms.GroupBox()
        Me.SkipReviewLabel = New System.Windows.Forms.Label()
        Me.ExamplesTabControl = New System.Windows.Forms.TabControl()
        Me.CSharpTabPage = New System.Windows.Forms.TabPage()
        Me.VbNetTabPage = New System.Windows.Forms.TabPage()
        Me.HintPictureBox = New System.Windows.Forms.PictureBox()
        Me.PublicMethodsGroupBox.SuspendLayout()
        Me.ExamplesTabControl.SuspendLayout()
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DoNotTreatRadioButton
        '
        Me.DoNotTreatRadioButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DoNotTreatRadioButton.Location = New System.Drawing.Point(16, 43)
        Me.DoNotTreatRadioButton.Name = "RadioButtonDoNotTreatAsDeadCodeIfUnusedInSolution"
        Me.DoNotTreatRadioButton.Size = New System.Drawing.Size(562, 40)
        Me.DoNotTreatRadioButton.TabIndex = 1
        '
        'TreatAsDeadCodeRadioButton
        '
        Me.TreatAsDeadCodeRadioButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreatAsDeadCodeRadioButton.Location = New System.Drawing.Point(16, 18)
        Me.TreatAsDeadCodeRadioButton.Name = "RadioButtonTreatAsDeadCodeIfUnusedInSolution"
        Me.TreatAsDeadCodeRadioButton.Size = New System.Drawing.Size(562, 23)
        Me.TreatAsDeadCodeRadioButton.TabIndex = 0
        '
        'PublicMethodsGroupBox
        '
        Me.PublicMethodsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PublicMethodsGroupBox.Controls.Add(Me.TreatAsDeadCodeRadioButton)
        Me.PublicMethodsGroupBox.Controls.Add(Me.DoNotTreatRadioButton)
        Me.PublicMethodsGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.PublicMethodsGroupBox.Name = "GroupBoxPublicMethodsAsDeadCode"
        Me.PublicMethodsGroupBox.Size = New System.Drawing.Size(584, 92)
        Me.PublicMethodsGroupBox.TabIndex = 3
        Me.PublicMethodsGroupBox.TabStop = False
        '
        'SkipReviewLabel
        '
        Me.SkipReviewLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SkipReviewLabel.Location = New System.Drawing.Point(25, 98)
        Me.SkipReviewLabel.Name = "LabelSkipReview"
        Me.SkipReviewLabel.Size = New System.Drawing.Size(556, 47)
        Me.SkipReviewLabel.TabIndex = 4
        '
        'ExamplesTabControl
        '
        Me.ExamplesTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExamplesTabControl.Controls.Add(Me.CSharpTabPage)
        Me.ExamplesTabControl.Controls.Add(Me.VbNetTabPage)
        Me.ExamplesTabControl.Location = New System.Drawing.Point(3, 149)
        Me.ExamplesTabControl.Name = "TabControlExamples"
        Me.ExamplesTabControl.SelectedIndex = 0
        Me.ExamplesTabControl.Size = New System.Drawing.Size(578, 182)
        Me.ExamplesTabControl.TabIndex = 6
        '
        'CSharpTabPage
        '
        Me.CSharpTabPage.Location = New System.Drawing.Point(4, 22)
        Me.CSharpTabPage.Name = "TabPageCSharp"
        Me.CSharpTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.CSharpTabPage.Size = New System.Drawing.Size(570, 156)
        Me.CSharpTabPage.TabIndex = 0
        Me.CSharpTabPage.Text = "C#"
        Me.CSharpTabPage.UseVisualStyleBackColor = True
        '
        'VbNetTabPage
        '
        Me.VbNetTabPage.Location = New System.Drawing.Point(4, 22)
        Me.VbNetTabPage.Name = "TabPageVBNET"
        Me.VbNetTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.VbNetTabPage.Size = New System.Drawing.Size(570, 172)
        Me.VbNetTabPage.TabIndex = 1
        Me.VbNetTabPage.Text = "VB.NET"
        Me.VbNetTabPage.UseVisualStyleBackColor = True
        '
        'HintPictureBox
        '
        Me.HintPictureBox.Location = New System.Drawing.Point(3, 98)
        Me.HintPictureBox.Name = "PictureBoxHint"
        Me.HintPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HintPictureBox.TabIndex = 13
        Me.HintPictureBox.TabStop = False
        '
        'DeadCodeReviewOptionsPage
        '
        Me.Controls.Add(Me.HintPictureBox)
        Me.Controls.Add(Me.ExamplesTabControl)
        Me.Controls.Add(Me.SkipReviewLabel)
        Me.Controls.Add(Me.PublicMethodsGroupBox)
        Me.Name = "DeadCodeReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(584, 334)
        Me.PublicMethodsGroupBox.ResumeLayout(False)
        Me.ExamplesTabControl.ResumeLayout(False)
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
