Option Strict On
Option Explicit On

Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertyValueEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TextBoxPropertyValue As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxPropertyValue As OwnerDrawComboBox
    Friend WithEvents ColorSelectorPropertyValue As ColorSelector

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBoxPropertyValue = New System.Windows.Forms.TextBox
        Me.ComboBoxPropertyValue = New OwnerDrawComboBox
        Me.ColorSelectorPropertyValue = New ColorSelector
        Me.SuspendLayout()
        '
        'TextBoxPropertyValue
        '
        Me.TextBoxPropertyValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPropertyValue.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxPropertyValue.Name = "TextBoxPropertyValue"
        Me.TextBoxPropertyValue.Size = New System.Drawing.Size(104, 20)
        Me.TextBoxPropertyValue.TabIndex = 10
        '
        'ComboBoxPropertyValue
        '
        Me.ComboBoxPropertyValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxPropertyValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPropertyValue.Location = New System.Drawing.Point(0, 0)
        Me.ComboBoxPropertyValue.Name = "ComboBoxPropertyValue"
        Me.ComboBoxPropertyValue.Size = New System.Drawing.Size(344, 21)
        Me.ComboBoxPropertyValue.Sorted = True
        Me.ComboBoxPropertyValue.TabIndex = 9
        '
        'ColorSelectorPropertyValue
        '
        Me.ColorSelectorPropertyValue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorSelectorPropertyValue.Location = New System.Drawing.Point(0, 0)
        Me.ColorSelectorPropertyValue.Name = "ColorSelectorPropertyValue"
        Me.ColorSelectorPropertyValue.Size = New System.Drawing.Size(344, 141)
        Me.ColorSelectorPropertyValue.TabIndex = 12
        '
        'PropertyValueEditor
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ColorSelectorPropertyValue)
        Me.Controls.Add(Me.TextBoxPropertyValue)
        Me.Controls.Add(Me.ComboBoxPropertyValue)
        Me.Name = "PropertyValueEditor"
        Me.Size = New System.Drawing.Size(344, 144)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
