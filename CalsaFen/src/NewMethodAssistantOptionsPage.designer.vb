<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewMethodAssistantOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents NomenclatureBox As System.Windows.Forms.GroupBox
    Friend WithEvents TypeTagsButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NomenclatureBox = New System.Windows.Forms.GroupBox
        Me.TypeTagsButton = New System.Windows.Forms.Button
        Me.NomenclatureBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'NomenclatureBox
        '
        Me.NomenclatureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NomenclatureBox.Controls.Add(Me.TypeTagsButton)
        Me.NomenclatureBox.Location = New System.Drawing.Point(0, 3)
        Me.NomenclatureBox.Name = "GroupBoxNomenclature"
        Me.NomenclatureBox.Size = New System.Drawing.Size(536, 61)
        Me.NomenclatureBox.TabIndex = 5
        Me.NomenclatureBox.TabStop = False
        '
        'TypeTagsButton
        '
        Me.TypeTagsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TypeTagsButton.Location = New System.Drawing.Point(11, 22)
        Me.TypeTagsButton.Name = "ButtonTypeTags"
        Me.TypeTagsButton.Size = New System.Drawing.Size(104, 26)
        Me.TypeTagsButton.TabIndex = 1
        '
        'NewMethodAssistantOptionsPage
        '
        Me.Controls.Add(Me.NomenclatureBox)
        Me.Name = "NewMethodAssistantAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(536, 432)
        Me.NomenclatureBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
