<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NomenclatureRulesOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents RulesEditor As CollectionEditorControl
    Friend WithEvents TypeTagsButton As System.Windows.Forms.Button
    Friend WithEvents NomenclatureGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ComponentTagsButton As System.Windows.Forms.Button
    Friend WithEvents AllowedAcronymsBox As System.Windows.Forms.TextBox
    Friend WithEvents AllowedAcronymsLabel As System.Windows.Forms.Label
    Friend WithEvents RulesGroup As System.Windows.Forms.GroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NomenclatureGroup = New System.Windows.Forms.GroupBox()
        Me.ComponentTagsButton = New System.Windows.Forms.Button()
        Me.TypeTagsButton = New System.Windows.Forms.Button()
        Me.RulesEditor = New CalsaFen.CollectionEditorControl()
        Me.AllowedAcronymsLabel = New System.Windows.Forms.Label()
        Me.AllowedAcronymsBox = New System.Windows.Forms.TextBox()
        Me.RulesGroup = New System.Windows.Forms.GroupBox()
        Me.NomenclatureGroup.SuspendLayout()
        Me.RulesGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'NomenclatureGroup
        '
        Me.NomenclatureGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NomenclatureGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.ComponentTagsButton, Me.TypeTagsButton})
        Me.NomenclatureGroup.Name = "GroupBoxNomenclature"
        Me.NomenclatureGroup.Size = New System.Drawing.Size(640, 56)
        Me.NomenclatureGroup.TabIndex = 0
        Me.NomenclatureGroup.TabStop = False
        '
        'ComponentTagsButton
        '
        Me.ComponentTagsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ComponentTagsButton.Location = New System.Drawing.Point(165, 22)
        Me.ComponentTagsButton.Name = "ButtonComponentTags"
        Me.ComponentTagsButton.Size = New System.Drawing.Size(104, 26)
        Me.ComponentTagsButton.TabIndex = 2
        '
        'TypeTagsButton
        '
        Me.TypeTagsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.TypeTagsButton.Location = New System.Drawing.Point(11, 22)
        Me.TypeTagsButton.Name = "ButtonTypeTags"
        Me.TypeTagsButton.Size = New System.Drawing.Size(104, 26)
        Me.TypeTagsButton.TabIndex = 1
        '
        'RulesEditor
        '
        Me.RulesEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RulesEditor.Location = New System.Drawing.Point(8, 16)
        Me.RulesEditor.Name = "CollectionEditorWithToolbarNomenclatureRules"
        Me.RulesEditor.Size = New System.Drawing.Size(624, 232)
        Me.RulesEditor.TabIndex = 1
        '
        'AllowedAcronymsLabel
        '
        Me.AllowedAcronymsLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AllowedAcronymsLabel.Location = New System.Drawing.Point(8, 252)
        Me.AllowedAcronymsLabel.Name = "LabelAllowedAcronyms"
        Me.AllowedAcronymsLabel.Size = New System.Drawing.Size(296, 16)
        Me.AllowedAcronymsLabel.TabIndex = 1
        '
        'AllowedAcronymsBox
        '
        Me.AllowedAcronymsBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AllowedAcronymsBox.Location = New System.Drawing.Point(8, 273)
        Me.AllowedAcronymsBox.Name = "TextBoxAllowedAcronyms"
        Me.AllowedAcronymsBox.Size = New System.Drawing.Size(624, 20)
        Me.AllowedAcronymsBox.TabIndex = 0
        Me.AllowedAcronymsBox.Text = ""
        '
        'RulesGroup
        '
        Me.RulesGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RulesGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.AllowedAcronymsBox, Me.RulesEditor, Me.AllowedAcronymsLabel})
        Me.RulesGroup.Location = New System.Drawing.Point(0, 64)
        Me.RulesGroup.Name = "GroupBoxNomenclatureRules"
        Me.RulesGroup.Size = New System.Drawing.Size(640, 304)
        Me.RulesGroup.TabIndex = 1
        Me.RulesGroup.TabStop = False
        '
        'NomenclatureRulesOptionsPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RulesGroup, Me.NomenclatureGroup})
        Me.Name = "NomenclatureRulesReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(640, 368)
        Me.NomenclatureGroup.ResumeLayout(False)
        Me.RulesGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
