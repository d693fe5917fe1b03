Imports System.Xml

''' <summary>
''' Team-wide general settings: the company name and the custom date format used in templates.
''' </summary>
Friend Class CorporateGeneralOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Starts empty, and LoadSettings reads with the same empty default, so the value is also empty
    ''' when the stored settings have no CompanyName entry.
    ''' </summary>
    Private _companyName As String = ""
    Private _customDateFormat As String = ""

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        ' Every argument goes to OptionsPageBase as given; only host and resources come from the
        ' caller.
        MyBase.New(host, "CorporateGeneralOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.General)
    End Sub

    Friend Property CompanyName() As String
        Get
            ' Both accessors call EnsureLoaded first, so a read or a write only touches the field
            ' after whatever loading that call performs.
            EnsureLoaded()
            Return _companyName
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _companyName = value
        End Set
    End Property

    Friend Property CustomDateFormat() As String
        Get
            EnsureLoaded()
            Return _customDateFormat
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _customDateFormat = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' Returns Nothing rather than a control, unlike DeadCodeOptions, which builds a page.
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _companyName = ReadValue(node, "CompanyName", "")
        _customDateFormat = ReadValue(node, "CustomDateFormat", "")
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' These element names must match the ones LoadSettings reads; if a name changes on one
        ' side only, the saved value is no longer read back.
        WriteValue(writer, "CompanyName", _companyName)
        WriteValue(writer, "CustomDateFormat", _customDateFormat)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Fixed at False in code; no stored setting changes it.
            Return False
        End Get
    End Property

End Class
