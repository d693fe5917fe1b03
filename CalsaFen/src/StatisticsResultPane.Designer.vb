<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class StatisticsResultPane
    Inherits ResultsControlBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ResultsList As System.Windows.Forms.ListView

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ResultsList = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'ResultsList
        '
        Me.ResultsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultsList.GridLines = True
        Me.ResultsList.Location = New System.Drawing.Point(24, 40)
        Me.ResultsList.Name = "ListViewResults"
        Me.ResultsList.Size = New System.Drawing.Size(392, 112)
        Me.ResultsList.TabIndex = 2
        Me.ResultsList.UseCompatibleStateImageBehavior = False
        Me.Controls.Add(Me.ResultsList)
        '
        'StatisticsResultPane
        '
        Me.Name = "StatisticsResultPane"
        Me.Size = New System.Drawing.Size(640, 264)
        Me.ResumeLayout(False)

    End Sub

End Class
