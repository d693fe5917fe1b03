Imports System.Xml

''' <summary>
''' HTML documentation: the XSL file applied to the XML export, and generation on build.
''' </summary>
Friend Class HtmlSettings
    Inherits ContextualOperation

    ''' <summary>
    ''' These start values match the defaults LoadSettings uses when an element is missing, so a
    ''' page that was never saved reads the same as a fresh one.
    ''' </summary>
    Private _xslFilePath As String = ""
    Private _destinationSubfolder As String = ""
    Private _generateOnBuild As Boolean = False
    Private _location As String = ""

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal resources As Definitions.ResourceProvider)
        ' Places these settings in the administration category of the options.
        MyBase.New(operation, "HTMLDocumentationGenerationAdminOptions", resources, "", "TextCommandHTMLDocumentationGeneration", 113, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend Property XslFilePath() As String
        Get
            EnsureLoaded()
            Return _xslFilePath
        End Get
        Set(ByVal value As String)
            ' Setters also call EnsureLoaded first, so any loading it does happens before the new
            ' value is stored and cannot overwrite it.
            EnsureLoaded()
            _xslFilePath = value
        End Set
    End Property

    Friend Property DestinationSubfolder() As String
        Get
            EnsureLoaded()
            Return _destinationSubfolder
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _destinationSubfolder = value
        End Set
    End Property

    Friend Property GenerateOnBuild() As Boolean
        Get
            EnsureLoaded()
            Return _generateOnBuild
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _generateOnBuild = value
        End Set
    End Property

    Friend Property Location() As String
        Get
            EnsureLoaded()
            Return _location
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _location = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' The options dialog adds a tree node only for pages whose control is not Nothing, so this
        ' control is what makes the page appear there.
        Return New XslDocumentationOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Each value is read by element name with a fallback: a missing XslFilePath gives "", a
        ' missing GenerateOnBuild gives False.
        _xslFilePath = ReadValue(node, "XslFilePath", "")
        _destinationSubfolder = ReadValue(node, "DestinationSubfolder", "")
        _generateOnBuild = ReadValue(node, "GenerateOnBuild", False)
        _location = ReadValue(node, "Location", "")
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' The element names must match LoadSettings exactly; a renamed name on one side loses the
        ' stored value, which is then read back as its default.
        WriteValue(writer, "XslFilePath", _xslFilePath)
        WriteValue(writer, "DestinationSubfolder", _destinationSubfolder)
        WriteValue(writer, "GenerateOnBuild", _generateOnBuild)
        WriteValue(writer, "Location", _location)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
