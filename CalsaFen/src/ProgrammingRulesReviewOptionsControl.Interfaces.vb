''' <summary>
''' The IEntryListProvider property of the programming rules page, over its Entries function.
''' </summary>
Partial Friend Class ProgrammingRulesReviewOptionsControl

    Private ReadOnly Property EntryList() As List(Of LoadedAssembly) Implements IEntryListProvider.Entries
        Get
            Return Entries()
        End Get
    End Property

End Class
