''' <summary>
''' The collection-item interfaces declare properties; RegistryReviewRule keeps its functions and
''' these properties carry the Implements clauses over them.
''' </summary>
Partial Friend Class RegistryReviewRule

    Private Property ToggleableIsEnabled() As Boolean Implements IToggleable.IsEnabled
        Get
            Return GetIsEnabled()
        End Get
        Set(ByVal value As Boolean)
            SetIsEnabled(value)
        End Set
    End Property

    Private ReadOnly Property ExportableLevel() As Integer Implements IExportable.Level
        Get
            Return Level()
        End Get
    End Property

End Class
