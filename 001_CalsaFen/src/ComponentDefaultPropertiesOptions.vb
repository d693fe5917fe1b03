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

    Private m_properties As New List(Of DefaultPropertyItem)
    Private m_applyOption As AddInSupport.YesNoValue = AddInSupport.YesNoValue.No
    ''' <summary>
    ''' Private holds only until settings load, because LoadSettings resets it to None.
    ''' </summary>
    Private m_typeAccess As AddInSupport.ContainerKind = AddInSupport.ContainerKind.Private

    Friend Sub New(ByVal addInHost As AddInHost, ByVal provider As AddInSupport.ResourceProvider)
        MyBase.New(addInHost, "ComponentDefaultPropertiesAdminOptions", provider, "", "TextControlDefaultProperties", 14, AddInSupport.OptionsCategory.Forms)
    End Sub

    Protected Overrides Function CreatePage() As System.Windows.Forms.UserControl
        Return New ComponentDefaultPropertiesPropertyPage
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As System.Xml.XmlNode)
        m_applyOption = LoadBoolean(node, "ApplyComponentDefaultProperties")
        ' The reset comes before parsing so an unrecognized value leaves the modifier at None,
        ' meaning it is not applied. A missing attribute also reads as None.
        m_typeAccess = AddInSupport.ContainerKind.None
        Dim defaultAccess As String = GetStringAttribute(node, strXmlAccess, strXmlAccessNone)

        ' Values are matched exactly against the constants, including the space in "Protected
        ' Friend". SaveSettings must write the same strings for settings to round-trip.
        Select Case defaultAccess
            Case strXmlAccessUnknown : m_typeAccess = AddInSupport.ContainerKind.Unknown
            Case strXmlAccessAny : m_typeAccess = AddInSupport.ContainerKind.Any
            Case strXmlAccessNone : m_typeAccess = AddInSupport.ContainerKind.None
            Case strXmlAccessPrivate : m_typeAccess = AddInSupport.ContainerKind.Private
            Case strXmlAccessFriend : m_typeAccess = AddInSupport.ContainerKind.Friend
            Case strXmlAccessProtected : m_typeAccess = AddInSupport.ContainerKind.Protected
            Case strXmlProtectedFriend : m_typeAccess = AddInSupport.ContainerKind.ProtectedFriend
            Case strXmlAccessPublic : m_typeAccess = AddInSupport.ContainerKind.Public
        End Select

        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, m_properties, strXmlProperties, AddressOf DefaultPropertyItem.CreateItem)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As System.Xml.XmlTextWriter)
        SaveBoolean(writer, "ApplyComponentDefaultProperties", m_applyOption)

        Dim access As String = strXmlAccessNone
        ' This mirrors the LoadSettings mapping, and any value not listed is saved as None.
        Select Case m_typeAccess
            Case AddInSupport.ContainerKind.Any : access = strXmlAccessAny
            Case AddInSupport.ContainerKind.Unknown : access = strXmlAccessUnknown
            Case AddInSupport.ContainerKind.None : access = strXmlAccessNone
            Case AddInSupport.ContainerKind.Private : access = strXmlAccessPrivate
            Case AddInSupport.ContainerKind.Friend : access = strXmlAccessFriend
            Case AddInSupport.ContainerKind.Protected : access = strXmlAccessProtected
            Case AddInSupport.ContainerKind.ProtectedFriend : access = strXmlProtectedFriend
            Case AddInSupport.ContainerKind.Public : access = strXmlAccessPublic
        End Select
        SetStringAttribute(writer, strXmlAccess, access)
        FilterHelper.WriteItems(writer, m_properties, strXmlProperties)
    End Sub

    ''' <summary>
    ''' Returns the live list after loading, so a caller that changes it changes the stored
    ''' options.
    ''' </summary>
    Friend ReadOnly Property PropertyList() As List(Of DefaultPropertyItem)
        Get
            Load()
            Return m_properties
        End Get
    End Property

    ''' <summary>
    ''' Getters load the settings before reading, while setters write the field without loading.
    ''' </summary>
    Friend Property ApplyOption() As AddInSupport.YesNoValue
        Get
            Load()
            Return m_applyOption
        End Get
        Set(ByVal value As AddInSupport.YesNoValue)
            m_applyOption = value
        End Set
    End Property

    Friend Property DefaultAccess() As AddInSupport.ContainerKind
        Get
            Load()
            Return m_typeAccess
        End Get
        Set(ByVal value As AddInSupport.ContainerKind)
            m_typeAccess = value
        End Set
    End Property

    Protected Overrides ReadOnly Property IsHidden() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
