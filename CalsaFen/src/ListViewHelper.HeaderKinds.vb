''' <summary>
''' The list of code element kinds that can get a header, one checkable row per kind.
''' </summary>
Partial Friend Class ListViewHelper

    ''' <summary>
    ''' A row of the list; LanguageElement is the header kind it stands for.
    ''' </summary>
    Friend Class ElementListItem
        Inherits ListViewItem

        Private _languageElement As AddInSupport.HeaderKinds

        Friend Sub New(ByVal text As String, ByVal languageElement As AddInSupport.HeaderKinds)
            MyBase.New(text)
            _languageElement = languageElement
        End Sub

        Friend ReadOnly Property LanguageElement() As AddInSupport.HeaderKinds
            Get
                Return _languageElement
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Fills list with one unchecked row per header kind, named as the header command names it.
    ''' </summary>
    Friend Shared Sub AddHeaderKinds(ByVal host As AddInHost, ByVal list As ListView)
        Dim kinds As AddInSupport.HeaderKinds() = { _
            AddInSupport.HeaderKinds.File, AddInSupport.HeaderKinds.ClassType, AddInSupport.HeaderKinds.StructureType, _
            AddInSupport.HeaderKinds.ModuleType, AddInSupport.HeaderKinds.InterfaceType, AddInSupport.HeaderKinds.EnumType, _
            AddInSupport.HeaderKinds.SubDelegate, AddInSupport.HeaderKinds.FunctionDelegate, AddInSupport.HeaderKinds.EventMember, _
            AddInSupport.HeaderKinds.ExternalDeclaration, AddInSupport.HeaderKinds.Constant, AddInSupport.HeaderKinds.Field, _
            AddInSupport.HeaderKinds.ReadWriteProperty, AddInSupport.HeaderKinds.ReadOnlyProperty, AddInSupport.HeaderKinds.WriteOnlyProperty, _
            AddInSupport.HeaderKinds.ReadWriteIndexer, AddInSupport.HeaderKinds.ReadOnlyIndexer, AddInSupport.HeaderKinds.WriteOnlyIndexer, _
            AddInSupport.HeaderKinds.Subroutine, AddInSupport.HeaderKinds.FunctionProcedure}
        list.Items.Clear()
        For Each kind As AddInSupport.HeaderKinds In kinds
            list.Items.Add(New ElementListItem(InsertCodeElementHeaderCommand.GetKindName(host, kind), kind))
        Next
    End Sub

End Class
