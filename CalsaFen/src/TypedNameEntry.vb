' Pairs a name with a YesNoValue kind, both fixed at construction. ToString returns the name, so
' the entry shows as its name wherever it is converted to text.
Imports EnvDTE
Imports EnvDTE80
''' <summary>
''' Entry associating a name with a value.
''' </summary>
Class TypedNameEntry

    Friend Sub New(ByVal name As String, ByVal kind As AddInSupport.YesNoValue)
        _name = name
        _kind = kind
    End Sub

    Public Overrides Function ToString() As String
        Return _name
    End Function

    Friend ReadOnly Property Kind() As AddInSupport.YesNoValue
        Get
            Return _kind
        End Get
    End Property

#Region "Private variables"
    Private _kind As AddInSupport.YesNoValue
    Private _name As String
#End Region

End Class
