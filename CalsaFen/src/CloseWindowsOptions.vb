Imports System.Xml

''' <summary>
''' Windows closing: whether tool windows that are not documents stay open.
''' </summary>
Friend Class CloseWindowsOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Starts as True, and LoadSettings also passes True to ReadValue, so both paths begin from the
    ''' same value.
    ''' </summary>
    Private _keepOpenNonDocumentWindows As Boolean = True

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "CloseWindowsOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Personal)
    End Sub

    ''' <summary>
    ''' Both accessors run EnsureLoaded before they touch the field, so neither a read nor a write
    ''' skips that call.
    ''' </summary>
    Friend Property KeepOpenNonDocumentWindows() As Boolean
        Get
            EnsureLoaded()
            Return _keepOpenNonDocumentWindows
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _keepOpenNonDocumentWindows = value
        End Set
    End Property

    ''' <summary>
    ''' No control is created for this page. Outside this class, the value is reached through the
    ''' KeepOpenNonDocumentWindows property.
    ''' </summary>
    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' The name "KeepOpenNonDocumentWindows" must match the one SaveSettings writes, or a saved
        ' value would not be read back.
        _keepOpenNonDocumentWindows = ReadValue(node, "KeepOpenNonDocumentWindows", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "KeepOpenNonDocumentWindows", _keepOpenNonDocumentWindows)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
