' Resolves an identifier written in source code to a symbol. It builds a list of candidate full
' names and tries them against a per-instance symbol cache, then the loaded library assemblies,
' and finally the project sources or output assemblies. Resolve is the entry point for subclasses:
' it trims generic arguments, loads the referenced assemblies, expands the identifier through the
' imports, aliases, namespaces, types and modules visible at the code element, and hands the
' candidates to FindFirstCandidate. The matching inside one assembly or one project is left to the
' AssemblyTypeLookup and ScopedTypeLookup callbacks passed in. References, imports and modules are
' cached per project unique name or file path for the lifetime of the instance.
Imports EnvDTE
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Base class that resolves identifiers found in source code to symbols.
''' </summary>
Friend MustInherit Class TypeResolver

    Dim hostInstance As AddInHost
    Dim currentProject As ProjectInfo
    ''' <summary>
    ''' Map passed in by the owner and exposed to subclasses through Providers; this class does not
    ''' read it itself.
    ''' </summary>
    Dim resolvers As Dictionary(Of String, SymbolResolver)

    ''' <summary>
    ''' Shared by all Resolve calls. It maps a candidate name, after any My rewriting, to the symbol
    ''' found for it, and entries are never removed.
    ''' </summary>
    Dim resolvedSymbols As Dictionary(Of String, ResolvedSymbol)
    ''' <summary>
    ''' Keyed by file path, even for assemblies loaded by strong name, so GetAssemblyByLocation
    ''' finds them by the path of the reference or of the project output.
    ''' </summary>
    Dim loadedAssemblies As Dictionary(Of String, System.Reflection.Assembly)
    Dim projectImportsCache As Dictionary(Of String, List(Of String))
    Dim fileImportsCache As Dictionary(Of String, List(Of AttributeDeclaration))
    Dim attributeCache As Dictionary(Of String, List(Of AttributeDeclaration))
    Dim moduleCache As Dictionary(Of String, List(Of CodeModelItem))
    Dim referencesCache As Dictionary(Of String, List(Of ReferenceInfo))

    '' last file and code element for which the import entries were computed
    Dim lastFileName As String
    Dim lastElementName As String
    Dim lastEntries As Dictionary(Of String, ImportEntry)

    ''' <summary>
    ''' The subclass supplies both to Resolve. The first searches one loaded assembly; the second
    ''' searches the sources of one project, optionally scoped to a project item, which is Nothing
    ''' when searching referenced projects. A Nothing result means no match and lets the search go
    ''' on.
    ''' </summary>
    Friend Delegate Function AssemblyTypeLookup(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal targetAssembly As System.Reflection.Assembly) As ResolvedSymbol
    Friend Delegate Function ScopedTypeLookup(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper) As ResolvedSymbol

    ''' <summary>
    ''' All caches start empty; assemblies are loaded lazily by the first Resolve call.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal resolverMap As Dictionary(Of String, SymbolResolver))
        hostInstance = host
        currentProject = project
        resolvers = resolverMap

        resolvedSymbols = New Dictionary(Of String, ResolvedSymbol)
        loadedAssemblies = New Dictionary(Of String, System.Reflection.Assembly)
        projectImportsCache = New Dictionary(Of String, List(Of String))
        fileImportsCache = New Dictionary(Of String, List(Of AttributeDeclaration))
        attributeCache = New Dictionary(Of String, List(Of AttributeDeclaration))
        moduleCache = New Dictionary(Of String, List(Of CodeModelItem))
        referencesCache = New Dictionary(Of String, List(Of ReferenceInfo))
    End Sub

    Protected ReadOnly Property Host() As AddInHost
        Get
            Return hostInstance
        End Get
    End Property

    Protected ReadOnly Property Providers() As Dictionary(Of String, SymbolResolver)
        Get
            Return resolvers
        End Get
    End Property

    ''' <summary>
    ''' Removes the escape characters that enclose an identifier.
    ''' </summary>
    Protected Function NormalizeName(ByVal identifier As String, ByVal language As ExecutionFlags) As String
        Dim escapeStart, escapeEnd As String
        Dim result As String

        result = identifier

        LanguageSyntax.GetNameEscapes(language, escapeStart, escapeEnd)
        If escapeStart <> "" AndAlso identifier.StartsWith(escapeStart) Then
            result = StringHelpers.TextBetween(identifier, escapeStart, escapeEnd)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Looks up the candidate names, first in the cache, then in the libraries and
    ''' finally in the project.
    ''' </summary>
    ''' <returns>A symbol or Nothing</returns>
    Private Function FindFirstCandidate(ByVal candidates As List(Of String), ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal role As Definitions.DeclarationRole, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal assemblyLookup As AssemblyTypeLookup, ByVal scopedLookup As ScopedTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        If project IsNot Nothing Then
            Dim name As String
            For Each name In candidates
                ' The cache is checked with the names as given, while the later passes store
                ' results under the name returned by GetRealParentNamespace. A rewritten My name
                ' is therefore found here only in its rewritten form.
                If resolvedSymbols.ContainsKey(name) Then
                    result = resolvedSymbols.Item(name)
                    Exit For
                End If
            Next
            If result Is Nothing Then
                For Each name In candidates

                    ' Reassigning the loop variable changes only the name used for this lookup,
                    ' not the candidate list.
                    If LanguageSyntax.IsBasicModuleType(language) Then
                        name = GetRealParentNamespace(project, name)
                    End If

                    result = FindInLibraries(name, mode, language, project, assemblyLookup)
                    If result IsNot Nothing Then
                        ' The rewritten name may already be stored, and Dictionary.Add would raise
                        ' an exception for a duplicate key.
                        If resolvedSymbols.ContainsKey(name) = False Then
                            resolvedSymbols.Add(name, result)
                        End If
                        Exit For
                    End If
                Next
            End If
            If result Is Nothing Then
                For Each name In candidates

                    If LanguageSyntax.IsBasicModuleType(language) Then
                        name = GetRealParentNamespace(project, name)
                    End If

                    result = FindByRole(name, mode, language, role, project, projectItem, assemblyLookup, scopedLookup)
                    If result IsNot Nothing Then
                        If resolvedSymbols.ContainsKey(name) = False Then
                            resolvedSymbols.Add(name, result)
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Fills loadedAssemblies the first time there is something to load. Because the guard tests
    ''' only for an empty dictionary, a call that loads nothing leaves the whole pass to run again
    ''' on the next call. For the Compiled role, the project's own output and the outputs of
    ''' referenced projects are loaded from file. External references are loaded by strong name when
    ''' one is given; if there is none, or that load fails, they are loaded from their file path.
    ''' </summary>
    Private Sub DoProjectReferences(ByVal project As ProjectInfo, ByVal role As Definitions.DeclarationRole)
        Dim loaded As Boolean
        Dim references As List(Of ReferenceInfo)
        Dim reference As ReferenceInfo
        Dim referencedProject As ProjectInfo
        Dim path, strongName As String

        '' the referenced assemblies are loaded only once
        If loadedAssemblies.Count = 0 Then

            If role = Definitions.DeclarationRole.Compiled Then
                path = project.GetOutputFilePath()
                AddAssemblyFromLocation(path, path, Definitions.AssemblySource.FromFile)
            End If

            references = GetReferences(project)
            If references IsNot Nothing Then
                For Each reference In references

                    If reference.IsExternal Then
                        path = reference.GetPath(Definitions.NameKind.FullPath)
                        loaded = False
                        strongName = reference.StrongName
                        If strongName <> "" Then
                            loaded = AddAssemblyFromLocation(strongName, path, Definitions.AssemblySource.ByName)
                        End If
                        If Not loaded Then
                            AddAssemblyFromLocation(path, path, Definitions.AssemblySource.FromFile)
                        End If
                    ElseIf role = Definitions.DeclarationRole.Compiled Then
                        '' project reference: load the output assembly of the referenced project
                        referencedProject = reference.Project
                        If referencedProject IsNot Nothing Then
                            path = referencedProject.GetOutputFilePath()
                            AddAssemblyFromLocation(path, path, Definitions.AssemblySource.FromFile)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the namespaces and aliases visible at the given code element: imports of the file,
    ''' imports of the project, enclosing namespaces and types, and modules of the project.
    ''' </summary>
    Private Function BuildRefElements(ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal element As CodeModelItem) As Dictionary(Of String, ImportEntry)
        Dim entries As New Dictionary(Of String, ImportEntry)
        Dim namespaces As List(Of CodeModelItem)
        Dim language As ExecutionFlags = projectItem.Language

        namespaces = GetEnclosingNamespaces(projectItem, element)
        ' AddUniqueImport keeps the first entry for a target, so this order decides which
        ' alias survives when a target is imported twice. The order is file imports, project
        ' imports, C# namespace usings, root and enclosing namespaces, enclosing types, then
        ' modules.
        AddFileImports(projectItem, entries)
        AddProjectImports(project, entries)
        AddNamespaceUsings(projectItem, namespaces, language, entries)
        AddCurrentNamespace(project, namespaces, language, entries)
        AddEnclosingTypes(element, entries)
        AddProjectModules(project, entries)

        Return entries
    End Function

    ''' <summary>
    ''' Keeps a single-entry cache: consecutive calls for the same file name and element full name
    ''' return the same dictionary object, and any other pair rebuilds and replaces it. If the
    ''' project, item or element is Nothing, the result is Nothing and no imported candidates are
    ''' added.
    ''' </summary>
    Private Function GetRefElements(ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal element As CodeModelItem) As Dictionary(Of String, ImportEntry)
        Dim entries As Dictionary(Of String, ImportEntry) = Nothing

        If project IsNot Nothing AndAlso projectItem IsNot Nothing AndAlso element IsNot Nothing Then
            Dim elementName As String
            Dim fileName As String = projectItem.FileName
            elementName = element.FullName

            If fileName = lastFileName AndAlso elementName = lastElementName Then
                entries = lastEntries
            Else
                entries = BuildRefElements(project, projectItem, element)
                lastFileName = fileName
                lastElementName = elementName
                lastEntries = entries
            End If
        End If

        Return entries
    End Function

    ''' <summary>
    ''' Each visible entry adds one candidate. When the identifier begins with the entry's alias and
    ''' a dot, the alias is replaced by the target and the result goes to the front of the list;
    ''' otherwise the target is prefixed and the result appended. With a plain import "System", an
    ''' alias "Col" for "A.B" and the identifier "Col.Bar", the final list is "A.B.Bar", "Col.Bar",
    ''' "System.Col.Bar" in either enumeration order.
    ''' </summary>
    Private Sub AddImportedCandidates(ByVal identifier As String, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal element As CodeModelItem, ByVal candidates As List(Of String))
        Dim entries As Dictionary(Of String, ImportEntry) = GetRefElements(project, projectItem, element)
        Dim entry As ImportEntry
        Dim aliasName, target, rest As String

        If entries IsNot Nothing Then
            For Each entry In entries.Values
                target = entry.Target
                aliasName = entry.[Alias]

                If aliasName <> "" AndAlso identifier.StartsWith(aliasName + ".") Then
                    '' the identifier uses an alias: replace it by its target, with priority
                    rest = StringHelpers.TextAfterFirst(identifier, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                    candidates.Insert(0, target + "." + rest)
                Else
                    candidates.Add(target + "." + identifier)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Candidate order decides which symbol wins. An alias expansion comes first, then a dotted
    ''' identifier as written, then each visible target joined with the identifier, and an undotted
    ''' identifier as written comes last. For "Foo" with plain imports "System" and "N", the list
    ''' holds "System.Foo" and "N.Foo" in the entries' enumeration order, followed by "Foo".
    ''' </summary>
    Protected Function Resolve(ByVal identifier As String, ByVal language As ExecutionFlags, ByVal role As Definitions.DeclarationRole, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, _
    ByVal element As CodeModelItem, ByVal assemblyLookup As AssemblyTypeLookup, ByVal scopedLookup As ScopedTypeLookup) As ResolvedSymbol

        Dim candidates As List(Of String)
        Dim mode As Definitions.LookupMode2 = Definitions.LookupMode2.FullName
        Dim position As Integer
        Dim result As ResolvedSymbol

        '' a generic type: keep only the part before the type arguments
        Dim genericOpen As String = LanguageSyntax.GenericOpen(language)

        If genericOpen <> "" Then
            position = identifier.IndexOf(genericOpen)
            ' A match at position 0 is not treated as generic. For example, if the opening text
            ' were "<", then "List<int>" would become "List" with the SimpleName mode.
            If position > 0 Then
                mode = Definitions.LookupMode2.SimpleName
                identifier = identifier.Substring(0, position)
            End If
        End If

        ' Must run before any lookup, because the library and assembly searches see only
        ' assemblies already held in loadedAssemblies.
        DoProjectReferences(project, role)

        ' Escapes are stripped after the generic cut, so the cache and all candidates use the bare
        ' name.
        identifier = NormalizeName(identifier, language)

        candidates = New List(Of String)

        '' fully qualified names first
        If identifier.IndexOf(".") <> -1 Then
            candidates.Add(identifier)
        End If

        AddImportedCandidates(identifier, project, projectItem, element, candidates)

        If identifier.IndexOf(".") = -1 Then
            candidates.Add(identifier)
        End If

        result = FindFirstCandidate(candidates, mode, language, role, project, projectItem, assemblyLookup, scopedLookup)

        Return result
    End Function

    ''' <summary>
    ''' Walks parent links upward, collecting namespaces nearest first, and stops at the first
    ''' parent that is not a namespace; for an element directly inside N1.N2 the list is N2, then
    ''' N1. Returns Nothing rather than an empty list when an argument is Nothing or the direct
    ''' parent is not a namespace, so an element nested in a class gets no enclosing namespaces.
    ''' </summary>
    Private Function GetEnclosingNamespaces(ByVal projectItem As ProjectItemWrapper, ByVal element As CodeModelItem) As List(Of CodeModelItem)
        Dim namespaces As List(Of CodeModelItem) = Nothing

        If projectItem IsNot Nothing AndAlso element IsNot Nothing Then

            Do While True
                Dim parent As CodeModelItem = element.GetParent()
                If parent Is Nothing Then
                    Exit Do
                End If
                If parent.GetKind() <> AddInSupport.DeclarationKind.Namespace Then
                    Exit Do
                End If

                If namespaces Is Nothing Then
                    namespaces = New List(Of CodeModelItem)
                End If
                namespaces.Add(parent)

                '' move upwards
                element = parent
            Loop
        End If

        Return namespaces
    End Function

    ''' <summary>
    ''' Adds an entry if it is not already contained in the dictionary
    ''' </summary>
    Private Sub AddUniqueImport(ByVal entries As Dictionary(Of String, ImportEntry), ByVal target As String, ByVal aliasName As String)
        If entries.ContainsKey(target) = True Then Exit Sub

        Dim entry As ImportEntry = New ImportEntry(target, aliasName)
        entries.Add(target, entry)

    End Sub

    Private Sub AddImports(ByVal declarations As List(Of AttributeDeclaration), ByVal entries As Dictionary(Of String, ImportEntry))
        Dim declaration As AttributeDeclaration

        If declarations Is Nothing Then Exit Sub

        For Each declaration In declarations
            AddUniqueImport(entries, declaration.Target, declaration.[Alias])
        Next
    End Sub

    ''' <summary>
    ''' File imports come from GetImports, which caches them per full file path.
    ''' </summary>
    Private Sub AddFileImports(ByVal projectItem As ProjectItemWrapper, ByVal entries As Dictionary(Of String, ImportEntry))
        If projectItem IsNot Nothing Then
            Dim declarations As List(Of AttributeDeclaration) = GetImports(projectItem)
            If declarations IsNot Nothing Then
                AddImports(declarations, entries)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For a Basic file, the project's root namespace is added first. Then only the nearest
    ''' namespace is read, because its full name covers the outer ones: "A.B.C" adds "A.B.C", "A.B"
    ''' and "A". The loop ends when TextBeforeLast finds no dot and returns an empty string.
    ''' </summary>
    Private Sub AddCurrentNamespace(ByVal project As ProjectInfo, ByVal namespaces As List(Of CodeModelItem), ByVal language As ExecutionFlags, ByVal entries As Dictionary(Of String, ImportEntry))
        Dim firstNamespace As CodeModelItem

        If project IsNot Nothing AndAlso LanguageSyntax.IsBasicFileType(language) Then
            Dim rootNamespace As String = project.ProjectIdentifier

            If rootNamespace <> "" Then
                AddUniqueImport(entries, rootNamespace, "")
            End If
        End If

        '' the enclosing namespace and each of its parent namespaces
        If namespaces IsNot Nothing AndAlso namespaces.Count > 0 Then

            firstNamespace = namespaces(0)

            Dim namespaceName As String = firstNamespace.FullName
            Do While True

                If namespaceName = "" Then
                    Exit Do
                End If

                AddUniqueImport(entries, namespaceName, "")

                namespaceName = StringHelpers.TextBeforeLast(namespaceName, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
            Loop

        End If
    End Sub

    Private Sub AddProjectModules(ByVal project As ProjectInfo, ByVal entries As Dictionary(Of String, ImportEntry))
        Dim modules As List(Of CodeModelItem)
        Dim moduleItem As CodeModelItem

        ' Module full names become import targets, so module members can be named without the
        ' module. This applies only when Language is ExecutionFlags.Option2.
        If project IsNot Nothing AndAlso project.Language = ExecutionFlags.Option2 Then
            modules = GetProjectModules(project)
            If modules IsNot Nothing Then
                For Each moduleItem In modules
                    AddUniqueImport(entries, moduleItem.FullName, "")
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts with the element itself, so a class or module element adds its own full name, then
    ''' climbs while each parent is a class or module. Any other kind, including a namespace or a
    ''' structure, ends the walk, so a class inside a structure adds itself but not the structure.
    ''' </summary>
    Private Sub AddEnclosingTypes(ByVal element As CodeModelItem, ByVal entries As Dictionary(Of String, ImportEntry))
        Dim current As CodeModelItem = element

        Do While True

            If current Is Nothing Then Exit Do

            Select Case current.GetKind()
                Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Module
                    AddUniqueImport(entries, current.FullName, "")
                    current = current.GetParent()
                Case AddInSupport.DeclarationKind.Structure, AddInSupport.DeclarationKind.Interface, AddInSupport.DeclarationKind.Enum, AddInSupport.DeclarationKind.Delegate
                    Exit Do
                Case Else
                    Exit Do
            End Select

        Loop

    End Sub

    ''' <summary>
    ''' Applies only to C#. The usings declared inside each enclosing namespace are added nearest
    ''' namespace first, so for the same target an inner namespace's alias takes precedence over an
    ''' outer one's.
    ''' </summary>
    Private Sub AddNamespaceUsings(ByVal projectItem As ProjectItemWrapper, ByVal namespaces As List(Of CodeModelItem), ByVal language As ExecutionFlags, ByVal entries As Dictionary(Of String, ImportEntry))
        Dim declarations As List(Of AttributeDeclaration)
        Dim namespaceItem As CodeModelItem

        If namespaces IsNot Nothing AndAlso projectItem IsNot Nothing AndAlso LanguageSyntax.IsCSharpLanguage(language) Then
            For Each namespaceItem In namespaces
                declarations = namespaceItem.GetImportedItems()
                If declarations IsNot Nothing Then
                    AddImports(declarations, entries)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Project-level imports never carry an alias.
    ''' </summary>
    Private Sub AddProjectImports(ByVal project As ProjectInfo, ByVal entries As Dictionary(Of String, ImportEntry))
        Dim namespaceNames As List(Of String)
        Dim namespaceName As String

        If project IsNot Nothing Then
            namespaceNames = GetProjectImports(project)
            If namespaceNames IsNot Nothing Then
                For Each namespaceName In namespaceNames
                    AddUniqueImport(entries, namespaceName, "")
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches only project references, in list order, and returns the first hit. It can find only
    ''' outputs that DoProjectReferences has loaded, which it does for the Compiled role, the only
    ''' role that leads here.
    ''' </summary>
    Private Function FindInReferencedProjectAssemblies(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal lookup As AssemblyTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        If project IsNot Nothing Then
            Dim references As List(Of ReferenceInfo) = GetReferences(project)
            If references IsNot Nothing Then
                For Each reference As ReferenceInfo In references
                    If Not reference.IsExternal Then
                        Dim referencedProject As ProjectInfo = reference.Project
                        If referencedProject IsNot Nothing Then
                            result = FindInProjectAssembly(name, mode, language, referencedProject, lookup)
                            If result IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same walk over project references, but each referenced project's sources are searched with
    ''' Nothing as the project item.
    ''' </summary>
    Private Function FindInReferencedProjectSources(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal lookup As ScopedTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        If project IsNot Nothing Then
            Dim references As List(Of ReferenceInfo) = GetReferences(project)
            If references IsNot Nothing Then
                For Each reference As ReferenceInfo In references
                    If Not reference.IsExternal Then
                        Dim referencedProject As ProjectInfo = reference.Project
                        If referencedProject IsNot Nothing Then
                            result = FindInProjectSource(name, mode, language, referencedProject, Nothing, lookup)
                            If result IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Replaces the My namespace (optionally preceded by the root namespace) by the
    ''' full name of the corresponding Visual Basic type.
    ''' </summary>
    Private Function GetRealParentNamespace(ByVal project As ProjectInfo, ByVal name As String) As String
        Dim head, tail As String
        Dim result As String = ""

        If name IsNot Nothing Then

            If project IsNot Nothing Then
                Dim rootNamespace As String = project.ProjectIdentifier
                If rootNamespace <> "" AndAlso name.StartsWith(rootNamespace + ".My.") Then
                    name = name.Substring(rootNamespace.Length + ".".Length)
                End If
            End If

            If Not name.StartsWith("My.") Then
                result = name
            Else
                Dim rest As String = name.Substring("My.".Length)
                head = StringHelpers.TextBeforeFirst(rest, ".", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
                tail = StringHelpers.TextAfterFirst(rest, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)

                Select Case head
                    Case "Application" : result = GetType(VB.ApplicationServices.ApplicationBase).FullName
                    Case "Computer" : result = GetType(VB.Devices.Computer).FullName
                    Case "User" : result = GetType(VB.ApplicationServices.User).FullName
                End Select

                If result = "" Then
                    result = name
                ElseIf tail <> "" Then
                    ' The tail is empty when nothing follows the head, so "My.User" maps to the
                    ' User type name alone.
                    result = result + "." + tail
                End If
            End If

        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the project's output assembly by its path in loadedAssemblies and never loads it, so a
    ''' project whose output was not loaded yields Nothing.
    ''' </summary>
    Private Function FindInProjectAssembly(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal lookup As AssemblyTypeLookup) As ResolvedSymbol
        Dim projectAssembly As System.Reflection.Assembly
        Dim result As ResolvedSymbol = Nothing

        If project IsNot Nothing Then
            Dim path As String = project.GetOutputFilePath()

            projectAssembly = GetAssemblyByLocation(path)
            If projectAssembly IsNot Nothing Then
                result = FindInAssembly(name, mode, language, projectAssembly, lookup)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Roles other than Source and Compiled return Nothing. The current project is always tried
    ''' before its project references.
    ''' </summary>
    Private Function FindByRole(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal role As Definitions.DeclarationRole, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal assemblyLookup As AssemblyTypeLookup, ByVal scopedLookup As ScopedTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        Select Case role
            Case Definitions.DeclarationRole.Source
                '' source code of the current project first, then of the referenced projects
                result = FindInProjectSource(name, mode, language, project, projectItem, scopedLookup)

                If result Is Nothing Then
                    result = FindInReferencedProjectSources(name, mode, language, project, scopedLookup)
                End If

            Case Definitions.DeclarationRole.Compiled
                '' output assembly of the current project first, then of the referenced projects
                result = FindInProjectAssembly(name, mode, language, project, assemblyLookup)
                If result Is Nothing Then
                    result = FindInReferencedProjectAssemblies(name, mode, language, project, assemblyLookup)
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Searches in a fixed order: the core library, then the Visual Basic runtime when the language
    ''' is Option2, then each external reference whose assembly is already in loadedAssemblies under
    ''' its full path. The first match ends the search. An empty name or a Nothing project returns
    ''' Nothing without searching.
    ''' </summary>
    Private Function FindInLibraries(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal lookup As AssemblyTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        If Not (name = "") And Not (project Is Nothing) Then
            Dim references As List(Of ReferenceInfo)

            '' core library
            Dim library As System.Reflection.Assembly = AssemblyScanner.GetCoreLibraryAssembly()
            If library IsNot Nothing Then
                result = FindInAssembly(name, mode, language, library, lookup)
            End If

            '' Visual Basic runtime library
            If result Is Nothing AndAlso language = ExecutionFlags.Option2 Then
                library = AssemblyScanner.GetVisualBasicAssembly()
                If library IsNot Nothing Then
                    result = FindInAssembly(name, mode, language, library, lookup)
                End If
            End If

            If result Is Nothing Then
                '' assemblies referenced by the project
                references = GetReferences(project)
                If references IsNot Nothing Then
                    For Each reference As ReferenceInfo In references

                        If reference.IsExternal Then
                            Dim path As String = reference.GetPath(Definitions.NameKind.FullPath)
                            library = GetAssemblyByLocation(path)
                            If library IsNot Nothing Then
                                result = FindInAssembly(name, mode, language, library, lookup)
                                If result IsNot Nothing Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' When the project has a root namespace, names that do not start with it are rejected before
    ''' the lookup is called. With root "App", "App.Forms.Main" is passed on, but "System.Text"
    ''' returns Nothing at once.
    ''' </summary>
    Private Function FindInProjectSource(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal project As ProjectInfo, ByVal projectItem As ProjectItemWrapper, ByVal lookup As ScopedTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = Nothing

        If project IsNot Nothing Then

            Dim rootNamespace As String = project.ProjectIdentifier
            If rootNamespace <> "" AndAlso name.StartsWith(rootNamespace) = False Then
                Return result
            End If
            result = lookup.Invoke(name, mode, language, project, projectItem)
        End If

        Return result
    End Function

    Private Function FindInAssembly(ByVal name As String, ByVal mode As Definitions.LookupMode2, ByVal language As ExecutionFlags, ByVal targetAssembly As System.Reflection.Assembly, ByVal lookup As AssemblyTypeLookup) As ResolvedSymbol
        Dim result As ResolvedSymbol = lookup.Invoke(name, mode, language, targetAssembly)
        Return result
    End Function

#Region "Projects and code elements caches"

    ''' <summary>
    ''' Recurses into namespaces and collects modules found directly in them. It does not look
    ''' inside classes or other types, so only modules at namespace or file level are gathered.
    ''' </summary>
    Private Sub CollectModules(ByVal elements As List(Of CodeModelItem), ByVal modules As List(Of CodeModelItem))
        Dim kind As AddInSupport.DeclarationKind
        Dim element As CodeModelItem

        If elements IsNot Nothing Then
            For Each element In elements
                kind = element.GetKind()
                Select Case kind
                    Case AddInSupport.DeclarationKind.Namespace
                        CollectModules(element.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.All), modules)
                    Case AddInSupport.DeclarationKind.Module
                        modules.Add(element)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cached per project unique name, including a Nothing result, so each project's reference list
    ''' is read once. A project with an empty unique name is neither cached nor queried and yields
    ''' Nothing.
    ''' </summary>
    Protected Function GetReferences(ByVal project As ProjectInfo) As List(Of ReferenceInfo)
        Dim references As List(Of ReferenceInfo) = Nothing

        If project IsNot Nothing Then
            Dim key As String = project.UniqueName

            If key <> "" Then
                If referencesCache.ContainsKey(key) Then
                    references = referencesCache.Item(key)
                Else
                    references = project.References
                    referencesCache.Add(key, references)
                End If
            End If
        End If

        Return references
    End Function

    ''' <summary>
    ''' Builds and caches the module list per unique name on first request; a project without
    ''' modules caches an empty list rather than Nothing.
    ''' </summary>
    Protected Function GetProjectModules(ByVal project As ProjectInfo) As List(Of CodeModelItem)
        Dim elements As List(Of CodeModelItem)
        Dim modules As List(Of CodeModelItem) = Nothing

        If project IsNot Nothing Then
            Dim key As String = project.UniqueName

            If key <> "" Then
                If moduleCache.ContainsKey(key) Then
                    modules = moduleCache.Item(key)
                Else
                    modules = New List(Of CodeModelItem)
                    elements = project.ProjectCodeElements
                    CollectModules(elements, modules)
                    moduleCache.Add(key, modules)
                End If
            End If
        End If

        Return modules
    End Function

    ''' <summary>
    ''' Cached per full file path, but only when the item returns a list, so an item that returns
    ''' Nothing is asked again on every call.
    ''' </summary>
    Private Function GetImports(ByVal projectItem As ProjectItemWrapper) As List(Of AttributeDeclaration)
        Dim declarations As List(Of AttributeDeclaration) = Nothing

        If projectItem IsNot Nothing Then
            Dim key As String = projectItem.GetPath(Definitions.NameKind.FullPath)

            If key <> "" Then
                If fileImportsCache.ContainsKey(key) Then
                    declarations = fileImportsCache.Item(key)
                Else
                    declarations = projectItem.ImportDeclarations

                    If declarations IsNot Nothing Then
                        fileImportsCache.Add(key, declarations)
                    End If
                End If
            End If
        End If

        Return declarations
    End Function

    ''' <summary>
    ''' Only reads the in-memory map; assemblies are added solely by AddAssemblyFromLocation.
    ''' </summary>
    Private Function GetAssemblyByLocation(ByVal location As String) As System.Reflection.Assembly
        Dim result As System.Reflection.Assembly = Nothing

        If loadedAssemblies.ContainsKey(location) Then
            result = loadedAssemblies.Item(location)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Loads by strong name or from a file, stores the assembly under path in both cases, and
    ''' returns True only when something was stored. A file that does not exist is skipped without a
    ''' load attempt, and an empty source returns False. DoProjectReferences uses False to fall back
    ''' from a strong name to the file path.
    ''' </summary>
    Private Function AddAssemblyFromLocation(ByVal source As String, ByVal path As String, ByVal sourceKind As Definitions.AssemblySource) As Boolean
        Dim added As Boolean = False
        Dim loadedAssembly As System.Reflection.Assembly = Nothing

        If source <> "" Then
            Select Case sourceKind
                Case Definitions.AssemblySource.ByName
                    loadedAssembly = AssemblyScanner.LoadAssemblyByName(source)
                Case Definitions.AssemblySource.FromFile
                    If FileHelper.FileExists(hostInstance, path, Definitions.FileOptions.Default) Then
                        loadedAssembly = AssemblyScanner.LoadAssemblyFromFile(path, Definitions.AssemblyPathKind.File)
                    End If
            End Select

            If loadedAssembly IsNot Nothing Then
                loadedAssemblies.Add(path, loadedAssembly)
                added = True
            End If
        End If

        Return added
    End Function

    ''' <summary>
    ''' Same caching rule as GetImports, keyed by project unique name.
    ''' </summary>
    Private Function GetProjectImports(ByVal project As ProjectInfo) As List(Of String)
        Dim namespaceNames As List(Of String) = Nothing

        If project IsNot Nothing Then
            Dim key As String = project.UniqueName

            If key <> "" Then
                If projectImportsCache.ContainsKey(key) Then
                    namespaceNames = projectImportsCache.Item(key)
                Else
                    namespaceNames = project.Imports
                    If namespaceNames IsNot Nothing Then
                        projectImportsCache.Add(key, namespaceNames)
                    End If
                End If
            End If
        End If

        Return namespaceNames
    End Function

#End Region

#Region "Accessory classes"

    ''' <summary>
    ''' An empty alias means a plain import. AddImportedCandidates matches only non-empty aliases.
    ''' </summary>
    Private Class ImportEntry
        Dim targetName As String
        Dim aliasName As String

        Friend Sub New(ByVal target As String, ByVal aliasText As String)
            targetName = target
            aliasName = aliasText
        End Sub

        Friend ReadOnly Property Target() As String
            Get
                Return targetName
            End Get
        End Property

        Friend ReadOnly Property [Alias]() As String
            Get
                Return aliasName
            End Get
        End Property
    End Class

#End Region

End Class
