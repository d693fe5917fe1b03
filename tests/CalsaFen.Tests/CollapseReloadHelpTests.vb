''' <summary>
''' CollapseSolutionProjects collapses Solution Explorer from the third level down and
''' selects the solution; ReloadActiveDocumentFromDisk (after its confirmation) closes the active
''' document and reopens it from disk; Help asks for CalsaFen7.chm in the add-in's folder, whose
''' absence gives the code's message.
''' </summary>
Public Class CollapseReloadHelpTests

    ''' <summary>A fresh sample whose start reads an options file of its own (none).</summary>
    Private Shared Function NewStart() As Start
        Dim start As New Start()
        start.Variables("XDG_CONFIG_HOME") = start.Folder
        Return start
    End Function

    <Fact>
    Public Sub CollapseReloadAndHelpRunOnTheSample()
        Dim start As Start = NewStart()
        Dim original As String = start.ReadFile("VbSample/Customer.vb")
        start.Run("/edit", "VbSample/Customer.vb", "/select", "4-6", "/item", "VbSample/CustomerForm.vb/CustomerForm.Designer.vb",
                  "/command", "SortSelectedLines", "/command", "ReloadActiveDocumentFromDisk", "/command", "CollapseSolutionProjects", "/command", "Help", "/saveall", "/tree")

        Assert.Contains("tree ->Solution 'Sample'" & vbLf & "tree   + VbSample" & vbLf, start.Output)
        Assert.Contains("tree     + CustomerForm.vb" & vbLf, start.Output)
        Assert.Contains("tree   + CsSample" & vbLf, start.Output)
        Assert.Contains("CalsaFen 7.0: Confirm reload.", start.Output)
        Assert.Contains("document " & Path.Combine(start.Folder, "VbSample", "Customer.vb"), start.Output)
        Assert.Equal(original, start.ReadFile("VbSample/Customer.vb"))
        Assert.Contains("CalsaFen 7.0: File of '" & Path.Combine(Start.RepositoryRoot(), "stubs", "DevEnv", "bin", "Debug", "CalsaFen7.chm") & "' not found.", start.Output)
    End Sub

    <Fact>
    Public Sub ReloadWithoutADocumentGivesTheCodesMessage()
        Dim start As Start = NewStart()
        start.Run("/command", "ReloadActiveDocumentFromDisk")
        Assert.Contains("CalsaFen 7.0: The command failed on the selected files: ", start.Output)
        Assert.DoesNotContain("Confirm reload.", start.Output)
    End Sub

    <Fact>
    Public Sub ReloadOfAFormsCodeWithItsDesignerOpenReopensIt()
        ' The code is changed in the editor only: after the reload the document holds the disk's text again.
        Dim start As Start = NewStart()
        Dim original As String = start.ReadFile("VbSample/CustomerForm.vb")
        start.Run("/design", "VbSample/CustomerForm.vb", "/edit", "VbSample/CustomerForm.vb", "/select", "4-6", "/command", "SortSelectedLines",
                  "/command", "ReloadActiveDocumentFromDisk", "/saveall")
        Assert.Contains("CalsaFen 7.0: Confirm reload.", start.Output)
        Assert.Contains("document " & Path.Combine(start.Folder, "VbSample", "CustomerForm.vb"), start.Output)
        Assert.Contains("designer ""CustomerForm.vb [Design]""", start.Output)
        Assert.Equal(original, start.ReadFile("VbSample/CustomerForm.vb"))
    End Sub
End Class
