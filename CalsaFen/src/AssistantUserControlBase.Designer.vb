<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssistantUserControlBase
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents WarningLabel As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'After this object is destroyed, the idle event may be handled at least 
            'once because it is raised before this method is called.
            'In order to prevent a crash, disable the event.
            HookIdle(False)
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelWarning
        '
        Me.WarningLabel.BorderStyle = System.Windows.Forms.BorderStyle.[Fixed3D]
        Me.WarningLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WarningLabel.Name = "LabelWarning"
        Me.WarningLabel.Size = New System.Drawing.Size(150, 150)
        Me.WarningLabel.TabIndex = 0
        Me.WarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WarningLabel.Visible = False
        '
        'DesignerAssistantBase
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.WarningLabel})
        Me.Name = "DesignerAssistantBase"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
