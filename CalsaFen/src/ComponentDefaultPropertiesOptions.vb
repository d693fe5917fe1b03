''' <summary>
''' Holds the component defaults: whether to apply them, a default access modifier and the list of
''' DefaultPropertyItem entries, stored as XML under the ComponentDefaultPropertiesAdminOptions
''' node. LoadSettings and SaveSettings convert access levels to and from fixed strings, and each
''' getter calls EnsureLoaded before returning its field, while the setters only write the field.
''' ApplyDefaultPropertiesCommand reads PropertyList and DefaultAccess, and
''' ComponentDefaultPropertiesPropertyPage edits all three values.
''' </summary>
Friend Class ComponentDefaultPropertiesOptions
    Inherits OptionsPageBase

    Private Const cstrXmlNodeName As String = "ComponentDefaultPropertiesAdminOptions"
    Private Const strCommandName As String = "ApplyComponentDefaultProperties"
    Private Const strXmlAccess As String = "DefaultAccess"
    Private Const strXmlProperties As String = "Properties"
    Private Const strXmlAccessUnknown As String = "Unknown"
    Private Const strXmlAccessAny As String = "Any"
    Private Const strXmlAccessNone As String = "None"
    Private Const strXmlAccessPrivate As String = "Private"
    Private Const strXmlAccessFriend As String = "Friend"
    Private Const strXmlAccessPublic As String = "Public"
    Private Const strXmlAccessProtected As String = "Protected"
    Private Const strXmlProtectedFriend As String = "Protected Friend"

    ''' <summary>
    ''' PropertyList returns this same list instance, so the property page and the command both work
    ''' on it directly.
    ''' </summary>
    Private m_properties As New List(Of DefaultPropertyItem)
    Private m_applyOption As AddInSupport.YesNoValue = AddInSupport.YesNoValue.No
    ''' <summary>
    ''' LoadSettings starts from NotSet, so this PrivateAccess initial value lasts only until the
    ''' settings are loaded.
    ''' </summary>
    Private m_typeAccess As AddInSupport.AccessLevel = AddInSupport.AccessLevel.PrivateAccess

    Friend Sub New(ByVal addInHost As AddInHost, ByVal provider As Definitions.ResourceProvider)
        MyBase.New(addInHost, "ComponentDefaultPropertiesAdminOptions", provider, "", "TextControlDefaultProperties", 14, AddInSupport.OptionsCategory.Forms)
    End Sub

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New ComponentDefaultPropertiesPropertyPage
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As System.Xml.XmlNode)
        m_applyOption = LoadBoolean(node, "ApplyComponentDefaultProperties")
        m_typeAccess = AddInSupport.AccessLevel.NotSet
        ' A missing DefaultAccess value falls back to None, which maps to NotSet; a string that
        ' matches no Case also leaves NotSet. For example, "Public" gives PublicAccess and "Any"
        ' gives NoModifier.
        Dim defaultAccess As String = ReadValue(node, strXmlAccess, strXmlAccessNone)

        Select Case defaultAccess
            Case strXmlAccessUnknown : m_typeAccess = AddInSupport.AccessLevel.Unknown
            Case strXmlAccessAny : m_typeAccess = AddInSupport.AccessLevel.NoModifier
            Case strXmlAccessNone : m_typeAccess = AddInSupport.AccessLevel.NotSet
            Case strXmlAccessPrivate : m_typeAccess = AddInSupport.AccessLevel.PrivateAccess
            Case strXmlAccessFriend : m_typeAccess = AddInSupport.AccessLevel.FriendAccess
            Case strXmlAccessProtected : m_typeAccess = AddInSupport.AccessLevel.ProtectedAccess
            Case strXmlProtectedFriend : m_typeAccess = AddInSupport.AccessLevel.ProtectedFriendAccess
            Case strXmlAccessPublic : m_typeAccess = AddInSupport.AccessLevel.PublicAccess
        End Select

        ' Each child of the Properties node becomes an item created by
        ' DefaultPropertyItem.CreateItem and is added to m_properties.
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, m_properties, strXmlProperties, AddressOf DefaultPropertyItem.CreateItem)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As System.Xml.XmlTextWriter)
        SaveBoolean(writer, "ApplyComponentDefaultProperties", m_applyOption)

        ' Starts from None, so an access level without a Case is written as None and loads back as
        ' NotSet; the strings are the ones LoadSettings accepts, so each listed level survives a
        ' save and a load.
        Dim access As String = strXmlAccessNone
        Select Case m_typeAccess
            Case AddInSupport.AccessLevel.NoModifier : access = strXmlAccessAny
            Case AddInSupport.AccessLevel.Unknown : access = strXmlAccessUnknown
            Case AddInSupport.AccessLevel.NotSet : access = strXmlAccessNone
            Case AddInSupport.AccessLevel.PrivateAccess : access = strXmlAccessPrivate
            Case AddInSupport.AccessLevel.FriendAccess : access = strXmlAccessFriend
            Case AddInSupport.AccessLevel.ProtectedAccess : access = strXmlAccessProtected
            Case AddInSupport.AccessLevel.ProtectedFriendAccess : access = strXmlProtectedFriend
            Case AddInSupport.AccessLevel.PublicAccess : access = strXmlAccessPublic
        End Select
        WriteValue(writer, strXmlAccess, access)
        ' Items are written under the Properties node that LoadSettings reads them back from.
        FilterHelper.WriteItems(writer, m_properties, strXmlProperties)
    End Sub

    Friend ReadOnly Property PropertyList() As List(Of DefaultPropertyItem)
        Get
            EnsureLoaded()
            Return m_properties
        End Get
    End Property

    Friend Property ApplyOption() As AddInSupport.YesNoValue
        Get
            EnsureLoaded()
            Return m_applyOption
        End Get
        Set(ByVal value As AddInSupport.YesNoValue)
            m_applyOption = value
        End Set
    End Property

    Friend Property DefaultAccess() As AddInSupport.AccessLevel
        Get
            EnsureLoaded()
            Return m_typeAccess
        End Get
        Set(ByVal value As AddInSupport.AccessLevel)
            m_typeAccess = value
        End Set
    End Property

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
