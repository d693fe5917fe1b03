''' <summary>
''' Constructing an instance does nothing beyond calling InitializeComponent.
''' </summary>
Friend Class IconResourceForm

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
