''' <summary>
''' A property the control explorer shows for components of one type (the control explorer
''' options keep the list). An entry for System.Windows.Forms.Control applies to every control.
''' </summary>
Friend Class FavoriteProperty

    Private _assemblyName As String = ""
    Private _componentTypeFullName As String = ""
    Private _name As String = ""

    ''' <summary>
    ''' Short name of the assembly that declares the component type.
    ''' </summary>
    Friend Property AssemblyName() As String
        Get
            Return _assemblyName
        End Get
        Set(ByVal value As String)
            _assemblyName = value
        End Set
    End Property

    Friend Property ComponentTypeFullName() As String
        Get
            Return _componentTypeFullName
        End Get
        Set(ByVal value As String)
            _componentTypeFullName = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the property.
    ''' </summary>
    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

End Class
