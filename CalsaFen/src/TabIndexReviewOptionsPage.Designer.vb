<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TabIndexReviewOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.components IsNot Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents SkipReviewLabel As System.Windows.Forms.Label
    Friend WithEvents HintPictureBox As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SkipReviewLabel = New System.Windows.Forms.Label
        Me.HintPictureBox = New System.Windows.Forms.PictureBox
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SkipReviewLabel
        '
        Me.SkipReviewLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SkipReviewLabel.Location = New System.Drawing.Point(25, 0)
        Me.SkipReviewLabel.Name = "LabelSkipReview"
        Me.SkipReviewLabel.Size = New System.Drawing.Size(492, 83)
        Me.SkipReviewLabel.TabIndex = 3
        '
        'HintPictureBox
        '
        Me.HintPictureBox.Location = New System.Drawing.Point(3, 0)
        Me.HintPictureBox.Name = "PictureBoxHint"
        Me.HintPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.HintPictureBox.TabIndex = 13
        Me.HintPictureBox.TabStop = False
        '
        'TabIndexReviewOptionsPage
        '
        Me.Controls.Add(Me.HintPictureBox)
        Me.Controls.Add(Me.SkipReviewLabel)
        Me.Name = "TabIndexReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(520, 256)
        CType(Me.HintPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
