''' <summary>
''' The IExportable.Level property of a type tag, over its Level function.
''' </summary>
Partial Friend Class ItemTypeTag

    Private ReadOnly Property ExportLevel() As Integer Implements IExportable.Level
        Get
            Return Level()
        End Get
    End Property

End Class
