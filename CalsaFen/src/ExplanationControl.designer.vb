<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExplanationControl
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ExplanationLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExplanationLabel.Location = New System.Drawing.Point(8, 8)
        Me.ExplanationLabel.Name = "LabelExplanation"
        Me.ExplanationLabel.Size = New System.Drawing.Size(638, 74)
        Me.ExplanationLabel.TabIndex = 0
        '
        'ExplanationControl
        '
        Me.Controls.Add(Me.ExplanationLabel)
        Me.Name = "SortCodeElementsAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(664, 392)
        Me.ResumeLayout(False)

    End Sub

End Class
