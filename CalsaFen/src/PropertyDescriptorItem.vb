' Describes one property for display, built either from a PropertyDescriptor or from a name and a
' ComboSource alone. Items built from a descriptor read values, browsability and descriptions
' through it. Name-only items have no descriptor, so ReadValue returns Nothing, IsBrowsable
' returns False and GetDescription returns "".
Imports System.ComponentModel
Imports System.Reflection

Friend Class PropertyDescriptorItem

    Private _name As String
    Private _displayName As String
    Private _typeInfo As ComboSource
    Private _descriptor As PropertyDescriptor

    ''' <summary>
    ''' Name, display name and the ComboSource all come from the descriptor, and the ComboSource is
    ''' built from PropertyType.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal descriptor As PropertyDescriptor)
        _name = descriptor.Name
        _displayName = descriptor.DisplayName
        _descriptor = descriptor
        _typeInfo = New ComboSource(host, descriptor.PropertyType)
    End Sub

    Friend ReadOnly Property ValueType() As Type
        Get
            Return _descriptor.PropertyType
        End Get
    End Property

    ''' <summary>
    ''' component is passed straight to PropertyDescriptor.GetValue.
    ''' </summary>
    Friend Function ReadValue(ByVal component As Object) As Object
        Dim result As Object = Nothing
        If _descriptor IsNot Nothing Then
            result = _descriptor.GetValue(component)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Name-only form: the display name equals the name, and the descriptor stays Nothing.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal name As String, ByVal typeInfo As ComboSource)
        _name = name
        _displayName = name
        _typeInfo = typeInfo
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Friend ReadOnly Property IsBrowsable() As Boolean
        Get
            Dim result As Boolean = False
            If _descriptor IsNot Nothing Then
                result = _descriptor.IsBrowsable
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Finds an attribute named SRDescriptionAttribute through ToolboxHelper and reads its public
    ''' Description property by reflection. Any exception, or a missing attribute or property,
    ''' leaves the result as "".
    ''' </summary>
    Friend ReadOnly Property GetDescription() As String
        Get
            Dim attr As Attribute
            Dim prop As PropertyInfo
            Dim result As String = ""
            If _descriptor IsNot Nothing Then
                Try
                    attr = ToolboxHelper.FindAttribute(_descriptor, "SRDescriptionAttribute")
                    If attr IsNot Nothing Then
                        prop = attr.GetType().GetProperty("Description", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty)
                        If prop IsNot Nothing Then
                            result = DirectCast(prop.GetValue(attr, Nothing), String)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            Return result
        End Get
    End Property

    Friend ReadOnly Property TypeInfo() As ComboSource
        Get
            Return _typeInfo
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function

End Class
