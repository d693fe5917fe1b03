''' <summary>
''' The interface properties of a code element header, over its IsActive/SetActive and
''' TemplateKind members.
''' </summary>
Partial Friend Class TemplateInfo

    Private Property Enabled() As Boolean Implements IToggleable.IsEnabled
        Get
            Return Me.IsActive()
        End Get
        Set(ByVal value As Boolean)
            Me.SetActive(value)
        End Set
    End Property

    Private ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return Me.TemplateKind()
        End Get
    End Property

End Class
