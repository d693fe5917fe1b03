''' <summary>
''' Resolves a type name first against primitive types, then through the base class with assembly
''' and source-file lookups.
''' </summary>
Friend Class ProjectTypeResolver
    Inherits TypeResolver

    ' ***********************************************************
    '  Constructor.
    ' -----------------------------------------------------------
    Friend Sub New(ByVal Addin As AddInHost, ByVal Project As ProjectInfo, ByVal References As Dictionary(Of String, SymbolResolver))
        MyBase.New(Addin, Project, References)
    End Sub

    ' ***********************************************************
    '  Find the type for an element.
    ' -----------------------------------------------------------
    Friend Function ResolveType(ByVal TypeName As String, ByVal Role As Definitions.DeclarationRole, ByVal File As ProjectItemWrapper, ByVal CodeElement As CodeModelItem, ByVal Point As EnvDTE.EditPoint, Optional ByVal Policy As Definitions.ErrorPolicy = Definitions.ErrorPolicy.Silent) As ResolvedSymbol
        Dim language As ExecutionFlags
        Dim project As ProjectInfo
        Dim result As ResolvedSymbol
        ' An empty name or a missing file skips resolution, so the result stays Nothing.
        If TypeName <> "" AndAlso Not File Is Nothing Then
            ' Get the language of the file
            language = File.Language
            ' Expand alias
            TypeName = MyBase.NormalizeName(TypeName, language)
            ' Get the project
            project = File.Project
            If Not project Is Nothing Then
                ' Try to resolve the type by its name
                result = GetTypeByName(TypeName, language)
                ' If not found, try with assemblies and source files
                If result Is Nothing Then
                    ' FindInNamespace is passed twice by name: the first delegate binds the
                    ' assembly overload and the second binds the project and file overload, each
                    ' chosen by the delegate's signature.
                    result = MyBase.Resolve(TypeName, language, Role, project, File, CodeElement, New TypeResolver.AssemblyTypeLookup(AddressOf FindInNamespace), New TypeResolver.ScopedTypeLookup(AddressOf FindInNamespace))
                End If
            End If
        End If
        If result Is Nothing AndAlso MyBase.Host.RunMode = Definitions.CommandDefinition.Yes AndAlso Policy = Definitions.ErrorPolicy.Silent Then
            ' Not found: build the error message
            Dim lineText As String
            lineText = EditHelper.GetLines(Point, 1)
            Dim message As String
            message = "Type '" & TypeName & "' could not be resolved." & vbCrLf
            If Not File Is Nothing Then
                message = message & "File: " & File.FileName & vbCrLf
            End If
            If Not project Is Nothing Then
                message = message & "Project: " & project.ProjectName & vbCrLf
            End If
            message = message & "Line: " & lineText.Trim()
            MyBase.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ResolveType = result
    End Function

    ' ***********************************************************
    '  Resolve a type by its name
    '  TypeName is a type name (Collection or System.Collection)
    '  Language is the current language
    ' -----------------------------------------------------------
    Protected Function GetTypeByName(ByVal TypeName As String, ByVal Language As ExecutionFlags) As ResolvedSymbol
        Dim fullName As String
        Dim foundType As System.Type
        fullName = ReflectionHelper.FindPrimitiveTypeFullName(TypeName, Language)
        If fullName <> "" Then
            foundType = System.Type.GetType(fullName)
            If Not foundType Is Nothing Then
                GetTypeByName = New ResolvedSymbol(foundType)
            End If
        End If
    End Function

    ' ***********************************************************
    '  Find a type inside a namespace in an assembly
    ' -----------------------------------------------------------
    Private Function FindInNamespace(ByVal TypeName As String, ByVal Mode As Definitions.LookupMode2, ByVal Language As ExecutionFlags, ByVal Assembly As System.Reflection.Assembly) As ResolvedSymbol
        Dim foundType As System.Type
        foundType = ReflectionHelper.FindType(MyBase.Host, Assembly, TypeName, Mode)
        If Not foundType Is Nothing Then
            FindInNamespace = New ResolvedSymbol(foundType)
        End If
    End Function

    ' ***********************************************************
    '  Find a type inside a namespace in source files
    ' -----------------------------------------------------------
    Private Function FindInNamespace(ByVal TypeName As String, ByVal Mode As Definitions.LookupMode2, ByVal Language As ExecutionFlags, ByVal Project As ProjectInfo, ByVal File As ProjectItemWrapper) As ResolvedSymbol
        ' First search in namespaces declared in the same file
        ' Search then namespaces visible from the project
        Dim items As List(Of CodeModelItem)
        Dim found As CodeModelItem
        If Not File Is Nothing Then
            items = File.CodeElements
            If Not items Is Nothing Then
                ' In file
                found = CodeModelItem.FindByNameAndType(items, TypeName, "")
            End If
        End If
        If found Is Nothing AndAlso Not Project Is Nothing Then
            ' In project
            items = Project.ProjectCodeElements
            If Not items Is Nothing Then
                found = CodeModelItem.FindByNameAndType(items, TypeName, "")
            End If
        End If
        If Not found Is Nothing Then
            FindInNamespace = New ResolvedSymbol(found)
        End If
    End Function

End Class
