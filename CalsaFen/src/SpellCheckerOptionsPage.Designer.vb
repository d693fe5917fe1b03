<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpellCheckerOptionsPage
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

    Friend WithEvents LanguageGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ItemsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LanguageLabel As System.Windows.Forms.Label
    Friend WithEvents LanguageComboBox As CalsaFen.OwnerDrawComboBox
    Friend WithEvents ReviewMsgBoxCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReviewDescriptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReviewControlTextCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SkipReviewLabel As System.Windows.Forms.Label
    Friend WithEvents HintPictureBox As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LanguageGroup = New System.Windows.Forms.GroupBox
        Me.LanguageComboBox = New CalsaFen.OwnerDrawComboBox
        Me.LanguageLabel = New System.Windows.Forms.Label
        Me.ItemsGroup = New System.Windows.Forms.GroupBox
        Me.HintPictureBox = New System.Windows.Forms.PictureBox
        Me.SkipReviewLabel = New System.Windows.Forms.Label
        Me.ReviewDescriptionCheckBox = New System.Windows.Forms.CheckBox
        Me.ReviewMsgBoxCheckBox = New System.Windows.Forms.CheckBox
        Me.ReviewControlTextCheckBox = New System.Windows.Forms.CheckBox
        Me.LanguageGroup.SuspendLayout()
        Me.ItemsGroup.SuspendLayout()
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LanguageGroup
        '
        Me.LanguageGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LanguageGroup.Controls.Add(Me.LanguageComboBox)
        Me.LanguageGroup.Controls.Add(Me.LanguageLabel)
        Me.LanguageGroup.Location = New System.Drawing.Point(0, 0)
        Me.LanguageGroup.Name = "GroupBoxLanguage"
        Me.LanguageGroup.Size = New System.Drawing.Size(552, 57)
        Me.LanguageGroup.TabIndex = 0
        Me.LanguageGroup.TabStop = False
        '
        'LanguageComboBox
        '
        Me.LanguageComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LanguageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageComboBox.Location = New System.Drawing.Point(120, 24)
        Me.LanguageComboBox.Name = "ComboBoxLanguage"
        Me.LanguageComboBox.Size = New System.Drawing.Size(287, 21)
        Me.LanguageComboBox.Sorted = True
        Me.LanguageComboBox.TabIndex = 1
        '
        'LanguageLabel
        '
        Me.LanguageLabel.Location = New System.Drawing.Point(8, 24)
        Me.LanguageLabel.Name = "LabelLanguage"
        Me.LanguageLabel.Size = New System.Drawing.Size(100, 23)
        Me.LanguageLabel.TabIndex = 0
        '
        'ItemsGroup
        '
        Me.ItemsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemsGroup.Controls.Add(Me.HintPictureBox)
        Me.ItemsGroup.Controls.Add(Me.SkipReviewLabel)
        Me.ItemsGroup.Controls.Add(Me.ReviewDescriptionCheckBox)
        Me.ItemsGroup.Controls.Add(Me.ReviewMsgBoxCheckBox)
        Me.ItemsGroup.Controls.Add(Me.ReviewControlTextCheckBox)
        Me.ItemsGroup.Location = New System.Drawing.Point(0, 63)
        Me.ItemsGroup.Name = "GroupBoxItemsToReview"
        Me.ItemsGroup.Size = New System.Drawing.Size(552, 168)
        Me.ItemsGroup.TabIndex = 1
        Me.ItemsGroup.TabStop = False
        '
        'HintPictureBox
        '
        Me.HintPictureBox.Location = New System.Drawing.Point(31, 47)
        Me.HintPictureBox.Name = "PictureBoxHint"
        Me.HintPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HintPictureBox.TabIndex = 13
        Me.HintPictureBox.TabStop = False
        '
        'SkipReviewLabel
        '
        Me.SkipReviewLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SkipReviewLabel.Location = New System.Drawing.Point(53, 47)
        Me.SkipReviewLabel.Name = "LabelSkipReview"
        Me.SkipReviewLabel.Size = New System.Drawing.Size(493, 54)
        Me.SkipReviewLabel.TabIndex = 4
        '
        'ReviewDescriptionCheckBox
        '
        Me.ReviewDescriptionCheckBox.Location = New System.Drawing.Point(15, 136)
        Me.ReviewDescriptionCheckBox.Name = "CheckBoxReviewDescriptionAttribute"
        Me.ReviewDescriptionCheckBox.Size = New System.Drawing.Size(209, 24)
        Me.ReviewDescriptionCheckBox.TabIndex = 3
        '
        'ReviewMsgBoxCheckBox
        '
        Me.ReviewMsgBoxCheckBox.Location = New System.Drawing.Point(15, 104)
        Me.ReviewMsgBoxCheckBox.Name = "CheckBoxReviewMsgBox"
        Me.ReviewMsgBoxCheckBox.Size = New System.Drawing.Size(265, 24)
        Me.ReviewMsgBoxCheckBox.TabIndex = 2
        '
        'ReviewControlTextCheckBox
        '
        Me.ReviewControlTextCheckBox.Location = New System.Drawing.Point(15, 20)
        Me.ReviewControlTextCheckBox.Name = "CheckBoxReviewControlText"
        Me.ReviewControlTextCheckBox.Size = New System.Drawing.Size(216, 24)
        Me.ReviewControlTextCheckBox.TabIndex = 0
        '
        'SpellCheckerOptionsPage
        '
        Me.Controls.Add(Me.ItemsGroup)
        Me.Controls.Add(Me.LanguageGroup)
        Me.Name = "SpellCheckerAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(552, 312)
        Me.LanguageGroup.ResumeLayout(False)
        Me.ItemsGroup.ResumeLayout(False)
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
