<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MultiTreeResultPane
    Inherits ResultsTreeViewNoTabs

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents ResultTabs As System.Windows.Forms.TabControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ResultTabs = New System.Windows.Forms.TabControl()
        Me.SuspendLayout()
        '
        'ResultTabs
        '
        Me.ResultTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultTabs.Location = New System.Drawing.Point(16, 41)
        Me.ResultTabs.Name = "TabControlResults"
        Me.ResultTabs.SelectedIndex = 0
        Me.ResultTabs.ShowToolTips = True
        Me.ResultTabs.Size = New System.Drawing.Size(736, 183)
        Me.ResultTabs.TabIndex = 0
        '
        'MultiTreeResultPane
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ResultTabs})
        Me.Name = "MultiTreeResultPane"
        Me.Size = New System.Drawing.Size(768, 320)
        Me.ResumeLayout(False)

    End Sub
End Class
