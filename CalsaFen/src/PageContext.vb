Imports System.Xml

''' <summary>
''' Nomenclature rules review: the nomenclature rules and the acronyms allowed in names.
''' </summary>
Friend Class PageContext
    Inherits SymbolNodeBase

    ''' <summary>
    ''' Comma-separated acronym text; LoadSettings fills it straight from the "AllowedAcronyms"
    ''' value and IdentifiersInScope splits it into entries.
    ''' </summary>
    Private _allowedAcronyms As String = ""
    Private _rules As New List(Of NomenclatureRule)

    Friend Sub New(ByVal item As ReviewItem)
        MyBase.New(item, "NomenclatureRulesReviewAdminOptions")
    End Sub

    Friend Property AllowedAcronyms() As String
        Get
            EnsureLoaded()
            Return _allowedAcronyms
        End Get
        Set(ByVal value As String)
            EnsureLoaded()
            _allowedAcronyms = value
        End Set
    End Property

    ''' <summary>
    ''' The live list is returned, so callers add or remove rules in place, and SaveSettings writes
    ''' that same list.
    ''' </summary>
    Friend ReadOnly Property Rules() As List(Of NomenclatureRule)
        Get
            EnsureLoaded()
            Return _rules
        End Get
    End Property

    ''' <summary>
    ''' The allowed acronyms as a list: the comma-separated entries, trimmed, without empty ones.
    ''' </summary>
    Friend ReadOnly Property IdentifiersInScope() As List(Of String)
        Get
            ' A new list is built on every read, so changing it leaves AllowedAcronyms as it was.
            Dim result As New List(Of String)
            ' Example: " a, ,b " splits into " a", " " and "b ", which gives "a" and "b"; the
            ' blank middle entry is dropped.
            For Each entry As String In AllowedAcronyms.Split(","c)
                If entry.Trim() <> "" Then
                    result.Add(entry.Trim())
                End If
            Next
            Return result
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New NomenclatureRulesOptionsPage()
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        ' Sets the fields directly rather than through the properties, whose accessors call
        ' EnsureLoaded. SaveSettings uses the same keys, so a saved node reads back into the same
        ' fields.
        _allowedAcronyms = ReadValue(node, "AllowedAcronyms", "")
        FilterHelper.LoadChildItems(Host, ExecutionFlags.Option1, node, _rules, "NomenclatureRules", AddressOf NomenclatureRule.Create)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        WriteValue(writer, "AllowedAcronyms", _allowedAcronyms)
        FilterHelper.WriteItems(writer, _rules, "NomenclatureRules")
    End Sub

End Class
