Imports System.Xml

''' <summary>
''' Spell checker: the dictionary language and which texts are checked.
''' </summary>
Friend Class SpellCheckContext
    Inherits SymbolNodeBase

    ''' <summary>
    ''' These initial values apply until settings are loaded. The language starts as the LCID of the
    ''' current UI culture, for example 1033 for en-US.
    ''' </summary>
    Private _languageId As Integer = Globalization.CultureInfo.CurrentUICulture.LCID
    Private _lookInCode As Boolean = True
    Private _lookInMessageBox As Boolean = True
    Private _lookInDescriptions As Boolean = True

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "SpellCheckerAdminOptions")
    End Sub

    Friend Property LanguageId() As Integer
        Get
            ' Each getter and setter calls EnsureLoaded first, so stored settings are read before
            ' a value is returned or replaced.
            EnsureLoaded()
            Return _languageId
        End Get
        Set(ByVal value As Integer)
            EnsureLoaded()
            _languageId = value
        End Set
    End Property

    Friend Property LookInCode() As Boolean
        Get
            EnsureLoaded()
            Return _lookInCode
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _lookInCode = value
        End Set
    End Property

    Friend Property LookInMessageBox() As Boolean
        Get
            EnsureLoaded()
            Return _lookInMessageBox
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _lookInMessageBox = value
        End Set
    End Property

    Friend Property LookInDescriptions() As Boolean
        Get
            EnsureLoaded()
            Return _lookInDescriptions
        End Get
        Set(ByVal value As Boolean)
            EnsureLoaded()
            _lookInDescriptions = value
        End Set
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        ' A new page instance is returned on each call.
        Return New SpellCheckerOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Each fallback matches the field initializer, so a missing entry behaves like a fresh
        ' instance; the type of the default picks the ReadValue overload.
        _languageId = ReadValue(node, "LanguageId", Globalization.CultureInfo.CurrentUICulture.LCID)
        _lookInCode = ReadValue(node, "LookInCode", True)
        _lookInMessageBox = ReadValue(node, "LookInMessageBox", True)
        _lookInDescriptions = ReadValue(node, "LookInDescriptions", True)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        ' The key names match those read in LoadSettings, so saved values load back into the same
        ' fields.
        WriteValue(writer, "LanguageId", _languageId)
        WriteValue(writer, "LookInCode", _lookInCode)
        WriteValue(writer, "LookInMessageBox", _lookInMessageBox)
        WriteValue(writer, "LookInDescriptions", _lookInDescriptions)
    End Sub

End Class
