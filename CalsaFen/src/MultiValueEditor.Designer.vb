Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiValueEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents RadioButtonThisValue As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxThisValue As System.Windows.Forms.TextBox
    Friend WithEvents RadioButtonTheseValues As System.Windows.Forms.RadioButton
    Friend WithEvents CollectionEditorWithToolbarMultipleValues As CollectionEditorControl
    Friend WithEvents ButtonInsert As System.Windows.Forms.Button

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RadioButtonThisValue = New System.Windows.Forms.RadioButton
        Me.TextBoxThisValue = New System.Windows.Forms.TextBox
        Me.RadioButtonTheseValues = New System.Windows.Forms.RadioButton
        Me.ButtonInsert = New System.Windows.Forms.Button
        Me.CollectionEditorWithToolbarMultipleValues = New CollectionEditorControl
        Me.SuspendLayout()
        '
        'RadioButtonThisValue
        '
        Me.RadioButtonThisValue.Checked = True
        Me.RadioButtonThisValue.Location = New System.Drawing.Point(0, 0)
        Me.RadioButtonThisValue.Name = "RadioButtonThisValue"
        Me.RadioButtonThisValue.Size = New System.Drawing.Size(104, 24)
        Me.RadioButtonThisValue.TabIndex = 0
        Me.RadioButtonThisValue.TabStop = True
        '
        'TextBoxThisValue
        '
        Me.TextBoxThisValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxThisValue.Location = New System.Drawing.Point(16, 22)
        Me.TextBoxThisValue.Name = "TextBoxThisValue"
        Me.TextBoxThisValue.Size = New System.Drawing.Size(184, 20)
        Me.TextBoxThisValue.TabIndex = 1
        '
        'RadioButtonTheseValues
        '
        Me.RadioButtonTheseValues.Location = New System.Drawing.Point(0, 47)
        Me.RadioButtonTheseValues.Name = "RadioButtonTheseValues"
        Me.RadioButtonTheseValues.Size = New System.Drawing.Size(200, 24)
        Me.RadioButtonTheseValues.TabIndex = 3
        '
        'ButtonInsert
        '
        Me.ButtonInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonInsert.Location = New System.Drawing.Point(204, 21)
        Me.ButtonInsert.Name = "ButtonInsert"
        Me.ButtonInsert.Size = New System.Drawing.Size(88, 23)
        Me.ButtonInsert.TabIndex = 2
        Me.ButtonInsert.Visible = False
        '
        'CollectionEditorWithToolbarMultipleValues
        '
        Me.CollectionEditorWithToolbarMultipleValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionEditorWithToolbarMultipleValues.BackColor = System.Drawing.SystemColors.Control
        Me.CollectionEditorWithToolbarMultipleValues.Location = New System.Drawing.Point(2, 72)
        Me.CollectionEditorWithToolbarMultipleValues.Name = "CollectionEditorWithToolbarMultipleValues"
        Me.CollectionEditorWithToolbarMultipleValues.Size = New System.Drawing.Size(286, 76)
        Me.CollectionEditorWithToolbarMultipleValues.TabIndex = 4
        '
        'MultiValueEditor
        '
        Me.Controls.Add(Me.ButtonInsert)
        Me.Controls.Add(Me.CollectionEditorWithToolbarMultipleValues)
        Me.Controls.Add(Me.TextBoxThisValue)
        Me.Controls.Add(Me.RadioButtonThisValue)
        Me.Controls.Add(Me.RadioButtonTheseValues)
        Me.Name = "MultiValueEditor"
        Me.Size = New System.Drawing.Size(296, 150)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
