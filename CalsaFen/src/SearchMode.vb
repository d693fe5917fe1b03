Imports System.Xml

''' <summary>
''' Text find settings: whether the search options start from the editor's own find options.
''' </summary>
Friend Class SearchMode
    Inherits OptionsPageBase

    ''' <summary>
    ''' The default is True, and ReadValue is given True as well when the settings are loaded.
    ''' </summary>
    Private _initializeSearchOptionsFromEditor As Boolean = True

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "TextFindOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Personal)
    End Sub

    ''' <summary>
    ''' The getter and the setter both call EnsureLoaded before they touch the field.
    ''' </summary>
    Friend Property InitializeSearchOptionsFromEditor() As Boolean
        Get
            EnsureLoaded()
            Return _initializeSearchOptionsFromEditor
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _initializeSearchOptionsFromEditor = value
        End Set
    End Property

    ''' <summary>
    ''' This page supplies no options control, and IsEnabled returns False.
    ''' </summary>
    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    ''' <summary>
    ''' LoadSettings and SaveSettings use the same key. Renaming it in only one of them would stop a
    ''' saved value from being read back.
    ''' </summary>
    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _initializeSearchOptionsFromEditor = ReadValue(node, "InitializeSearchOptionsFromEditor", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "InitializeSearchOptionsFromEditor", _initializeSearchOptionsFromEditor)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
