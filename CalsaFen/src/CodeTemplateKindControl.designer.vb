Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeTemplateKindControl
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.KindGroupBox = New System.Windows.Forms.GroupBox()
        Me.VisualStudioRadioButton = New System.Windows.Forms.RadioButton()
        Me.CalsaFenRadioButton = New System.Windows.Forms.RadioButton()
        Me.FileFilter = New FileFilterControl()
        Me.KindGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'KindGroupBox
        '
        Me.KindGroupBox.Controls.Add(Me.VisualStudioRadioButton)
        Me.KindGroupBox.Controls.Add(Me.CalsaFenRadioButton)
        Me.KindGroupBox.Controls.Add(Me.FileFilter)
        Me.KindGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KindGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.KindGroupBox.Name = "GroupBoxCodeTemplateKind"
        Me.KindGroupBox.Size = New System.Drawing.Size(438, 99)
        Me.KindGroupBox.TabIndex = 0
        Me.KindGroupBox.TabStop = False
        '
        'VisualStudioRadioButton
        '
        Me.VisualStudioRadioButton.Location = New System.Drawing.Point(6, 74)
        Me.VisualStudioRadioButton.Name = "RadioButtonInstalledVisualStudioCodeTemplates"
        Me.VisualStudioRadioButton.Size = New System.Drawing.Size(269, 17)
        Me.VisualStudioRadioButton.TabIndex = 1
        Me.VisualStudioRadioButton.UseVisualStyleBackColor = True
        '
        'CalsaFenRadioButton
        '
        Me.CalsaFenRadioButton.Checked = True
        Me.CalsaFenRadioButton.Location = New System.Drawing.Point(6, 19)
        Me.CalsaFenRadioButton.Name = "RadioButtonCalsaFenCodeTemplates"
        Me.CalsaFenRadioButton.Size = New System.Drawing.Size(180, 24)
        Me.CalsaFenRadioButton.TabIndex = 0
        Me.CalsaFenRadioButton.TabStop = True
        Me.CalsaFenRadioButton.UseVisualStyleBackColor = True
        '
        'FileFilter
        '
        Me.FileFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileFilter.Location = New System.Drawing.Point(22, 40)
        Me.FileFilter.Name = "ImportExportFileFilterCalsaFenCodeTemplates"
        Me.FileFilter.Size = New System.Drawing.Size(410, 28)
        Me.FileFilter.TabIndex = 2
        '
        'CodeTemplateKindControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.KindGroupBox)
        Me.Name = "CodeTemplateImportFilter"
        Me.Size = New System.Drawing.Size(438, 99)
        Me.KindGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KindGroupBox As GroupBox
    Friend WithEvents VisualStudioRadioButton As RadioButton
    Friend WithEvents CalsaFenRadioButton As RadioButton
    Friend WithEvents FileFilter As FileFilterControl
End Class
