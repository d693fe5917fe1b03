Imports System.Xml

''' <summary>
''' Line splitting: the longest line, in characters, that Split Lines leaves alone.
''' </summary>
Friend Class LineSplitOptions
    Inherits ContextualOperation

    ''' <summary>
    ''' The default of 80 must stay equal to the fallback LoadSettings passes to ReadValue.
    ''' </summary>
    Private _maxCharactersPerLine As Integer = 80

    Friend Sub New(ByVal operation As CodeOperationBase, ByVal resources As Definitions.ResourceProvider)
        ' The base class gets the wrapped operation, the settings name and the Split Lines command
        ' text.
        MyBase.New(operation, "LineSplitAdminOptions", resources, "", "TextCommandSplitLines", 51, AddInSupport.OptionsCategory.Administration)
    End Sub

    Friend Property MaxCharactersPerLine() As Integer
        Get
            ' The getter and setter both load stored settings before touching the field; a set
            ' value is not range-checked.
            EnsureLoaded()
            Return _maxCharactersPerLine
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _maxCharactersPerLine = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' Returns a new instance of the admin options page control on each call.
        Return New LineSplitAdminOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _maxCharactersPerLine = ReadValue(node, "MaxCharactersPerLine", 80)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Uses the same name LoadSettings reads.
        WriteValue(writer, "MaxCharactersPerLine", _maxCharactersPerLine)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Returns False in every case.
            Return False
        End Get
    End Property

End Class
