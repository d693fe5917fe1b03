<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FavoriteSolutionsControl
    Inherits FavoriteItemsBaseControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'UserControlFavoriteSolutions
        '
        Me.Name = "UserControlFavoriteSolutions"
        Me.Size = New System.Drawing.Size(552, 168)
        Me.ResumeLayout(False)

    End Sub

End Class
