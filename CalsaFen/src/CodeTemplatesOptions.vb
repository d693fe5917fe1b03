Imports System.Xml

''' <summary>
''' Team code library: the code templates (snippets) shared by the team.
''' </summary>
Friend Class CodeTemplatesOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' The same list is filled by LoadSettings, written by SaveSettings and returned by Templates,
    ''' so a caller that changes the returned list changes what gets saved.
    ''' </summary>
    Private _templates As New List(Of SnippetItem)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "CodeTemplatesAdminOptions", resources, "", "TextCodeLibrary", 19, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend ReadOnly Property Templates() As List(Of SnippetItem)
        Get
            ' EnsureLoaded runs before the list is handed out.
            EnsureLoaded()
            Return _templates
        End Get
    End Property

    ''' <summary>
    ''' The flags and node are ignored. Each loaded item starts as a new SnippetItem for the host.
    ''' </summary>
    Friend Shared Function CreateTemplate(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        Return New SnippetItem(host)
    End Function

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New TemplatesOptionsPage(False)
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' The element name here must stay the same as the one SaveSettings writes, or saved
        ' templates are not read back.
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _templates, "CodeTemplates", AddressOf CreateTemplate)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        FilterHelper.WriteItems(writer, _templates, "CodeTemplates")
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Always False, whatever the settings hold.
            Return False
        End Get
    End Property

End Class
