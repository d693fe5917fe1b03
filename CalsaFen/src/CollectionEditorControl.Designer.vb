<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CollectionEditorControl
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStripButtons = New System.Windows.Forms.ToolStrip
        Me.SuspendLayout()
        '
        'ToolStripButtons
        '
        Me.ToolStripButtons.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripButtons.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripButtons.Name = "ToolStripButtons"
        Me.ToolStripButtons.Size = New System.Drawing.Size(568, 25)
        Me.ToolStripButtons.TabIndex = 7
        '
        'CollectionEditorWithToolbar
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ToolStripButtons)
        Me.Name = "CollectionEditorWithToolbar"
        Me.Size = New System.Drawing.Size(568, 216)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStripButtons As System.Windows.Forms.ToolStrip

#End Region

End Class
