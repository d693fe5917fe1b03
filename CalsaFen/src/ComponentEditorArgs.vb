''' <summary>
''' Names a component type (assembly and type full name) for the options pages that edit the
''' settings of one component type, e.g. when opened from the selected control of a designer.
''' </summary>
Friend Class ComponentEditorArgs

    Private _assemblyName As String
    Private _typeFullName As String

    Friend Sub New(ByVal assemblyName As String, ByVal typeFullName As String)
        _assemblyName = assemblyName
        _typeFullName = typeFullName
    End Sub

    Friend ReadOnly Property AssemblyName() As String
        Get
            Return _assemblyName
        End Get
    End Property

    Friend ReadOnly Property TypeFullName() As String
        Get
            Return _typeFullName
        End Get
    End Property

End Class
