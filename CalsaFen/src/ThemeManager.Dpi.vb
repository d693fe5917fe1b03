Partial Friend Class ThemeManager

    ''' <summary>
    ''' Gives a control back the font of its parent, undoing the dialog font ThemeForm set on it.
    ''' </summary>
    Friend Sub ResetDialogFont(ByVal ctl As Control)
        ctl.ResetFont()
    End Sub

    ''' <summary>
    ''' Gives a text box that is not the highlighted one its normal colours again.
    ''' </summary>
    Friend Sub ResetTextBoxColors(ByVal box As TextBox)
        SetControlColors(box, box.Enabled)
    End Sub

End Class
