''' <summary>
''' ConvertFieldToProperty turns the run of selected fields into properties through the
''' refactoring dialog, the fields renamed by the new method assistant options; NewMethodAssistant
''' adds a member named after the selected text to the type at the caret. Both need the caret in a
''' class, module or structure.
''' </summary>
Public Class ConvertFieldToPropertyTests

    ''' <summary>
    ''' The two language sections name a property's backing field differently: for VB the field is
    ''' m_ followed by the property name, so the field _owner becomes property Owner with field
    ''' m_Owner. For C# it is _ followed by the lowercased property name, and the field declaration
    ''' goes above the property.
    ''' </summary>
    Private Const Options As String =
        "<PersonalOptions><NewMethodAssistantAdminOptions>" &
        "<VBNETNewMethodAssistantAdminOptions><PropertyFieldNomenclature>m_$P[PropertyName]</PropertyFieldNomenclature></VBNETNewMethodAssistantAdminOptions>" &
        "<CSharpNewMethodAssistantAdminOptions><PropertyFieldNomenclature>_$P[PropertyNameLower]</PropertyFieldNomenclature>" &
        "<FieldDeclarationAbovePropertyDeclaration>true</FieldDeclarationAbovePropertyDeclaration></CSharpNewMethodAssistantAdminOptions>" &
        "</NewMethodAssistantAdminOptions></PersonalOptions>"

    Private Shared ReadOnly Wallet As String = String.Join(vbCrLf, {
        "Imports System.Text", "",
        "Public Class Wallet", "",
        "    Private _owner As String",
        "    Private _limit As Decimal = 100",
        "    Private Const MaxLimit As Decimal = 1000", "",
        "    Public Sub Spend(ByVal amount As Decimal)",
        "        If amount > _limit Then LogSpending(_owner)",
        "    End Sub", "",
        "End Class", ""})

    ''' <summary>A fresh sample with Wallet.vb and the options above.</summary>
    Private Shared Function StartWithWallet() As Start
        ' Both files are written before any Run, so the first run already reads the sample and the
        ' options.
        Dim start As New Start()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Wallet.vb"), Wallet)
        start.WriteOptions(Options)
        Return start
    End Function

    <Fact>
    Public Sub TwoSelectedVbFieldsBecomePropertiesWithTheirFieldsNamedByTheOptions()
        Dim start As Start = StartWithWallet()
        start.Run("/edit", "VbSample/Wallet.vb", "/select", "5-7", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("dialog ""Convert field to property (1/2)""", start.Output)
        Assert.Contains("dialog ""Convert field to property (2/2)""", start.Output)
        ' The VB options do not set FieldDeclarationAbovePropertyDeclaration, and the expected
        ' text puts the renamed field after its property and before the next property.
        Assert.Contains(String.Join(vbCrLf, {
            "    Public Property Owner() As String",
            "        Get", "            Return m_Owner", "        End Get",
            "        Set(ByVal value As String)", "            m_Owner = value", "        End Set",
            "    End Property", "",
            "    Private m_Owner As String",
            "    Public Property Limit() As Decimal"}), start.ReadFile("VbSample/Wallet.vb"))
        ' The constant ends the run of fields; the fields' uses follow their new names.
        Assert.Contains("    Private m_Limit As Decimal = 100" & vbCrLf & "    Private Const MaxLimit As Decimal = 1000", start.ReadFile("VbSample/Wallet.vb"))
        ' The names in Spend's If line are expected to follow the fields' new names.
        Assert.Contains("If amount > m_Limit Then LogSpending(m_Owner)", start.ReadFile("VbSample/Wallet.vb"))
    End Sub

    <Fact>
    Public Sub CancelOnALaterFieldEndsTheRun()
        Dim start As Start = StartWithWallet()
        File.WriteAllText(Path.Combine(start.Folder, "VbSample", "Wallet.vb"), Wallet.Replace("    Private Const", "    Private _count As Integer" & vbCrLf & "    Private Const"))
        ' The first answer, OK, goes to dialog 1/3 and Cancel goes to 2/3; no third dialog is
        ' expected after the cancel.
        start.Run("/edit", "VbSample/Wallet.vb", "/select", "5-7", "/command", "ConvertFieldToProperty", "/answer", "OK", "/answer", "Cancel", "/saveall")
        Assert.Contains("dialog ""Convert field to property (2/3)""", start.Output)
        Assert.DoesNotContain("(3/3)", start.Output)
    End Sub

    <Fact>
    Public Sub ACSharpFieldGetsItsPropertyBelowItWhenTheOptionsSaySo()
        Dim start As Start = StartWithWallet()
        start.Run("/edit", "CsSample/Account.cs", "/select", "14-14", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("dialog ""Convert field to property"":", start.Output)
        ' A field that is not private keeps its name for the property and its access.
        Assert.Contains(String.Join(vbCrLf, {
            "        private string _owner;",
            "        private static int _opened;", "",
            "        internal static int Opened", "        {", "            get", "            {", "                return _opened;"}), start.ReadFile("CsSample/Account.cs"))
    End Sub

    <Fact>
    Public Sub TheNewMethodTakesTheSelectedNameAtTheEndOfTheType()
        Dim start As Start = StartWithWallet()
        start.Run("/edit", "VbSample/Wallet.vb", "/select", "10,33-10,44", "/command", "NewMethodAssistant", "/saveall")
        Assert.Contains("dialog ""New method assistant""", start.Output)
        Assert.Contains("    Private Sub LogSpending()" & vbCrLf & vbCrLf & "    End Sub" & vbCrLf & "End Class", start.ReadFile("VbSample/Wallet.vb"))
    End Sub

    <Fact>
    Public Sub OutsideATypeOrWithoutAFieldNothingChanges()
        Dim start As Start = StartWithWallet()
        start.Run("/edit", "VbSample/Wallet.vb", "/select", "1-1", "/command", "ConvertFieldToProperty", "/command", "NewMethodAssistant", "/saveall")
        ' Splitting on the message gives one more piece than it has occurrences, hence the - 1.
        Assert.Equal(2, start.Output.Split({"CalsaFen 7.0: The cursor position (1, 20) does not belong to a code element declaration."}, StringSplitOptions.None).Length - 1)

        start.Run("/edit", "VbSample/Wallet.vb", "/select", "9-10", "/command", "ConvertFieldToProperty", "/saveall")
        Assert.Contains("CalsaFen 7.0: Field as type pattern not found.", start.Output)
        ' The file must equal the sample exactly after /saveall, so neither run may have changed
        ' any text.
        Assert.Equal(Wallet, start.ReadFile("VbSample/Wallet.vb"))
    End Sub
End Class
