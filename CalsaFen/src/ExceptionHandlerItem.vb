Option Strict On
Option Explicit On
Option Infer Off

Imports System.Xml

''' <summary>
''' An exception handler
''' </summary>
<CategoryNames(New String() {"TextDescription", "TextLanguage", "TextCodeTemplateCommandName", "TextCodeTemplateExpansionKeyword"})> _
Friend Class ExceptionHandlerItem
    Inherits ItemBase
    Implements IItemProvider, IToggleable

    Private Const elementName As String = "ExceptionHandler"
    Private Const activePropertyParseName As String = "Active"

    Private m_isEnabled As Boolean

    Friend Sub New(ByVal applicationObject As AddInHost)
        MyBase.New(applicationObject)
        ' New items start enabled, which matches the default ReadNode uses when Active is absent.
        IsEnabled = True
    End Sub

    ''' <summary>
    ''' If true, the exception handler is active.
    ''' </summary>
    Friend Property IsEnabled() As Boolean Implements IToggleable.IsEnabled
        Get
            Return m_isEnabled
        End Get
        Set(ByVal value As Boolean)
            m_isEnabled = value
        End Set
    End Property

#Region "IExportable"

    Friend ReadOnly Property Level() As Integer Implements IExportable.Level
        Get
            Return 19
        End Get
    End Property

    Friend Sub ReadNode(ByVal node As XmlNode) Implements IExportable.ReadNode
        MyBase.Load(node)

        ' Active is optional
        IsEnabled = OptionsPageBase.ReadValue(node, activePropertyParseName, True)

    End Sub

    Friend Sub WriteTo(ByVal xmlTextWriter As XmlTextWriter) Implements IExportable.WriteTo
        xmlTextWriter.WriteStartElement(elementName)

        MyBase.Save(xmlTextWriter)
        ' Active is always written after the base fields and inside the ExceptionHandler element.
        OptionsPageBase.WriteValue(xmlTextWriter, activePropertyParseName, IsEnabled)

        xmlTextWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Only Name and Language are compared here. Two items can match while Equals, which also compares
    ''' IsEnabled and other values, returns False.
    ''' </summary>
    Private Function Matches(ByVal item As IExportable) As Boolean Implements IExportable.Matches
        Dim result As Boolean = False
        Dim other As TemplateBase = CType(item, TemplateBase)
        If other.Name = Me.Name AndAlso other.Language = Me.Language Then
            result = True
        End If
        Return result
    End Function

#End Region

    Private Function GetItems() As Object() Implements IItemProvider.GetColumnValues
        Dim result(3) As Object
        result(0) = Me.Name
        result(1) = Me.LanguageName
        result(2) = Me.CommandName
        result(3) = Me.ExpansionKeyword
        Return result
    End Function

    Friend Shared Function CreateFromXml(ByVal applicationObject As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' flags and node are not read here. The content is filled in later through ReadNode.
        Return New ExceptionHandlerItem(applicationObject)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim result As Boolean = False
        Dim other As ExceptionHandlerItem = TryCast(obj, ExceptionHandlerItem)
        If other IsNot Nothing AndAlso other.Name = Me.Name AndAlso other.Language = Me.Language AndAlso other.CommandName = Me.CommandName AndAlso other.Category = Me.Category AndAlso other.ExpansionKeyword = Me.ExpansionKeyword AndAlso other.IsEnabled = Me.IsEnabled AndAlso other.Text = Me.Text Then
            result = True
        End If
        Return result
    End Function

End Class
