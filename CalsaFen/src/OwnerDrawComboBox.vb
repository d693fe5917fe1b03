''' <summary>
''' Combo box that draws its items through the host's theme manager and reports the Enter key as its
''' own event. Drawing is skipped while no host is set, so SetHost must run before the box paints
''' for items to appear.
''' </summary>
Friend Class OwnerDrawComboBox
    Inherits ComboBox

    ''' <summary>Raised when the ENTER button is pressed</summary>
    Friend Event EnterPressed As EnterPressedHandler

    Private p_ElementHost As AddInHost

    ''' <summary>Set the element host</summary>
    Friend Sub SetHost(ByVal host As AddInHost)
        p_ElementHost = host
    End Sub

    ' Raised when an item of the ComboBox must be drawn
    Private Sub fp_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles Me.DrawItem
        If p_ElementHost IsNot Nothing Then
            Dim o_Text As String
            ' An index of -1 occurs when there is no item to draw, such as an empty selection, so
            ' blank text is drawn.
            If e.Index >= 0 Then
                o_Text = Items(e.Index).ToString
            Else
                o_Text = ""
            End If
            p_ElementHost.ThemeManager.DrawListItem(e, o_Text, 0)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim r_Handled As Boolean = False
        Select Case keyData
            ' Enter is marked handled so base command-key processing never sees it; all other keys
            ' fall through to the base class.
            Case Keys.Enter
                RaiseEvent EnterPressed()
                r_Handled = True
        End Select
        If Not r_Handled Then
            r_Handled = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return r_Handled
    End Function

    Friend Delegate Sub EnterPressedHandler()

End Class
