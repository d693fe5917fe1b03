''' <summary>
''' Starts the sample and holds a few helpers.
''' </summary>
Module Program

    Private _startCount As Integer

    Sub Main()
        _startCount += 1
        Application.Run(New CustomerForm())
    End Sub

    ''' <summary>
    ''' Adds up the numbers of a list.
    ''' </summary>
    Public Function Total(ByVal values As List(Of Integer)) As Integer
        Dim result As Integer = 0
        For Each value As Integer In values
            If value > 0 Then
                result += value
            Else
                result -= value
            End If
        Next
        Return result
    End Function

    Friend Sub Greet(ByVal name As String, Optional ByVal loud As Boolean = False)
        Dim text As String = "Hello, " & name
        If loud Then
            text = text.ToUpper()
        End If
        MessageBox.Show(text)
    End Sub

End Module
