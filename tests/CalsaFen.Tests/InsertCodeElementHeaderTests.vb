''' <summary>
''' InsertCodeElementHeader inserts the header template of the element at the caret (a
''' choice among several through SelectionDialog, the code's message and the options when there is
''' none); InsertCodeElementHeaders adds one to every element of the scope that has none.
''' </summary>
Public Class InsertCodeElementHeaderTests

    ' AppliesTo: File = 1, the types = 254, Field = 2048, ReadWrite/ReadOnly property = 4096/8192,
    ' Sub/Function/Declare = 786944 (the groups the old options are imported under).
    Private Const Options As String =
        "<PersonalOptions><CodeElementHeadersAdminOptions><CodeElementHeaders>" &
        "<CodeElementHeader><Description>VB type</Description><Language>2</Language><Text>''' Type $P[ClassName]." & vbLf & "</Text><AppliesTo>254</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>VB method</Description><Language>2</Language><Text>''' Method $P[MemberName]." & vbLf & "</Text><AppliesTo>786944</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>VB read-only property</Description><Language>2</Language><Text>''' Read-only $P[PropertyName]." & vbLf & "</Text><AppliesTo>8192</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>VB read-write property</Description><Language>2</Language><Text>''' Read-write $P[PropertyName]." & vbLf & "</Text><AppliesTo>4096</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>C# type</Description><Language>4</Language><Text>/// Type $P[ClassName]." & vbLf & "</Text><AppliesTo>254</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>C# method</Description><Language>4</Language><Text>/// Method $P[MemberName]." & vbLf & "</Text><AppliesTo>786944</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>C# method, short</Description><Language>4</Language><Text>// $P[MemberName]" & vbLf & "</Text><AppliesTo>786944</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>C# property</Description><Language>4</Language><Text>/// Property $P[PropertyName]." & vbLf & "</Text><AppliesTo>12288</AppliesTo></CodeElementHeader>" &
        "<CodeElementHeader><Description>C# field</Description><Language>4</Language><Text>// $P[MemberName]" & vbLf & "</Text><AppliesTo>2048</AppliesTo></CodeElementHeader>" &
        "</CodeElementHeaders></CodeElementHeadersAdminOptions></PersonalOptions>"

    ''' <summary>A fresh sample whose start reads these options (none when Nothing).</summary>
    Private Shared Function StartWith(ByVal text As String) As Start
        Dim start As New Start()
        ' The options file goes under a config folder inside the sample folder, and the run's
        ' XDG_CONFIG_HOME points at that folder's root. With Nothing the folder still exists but
        ' holds no options file, which is the no-template case.
        Dim folder As String = Path.Combine(start.Folder, "config", "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(folder)
        If text IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), text)
        start.Variables("XDG_CONFIG_HOME") = Path.Combine(start.Folder, "config")
        Return start
    End Function

    <Fact>
    Public Sub AVbMethodPropertyAndClassGetTheHeaderOfTheirKindIndented()
        Dim start As Start = StartWith(Options)
        ' The three elements are done from the bottom of the file upward (28, 22, then 2), each
        ' saved before the next. As a result, a header already inserted never shifts the lines the
        ' later runs go to.
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "28,10", "/command", "InsertCodeElementHeader", "/saveall")
        Assert.Contains("command TalsaLin.InsertCodeElementHeader done", start.Output)
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "22,10", "/command", "InsertCodeElementHeader", "/saveall")
        start.Run("/edit", "VbSample/Customer.vb", "/goto", "2,10", "/command", "InsertCodeElementHeader", "/saveall")
        Dim text As String = start.ReadFile("VbSample/Customer.vb")
        ' The type header goes above the attribute line, so the attribute counts as part of the
        ' class declaration. The member headers take the four-space indent of their member.
        Assert.StartsWith("''' Type Customer." & vbCrLf & "<Serializable()>" & vbCrLf & "Public Class Customer", text)
        Assert.Contains("    End Property" & vbCrLf & vbCrLf & "    ''' Read-only Balance." & vbCrLf & "    Public ReadOnly Property Balance", text)
        Assert.Contains("    ''' Method Deposit." & vbCrLf & "    Public Sub Deposit(", text)
    End Sub

    <Fact>
    Public Sub ACSharpMethodWithTwoTemplatesAsksWhichPropertyAndClassGetTheirs()
        Dim start As Start = StartWith(Options)
        ' Two C# method templates apply at 41,20, so the selection dialog shows. With no answer,
        ' the header later expected on Deposit is the first one, "C# method".
        start.Run("/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeader", "/saveall")
        Assert.Contains("dialog ""Code element header selection: ", start.Output)
        start.Run("/edit", "CsSample/Account.cs", "/goto", "22,20", "/command", "InsertCodeElementHeader", "/saveall")
        ' As in the VB test, the runs go bottom-up (41, 22, then 10), so earlier inserts do not
        ' move later positions.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "10,20", "/command", "InsertCodeElementHeader", "/saveall")
        Dim text As String = start.ReadFile("CsSample/Account.cs")
        ' Account already ends a summary comment above [Serializable]. The single-element command
        ' still puts the type header between that comment and the attribute.
        Assert.Contains("    /// </summary>" & vbCrLf & "    /// Type Account." & vbCrLf & "    [Serializable]", text)
        Assert.Contains("        /// Property Owner." & vbCrLf & "        public string Owner", text)
        Assert.Contains("        /// Method Deposit." & vbCrLf & "        public void Deposit(", text)
    End Sub

    ''' <summary>
    ''' The scoped run adds headers (nested types and fields included) only where none is: the
    ''' documented class keeps its one comment, and a second run changes nothing.
    ''' </summary>
    <Fact>
    Public Sub TheScopedRunAddsHeadersOnlyWhereNoneWas()
        Dim start As Start = StartWith(Options)
        ' One run over the whole file, whatever the caret. Fields take the C# field template, and
        ' the constructor counts as a method named Account, as does the protected virtual
        ' CanWithdraw.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeaders", "/answer", "Current file", "/saveall")
        Dim text As String = start.ReadFile("CsSample/Account.cs")
        Assert.Contains("    /// </summary>" & vbCrLf & "    [Serializable]", text)
        Assert.Contains("        // _owner" & vbCrLf & "        private string _owner;", text)
        Assert.Contains("        /// Method Account." & vbCrLf & "        public Account(", text)
        Assert.Contains("        /// Property Balance." & vbCrLf & "        public decimal Balance", text)
        Assert.Contains("        /// Method CanWithdraw." & vbCrLf & "        protected virtual bool CanWithdraw(", text)
        ' The documented class got nothing: no "Type Account" line appears anywhere, and its
        ' summary is still followed directly by the attribute.
        Assert.DoesNotContain("Type Account", text)
        ' The second run must leave the file exactly as the first left it, so every header just
        ' added counts as one already there.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeaders", "/answer", "Current file", "/saveall")
        Assert.Equal(text, start.ReadFile("CsSample/Account.cs"))
    End Sub

    <Fact>
    Public Sub NoTemplateGivesTheMessageAndTheOptionsAndACaretOutsideADeclarationGivesItsMessage()
        ' Here there is no options file at all. Cancel closes the options dialog that the message
        ' opens, so nothing is added, and the file is compared unchanged at the end.
        Dim start As Start = StartWith(Nothing)
        Dim original As String = start.ReadFile("CsSample/Account.cs")
        start.Run("/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeader", "/answer", "Cancel", "/saveall")
        Assert.Contains("No code element headers available for C#.", start.Output)
        Assert.Contains("dialog ""Options""", start.Output)
        start.Run("/edit", "CsSample/Account.cs", "/goto", "3,1", "/command", "InsertCodeElementHeader", "/saveall")
        Assert.Contains("The cursor position (3, 1) does not belong to a code element declaration.", start.Output)
        Assert.Equal(original, start.ReadFile("CsSample/Account.cs"))
    End Sub

    ''' <summary>
    ''' With no template the options open on the header templates page; a template added
    ''' there is used by the same run and kept for the next.
    ''' </summary>
    <Fact>
    Public Sub ATemplateAddedOnThePageTheMessageOpensIsUsedAndKeptAfterARestart()
        Dim start As Start = StartWith(Nothing)
        ' The answer drives the options page the message opens: Add a template, fill its
        ' description, C#, Sub kind and text, then OK twice. The same run uses the new template at
        ' 41,20, and the second run, a new start at 16,20, can only get it from the stored
        ' options.
        start.Run("/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeader", "/answer", "Add|Description=Method|C#|Sub kind|Text=// A method." & vbLf & "|OK|OK", "/saveall")
        start.Run("/edit", "CsSample/Account.cs", "/goto", "16,20", "/command", "InsertCodeElementHeader", "/saveall")
        Dim text As String = start.ReadFile("CsSample/Account.cs")
        ' Both Deposit and the constructor get the new template, since the constructor counts as a
        ' method.
        Assert.Contains("        // A method." & vbCrLf & "        public void Deposit(", text)
        Assert.Contains("        // A method." & vbCrLf & "        public Account(", text)
    End Sub

    ''' <summary>
    ''' The templates keep their order through each OK of the options and a Move up, so the
    ''' first C# method template is the selection's default.
    ''' </summary>
    <Fact>
    Public Sub TheTemplatesKeepTheirOrderThroughOKsOfTheOptionsAndAMoveUp()
        Dim start As Start = StartWith(Options)
        ' Three open-and-OK cycles of the options must keep the templates' order. With no answer,
        ' the selection at 41,20 then takes "C# method", and Deposit gets "/// Method Deposit."
        start.Run("/command", "Options", "/answer", "Code element headers|OK", "/command", "Options", "/answer", "Code element headers|OK", "/command", "Options", "/answer", "Code element headers|OK",
            "/edit", "CsSample/Account.cs", "/goto", "41,20", "/command", "InsertCodeElementHeader", "/saveall")
        ' Selecting "C# method, short" and pressing Move up puts it first. After one more OK
        ' cycle, the constructor at 16,20 gets "// Account" as the new default.
        start.Run("/command", "Options", "/answer", "Code element headers|C# method, short|C# method, short|Move up|OK", "/command", "Options", "/answer", "Code element headers|OK",
            "/edit", "CsSample/Account.cs", "/goto", "16,20", "/command", "InsertCodeElementHeader", "/saveall")
        Dim text As String = start.ReadFile("CsSample/Account.cs")
        Assert.Contains("        /// Method Deposit." & vbCrLf & "        public void Deposit(", text)
        Assert.Contains("        // Account" & vbCrLf & "        public Account(", text)
    End Sub
End Class
