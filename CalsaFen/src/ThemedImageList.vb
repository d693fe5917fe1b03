Imports System.Windows.Forms

''' <summary>
''' One image list of the current theme, handed out by ThemeManager.
''' </summary>
Friend NotInheritable Class ThemedImageList

    Private ReadOnly _host As AddInHost
    Private ReadOnly _images As ImageList

    Friend Sub New(ByVal host As AddInHost, ByVal images As ImageList)
        _host = host
        _images = images
    End Sub

    Friend ReadOnly Property ImageList() As ImageList
        Get
            Return _images
        End Get
    End Property

    ''' <summary>
    ''' The image of a designer control, looked up by the key of its type name, then of its full
    ''' type name. A control type with no image of its own gets the first image.
    ''' </summary>
    Friend Function GetImageIndex(ByVal control As ControlWrapper) As Integer
        Dim index As Integer = -1
        If _images IsNot Nothing AndAlso control IsNot Nothing Then
            Dim fullName As String = control.TypeFullName
            If fullName <> "" Then
                index = _images.Images.IndexOfKey(fullName.Substring(fullName.LastIndexOf("."c) + 1))
                If index < 0 Then index = _images.Images.IndexOfKey(fullName)
            End If
        End If
        Return Math.Max(0, index)
    End Function

End Class
