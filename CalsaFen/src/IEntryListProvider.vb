''' <summary>
''' Exposes the loaded assemblies as a generic List of LoadedAssembly.
''' </summary>
Friend Interface IEntryListProvider
    ReadOnly Property Entries As Global.System.Collections.Generic.List(Of LoadedAssembly)
End Interface
