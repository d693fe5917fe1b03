Imports System.ComponentModel

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ProgrammingRulesReviewOptionsControl
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code"

    Private components As IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CollectionEditor As CollectionEditorControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CollectionEditor = New CalsaFen.CollectionEditorControl()
        Me.SuspendLayout()
        '
        'CollectionEditorWithToolbarProgrammingRules
        '
        Me.CollectionEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CollectionEditor.Name = "CollectionEditorWithToolbarProgrammingRules"
        Me.CollectionEditor.Size = New System.Drawing.Size(504, 264)
        Me.CollectionEditor.TabIndex = 0
        '
        'ProgrammingRulesReviewAdminOptionsPropertyPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.CollectionEditor})
        Me.Name = "ProgrammingRulesReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(504, 264)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
