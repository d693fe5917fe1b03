<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolbarOptionsPage
    Inherits System.Windows.Forms.UserControl

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents ButtonsLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsTree As System.Windows.Forms.TreeView

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonsLabel = New System.Windows.Forms.Label()
        Me.OptionsTree = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'ButtonsLabel
        '
        Me.ButtonsLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonsLabel.Location = New System.Drawing.Point(8, 8)
        Me.ButtonsLabel.Name = "LabelToolbarButtons"
        Me.ButtonsLabel.Size = New System.Drawing.Size(608, 20)
        Me.ButtonsLabel.TabIndex = 0
        '
        'OptionsTree
        '
        Me.OptionsTree.CheckBoxes = True
        Me.OptionsTree.ImageIndex = -1
        Me.OptionsTree.Location = New System.Drawing.Point(32, 48)
        Me.OptionsTree.Name = "TreeViewToolbarsAndMenus"
        Me.OptionsTree.SelectedImageIndex = -1
        Me.OptionsTree.Size = New System.Drawing.Size(360, 248)
        Me.OptionsTree.TabIndex = 1
        '
        'ToolbarOptionsPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.OptionsTree, Me.ButtonsLabel})
        Me.Name = "ToolbarButtonsAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(632, 360)
        Me.ResumeLayout(False)
    End Sub

End Class
