Imports System.Xml

''' <summary>
''' Personal general settings: the language of the user interface and the user's name.
''' </summary>
Friend Class PersonalGeneralOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' RegionalSettings is also the default that LoadSettings passes to ReadValue for "UILanguage".
    ''' </summary>
    Private _language As UserInterfaceLanguage = UserInterfaceLanguage.RegionalSettings
    Private _userName As String = ""

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "PersonalGeneralOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Personal)
    End Sub

    Friend Property Language() As UserInterfaceLanguage
        Get
            EnsureLoaded()
            Return _language
        End Get
        Set(ByVal value As UserInterfaceLanguage)
            ' Every accessor calls EnsureLoaded before it touches the field, including the setter,
            ' so a value that is set is not read before EnsureLoaded has run.
            EnsureLoaded()
            _language = value
        End Set
    End Property

    Friend Property UserName() As String
        Get
            EnsureLoaded()
            Return _userName
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _userName = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' This page creates no options control; Nothing is returned.
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' The language is stored as its Integer value. For example, French is written as 4 and
        ' cast back to the enum here.
        _language = CType(ReadValue(node, "UILanguage", CInt(UserInterfaceLanguage.RegionalSettings)), UserInterfaceLanguage)
        _userName = ReadValue(node, "UserName", "")
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' The value is written with CInt so that the stored number matches what LoadSettings casts
        ' back.
        WriteValue(writer, "UILanguage", CInt(_language))
        WriteValue(writer, "UserName", _userName)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' The page always reports itself as not enabled.
            Return False
        End Get
    End Property

End Class

''' <summary>
''' Languages of the user interface. RegionalSettings follows the language of Windows.
''' </summary>
Friend Enum UserInterfaceLanguage As Integer
    ''' <summary>
    ''' These numbers are what is saved under "UILanguage", so changing a member's value changes the
    ''' meaning of settings that are already saved.
    ''' </summary>
    RegionalSettings = 0
    English = 1
    Spanish = 2
    Italian = 3
    French = 4
    German = 5
    PortuguesePortugal = 6
    Dutch = 7
    Catalan = 8
End Enum
