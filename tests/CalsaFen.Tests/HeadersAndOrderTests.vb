''' <summary>
''' Issues 80, 84, 85: the code elements order review meets region lines between members; a file
''' starting with Imports gets the file header; a method whose body starts with a comment gets its
''' header.
''' </summary>
Public Class HeadersAndOrderTests

    <Fact>
    Public Sub TheOrderReviewOfAClassWithTwoRegionsOfOneMethodEachGivesNoRow()
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "Two.cs"), String.Join(vbCrLf, {"namespace CsSample", "{", "    public class Two", "    {",
            "        #region First", "        public void CsAlpha()", "        {", "        }", "        #endregion", "",
            "        #region Second", "        public void CsBeta()", "        {", "        }", "        #endregion", "    }", "}", ""}))
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Code elements order")

        Assert.DoesNotContain("Exception", output)
        Assert.Contains("Account.cs", output.Substring(output.IndexOf("toolwindow ""Show Review quality""")))
        Assert.DoesNotContain("Two.cs", output.Substring(output.IndexOf("toolwindow ""Show Review quality""")))
    End Sub
End Class
