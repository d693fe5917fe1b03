<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QualityReviewOptionsPage
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ReviewsListView As System.Windows.Forms.ListView
    Friend WithEvents ReviewColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckAllButton As System.Windows.Forms.Button
    Friend WithEvents UncheckAllButton As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ReviewsListView = New System.Windows.Forms.ListView
        Me.ReviewColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.CheckAllButton = New System.Windows.Forms.Button
        Me.UncheckAllButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ReviewsListView
        '
        Me.ReviewsListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReviewsListView.CheckBoxes = True
        Me.ReviewsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ReviewColumnHeader})
        Me.ReviewsListView.FullRowSelect = True
        Me.ReviewsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ReviewsListView.Location = New System.Drawing.Point(8, 8)
        Me.ReviewsListView.Name = "ListViewReviewsToExecute"
        Me.ReviewsListView.Size = New System.Drawing.Size(408, 152)
        Me.ReviewsListView.TabIndex = 0
        Me.ReviewsListView.UseCompatibleStateImageBehavior = False
        Me.ReviewsListView.View = System.Windows.Forms.View.Details
        '
        'ReviewColumnHeader
        '
        Me.ReviewColumnHeader.Text = ""
        Me.ReviewColumnHeader.Width = 80
        '
        'CheckAllButton
        '
        Me.CheckAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckAllButton.Location = New System.Drawing.Point(7, 164)
        Me.CheckAllButton.Name = "ButtonCheckAll"
        Me.CheckAllButton.Size = New System.Drawing.Size(74, 22)
        Me.CheckAllButton.TabIndex = 1
        '
        'UncheckAllButton
        '
        Me.UncheckAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UncheckAllButton.Location = New System.Drawing.Point(86, 164)
        Me.UncheckAllButton.Name = "ButtonUncheckAll"
        Me.UncheckAllButton.Size = New System.Drawing.Size(74, 22)
        Me.UncheckAllButton.TabIndex = 2
        '
        'QualityReviewOptionsPage
        '
        Me.Controls.Add(Me.UncheckAllButton)
        Me.Controls.Add(Me.CheckAllButton)
        Me.Controls.Add(Me.ReviewsListView)
        Me.Name = "QualityReviewUserOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(424, 192)
        Me.ResumeLayout(False)

    End Sub

End Class
