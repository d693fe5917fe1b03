''' <summary>
''' The new method / property assistant page's example shows the properties that the
''' assistant writes with the nomenclatures typed on the page.
''' </summary>
Public Class NewMethodAssistantOptionsTests

    <Fact>
    Public Sub TheNewPropertyExampleFollowsTheTypedNomenclatures()
        Dim output As String = New Start().Run("/command", "Options", "/answer", "VB.NET|Field nomenclature=f_|Value parameter nomenclature=new$P[PropertyName]|?|C#|Field nomenclature=_$P[PropertyNameLower]|?|Cancel")
        Assert.Contains("Private f_FirstName As Integer /  / Private f_LastName As Integer /  / Public Property FirstName() As Integer /     Get /         Return f_FirstName /     End Get /     " &
                        "Set(ByVal newFirstName As Integer) /         f_FirstName = newFirstName /     End Set / End Property", output)
        Assert.Contains("private int _lastName; /  / public int FirstName / { /     get /     { /         return _firstName; /     } /     set /     { /         _firstName = value;", output)
    End Sub
End Class
