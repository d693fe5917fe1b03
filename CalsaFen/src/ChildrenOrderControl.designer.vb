<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChildrenOrderControl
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

    Friend WithEvents ParentKindLabel As System.Windows.Forms.Label
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ChildrenOrderLabel As System.Windows.Forms.Label
    Friend WithEvents ParentKindComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChildrenEditor As CollectionEditorControl
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ParentKindLabel = New System.Windows.Forms.Label
        Me.MoveDownButton = New System.Windows.Forms.Button
        Me.MoveUpButton = New System.Windows.Forms.Button
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChildrenOrderLabel = New System.Windows.Forms.Label
        Me.ParentKindComboBox = New System.Windows.Forms.ComboBox
        Me.ChildrenEditor = New CollectionEditorControl
        Me.SuspendLayout()
        '
        'ParentKindLabel
        '
        Me.ParentKindLabel.Location = New System.Drawing.Point(0, 0)
        Me.ParentKindLabel.Name = "LabelParentCodeElement"
        Me.ParentKindLabel.Size = New System.Drawing.Size(229, 21)
        Me.ParentKindLabel.TabIndex = 0
        Me.ParentKindLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.MoveDownButton.Location = New System.Drawing.Point(636, 200)
        Me.MoveDownButton.Name = "ButtonMoveDown"
        Me.MoveDownButton.Size = New System.Drawing.Size(22, 22)
        Me.MoveDownButton.TabIndex = 3
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.MoveUpButton.Location = New System.Drawing.Point(636, 176)
        Me.MoveUpButton.Name = "ButtonMoveUp"
        Me.MoveUpButton.Size = New System.Drawing.Size(22, 22)
        Me.MoveUpButton.TabIndex = 2
        '
        'ChildrenOrderLabel
        '
        Me.ChildrenOrderLabel.Location = New System.Drawing.Point(0, 27)
        Me.ChildrenOrderLabel.Name = "LabelChildrenCodeElementsOrder"
        Me.ChildrenOrderLabel.Size = New System.Drawing.Size(229, 21)
        Me.ChildrenOrderLabel.TabIndex = 4
        Me.ChildrenOrderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ParentKindComboBox
        '
        Me.ParentKindComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ParentKindComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParentKindComboBox.FormattingEnabled = True
        Me.ParentKindComboBox.Location = New System.Drawing.Point(235, 2)
        Me.ParentKindComboBox.Name = "ComboBoxParentCodeElementKind"
        Me.ParentKindComboBox.Size = New System.Drawing.Size(237, 21)
        Me.ParentKindComboBox.TabIndex = 5
        '
        'ChildrenEditor
        '
        Me.ChildrenEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChildrenEditor.BackColor = System.Drawing.SystemColors.Control
        Me.ChildrenEditor.Location = New System.Drawing.Point(3, 51)
        Me.ChildrenEditor.Name = "CollectionEditorWithToolbarChildrenCodeElements"
        Me.ChildrenEditor.Size = New System.Drawing.Size(627, 338)
        Me.ChildrenEditor.TabIndex = 6
        '
        'ChildrenOrderControl
        '
        Me.Controls.Add(Me.ChildrenEditor)
        Me.Controls.Add(Me.ParentKindComboBox)
        Me.Controls.Add(Me.ChildrenOrderLabel)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.Controls.Add(Me.ParentKindLabel)
        Me.Name = "LanguageSortCodeElementsAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(664, 392)
        Me.ResumeLayout(False)

    End Sub

End Class
