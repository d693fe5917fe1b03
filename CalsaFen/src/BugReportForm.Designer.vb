<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BugReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CloseButton As Button
    Friend WithEvents SendReportButton As Button
    Friend WithEvents MessageLabel As Label
    Friend WithEvents DetailsLabel As Label
    Friend WithEvents IconPictureBox As PictureBox
    Friend WithEvents DetailsTextBox As TextBox
    Friend WithEvents StepsLabel As Label
    Friend WithEvents StepsTextBox As TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BugReportForm))
        Me.SendReportButton = New System.Windows.Forms.Button
        Me.IconPictureBox = New System.Windows.Forms.PictureBox
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.CloseButton = New System.Windows.Forms.Button
        Me.DetailsTextBox = New System.Windows.Forms.TextBox
        Me.DetailsLabel = New System.Windows.Forms.Label
        Me.StepsLabel = New System.Windows.Forms.Label
        Me.StepsTextBox = New System.Windows.Forms.TextBox
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SendReportButton
        '
        Me.SendReportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SendReportButton.Location = New System.Drawing.Point(375, 379)
        Me.SendReportButton.Name = "ButtonSendReport"
        Me.SendReportButton.Size = New System.Drawing.Size(120, 28)
        Me.SendReportButton.TabIndex = 5
        Me.SendReportButton.Text = "&Send Report..."
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Enabled = False
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBoxIcon.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(13, 16)
        Me.IconPictureBox.Name = "PictureBoxIcon"
        Me.IconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.IconPictureBox.TabIndex = 5
        Me.IconPictureBox.TabStop = False
        '
        'MessageLabel
        '
        Me.MessageLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MessageLabel.Location = New System.Drawing.Point(57, 16)
        Me.MessageLabel.Name = "LabelMessage"
        Me.MessageLabel.Size = New System.Drawing.Size(566, 32)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(504, 379)
        Me.CloseButton.Name = "ButtonClose"
        Me.CloseButton.Size = New System.Drawing.Size(120, 28)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.Text = "&Close"
        '
        'DetailsTextBox
        '
        Me.DetailsTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsTextBox.Location = New System.Drawing.Point(10, 183)
        Me.DetailsTextBox.Multiline = True
        Me.DetailsTextBox.Name = "TextBoxDetails"
        Me.DetailsTextBox.ReadOnly = True
        Me.DetailsTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DetailsTextBox.Size = New System.Drawing.Size(614, 177)
        Me.DetailsTextBox.TabIndex = 4
        '
        'DetailsLabel
        '
        Me.DetailsLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DetailsLabel.Location = New System.Drawing.Point(10, 166)
        Me.DetailsLabel.Name = "LabelDetails"
        Me.DetailsLabel.Size = New System.Drawing.Size(124, 14)
        Me.DetailsLabel.TabIndex = 3
        Me.DetailsLabel.Text = "&Details:"
        '
        'StepsLabel
        '
        Me.StepsLabel.Location = New System.Drawing.Point(9, 64)
        Me.StepsLabel.Name = "LabelStepsToReproduce"
        Me.StepsLabel.Size = New System.Drawing.Size(124, 14)
        Me.StepsLabel.TabIndex = 1
        Me.StepsLabel.Text = "&Steps to reproduce:"
        '
        'StepsTextBox
        '
        Me.StepsTextBox.AcceptsReturn = True
        Me.StepsTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StepsTextBox.Location = New System.Drawing.Point(9, 83)
        Me.StepsTextBox.Multiline = True
        Me.StepsTextBox.Name = "TextBoxStepsToReproduce"
        Me.StepsTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.StepsTextBox.Size = New System.Drawing.Size(614, 80)
        Me.StepsTextBox.TabIndex = 2
        '
        'BugReportForm
        '
        Me.AcceptButton = Me.CloseButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(632, 413)
        Me.Controls.Add(Me.StepsLabel)
        Me.Controls.Add(Me.StepsTextBox)
        Me.Controls.Add(Me.DetailsLabel)
        Me.Controls.Add(Me.IconPictureBox)
        Me.Controls.Add(Me.DetailsTextBox)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.SendReportButton)
        Me.Controls.Add(Me.MessageLabel)
        Me.Name = "FormErrorMessage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CalsaFen Exception"
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
