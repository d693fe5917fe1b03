''' <summary>
''' A property's Get and Set are its children in the code model, so MethodCallers finds
''' the calls made inside them.
''' </summary>
Public Class PropertyAccessorsTests

    <Fact>
    Public Sub ACallInsideAPropertyGetterIsListedByMethodCallers()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Gauge.vb"), String.Join(vbCrLf, {"Public Class Gauge",
            "    Public ReadOnly Property Level() As Integer", "        Get", "            Return Check(1)", "        End Get", "    End Property", "",
            "    Public Function Check(ByVal value As Integer) As Integer", "        Return value", "    End Function", "End Class", ""}))
        Dim output As String = start.Run("/edit", "VbSample/Gauge.vb", "/goto", "8,21", "/command", "MethodCallers")

        Assert.Contains("Gauge.vb" & vbLf & "        [Sample] Return Check(1)", output.Replace(vbCr, ""))
    End Sub
End Class
