''' <summary>
''' A horizontal etched line that separates the parts of a dialog.
''' </summary>
Friend Class SeparatorLine
    Inherits Control

    Friend Sub New()
        MyBase.New()
        ' Not selectable and with no tab stop, so keyboard focus skips the line.
        Me.SetStyle(ControlStyles.Selectable, False)
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        Me.TabStop = False
    End Sub

    Protected Overrides ReadOnly Property DefaultSize() As Size
        Get
            Return New Size(100, 2)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' y centres the 1-pixel pair: a height of 2 gives lines at 0 and 1, and a height of 10
        ' gives lines at 4 and 5.
        Dim y As Integer = (Me.ClientSize.Height - 2) \ 2
        Using dark As New Pen(SystemColors.ControlDark), light As New Pen(SystemColors.ControlLightLight)
            e.Graphics.DrawLine(dark, 0, y, Me.ClientSize.Width - 1, y)
            e.Graphics.DrawLine(light, 0, y + 1, Me.ClientSize.Width - 1, y + 1)
        End Using
    End Sub

End Class
