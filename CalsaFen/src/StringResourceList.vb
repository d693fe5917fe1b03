''' <summary>
''' Holds resource tables and finds the first one whose value for given flags, whose full name, or
''' whose short name equals the search text, scanning in list order. Each search returns Nothing
''' when the text is empty or no table matches, so callers must check the result.
''' </summary>
Friend Class StringResourceList
    Inherits List(Of StringResourceTable)

    Public Sub New()
    End Sub

    Friend Function FindByValue(ByVal value As String, ByVal flags As ExecutionFlags) As StringResourceTable
        Dim result As StringResourceTable = Nothing
        If value <> "" Then
            For Each table As StringResourceTable In Me
                ' GetValue gives Nothing for a table with no value under these flags. Since value
                ' is non-empty here, such tables never match.
                If table.GetValue(flags) = value Then
                    result = table
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    Friend Function FindByFullName(ByVal name As String) As StringResourceTable
        Dim result As StringResourceTable = Nothing
        If name <> "" Then
            For Each table As StringResourceTable In Me
                If table.FullName = name Then
                    result = table
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    Friend Function FindByShortName(ByVal name As String) As StringResourceTable
        Dim result As StringResourceTable = Nothing
        If name <> "" Then
            For Each table As StringResourceTable In Me
                If table.ShortName = name Then
                    result = table
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

End Class
