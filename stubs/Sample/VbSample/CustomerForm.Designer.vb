<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomerForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.VipCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.OptionsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameLabel
        '
        Me.NameLabel.Location = New System.Drawing.Point(12, 15)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(60, 20)
        Me.NameLabel.TabIndex = 0
        Me.NameLabel.Text = "&Name:"
        '
        'NameTextBox
        '
        Me.NameTextBox.Location = New System.Drawing.Point(80, 12)
        Me.NameTextBox.Name = "NameTextBox"
        Me.NameTextBox.Size = New System.Drawing.Size(190, 20)
        Me.NameTextBox.TabIndex = 1
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.VipCheckBox)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(12, 45)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(258, 50)
        Me.OptionsGroupBox.TabIndex = 3
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "Options"
        '
        'VipCheckBox
        '
        Me.VipCheckBox.Location = New System.Drawing.Point(10, 20)
        Me.VipCheckBox.Name = "VipCheckBox"
        Me.VipCheckBox.Size = New System.Drawing.Size(120, 20)
        Me.VipCheckBox.TabIndex = 0
        Me.VipCheckBox.Text = "&VIP customer"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(114, 105)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "&Save"
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(195, 105)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "&Close"
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(12, 140)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(258, 20)
        Me.StatusLabel.TabIndex = 5
        '
        'CustomerForm
        '
        Me.ClientSize = New System.Drawing.Size(284, 170)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.NameLabel)
        Me.Name = "CustomerForm"
        Me.Text = "Customer"
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents VipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label

End Class
