Imports System.Xml

''' <summary>
''' Whether the name and text of a new control are asked for when it is dropped on a designer.
''' </summary>
Friend Class NewControlPromptOptions
    Inherits OptionsPageBase

    ''' <summary>
    ''' Starts as True, the same value LoadSettings passes to ReadValue as its default for "Prompt".
    ''' </summary>
    Private _prompt As Boolean = True

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, "PromptNameAndTextForNewControlOptions", resources, "", "TextNone", -1, AddInSupport.OptionsCategory.Personal)
    End Sub

    Friend Property Prompt() As Boolean
        Get
            ' Both accessors call EnsureLoaded before touching the field, so the stored settings
            ' have been read before a value is returned or replaced.
            EnsureLoaded()
            Return _prompt
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _prompt = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' The page supplies no control of its own.
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' True is the fallback passed to ReadValue, the same as the field's initial value.
        _prompt = ReadValue(node, "Prompt", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "Prompt", _prompt)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
