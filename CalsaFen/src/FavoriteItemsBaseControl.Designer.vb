<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavoriteItemsBaseControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FavoriteItemsListView = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'ButtonToolStrip
        '
        Me.ButtonToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ButtonToolStrip.Name = "ToolStripButtons"
        Me.ButtonToolStrip.Size = New System.Drawing.Size(605, 25)
        Me.ButtonToolStrip.TabIndex = 0
        Me.ButtonToolStrip.Text = "ToolStrip1"
        '
        'FavoriteItemsListView
        '
        Me.FavoriteItemsListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FavoriteItemsListView.Location = New System.Drawing.Point(0, 25)
        Me.FavoriteItemsListView.Name = "ListViewFavoriteItems"
        Me.FavoriteItemsListView.Size = New System.Drawing.Size(605, 263)
        Me.FavoriteItemsListView.TabIndex = 1
        Me.FavoriteItemsListView.UseCompatibleStateImageBehavior = False
        Me.FavoriteItemsListView.View = System.Windows.Forms.View.Details
        '
        'FavoriteItemsBaseControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FavoriteItemsListView)
        Me.Controls.Add(Me.ButtonToolStrip)
        Me.Name = "UserControlFavoriteItemsBase"
        Me.Size = New System.Drawing.Size(605, 288)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FavoriteItemsListView As System.Windows.Forms.ListView

End Class
