Imports System.Xml

''' <summary>
''' Exception handlers: the handler templates offered when a block is wrapped in a Try.
''' </summary>
Friend Class ExceptionHandlersOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Handlers returns this same list instance, so callers change the items that SaveSettings
    ''' later writes.
    ''' </summary>
    Private _handlers As New List(Of ExceptionHandlerItem)

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "ExceptionHandlersAdminOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend ReadOnly Property Handlers() As List(Of ExceptionHandlerItem)
        Get
            EnsureLoaded()
            Return _handlers
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' CreateFromXml only builds an empty, enabled item, so each handler's content is filled in
        ' afterwards from its own node through ReadNode. The "ExceptionHandlers" name must match
        ' the one SaveSettings writes, or saved handlers would not load back.
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _handlers, "ExceptionHandlers", AddressOf ExceptionHandlerItem.CreateFromXml)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' The items are written under the same "ExceptionHandlers" name that LoadSettings reads.
        FilterHelper.WriteItems(writer, _handlers, "ExceptionHandlers")
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
