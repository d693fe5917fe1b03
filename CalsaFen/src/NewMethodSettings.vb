''' <summary>
''' Carries the state that the new-method assistant passes between its command and dialog. This
''' covers the document, the source and target code ranges, the start point, the symbol replacements
''' and the selected text. It also covers the member's role, conversion mode, body style, return,
''' parameter and field kinds, name, placement, prefix, suffix, region and template. Callers read
''' and write the fields directly, and each enum field starts at its Default, None, Method,
''' Automatic or NotSet value.
''' </summary>
Friend Class NewMethodSettings

    Friend _document As DocumentWrapper
    Friend _sourceRange As CodeModelItem
    Friend _startPoint As EnvDTE.TextPoint
    Friend _targetRange As CodeModelItem
    Friend _replacements As Dictionary(Of String, SymbolResolver)
    Friend _selectedText As String
    Friend _scope As AddInSupport.MemberRole = AddInSupport.MemberRole.Method
    Friend _access As AddInSupport.ConversionMode = AddInSupport.ConversionMode.None
    Friend _modifier As Definitions.BodyStyle = Definitions.BodyStyle.Default
    Friend _summary As String
    Friend _returnKind As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NotSet
    Friend _parameterKind As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NotSet
    Friend _fieldKind As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NotSet
    Friend _name As String
    Friend _visibility As Definitions.AccessFlags = Definitions.AccessFlags.Default
    Friend _placement As Definitions.NameSource = Definitions.NameSource.Automatic
    Friend _prefix As String
    Friend _suffix As String
    Friend _region As Definitions.ArrayKind
    Friend _template As String

End Class
