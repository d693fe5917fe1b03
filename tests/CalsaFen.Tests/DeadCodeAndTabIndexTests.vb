''' <summary>
''' The dead code review finds the uses of a generic class's members in the IL of the
''' projects that use it, where the type is written ['VbSample']'VbSample'.'Box`1'&lt;int32&gt;,
''' from the type parameters of the members' full names.
''' </summary>
Public Class DeadCodeAndTabIndexTests

    <Fact>
    Public Sub AUsedMemberOfAGenericClassIsNotReported()
        Dim start As New Start()
        Dim options As String = Path.Combine(start.Folder & ".config", "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(options)
        File.WriteAllText(Path.Combine(options, "CalsaFen7PersonalOptions.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><PersonalOptions><QualityReviewAdminOptions>" &
            "<DeadCodeReviewAdminOptions><ReviewPublicMembers>True</ReviewPublicMembers></DeadCodeReviewAdminOptions></QualityReviewAdminOptions></PersonalOptions>")
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Box.vb"), String.Join(vbLf, {
            "Public Class Box(Of T)", "    Public Sub Use()", "    End Sub", "", "    Public Sub Unused()", "    End Sub", "End Class", ""}))
        File.WriteAllText(Path.Combine(start.Folder, "CsSample", "BoxUser.cs"), "namespace CsSample { public static class BoxUser { public static void Fill() { new VbSample.Box<int>().Use(); } } }")
        Dim output As String = start.Run("/command", "ReviewQuality", "/answer", "Dead code")

        Dim pane As String = output.Substring(output.IndexOf("toolwindow ""Show Review quality"""))
        Assert.DoesNotContain("Use()", pane)
        Assert.Contains("        Box" & vbLf & "          Unused()" & vbLf & "            [DeadCodeReview] Method 'Unused()' is not used.", pane)
    End Sub

End Class
