''' <summary>
''' Bundles one control's name, type, prefix and class strings as freely assignable fields.
''' </summary>
Friend Class ParsedRecord

    Friend ControlName As String
    Friend ControlTypeName As String
    Friend Prefix As String
    Friend TypeName As String
    Friend BaseTypeName As String
    Friend ClassName As String

    Public Sub New()
    End Sub

End Class
