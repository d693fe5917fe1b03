<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeElementHeadersReviewPage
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
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents HeaderGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ReviewGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CodeElementsList As System.Windows.Forms.ListView
    Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents ItemHeader As System.Windows.Forms.ColumnHeader
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.HeaderGroupBox = New System.Windows.Forms.GroupBox
        Me.ActionButton = New System.Windows.Forms.Button
        Me.ExplanationLabel = New System.Windows.Forms.Label
        Me.ReviewGroupBox = New System.Windows.Forms.GroupBox
        Me.CodeElementsList = New System.Windows.Forms.ListView
        Me.ItemHeader = New System.Windows.Forms.ColumnHeader
        Me.HeaderGroupBox.SuspendLayout()
        Me.ReviewGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderGroupBox
        '
        Me.HeaderGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderGroupBox.Controls.Add(Me.ActionButton)
        Me.HeaderGroupBox.Controls.Add(Me.ExplanationLabel)
        Me.HeaderGroupBox.Location = New System.Drawing.Point(3, 2)
        Me.HeaderGroupBox.Name = "GroupBoxCodeElementHeaders"
        Me.HeaderGroupBox.Size = New System.Drawing.Size(603, 49)
        Me.HeaderGroupBox.TabIndex = 0
        Me.HeaderGroupBox.TabStop = False
        '
        'ActionButton
        '
        Me.ActionButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ActionButton.Location = New System.Drawing.Point(448, 16)
        Me.ActionButton.Name = "ButtonCodeElementHeaders"
        Me.ActionButton.Size = New System.Drawing.Size(104, 24)
        Me.ActionButton.TabIndex = 1
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Location = New System.Drawing.Point(14, 21)
        Me.ExplanationLabel.Name = "LabelCodeElementHeaders"
        Me.ExplanationLabel.Size = New System.Drawing.Size(416, 20)
        Me.ExplanationLabel.TabIndex = 0
        '
        'ReviewGroupBox
        '
        Me.ReviewGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReviewGroupBox.Controls.Add(Me.CodeElementsList)
        Me.ReviewGroupBox.Location = New System.Drawing.Point(4, 57)
        Me.ReviewGroupBox.Name = "GroupBoxCodeElementHeadersToReview"
        Me.ReviewGroupBox.Size = New System.Drawing.Size(603, 310)
        Me.ReviewGroupBox.TabIndex = 1
        Me.ReviewGroupBox.TabStop = False
        '
        'CodeElementsList
        '
        Me.CodeElementsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CodeElementsList.CheckBoxes = True
        Me.CodeElementsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ItemHeader})
        Me.CodeElementsList.FullRowSelect = True
        Me.CodeElementsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.CodeElementsList.Location = New System.Drawing.Point(8, 18)
        Me.CodeElementsList.Name = "ListViewCodeElementHeadersToReview"
        Me.CodeElementsList.Size = New System.Drawing.Size(586, 284)
        Me.CodeElementsList.TabIndex = 0
        Me.CodeElementsList.UseCompatibleStateImageBehavior = False
        Me.CodeElementsList.View = System.Windows.Forms.View.Details
        '
        'ItemHeader
        '
        Me.ItemHeader.Text = ""
        Me.ItemHeader.Width = 75
        '
        'CodeElementHeadersReviewPage
        '
        Me.Controls.Add(Me.ReviewGroupBox)
        Me.Controls.Add(Me.HeaderGroupBox)
        Me.Name = "CodeElementHeadersReviewAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(608, 368)
        Me.HeaderGroupBox.ResumeLayout(False)
        Me.ReviewGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
