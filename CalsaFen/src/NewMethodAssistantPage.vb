''' <summary>
''' Parent options page that holds two child pages, one for each supported language, created in the
''' constructor with the same host and resource provider and added in the order Option4 then
''' Option2. GetPageForLanguage returns the matching child to callers. LoadSettings and SaveSettings
''' have empty bodies, so this page writes and reads nothing of its own, and IsEnabled always
''' reports False.
''' </summary>
Friend Class NewMethodAssistantPage
    Inherits OptionsPageBase

    Private Const PageKey As String = "NewMethodAssistantAdminOptions"

    Private myVisualBasicOptions As VbNetNewMethodAssistantOptions
    Private myCSharpOptions As CSharpNewMethodAssistantOptions

    Friend Sub New(ByVal host As AddInHost, ByVal provider As Definitions.ResourceProvider)

        MyBase.New(host, PageKey, provider, "", "TextCommandNewMethodAssistant", 23, AddInSupport.OptionsCategory.Personal)

        myCSharpOptions = New CSharpNewMethodAssistantOptions(host, provider)
        myVisualBasicOptions = New VbNetNewMethodAssistantOptions(host, provider)

        'Add child pages
        Me.AddChildPage(myCSharpOptions)
        Me.AddChildPage(myVisualBasicOptions)

    End Sub

    ''' <summary>
    ''' Option4 gives the C# child page and Option2 the VB child page; any other flag gives Nothing.
    ''' </summary>
    Friend Function GetPageForLanguage(ByVal language As ExecutionFlags) As NewMethodAssistantOptionsBase
        Select Case language
            Case ExecutionFlags.Option4
                Return myCSharpOptions
            Case ExecutionFlags.Option2
                Return myVisualBasicOptions
        End Select
        Return Nothing
    End Function

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New NewMethodAssistantOptionsPage
    End Function


    Protected Overrides Sub LoadSettings(ByVal node As System.Xml.XmlNode)

    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As System.Xml.XmlTextWriter)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
