<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccessKeysReviewAdminPage
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents MissingKeysCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DuplicateKeysCheckBox As System.Windows.Forms.CheckBox
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MissingKeysCheckBox = New System.Windows.Forms.CheckBox
        Me.DuplicateKeysCheckBox = New System.Windows.Forms.CheckBox
        Me.ExplanationText = New System.Windows.Forms.Label
        Me.HintPictureBox = New System.Windows.Forms.PictureBox
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MissingKeysCheckBox
        '
        Me.MissingKeysCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.MissingKeysCheckBox.Name = "CheckBoxReviewMissingAccessKeys"
        Me.MissingKeysCheckBox.Size = New System.Drawing.Size(344, 24)
        Me.MissingKeysCheckBox.TabIndex = 0
        '
        'DuplicateKeysCheckBox
        '
        Me.DuplicateKeysCheckBox.Location = New System.Drawing.Point(0, 25)
        Me.DuplicateKeysCheckBox.Name = "CheckBoxReviewDuplicatedAccessKeys"
        Me.DuplicateKeysCheckBox.Size = New System.Drawing.Size(256, 24)
        Me.DuplicateKeysCheckBox.TabIndex = 1
        '
        'ExplanationText
        '
        Me.ExplanationText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExplanationText.Location = New System.Drawing.Point(25, 68)
        Me.ExplanationText.Name = "LabelSkipReview"
        Me.ExplanationText.Size = New System.Drawing.Size(468, 83)
        Me.ExplanationText.TabIndex = 2
        '
        'HintPictureBox
        '
        Me.HintPictureBox.Location = New System.Drawing.Point(3, 68)
        Me.HintPictureBox.Name = "PictureBoxHint"
        Me.HintPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HintPictureBox.TabIndex = 13
        Me.HintPictureBox.TabStop = False
        '
        'AccessKeysReviewAdminPage
        '
        Me.Controls.Add(Me.HintPictureBox)
        Me.Controls.Add(Me.ExplanationText)
        Me.Controls.Add(Me.DuplicateKeysCheckBox)
        Me.Controls.Add(Me.MissingKeysCheckBox)
        Me.Name = "AccessKeysReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(496, 256)
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExplanationText As System.Windows.Forms.Label
    Friend WithEvents HintPictureBox As System.Windows.Forms.PictureBox

End Class
