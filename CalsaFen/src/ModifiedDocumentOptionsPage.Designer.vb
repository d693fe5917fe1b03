<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ModifiedDocumentOptionsPage
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.KeepOpenCheckBox = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'KeepOpenCheckBox
        '
        Me.KeepOpenCheckBox.Location = New System.Drawing.Point(8, 8)
        Me.KeepOpenCheckBox.Name = "CheckBoxKeepModifiedDocumentOpen"
        Me.KeepOpenCheckBox.Size = New System.Drawing.Size(310, 20)
        Me.KeepOpenCheckBox.TabIndex = 0
        '
        'ModifiedDocumentOptionsPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.KeepOpenCheckBox})
        Me.Name = "ModifiedDocumentActionUserOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(464, 328)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents KeepOpenCheckBox As System.Windows.Forms.CheckBox
End Class
