Imports VB = Microsoft.VisualBasic

''' <summary>
''' Attribute holding a list of category names.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Friend NotInheritable Class CategoryNamesAttribute
    Inherits Attribute

    Private _names As String()

    ''' <summary>
    ''' The array reference is stored as given, not copied, so later changes by the caller show
    ''' through Names. Nothing is also accepted.
    ''' </summary>
    Public Sub New(ByVal names As String())
        _names = names
    End Sub

    Friend ReadOnly Property Names() As String()
        Get
            Return _names
        End Get
    End Property
End Class
