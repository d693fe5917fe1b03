Imports System.Xml

''' <summary>
''' XML documentation: the program run on the generated file, its encoding, the public-only filter and generation on build.
''' </summary>
Friend Class XmlSettings
    Inherits ContextualOperation

    ''' <summary>
    ''' Field defaults hold until LoadSettings replaces them; LoadSettings uses the same values as
    ''' its fallbacks.
    ''' </summary>
    Private _execFilePath As String = ""
    Private _encoding As String = ""
    Private _onlyPublicDeclarations As Boolean = False
    Private _generateOnBuild As Boolean = False
    Private _location As String = ""

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal resources As Definitions.ResourceProvider)
        ' Fixed registration values are handed to ContextualOperation, and this class adds nothing
        ' to them.
        MyBase.New(operation, "XMLGenerationDocumentationAdminOptions", resources, "", "TextCommandXMLGenerationDocumentation", 114, AddInSupport.OptionsCategory.Administration)
    End Sub

    ''' <summary>
    ''' Each accessor of all five properties calls EnsureLoaded before it touches its field.
    ''' LoadSettings and SaveSettings use the fields directly.
    ''' </summary>
    Friend Property ExecFilePath() As String
        Get
            EnsureLoaded()
            Return _execFilePath
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _execFilePath = value
        End Set
    End Property

    Friend Property Encoding() As String
        Get
            EnsureLoaded()
            Return _encoding
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _encoding = value
        End Set
    End Property

    Friend Property OnlyPublicDeclarations() As Boolean
        Get
            EnsureLoaded()
            Return _onlyPublicDeclarations
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _onlyPublicDeclarations = value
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

    ''' <summary>
    ''' Every call returns a new page instance.
    ''' </summary>
    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New XmlDocumentationOptionsPage()
    End Function

    ''' <summary>
    ''' Each key has the same fallback as its field initializer. The type of the fallback, String or
    ''' Boolean, matches the type of the field it fills.
    ''' </summary>
    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _execFilePath = ReadValue(node, "ExecFilePath", "")
        _encoding = ReadValue(node, "Encoding", "")
        _onlyPublicDeclarations = ReadValue(node, "OnlyPublicDeclarations", False)
        _generateOnBuild = ReadValue(node, "GenerateOnBuild", False)
        _location = ReadValue(node, "Location", "")
    End Sub

    ''' <summary>
    ''' Writes the same five keys that LoadSettings reads back, in the same order, so a save
    ''' followed by a load round-trips every value.
    ''' </summary>
    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "ExecFilePath", _execFilePath)
        WriteValue(writer, "Encoding", _encoding)
        WriteValue(writer, "OnlyPublicDeclarations", _onlyPublicDeclarations)
        WriteValue(writer, "GenerateOnBuild", _generateOnBuild)
        WriteValue(writer, "Location", _location)
    End Sub

    ''' <summary>
    ''' Always False, whatever the settings hold.
    ''' </summary>
    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
