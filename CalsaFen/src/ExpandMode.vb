Imports System.Xml

''' <summary>
''' Whether Option Strict On is set for Visual Basic projects.
''' </summary>
Friend Class ExpandMode
    Inherits OptionsPageBase

    ''' <summary>
    ''' Stays False until LoadSettings reads a stored value.
    ''' </summary>
    Private _setOptionStrictOn As Boolean = False

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "SetOptionStrictOnOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.General)
    End Sub

    ''' <summary>
    ''' Both accessors call EnsureLoaded before touching the field, so reads and writes go through
    ''' the page's load step.
    ''' </summary>
    Friend Property SetOptionStrictOn() As Boolean
        Get
            EnsureLoaded()
            Return _setOptionStrictOn
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _setOptionStrictOn = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' No options control is created for this page.
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' A missing SetOptionStrictOn value reads as False.
        _setOptionStrictOn = ReadValue(node, "SetOptionStrictOn", False)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' Written under the same name LoadSettings reads, so the two names must change together or
        ' saved values are lost.
        WriteValue(writer, "SetOptionStrictOn", _setOptionStrictOn)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Reports the page as disabled in every case.
            Return False
        End Get
    End Property

End Class
