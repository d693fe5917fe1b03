''' <summary>
''' The callers of a C# method that implements an interface (declared in another file)
''' are the calls through a parameter of the class and through one of the interface.
''' </summary>
Public Class MethodCallersInterfaceTests

    <Fact>
    Public Sub CallsThroughTheClassAndThroughItsInterfaceAreListed()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "ICounter.cs"),
            "namespace CsSample" & vbLf & "{" & vbLf & "    public interface ICounter { int Count(int step); }" & vbLf & "}" & vbLf)
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Counter.cs"),
            "namespace CsSample" & vbLf & "{" & vbLf & "    public class Counter : ICounter" & vbLf & "    {" & vbLf &
            "        public int Count(int step) { return step; }" & vbLf &
            "        public void Use(Counter counter, ICounter icounter)" & vbLf & "        {" & vbLf &
            "            counter.Count(1);" & vbLf & "            icounter.Count(2);" & vbLf & "        }" & vbLf & "    }" & vbLf & "}" & vbLf)

        Dim output As String = start.Run("/edit", "CsSample/Counter.cs", "/goto", "5,20", "/command", "MethodCallers")
        Dim callers As String = Text.RegularExpressions.Regex.Match(output, "(?ms)^toolwindow ""Show Method callers""\r?\n(.*?)(?=^\S|\z)").Groups(1).Value
        Assert.Contains("[Sample] counter.Count(1);", callers)
        Assert.Contains("[Sample] icounter.Count(2);", callers)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(callers, "\[Sample\]").Count)
    End Sub
End Class
