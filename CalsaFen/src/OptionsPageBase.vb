Imports System.Xml

''' <summary>
''' Base of every settings class. Each page keeps its values in one XML element of the options
''' file, named by its XML key; child pages are elements inside their parent's element. Values load
''' lazily on EnsureLoaded and the whole file is written on Save.
''' </summary>
Friend MustInherit Class OptionsPageBase

    Private _host As AddInHost
    Private _xmlKey As String
    Private _caption As String
    Private _titleKey As String
    Private _order As Integer
    Private _category As AddInSupport.OptionsCategory
    Private _parent As OptionsPageBase
    Private _childPages As New List(Of OptionsPageBase)
    ''' <summary>
    ''' Version of the options file the values were read from; -1 until the first load.
    ''' </summary>
    Private _loadedVersion As Integer = -1

    Friend Sub New(ByVal host As AddInHost, ByVal xmlKey As String, ByVal resources As Definitions.ResourceProvider, ByVal caption As String, ByVal titleKey As String, ByVal order As Integer, ByVal category As AddInSupport.OptionsCategory)
        _host = host
        _xmlKey = xmlKey
        _caption = caption
        _titleKey = titleKey
        _order = order
        _category = category
    End Sub

    ''' <summary>
    ''' The UserControl that edits this page, or Nothing for a page without one.
    ''' </summary>
    Protected MustOverride Function CreateOptionsControl() As UserControl

    Protected MustOverride Sub LoadSettings(ByVal node As XmlNode)

    Protected MustOverride Sub SaveSettings(ByVal writer As XmlTextWriter)

    ''' <summary>
    ''' True when the page is loaded as soon as it is registered with the options store, because
    ''' its values act at start-up.
    ''' </summary>
    Protected MustOverride ReadOnly Property IsEnabled() As Boolean

    Friend ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property

    Friend ReadOnly Property XmlKey() As String
        Get
            Return _xmlKey
        End Get
    End Property

    Friend ReadOnly Property Category() As AddInSupport.OptionsCategory
        Get
            Return _category
        End Get
    End Property

    ''' <summary>
    ''' Position of the page among its siblings in the options dialog.
    ''' </summary>
    Friend ReadOnly Property Order() As Integer
        Get
            Return _order
        End Get
    End Property

    Friend Overridable ReadOnly Property Title() As String
        Get
            If _caption <> "" Then
                Return _caption
            End If
            Return _host.GetString(_titleKey)
        End Get
    End Property

    ''' <summary>
    ''' False for a page that only stores data and has no node in the options dialog.
    ''' </summary>
    Friend Overridable ReadOnly Property ShowsHeader() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A new UserControl on each call; the caller disposes it.
    ''' </summary>
    Friend ReadOnly Property Control() As UserControl
        Get
            Return CreateOptionsControl()
        End Get
    End Property

    Friend ReadOnly Property ChildPages() As List(Of OptionsPageBase)
        Get
            Return _childPages
        End Get
    End Property

    Friend Sub AddChildPage(ByVal page As OptionsPageBase)
        page._parent = Me
        _childPages.Add(page)
    End Sub

    ''' <summary>
    ''' Called by the options store when the page is registered.
    ''' </summary>
    Friend Sub OnRegistered(ByVal store As OptionsStore)
        If IsEnabled Then
            store.Refresh()
            LoadFrom(store)
        End If
    End Sub

    Friend ReadOnly Property IsLoaded() As Boolean
        Get
            Return _loadedVersion >= 0
        End Get
    End Property

    ''' <summary>
    ''' Loads the values when they were never loaded or the options file changed since. Returns
    ''' True when the values were (re)loaded now.
    ''' </summary>
    Friend Function EnsureLoaded() As Boolean
        Dim store As OptionsStore = _host.OptionsManager
        store.Refresh()
        Return LoadFrom(store)
    End Function

    Private Function LoadFrom(ByVal store As OptionsStore) As Boolean
        If _loadedVersion = store.Version Then
            Return False
        End If
        _loadedVersion = store.Version
        ' A page without a stored element loads from an empty one, which gives its defaults.
        Dim node As XmlNode = FindNode(store)
        If node Is Nothing Then
            node = New XmlDocument().CreateElement(_xmlKey)
        End If
        LoadSettings(node)
        Return True
    End Function

    ''' <summary>
    ''' Puts the page and its children back to their defaults: each loads from an empty element.
    ''' The values count as loaded, so they are not read from the file again.
    ''' </summary>
    Friend Sub Reset()
        Dim store As OptionsStore = _host.OptionsManager
        store.Refresh()
        _loadedVersion = store.Version
        LoadSettings(New XmlDocument().CreateElement(_xmlKey))
        For Each child As OptionsPageBase In _childPages
            child.Reset()
        Next
    End Sub

    ''' <summary>
    ''' Writes the options file after the page's items were changed in bulk.
    ''' </summary>
    Friend Sub RefreshItems()
        Save()
    End Sub

    ''' <summary>
    ''' True for a page of the Global category, whose values apply to all users.
    ''' </summary>
    Friend ReadOnly Property IsGlobal() As Boolean
        Get
            Return _category = AddInSupport.OptionsCategory.[Global]
        End Get
    End Property

    ''' <summary>
    ''' Writes the options file with the values of every page. Returns False when it could not be
    ''' written.
    ''' </summary>
    Friend Function Save() As Boolean
        Return _host.OptionsManager.Save()
    End Function

    Private Function FindNode(ByVal store As OptionsStore) As XmlNode
        Dim parentNode As XmlNode
        If _parent Is Nothing Then
            parentNode = store.RootNode
        Else
            parentNode = _parent.FindNode(store)
        End If
        If parentNode Is Nothing Then
            Return Nothing
        End If
        Return parentNode.SelectSingleNode(_xmlKey)
    End Function

    ''' <summary>
    ''' Writes this page and its children as one element.
    ''' </summary>
    Friend Sub WritePage(ByVal writer As XmlTextWriter)
        writer.WriteStartElement(_xmlKey)
        SaveSettings(writer)
        For Each child As OptionsPageBase In _childPages
            child.WritePage(writer)
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Before the file is written: a page never loaded takes its stored values, so saving keeps
    ''' them. Values loaded earlier are kept as they are in memory.
    ''' </summary>
    Friend Sub PrepareSave(ByVal store As OptionsStore)
        If _loadedVersion < 0 Then
            LoadFrom(store)
        End If
        For Each child As OptionsPageBase In _childPages
            child.PrepareSave(store)
        Next
    End Sub

    ''' <summary>
    ''' Marks the values as current after the file was written with them.
    ''' </summary>
    Friend Sub MarkLoaded(ByVal version As Integer)
        _loadedVersion = version
        For Each child As OptionsPageBase In _childPages
            child.MarkLoaded(version)
        Next
    End Sub

#Region "Element values"

    ''' <summary>
    ''' The child element name of node, or Nothing.
    ''' </summary>
    Protected Shared Function SelectNode(ByVal node As XmlNode, ByVal name As String) As XmlNode
        If node Is Nothing Then
            Return Nothing
        End If
        Return node.SelectSingleNode(name)
    End Function

    Private Shared Function ReadText(ByVal node As XmlNode, ByVal name As String) As String
        Dim child As XmlNode = SelectNode(node, name)
        If child Is Nothing Then
            Return Nothing
        End If
        Return child.InnerText
    End Function

    Friend Shared Function ReadValue(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As String) As String
        Dim text As String = ReadText(node, name)
        If text Is Nothing Then
            Return defaultValue
        End If
        Return text
    End Function

    Friend Shared Function ReadValue(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Dim text As String = ReadText(node, name)
        Dim value As Boolean
        If text = "1" Then
            Return True
        ElseIf text = "0" Then
            Return False
        ElseIf Boolean.TryParse(text, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Friend Shared Function ReadValue(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As Integer) As Integer
        Dim value As Integer
        If Integer.TryParse(ReadText(node, name), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Friend Shared Function ReadValue(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As Long) As Long
        Dim value As Long
        If Long.TryParse(ReadText(node, name), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Friend Shared Sub WriteValue(ByVal writer As XmlTextWriter, ByVal name As String, ByVal value As String)
        writer.WriteElementString(name, If(value, ""))
    End Sub

    Friend Shared Sub WriteValue(ByVal writer As XmlTextWriter, ByVal name As String, ByVal value As Boolean)
        writer.WriteElementString(name, If(value, "True", "False"))
    End Sub

    Friend Shared Sub WriteValue(ByVal writer As XmlTextWriter, ByVal name As String, ByVal value As Integer)
        writer.WriteElementString(name, value.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Friend Shared Sub WriteValue(ByVal writer As XmlTextWriter, ByVal name As String, ByVal value As Long)
        writer.WriteElementString(name, value.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' A Yes/No/Ask value stored by name; a missing or unknown name reads as No.
    ''' </summary>
    Protected Shared Function LoadBoolean(ByVal node As XmlNode, ByVal name As String) As AddInSupport.YesNoValue
        Select Case ReadText(node, name)
            Case "Yes"
                Return AddInSupport.YesNoValue.Yes
            Case "Ask"
                Return AddInSupport.YesNoValue.Ask
        End Select
        Return AddInSupport.YesNoValue.No
    End Function

    Protected Shared Sub SaveBoolean(ByVal writer As XmlTextWriter, ByVal name As String, ByVal value As AddInSupport.YesNoValue)
        writer.WriteElementString(name, value.ToString())
    End Sub

#End Region

End Class
