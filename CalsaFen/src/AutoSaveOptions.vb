Imports System.Xml

''' <summary>
''' Minutes between automatic saves of the open documents; 0 turns autosaving off.
''' </summary>
Friend Class AutoSaveOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Starts at 0 and keeps that value until LoadSettings assigns one read from the options XML.
    ''' </summary>
    Private _minutes As Integer = 0

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "AutoSaveOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Personal)
    End Sub

    Friend Property Minutes() As Integer
        Get
            ' Both accessors call EnsureLoaded before touching the field, so reads and writes come
            ' after any loading it performs.
            EnsureLoaded()
            Return _minutes
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _minutes = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies no control, so this page offers no editing UI of its own.
    ''' </summary>
    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the same "Minutes" key that SaveSettings writes, so the value round-trips through the
    ''' options XML.
    ''' </summary>
    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        _minutes = ReadValue(node, "Minutes", 0)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "Minutes", _minutes)
    End Sub

    ''' <summary>
    ''' Always False for this page.
    ''' </summary>
    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
