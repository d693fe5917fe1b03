''' <summary>
''' The form designer assistants on the form open in the stand-in's designer (its
''' components' Name | Text | TabIndex and changed properties are printed on /exit): the tab index
''' assistant, the control name assistant, ApplyDefaultProperties and the control explorer.
''' </summary>
Public Class FormDesignerAssistantsTests

    ''' <summary>A form of three controls whose tab order does not follow their places.</summary>
    Private Shared Sub WritePaymentForm(ByVal start As Start)
        ' Each tuple holds name, type, x, y, width, tab index and text. The label (12,12) has tab
        ' index 2, the text box (100,12) has 1, and the button (12,60) has 0, the reverse of their
        ' reading order.
        Dim controls = {("AmountLabel", "Label", 12, 12, 80, 2, "&Amount:"), ("AmountTextBox", "TextBox", 100, 12, 120, 1, ""), ("PayButton", "Button", 12, 60, 75, 0, "&Pay")}
        ' The designer file is built in a fixed order: the controls are created, then their
        ' properties are set, then the form's own, with the WithEvents fields after the Sub.
        Dim lines As New List(Of String) From {"Partial Class PaymentForm", "    Inherits System.Windows.Forms.Form", "    Private Sub InitializeComponent()"}
        For Each c In controls
            lines.Add(String.Format("        Me.{0} = New System.Windows.Forms.{1}()", c.Item1, c.Item2))
        Next
        For Each c In controls
            lines.Add(String.Format("        Me.{0}.Location = New System.Drawing.Point({1}, {2})", c.Item1, c.Item3, c.Item4))
            ' Every control gets a height of 20; only the width varies.
            lines.Add(String.Format("        Me.{0}.Size = New System.Drawing.Size({1}, 20)", c.Item1, c.Item5))
            lines.Add(String.Format("        Me.{0}.Name = ""{0}""", c.Item1))
            lines.Add(String.Format("        Me.{0}.TabIndex = {1}", c.Item1, c.Item6))
            lines.Add(String.Format("        Me.{0}.Text = ""{1}""", c.Item1, c.Item7))
            lines.Add(String.Format("        Me.Controls.Add(Me.{0})", c.Item1))
        Next
        lines.AddRange({"        Me.Name = ""PaymentForm""", "        Me.Text = ""Payment""", "    End Sub"})
        For Each c In controls
            lines.Add(String.Format("    Friend WithEvents {0} As System.Windows.Forms.{1}", c.Item1, c.Item2))
        Next
        lines.Add("End Class")
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "PaymentForm.Designer.vb"), String.Join(vbCrLf, lines) & vbCrLf)
        ' The form's own code file is the one given to /design.
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "PaymentForm.vb"), "Public Class PaymentForm" & vbCrLf & "End Class" & vbCrLf)
    End Sub

    <Fact>
    Public Sub TheTabIndexAssistantOrdersByPlaceInOneTransactionAndMovesRows()
        Dim start As New Start()
        WritePaymentForm(start)
        ' Automatic orders by place, row by row and then left to right: the label and text box at
        ' y = 12 take 0 and 1, and the button at y = 60 takes 2. All three changes are committed
        ' as one transaction.
        start.Run("/design", "VbSample/PaymentForm.vb", "/command", "TabIndexAssistant", "/click", "Tab index assistant||Automatic")
        Assert.Contains("toolwindow ""Tab index assistant""", start.Output)
        Assert.Contains(String.Join(vbLf, {
            "  transaction ""Tab index assistant"" committed",
            "  PaymentForm | Payment | ",
            "  AmountLabel | &Amount: | 0",
            "  AmountTextBox |  | 1",
            "  PayButton | &Pay | 2"}), start.Output)

        ' The assistant's rows are indented five spaces and the rows printed on exit two, so the
        ' assertions below tell the two lists apart.
        start.Run("/design", "VbSample/CustomerForm.vb", "/command", "TabIndexAssistant", "/click", "Tab index assistant|SaveButton|ButtonMoveUp")
        Assert.True(start.Output.IndexOf("     SaveButton |") < start.Output.IndexOf("     NameTextBox |"), "the row moved up")
        ' Moving SaveButton up one row swaps its tab index with NameTextBox's: SaveButton goes
        ' from 2 to 1 and NameTextBox to 2.
        Assert.Contains("  NameTextBox |  | 2", start.Output)
        Assert.Contains("  SaveButton | &Save | 1", start.Output)
    End Sub

    <Fact>
    Public Sub TheControlNameAssistantRenamesAndNamesAControlAfterItsNewText()
        Dim start As New Start()
        ' Three edits are typed in turn: a new name, a new text, and then a name that the first
        ' edit has just taken.
        start.Run("/design", "VbSample/CustomerForm.vb", "/command", "ControlNameAssistant",
                  "/type", "Control name assistant|SaveButton|OkButton", "/type", "Control name assistant|&Close|&Quit", "/type", "Control name assistant|NameLabel|OkButton")
        ' The check box inside the group box is listed as well.
        Assert.Contains("  textbox ""&VIP customer""", start.Output)
        Assert.Contains("  OkButton | &Save | 2", start.Output)
        ' With no control tag configured, changing the text to &Quit is expected to rename the
        ' Close button ButtonQuit.
        Assert.Contains("  ButtonQuit | &Quit | 4", start.Output)
        ' A name already used is refused and the control keeps its own.
        Assert.Contains("CalsaFen 7.0: The control name 'OkButton' is already used.", start.Output)
        Assert.Contains("  NameLabel | &Name: | 0", start.Output)
    End Sub

    <Fact>
    Public Sub StoredDefaultsGoToTheSelectedControlsInOneTransactionOrNotAtAll()
        Dim start As New Start()
        ' The options file is written before the first Run so that the command reads these
        ' defaults.
        Dim folder As String = Path.Combine(start.Variables("XDG_CONFIG_HOME"), "CalsaFen Software", "CalsaFen7")
        Directory.CreateDirectory(folder)
        Dim options As String = "<PersonalOptions><ComponentDefaultPropertiesAdminOptions><DefaultAccess>Private</DefaultAccess><Properties>" &
            "<Property><AssemblyName>System.Windows.Forms</AssemblyName><ComponentTypeFullName>System.Windows.Forms.Button</ComponentTypeFullName><Name>FlatStyle</Name><Value>Popup</Value></Property>" &
            "<Property><AssemblyName>System.Windows.Forms</AssemblyName><ComponentTypeFullName>System.Windows.Forms.Button</ComponentTypeFullName><Name>Text</Name><Value>Nope</Value></Property>" &
            "</Properties></ComponentDefaultPropertiesAdminOptions><ComponentTagsAdminOptions><ComponentTags><TypeTag><AssemblyName>System.Windows.Forms</AssemblyName>" &
            "<TypeName>System.Windows.Forms.Button</TypeName><Tag>btn</Tag></TypeTag></ComponentTags></ComponentTagsAdminOptions></PersonalOptions>"
        File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), options)
        start.Run("/design", "VbSample/CustomerForm.vb", "/pick", "SaveButton,CloseButton", "/command", "ApplyDefaultProperties")
        Assert.Contains("  transaction ""Apply default properties 2 Controls"" committed", start.Output)
        ' The tag btn goes before the name, Modifiers comes from DefaultAccess, and the rows keep
        ' their texts. Changed properties are printed after the tab index on the same row.
        Assert.Contains("  btnSave | &Save | 2  FlatStyle=Popup, Modifiers=Private", start.Output)
        Assert.Contains("  btnClose | &Close | 4  FlatStyle=Popup, Modifiers=Private", start.Output)
        ' The line feed right after 0 shows that NameLabel, which was not picked, has no changed
        ' properties.
        Assert.Contains("  NameLabel | &Name: | 0" & vbLf, start.Output)

        ' A value the property does not take cancels the transaction: nothing is left changed.
        File.WriteAllText(Path.Combine(folder, "CalsaFen7PersonalOptions.xml"), options.Replace("Popup", "Round"))
        start.Run("/design", "VbSample/CustomerForm.vb", "/pick", "SaveButton,CloseButton", "/command", "ApplyDefaultProperties")
        Assert.Contains("  transaction ""Apply default properties 2 Controls"" cancelled", start.Output)
        ' Both buttons keep their names, and the line feed right after each tab index shows that
        ' no property was left changed.
        Assert.Contains("  SaveButton | &Save | 2" & vbLf & "  CloseButton | &Close | 4" & vbLf, start.Output)
    End Sub

    ''' <summary>A tag added on the Control tags page, after the name as its check box says, names the next proposal.</summary>
    <Fact>
    Public Sub AControlTagAddedOnItsPageIsUsedByTheNextNameProposal()
        Dim start As New Start()
        ' With Put the tag after checked, the proposal for the button texted &Quit is QuitBtn,
        ' where the test without a tag got ButtonQuit.
        start.Run("/command", "Options", "/answer", "Nomenclature rules review|Control tags|Add|Type name=System.Windows.Forms.Button|Assembly=System.Windows.Forms|Tag=btn|OK|Put the tag after|OK",
                  "/design", "VbSample/CustomerForm.vb", "/command", "ControlNameAssistant", "/type", "Control name assistant|&Close|&Quit")
        Assert.Contains("  QuitBtn | &Quit | 4", start.Output)
    End Sub

    <Fact>
    Public Sub TheControlExplorerShowsAndDeletesComponentsAndNoDesignerGivesTheMessage()
        Dim start As New Start()
        ' The pick selects SaveButton in the designer, so Delete removes that one control.
        start.Run("/design", "VbSample/CustomerForm.vb", "/command", "ControlExplorer", "/pick", "SaveButton", "/click", "Control explorer||Delete")
        Assert.Contains("  transaction ""Delete 1 Controls"" committed", start.Output)
        ' The tree is indented two spaces per level, so VipCheckBox is shown inside
        ' OptionsGroupBox.
        Assert.Contains(String.Join(vbLf, {"  CustomerForm", "    StatusLabel", "    CloseButton", "    OptionsGroupBox", "      VipCheckBox", "    NameTextBox", "    NameLabel"}), start.Output)
        Assert.DoesNotContain("SaveButton |", start.Output)

        ' Customer.vb is opened as code, not in a designer, so none of the four form commands has
        ' a form to work on.
        start.Run("/edit", "VbSample/Customer.vb", "/command", "ControlNameAssistant", "/command", "TabIndexAssistant", "/command", "ControlExplorer", "/command", "ApplyDefaultProperties")
        ' The name assistant still opens its tool window and shows a message there; the other
        ' three commands are reported as not available.
        Assert.Contains("toolwindow ""Control name assistant""" & vbLf & "  label ""No active document window.""", start.Output)
        Assert.Contains("Command ""TalsaLin.TabIndexAssistant"" is not available", start.Output)
        Assert.Contains("Command ""TalsaLin.ControlExplorer"" is not available", start.Output)
        Assert.Contains("Command ""TalsaLin.ApplyDefaultProperties"" is not available", start.Output)
    End Sub
End Class
