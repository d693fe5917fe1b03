<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BackgroundPanel = New System.Windows.Forms.Panel
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.KnownColorTab = New System.Windows.Forms.TabPage
        Me.KnownColorListBox = New System.Windows.Forms.ListBox
        Me.SystemColorTab = New System.Windows.Forms.TabPage
        Me.SystemColorListBox = New System.Windows.Forms.ListBox
        Me.ComboPanel = New System.Windows.Forms.Panel
        Me.ColorButton = New System.Windows.Forms.Button
        Me.ColorLabel = New System.Windows.Forms.Label
        Me.ColorNameLabel = New System.Windows.Forms.Label
        Me.BackgroundLabel = New System.Windows.Forms.Label
        Me.BackgroundPanel.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.KnownColorTab.SuspendLayout()
        Me.SystemColorTab.SuspendLayout()
        Me.ComboPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackgroundPanel
        '
        Me.BackgroundPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackgroundPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BackgroundPanel.Controls.Add(Me.TabControl)
        Me.BackgroundPanel.Location = New System.Drawing.Point(0, 22)
        Me.BackgroundPanel.Name = "PanelBackground"
        Me.BackgroundPanel.Size = New System.Drawing.Size(276, 126)
        Me.BackgroundPanel.TabIndex = 1
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.KnownColorTab)
        Me.TabControl.Controls.Add(Me.SystemColorTab)
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControlColor"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(275, 125)
        Me.TabControl.TabIndex = 0
        '
        'KnownColorTab
        '
        Me.KnownColorTab.Controls.Add(Me.KnownColorListBox)
        Me.KnownColorTab.Location = New System.Drawing.Point(4, 22)
        Me.KnownColorTab.Name = "TabPageKnownColor"
        Me.KnownColorTab.Size = New System.Drawing.Size(267, 99)
        Me.KnownColorTab.TabIndex = 0
        Me.KnownColorTab.Text = "Known Colors"
        Me.KnownColorTab.UseVisualStyleBackColor = True
        '
        'KnownColorListBox
        '
        Me.KnownColorListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KnownColorListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.KnownColorListBox.Location = New System.Drawing.Point(0, 0)
        Me.KnownColorListBox.Name = "ListBoxKnownColor"
        Me.KnownColorListBox.Size = New System.Drawing.Size(267, 99)
        Me.KnownColorListBox.Sorted = True
        Me.KnownColorListBox.TabIndex = 0
        '
        'SystemColorTab
        '
        Me.SystemColorTab.Controls.Add(Me.SystemColorListBox)
        Me.SystemColorTab.Location = New System.Drawing.Point(4, 22)
        Me.SystemColorTab.Name = "TabPageSystemColor"
        Me.SystemColorTab.Size = New System.Drawing.Size(267, 99)
        Me.SystemColorTab.TabIndex = 1
        Me.SystemColorTab.Text = "System Colors"
        Me.SystemColorTab.UseVisualStyleBackColor = True
        Me.SystemColorTab.Visible = False
        '
        'SystemColorListBox
        '
        Me.SystemColorListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SystemColorListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.SystemColorListBox.Location = New System.Drawing.Point(0, 0)
        Me.SystemColorListBox.Name = "ListBoxSystemColor"
        Me.SystemColorListBox.Size = New System.Drawing.Size(267, 99)
        Me.SystemColorListBox.Sorted = True
        Me.SystemColorListBox.TabIndex = 0
        '
        'ComboPanel
        '
        Me.ComboPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ComboPanel.Controls.Add(Me.ColorButton)
        Me.ComboPanel.Controls.Add(Me.ColorLabel)
        Me.ComboPanel.Controls.Add(Me.ColorNameLabel)
        Me.ComboPanel.Controls.Add(Me.BackgroundLabel)
        Me.ComboPanel.Location = New System.Drawing.Point(0, 0)
        Me.ComboPanel.Name = "PanelCombo"
        Me.ComboPanel.Size = New System.Drawing.Size(276, 21)
        Me.ComboPanel.TabIndex = 0
        Me.ComboPanel.TabStop = True
        '
        'ColorButton
        '
        Me.ColorButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorButton.Font = New System.Drawing.Font("Wingdings 3", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.ColorButton.Location = New System.Drawing.Point(254, 0)
        Me.ColorButton.Name = "ButtonColor"
        Me.ColorButton.Size = New System.Drawing.Size(18, 17)
        Me.ColorButton.TabIndex = 3
        Me.ColorButton.UseVisualStyleBackColor = False
        '
        'ColorLabel
        '
        Me.ColorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ColorLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ColorLabel.Location = New System.Drawing.Point(2, 2)
        Me.ColorLabel.Name = "LabelColor"
        Me.ColorLabel.Size = New System.Drawing.Size(25, 13)
        Me.ColorLabel.TabIndex = 1
        '
        'ColorNameLabel
        '
        Me.ColorNameLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorNameLabel.BackColor = System.Drawing.SystemColors.Window
        Me.ColorNameLabel.Location = New System.Drawing.Point(32, 0)
        Me.ColorNameLabel.Name = "LabelColorName"
        Me.ColorNameLabel.Size = New System.Drawing.Size(220, 17)
        Me.ColorNameLabel.TabIndex = 2
        Me.ColorNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BackgroundLabel
        '
        Me.BackgroundLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BackgroundLabel.BackColor = System.Drawing.SystemColors.Window
        Me.BackgroundLabel.Location = New System.Drawing.Point(0, 0)
        Me.BackgroundLabel.Name = "LabelBackground"
        Me.BackgroundLabel.Size = New System.Drawing.Size(32, 17)
        Me.BackgroundLabel.TabIndex = 0
        '
        'ColorSelector
        '
        Me.Controls.Add(Me.ComboPanel)
        Me.Controls.Add(Me.BackgroundPanel)
        Me.Name = "ColorSelector"
        Me.Size = New System.Drawing.Size(276, 150)
        Me.BackgroundPanel.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.KnownColorTab.ResumeLayout(False)
        Me.SystemColorTab.ResumeLayout(False)
        Me.ComboPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SystemColorListBox As System.Windows.Forms.ListBox

    Friend WithEvents SystemColorTab As System.Windows.Forms.TabPage

    Friend WithEvents KnownColorListBox As System.Windows.Forms.ListBox

    Friend WithEvents KnownColorTab As System.Windows.Forms.TabPage

    Friend WithEvents TabControl As System.Windows.Forms.TabControl

    Friend WithEvents BackgroundPanel As System.Windows.Forms.Panel

    Friend WithEvents ComboPanel As System.Windows.Forms.Panel

    Friend WithEvents ColorButton As System.Windows.Forms.Button

    Friend WithEvents ColorLabel As System.Windows.Forms.Label

    Friend WithEvents ColorNameLabel As System.Windows.Forms.Label

    Friend WithEvents BackgroundLabel As System.Windows.Forms.Label

End Class
