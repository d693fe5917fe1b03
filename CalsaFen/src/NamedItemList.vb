''' <summary>
''' List of control wrappers with lookups. ContainsItem compares by IsSameComponent, not by
''' reference. FindByName returns the first wrapper whose Name equals the given name exactly. Both
''' return False or Nothing for a null item or an empty name. ItemAt simply indexes the base list
''' and throws on a bad index.
''' </summary>
Friend Class NamedItemList
    Inherits List(Of ControlWrapper)

    Public Sub New()
    End Sub

    Friend Function ContainsItem(ByVal item As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If item IsNot Nothing Then
            For Each current As ControlWrapper In Me
                If current.IsSameComponent(item) Then
                    result = True
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    Friend ReadOnly Property ItemAt(ByVal index As Integer) As ControlWrapper
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Friend ReadOnly Property FindByName(ByVal name As String) As ControlWrapper
        Get
            Dim result As ControlWrapper = Nothing
            If name <> "" Then
                For Each current As ControlWrapper In Me
                    If current.Name = name Then
                        result = current
                        Exit For
                    End If
                Next
            End If
            Return result
        End Get
    End Property

End Class
