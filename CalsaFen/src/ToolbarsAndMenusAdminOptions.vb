''' <summary>
''' Keeps visibility settings for three command bars (the main toolbar, the other-utilities toolbar
''' and the code window context menu) and stores them as XML under its own options key. The
''' constructor fills a list sorted by CommandFlags2. LoadSettings matches each saved CommandBar
''' node to an entry by name, and SaveSettings writes every entry back. Each CommandBarEntry holds a
''' bar's key, name, caption resource, scope, visibility and hidden button names.
''' </summary>
Friend Class ToolbarsAndMenusOptions
    Inherits OptionsPageBase

    Private Const OptionsKey = "ToolbarsAndMenusAdminOptions"
    Private Const NodeCommandBar = "CommandBar"
    Private Const NodeName = "Name"
    Private Const NodeVisible = "Visible"
    Private Const NodeInvisibleButtons = "InvisibleButtons"
    Private Const NodeInvisibleButton = "InvisibleButton"

    ' Toolbar names
    Private Const MainToolbarName = "MainToolbar"
    Private Const OtherUtilitiesToolbarName = "OtherUtilitiesToolbar"
    Private Const CodeWindowContextMenu = "CodeWindowContextMenu"

    ' The collection of toolbars
    Private _toolbars As SortedList(Of AddInSupport.CommandFlags2, CommandBarEntry)

    ' Constructor
    Friend Sub New(ByVal addin As AddInHost, ByVal resources As Definitions.ResourceProvider)
        ' Registers the page under the admin options key with the TextToolbarsAndMenus caption in
        ' the General category.
        MyBase.New(addin, OptionsKey, resources, "", "TextToolbarsAndMenus", 33, AddInSupport.OptionsCategory.General)

        ' Init the _toolbars collection
        _toolbars = New SortedList(Of AddInSupport.CommandFlags2, CommandBarEntry)
        ' SortedList.Add throws on a duplicate key, so each bar needs its own CommandFlags2 value;
        ' iteration follows key order, not the order of these calls.
        AddToolbar(AddInSupport.CommandFlags2.MainToolbar, MainToolbarName, "TextMainToolbar", Definitions.BarScope.Toolbar)
        AddToolbar(AddInSupport.CommandFlags2.OtherUtilitiesToolbar, OtherUtilitiesToolbarName, "TextOtherUtilitiesToolbar", Definitions.BarScope.Toolbar)
        AddToolbar(AddInSupport.CommandFlags2.CodeWindowContextMenu, CodeWindowContextMenu, "TextCodeWindowContextMenu", Definitions.BarScope.Menu)
    End Sub

    ' Add a toolbar to the list
    Private Sub AddToolbar(ByVal key As AddInSupport.CommandFlags2, ByVal name As String, ByVal label As String, ByVal category As Definitions.BarScope)
        Dim toolbar = New CommandBarEntry(key, name, label, category)
        _toolbars.Add(key, toolbar)
    End Sub

    ' Create a new Options Page for setting the visibility of menu and toolbars
    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New ToolbarOptionsPage()
    End Function

    ' Load the options page
    Protected Overrides Sub LoadSettings(ByVal optionsNode As Xml.XmlNode)
        ' Load the visible status
        Dim nodes = optionsNode.SelectNodes(NodeCommandBar)
        If nodes IsNot Nothing Then
            For Each node As Xml.XmlNode In nodes
                Dim name = ReadValue(node, NodeName, "")
                ' A missing Visible node leaves the bar visible, the same default a
                ' CommandBarEntry starts with.
                Dim visible = ReadValue(node, NodeVisible, True)
                For Each toolbar In _toolbars.Values
                    ' Nodes whose name matches no bar are ignored. For example, a node named
                    ' MainToolbar with Visible False and two InvisibleButton children hides that
                    ' entry and adds both names to its Buttons.
                    If toolbar.Name = name Then
                        toolbar.Visible = visible
                        ' Loaded names are appended to Buttons rather than replacing what is
                        ' already there.
                        LoadInvisibleButtons(toolbar, node)
                        Exit For
                    End If
                Next
            Next node
        End If
    End Sub

    ' Load the invisible buttons
    Private Sub LoadInvisibleButtons(ByVal toolbar As CommandBarEntry, ByVal commandBarNode As Xml.XmlNode)
        ' A CommandBar node without an InvisibleButtons child adds no names.
        Dim invisibleButtonNode = SelectNode(commandBarNode, NodeInvisibleButtons)
        If invisibleButtonNode IsNot Nothing Then
            Dim list = invisibleButtonNode.SelectNodes(NodeInvisibleButton)
            If list IsNot Nothing Then
                For Each node As Xml.XmlNode In list
                    Dim name = node.InnerText
                    toolbar.Buttons.Add(name)
                Next node
            End If
        End If
    End Sub

    ' Save the options page
    Protected Overrides Sub SaveSettings(ByVal writer As Xml.XmlTextWriter)
        ' Writes one CommandBar element per bar in key order, including bars that were absent from
        ' the loaded XML.
        For Each toolbar In _toolbars.Values
            WriteCommandBar(writer, toolbar)
        Next
    End Sub

    ' Write a commandbar
    Private Sub WriteCommandBar(ByVal writer As Xml.XmlTextWriter, ByVal toolbar As CommandBarEntry)
        writer.WriteStartElement(NodeCommandBar)
        WriteValue(writer, NodeName, toolbar.Name)
        WriteValue(writer, NodeVisible, toolbar.Visible)
        ' The InvisibleButtons element is written even when the list is empty, matching the
        ' structure LoadInvisibleButtons reads.
        writer.WriteStartElement(NodeInvisibleButtons)
        For Each buttonName In toolbar.Buttons
            WriteValue(writer, NodeInvisibleButton, buttonName)
        Next
        writer.WriteEndElement()
        ' The first call closes InvisibleButtons and this one closes CommandBar, keeping the
        ' writer's nesting balanced.
        writer.WriteEndElement()
    End Sub

    ' Return the list of toolbars
    Friend ReadOnly Property BarEntries() As SortedList(Of AddInSupport.CommandFlags2, CommandBarEntry)
        Get
            ' Returns the same list instance, so changes made through it are what SaveSettings
            ' writes.
            Return _toolbars
        End Get
    End Property

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

' Used to store name and visible status
Friend Class CommandBarEntry
    Private _key As AddInSupport.CommandFlags2
    Private _name As String
    Private _label As String
    Private _category As Definitions.BarScope
    Private _visible As Boolean = True
    Private _invisibleButtons As New List(Of String)

    ''' <summary>
    ''' Private, so entries can only be made with a key, name, caption and scope.
    ''' </summary>
    Private Sub New()
    End Sub
    Friend Sub New(ByVal key As AddInSupport.CommandFlags2, ByVal barName As String, ByVal label As String, ByVal category As Definitions.BarScope)
        _key = key
        _name = barName
        _label = label
        _category = category
    End Sub
    Friend ReadOnly Property Kind() As AddInSupport.CommandFlags2
        Get
            Return _key
        End Get
    End Property
    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    ''' <summary>
    ''' Holds the caption resource name given to AddToolbar, such as TextMainToolbar in this class.
    ''' </summary>
    Friend ReadOnly Property Title() As String
        Get
            Return _label
        End Get
    End Property
    Friend ReadOnly Property Scope() As Definitions.BarScope
        Get
            Return _category
        End Get
    End Property
    Friend Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the mutable list itself, which LoadInvisibleButtons adds to directly.
    ''' </summary>
    Friend ReadOnly Property Buttons() As List(Of String)
        Get
            Return _invisibleButtons
        End Get
    End Property
End Class
