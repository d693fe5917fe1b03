Imports System.Xml

''' <summary>
''' Smart design mode: the distances kept between controls and borders when controls are placed, and whether the tab order follows.
''' </summary>
Friend Class LayoutMetrics
    Inherits OptionsPageBase

    ''' <summary>
    ''' The initial values match the defaults LoadSettings passes to ReadValue, so a missing setting
    ''' reads back as the same value; change both places together.
    ''' </summary>
    Private _isAnchoringEnabled As Boolean = True
    Private _separationFromFormBorder As Integer = 12
    Private _separationFromContainerBorder As Integer = 8
    Private _separationFromSiblingControl As Integer = 6
    Private _separationFromGroupBoxTopBorder As Integer = 20
    Private _separationFromGroupBoxLeftBorder As Integer = 12
    Private _autoAdjustTabIndex As Boolean = True

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        ' Registers this page in the Forms options category, with fixed arguments for its resource
        ' text and number.
        MyBase.New(host, "IntelligentDesignModeOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Forms)
    End Sub

    Friend Property IsAnchoringEnabled() As Boolean
        Get
            ' Both getter and setter call EnsureLoaded first, so the stored settings are read
            ' before a value is returned or replaced, not after.
            EnsureLoaded()
            Return _isAnchoringEnabled
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            ' The setter changes only the field; the value is written out only when SaveSettings
            ' runs.
            _isAnchoringEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' None of the distance setters checks its value, so zero or negative numbers are stored as
    ''' given.
    ''' </summary>
    Friend Property SeparationFromFormBorder() As Integer
        Get
            EnsureLoaded()
            Return _separationFromFormBorder
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _separationFromFormBorder = value
        End Set
    End Property

    Friend Property SeparationFromContainerBorder() As Integer
        Get
            EnsureLoaded()
            Return _separationFromContainerBorder
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _separationFromContainerBorder = value
        End Set
    End Property

    ''' <summary>
    ''' SeparationFromSiblingControl defaults to 6, smaller than the 8 kept from a container border
    ''' and the 12 from a form border.
    ''' </summary>
    Friend Property SeparationFromSiblingControl() As Integer
        Get
            EnsureLoaded()
            Return _separationFromSiblingControl
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _separationFromSiblingControl = value
        End Set
    End Property

    ''' <summary>
    ''' Group boxes use their own top and left distances: 20 at the top and 12 at the left by
    ''' default.
    ''' </summary>
    Friend Property SeparationFromGroupBoxTopBorder() As Integer
        Get
            EnsureLoaded()
            Return _separationFromGroupBoxTopBorder
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _separationFromGroupBoxTopBorder = value
        End Set
    End Property

    Friend Property SeparationFromGroupBoxLeftBorder() As Integer
        Get
            EnsureLoaded()
            Return _separationFromGroupBoxLeftBorder
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _separationFromGroupBoxLeftBorder = value
        End Set
    End Property

    Friend Property AutoAdjustTabIndex() As Boolean
        Get
            EnsureLoaded()
            Return _autoAdjustTabIndex
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _autoAdjustTabIndex = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' Returns Nothing, so this page supplies no options control of its own.
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Each value falls back to its field's default when the node lacks it; a missing
        ' SeparationFromSiblingControl reads as 6.
        _isAnchoringEnabled = ReadValue(node, "IsAnchoringEnabled", True)
        _separationFromFormBorder = ReadValue(node, "SeparationFromFormBorder", 12)
        _separationFromContainerBorder = ReadValue(node, "SeparationFromContainerBorder", 8)
        _separationFromSiblingControl = ReadValue(node, "SeparationFromSiblingControl", 6)
        _separationFromGroupBoxTopBorder = ReadValue(node, "SeparationFromGroupBoxTopBorder", 20)
        _separationFromGroupBoxLeftBorder = ReadValue(node, "SeparationFromGroupBoxLeftBorder", 12)
        _autoAdjustTabIndex = ReadValue(node, "AutoAdjustTabIndex", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Writes the same seven names LoadSettings reads, so saved values load back into the same
        ' fields; renaming one breaks that round trip.
        WriteValue(writer, "IsAnchoringEnabled", _isAnchoringEnabled)
        WriteValue(writer, "SeparationFromFormBorder", _separationFromFormBorder)
        WriteValue(writer, "SeparationFromContainerBorder", _separationFromContainerBorder)
        WriteValue(writer, "SeparationFromSiblingControl", _separationFromSiblingControl)
        WriteValue(writer, "SeparationFromGroupBoxTopBorder", _separationFromGroupBoxTopBorder)
        WriteValue(writer, "SeparationFromGroupBoxLeftBorder", _separationFromGroupBoxLeftBorder)
        WriteValue(writer, "AutoAdjustTabIndex", _autoAdjustTabIndex)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Returns False in every case.
            Return False
        End Get
    End Property

End Class
