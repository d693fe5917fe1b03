<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FavoriteItemsAdminOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents CloseWindowCheckBox As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CloseWindowCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'CloseWindowCheckBox
        '
        Me.CloseWindowCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseWindowCheckBox.Name = "CheckBoxCloseWindowWhenSelectingFavoriteItem"
        Me.CloseWindowCheckBox.Size = New System.Drawing.Size(476, 23)
        Me.CloseWindowCheckBox.TabIndex = 0
        '
        'FavoriteItemsAdminOptionsPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.CloseWindowCheckBox})
        Me.Name = "FavoriteItemsAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(608, 272)
        Me.ResumeLayout(False)

    End Sub

End Class
