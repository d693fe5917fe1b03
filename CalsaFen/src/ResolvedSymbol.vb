''' <summary>
''' Holds a symbol resolved either to a reflected Type or to a CodeModelItem, with each constructor
''' setting just one, and reports its name and kind from whichever is present. The Type is
''' preferred: FullName is its normalized full type name and Kind comes from
''' ReflectionHelper.GetTypeKind. Otherwise the code item supplies its full-name display text and
''' category. With neither set, FullName is empty and Kind is None, and ToString returns FullName.
''' </summary>
Friend Class ResolvedSymbol

  Private _type As Type
  Private _codeItem As CodeModelItem

  Friend Sub New(ByVal symbolType As Type)
    _type = symbolType
  End Sub

  Friend Sub New(ByVal codeItem As CodeModelItem)
    _codeItem = codeItem
  End Sub

  Friend ReadOnly Property SymbolType() As Type
    Get
      Return _type
    End Get
  End Property

  Friend ReadOnly Property CodeItem() As CodeModelItem
    Get
      Return _codeItem
    End Get
  End Property

  Friend ReadOnly Property FullName() As String
    Get
      Dim result As String = ""
      If _type IsNot Nothing Then
        result = _type.FullName
        result = ReflectionHelper.NormalizeNestedTypeName(result)
      ElseIf _codeItem IsNot Nothing Then
        result = _codeItem.GetDisplayText(Definitions.TypeFormat.FullName)
      End If
      Return result
    End Get
  End Property

  Friend ReadOnly Property Kind() As Definitions.NameSource
    Get
      Dim result As Definitions.NameSource = Definitions.NameSource.None
      If _type IsNot Nothing Then
        result = ReflectionHelper.GetTypeKind(_type)
      ElseIf _codeItem IsNot Nothing Then
        result = _codeItem.GetTypeCategory()
      End If
      Return result
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return Me.FullName
  End Function

End Class
