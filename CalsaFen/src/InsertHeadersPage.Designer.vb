<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class InsertHeadersPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides Dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Friend WithEvents HeaderColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ElementList As System.Windows.Forms.ListView
    Friend WithEvents KeepOpenCheckBox As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElementList = New System.Windows.Forms.ListView()
        Me.HeaderColumn = New System.Windows.Forms.ColumnHeader()
        Me.KeepOpenCheckBox = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ElementList
        '
        Me.ElementList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElementList.CheckBoxes = True
        Me.ElementList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.HeaderColumn})
        Me.ElementList.FullRowSelect = True
        Me.ElementList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ElementList.Location = New System.Drawing.Point(8, 8)
        Me.ElementList.Name = "ListViewCodeElementHeadersToInsertHeader"
        Me.ElementList.Size = New System.Drawing.Size(424, 176)
        Me.ElementList.TabIndex = 1
        Me.ElementList.View = System.Windows.Forms.View.Details
        '
        'HeaderColumn
        '
        Me.HeaderColumn.Text = ""
        Me.HeaderColumn.Width = 75
        '
        'KeepOpenCheckBox
        '
        Me.KeepOpenCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.KeepOpenCheckBox.Location = New System.Drawing.Point(8, 190)
        Me.KeepOpenCheckBox.Name = "CheckBoxKeepModifiedDocumentOpen"
        Me.KeepOpenCheckBox.Size = New System.Drawing.Size(310, 20)
        Me.KeepOpenCheckBox.TabIndex = 2
        '
        'InsertHeadersPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.KeepOpenCheckBox, Me.ElementList})
        Me.Name = "CodeElementHeadersInsertionUserOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(440, 216)
        Me.ResumeLayout(False)

    End Sub

End Class
