' Holds the check-for-updates and proxy settings for one options page and moves them between
' memory and an XML settings node. LoadSettings reads each value from the node, and SaveSettings
' writes each one back under the same key names. Only the proxy password is changed on the way: it
' is encrypted with FilterHelper when written and decrypted when read. The Set methods and
' read-only properties work on the in-memory fields only.
Imports System.Xml

Friend Class CheckForUpdatesOptions
    Inherits OptionsPageBase

    ' TripleDES key (24 characters) and initialization vector (8 characters).
    ''' <summary>
    ''' Key and vector must stay the same as when passwords were saved, or stored passwords no
    ''' longer decrypt.
    ''' </summary>
    Private Const SECRETKEY = "km6PfrcIUWToOFnj2KwNJSON"
    Private Const SECRETVECTOR = "L9dTIZ6K"

    ''' <summary>
    ''' Passed to the base constructor as this page's key; the keys below name the individual values
    ''' that LoadSettings and SaveSettings read and write.
    ''' </summary>
    Private Const mc_key_ExecOptions As String = "CheckForUpdatesAdminOptions"
    Private Const mc_key_CheckOnStartup As String = "CheckForUpdatesOnStartup"
    Private Const mc_key_Server As String = "ProxyServer"
    Private Const mc_key_Port As String = "ProxyPort"
    Private Const mc_key_User As String = "ProxyUser"
    Private Const mc_key_Password As String = "ProxyPassword"

#Region "Fields"
    Private m_CheckForUpdatesOnStartup As Boolean = False
    Private m_Server As String
    Private m_Port As Integer
    Private m_User As String
    Private m_Password As String
#End Region

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, mc_key_ExecOptions, resources, "", "TextCommandCheckForUpdates", 30, AddInSupport.OptionsCategory.[Global])
    End Sub

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New CheckForUpdatesOptionsPage
    End Function

    ''' <summary>
    ''' Load the XML node.
    ''' </summary>
    ''' <param name="aXmlNode">Node with the settings</param>
    Protected Overrides Sub LoadSettings(ByVal aXmlNode As XmlNode)
        ' Each ReadValue gets the current field as its default, so an entry missing from the node
        ' leaves the value already held, e.g. False, 0 or Nothing on first load.
        m_CheckForUpdatesOnStartup = MyBase.ReadValue(aXmlNode, mc_key_CheckOnStartup, m_CheckForUpdatesOnStartup)
        m_Server = MyBase.ReadValue(aXmlNode, mc_key_Server, m_Server)
        m_Port = MyBase.ReadValue(aXmlNode, mc_key_Port, m_Port)
        m_User = MyBase.ReadValue(aXmlNode, mc_key_User, m_User)
        ' Read into a temporary first because the node holds the encrypted form, not the password
        ' itself.
        Dim strTemp As String = MyBase.ReadValue(aXmlNode, mc_key_Password, m_Password)

        'Don't decode the empty String
        If strTemp = "" Then
            ' VB string equality treats Nothing as "", so a Nothing read also lands here and the
            ' field becomes "" rather than Nothing.
            m_Password = ""
        Else
            m_Password = FilterHelper.Decrypt(strTemp, SECRETKEY, SECRETVECTOR)
        End If
    End Sub

    ''' <summary>
    ''' Serialize the configuration
    ''' </summary>
    ''' <param name="aXmlTextWriter">Writer of the settings</param>
    Protected Overrides Sub SaveSettings(ByVal aXmlTextWriter As XmlTextWriter)
        MyBase.WriteValue(aXmlTextWriter, mc_key_CheckOnStartup, m_CheckForUpdatesOnStartup)
        MyBase.WriteValue(aXmlTextWriter, mc_key_Server, m_Server)
        MyBase.WriteValue(aXmlTextWriter, mc_key_Port, m_Port)
        MyBase.WriteValue(aXmlTextWriter, mc_key_User, m_User)

        ' Uses the same key and vector as LoadSettings so the saved text decrypts back to
        ' m_Password, which stays unencrypted in memory.
        Dim strTemp As String = FilterHelper.Encrypt(m_Password, SECRETKEY, SECRETVECTOR)
        MyBase.WriteValue(aXmlTextWriter, mc_key_Password, strTemp)
    End Sub

#Region "Properties"

    Friend ReadOnly Property CheckOnStartup() As Boolean
        Get
            Return m_CheckForUpdatesOnStartup
        End Get
    End Property

    Friend Sub SetCheckOnStartup(ByVal value As Boolean)
        m_CheckForUpdatesOnStartup = value
    End Sub

    Friend ReadOnly Property ProxyServer() As String
        Get
            Return m_Server
        End Get
    End Property

    Friend Sub SetProxyServer(ByVal value As String)
        m_Server = value
    End Sub

    Friend ReadOnly Property ProxyPort() As Integer
        Get
            Return m_Port
        End Get
    End Property

    Friend Sub SetProxyPort(ByVal value As Integer)
        m_Port = value
    End Sub

    Friend ReadOnly Property ProxyUser() As String
        Get
            Return m_User
        End Get
    End Property

    Friend Sub SetProxyUser(ByVal value As String)
        m_User = value
    End Sub

    ''' <summary>
    ''' Returns the decrypted text held since LoadSettings or the last SetProxyPassword.
    ''' </summary>
    Friend ReadOnly Property ProxyPassword() As String
        Get
            Return m_Password
        End Get
    End Property

    ''' <summary>
    ''' Changes only the field; the stored value changes when SaveSettings next runs.
    ''' </summary>
    Friend Sub SetProxyPassword(ByVal value As String)
        m_Password = value
    End Sub
#End Region

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
