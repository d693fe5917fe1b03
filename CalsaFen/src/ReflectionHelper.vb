' Collects shared helpers that classify reflected types, map type names to language keywords, look
' types up in assemblies and fill a ComboBox with type names for the user to pick.
' FillComboBoxFromProject drives the filling. It walks the project's code model through
' AddTypesToItemsFromFileCodeModels. When references are included, it adds the core library and
' each external reference through AddReferenceTypeItems and AddAssemblyTypeItems, and recurses one
' level into referenced projects. FindType gates each lookup with IsSystemAssemblyFor, reads
' exported types through GetExportedTypesSafe and recurses on the outer name to reach nested
' types. No state is kept between calls; every method besides the private constructor is Shared.
Imports System.Reflection
Imports System.Windows.Forms
Imports EnvDTE

''' <summary>
''' Various methods for working with objects, types, reflection and properties
''' </summary>

Friend Class ReflectionHelper

    ''' <summary>
    ''' Private, so no instance can be created from outside; callers use only the Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the kind of a type
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetTypeKind(ByVal type As Type) As Definitions.NameSource

        Dim typeOfType As Definitions.NameSource = Definitions.NameSource.UnknownType

        ' The order of checks matters: enums and primitives are value types and delegates are
        ' classes, so testing them first keeps them out of the ValueType and ClassType branches.
        ' DateTime, String and Decimal are not primitives to reflection but are reported as
        ' PrimitiveType too. If no branch matches, UnknownType is returned.
        If type.IsEnum Then
            typeOfType = Definitions.NameSource.EnumType
        ElseIf type.IsPrimitive Then
            typeOfType = Definitions.NameSource.PrimitiveType
        ElseIf type Is GetType(DateTime) Then
            typeOfType = Definitions.NameSource.PrimitiveType
        ElseIf type Is GetType(String) Then
            typeOfType = Definitions.NameSource.PrimitiveType
        ElseIf type Is GetType(Decimal) Then
            typeOfType = Definitions.NameSource.PrimitiveType
        ElseIf ReflectionHelper.DerivesFromTypeName(type, GetType(System.Delegate).FullName) Then
            typeOfType = Definitions.NameSource.DelegateType
        ElseIf type.IsClass Then
            typeOfType = Definitions.NameSource.ClassType
        ElseIf type.IsInterface Then
            typeOfType = Definitions.NameSource.InterfaceType
        ElseIf type.IsValueType Then
            typeOfType = Definitions.NameSource.ValueType
        End If

        Return typeOfType

    End Function

    ''' <summary>
    ''' Return a new instance of a type
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function CreateDefaultInstance(ByVal type As Type) As Object

        Dim instance As Object = Nothing
        Try
            ' Needs a value type or a public parameterless constructor; abstract classes,
            ' interfaces and constructors that fail raise exceptions here.
            instance = Activator.CreateInstance(type)
        Catch ex As Exception
            ' Only exceptions flagged by FilterHelper.IsFatalException are rethrown; any other
            ' failure is swallowed and the method returns Nothing.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return instance

    End Function

    ''' <summary>
    ''' Given a type created by the reflection library where a type character is appended to the name,
    ''' Returns the same name without the type character.
    ''' </summary>
    ''' <param name="typeName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function StripTypeSuffix(ByVal typeName As String) As String

        ' Starts as the input, so names without a suffix, empty strings and Nothing (which equals
        ' "" in a Visual Basic string comparison) come back unchanged.
        StripTypeSuffix = typeName
        If typeName <> "" Then
            ' Check for type chars
            Dim lastChar As String = typeName.Substring(typeName.Length - 1, 1)
            ' Only one trailing character is removed: "Count%" becomes "Count" and "Name$" becomes
            ' "Name", while "Total" stays as it is.
            Select Case lastChar
                Case "&", "%", "$", "@", "#", "!"
                    StripTypeSuffix = typeName.Substring(0, typeName.Length - 1)
            End Select
        End If

    End Function

    ''' <summary>
    ''' Returns the default member of a class
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetDefaultIndexerProperty(ByVal type As Type) As PropertyInfo

        Dim defaultMember As PropertyInfo = Nothing

        ' A Nothing type, or one with no default members, gives Nothing.
        If type IsNot Nothing Then
            Dim members() As MemberInfo = type.GetDefaultMembers()
            If members.Length > 0 Then
                Dim member As MemberInfo = members(0)
                ' Only the first default member is used, and TryCast yields Nothing when it is a
                ' field or method rather than a property.
                defaultMember = TryCast(member, PropertyInfo)
            End If
        End If

        Return defaultMember

    End Function

    ''' <summary>
    ''' Returns the primitive types
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Shared Function GetPrimitiveTypeNames() As String()

        ' A bound of 15 gives 16 slots, indexes 0 to 15, all filled below. The order counts for
        ' FindPrimitiveTypeFullName, which takes the first name whose keyword matches.
        ' System.Object is listed here although GetTypeKind does not treat it as primitive.
        Dim list(15) As String

        list(0) = GetType(System.Int32).FullName
        list(1) = GetType(System.String).FullName
        list(2) = GetType(System.Boolean).FullName
        list(3) = GetType(System.DateTime).FullName
        list(4) = GetType(System.Byte).FullName
        list(5) = GetType(System.Char).FullName
        list(6) = GetType(System.Decimal).FullName
        list(7) = GetType(System.Double).FullName
        list(8) = GetType(System.Single).FullName
        list(9) = GetType(System.Int64).FullName
        list(10) = GetType(System.Int16).FullName
        list(11) = GetType(System.UInt32).FullName
        list(12) = GetType(System.UInt64).FullName
        list(13) = GetType(System.UInt16).FullName
        list(14) = GetType(System.SByte).FullName
        list(15) = GetType(System.Object).FullName

        Return list

    End Function

    ''' <summary>
    ''' Fills a combobox with the names of the string resource tables
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="combo"></param>
    ''' <remarks></remarks>
    Friend Shared Sub FillComboBoxWithNames(ByVal host As AddInHost, ByVal combo As ComboBox, ByVal elementToShow As ExecutionFlags)

        Dim cls As StringResourceTable
        Dim name As String

        Dim comboItems As ComboBox.ObjectCollection = combo.Items

        ' Clear the combo
        comboItems.Clear()

        ' With ExecutionFlags.None each table's full name is listed. Otherwise the table's value
        ' for the given flag is listed, and tables returning an empty value are skipped.
        For Each cls In host.GetTypeKeywordTables()
            If elementToShow = ExecutionFlags.None Then
                comboItems.Add(cls.FullName())
            Else
                name = cls.GetValue(elementToShow)
                If name <> "" Then
                    comboItems.Add(name)
                End If
            End If
        Next

        ' Drop-down size and selection are set only when something was added, since setting
        ' SelectedIndex to 0 on an empty list would throw.
        If comboItems.Count > 0 Then

            ' Set the drop down list size
            ComboBoxHelper2.SetDropDownItemCount(combo, comboItems.Count)

            ' Set the first item
            combo.SelectedIndex = 0
        End If

        ' Releases only the local reference; the combo keeps its items.
        comboItems = Nothing

    End Sub

    ''' <summary>
    ''' Fills a combobox with the names of the types of a project and, optionally, of its references
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="combo"></param>
    ''' <param name="project"></param>
    ''' <remarks></remarks>
    Friend Shared Sub FillComboBoxFromProject(ByVal host As AddInHost, ByVal combo As ComboBox, ByVal project As ProjectInfo, _
                               ByVal elementToShow As Definitions.TypeFilter, ByVal elementToShow2 As ExecutionFlags, ByVal listMembersOption As Definitions.ReferenceScope, _
                               ByVal clearItems As Definitions.ClearMode2)

        Dim appendedName As String
        Dim codeElements As List(Of CodeModelItem)
        Dim listOfItems As New List(Of String)
        Dim references As List(Of ReferenceInfo)

        ' Clearing happens before the Nothing check, so a call with no project still empties the
        ' combo when ClearItems is requested.
        If clearItems = Definitions.ClearMode2.ClearItems Then
            combo.Items.Clear()
        End If

        If project Is Nothing Then
            Exit Sub
        End If

        ' The previous cursor is saved so the Finally block can restore it, even when an exception
        ' has been shown.
        Dim currentCursor As Cursor = Nothing
        Try

            currentCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ' Sorting is turned off while items are added and turned back on at the end, so the
            ' list is sorted once instead of on every insert.
            combo.Sorted = False

            ' ResourceNames lists string resource table entries instead of types, and references
            ' are then ignored.
            If elementToShow = Definitions.TypeFilter.ResourceNames Then
                FillComboBoxWithNames(host, combo, elementToShow2)
            Else

                ' Create a list of all items first
                codeElements = project.ProjectCodeElements()
                ' ProjectCodeElements may give Nothing; then no project types are listed, but
                ' references can still be added below.
                If codeElements IsNot Nothing Then
                    AddTypesToItemsFromFileCodeModels(listOfItems, codeElements, elementToShow)
                End If

                ' Names from the project's own code go in as plain strings, whereas
                ' AddAssemblyTypeItems adds ComboSource objects.
                For Each appendedName In listOfItems

                    combo.Items.Add(appendedName)

                Next

                ' With IncludeReferences, the core library's types come first, then those of each
                ' reference in the order the project returns them.
                If listMembersOption = Definitions.ReferenceScope.IncludeReferences Then

                    ' Add types from the core library
                    Dim assembly As System.Reflection.Assembly = AssemblyScanner.GetCoreLibraryAssembly()
                    If assembly IsNot Nothing Then

                        Dim assemblyInspector As New LoadedAssembly(host, assembly)
                        AddAssemblyTypeItems(host, combo, assemblyInspector, elementToShow)

                    End If

                    ' Add the types of the references
                    references = project.References()
                    If references IsNot Nothing Then

                        For Each reference As ReferenceInfo In references

                            ' External references are loaded by reflection through
                            ' AddReferenceTypeItems; the others are read from their own project's
                            ' code model.
                            If reference.IsExternal() Then
                                AddReferenceTypeItems(host, combo, reference, elementToShow)
                            Else
                                ' ProjectOnly and KeepItems stop the nested call from clearing
                                ' what is already listed and from following that project's own
                                ' references, so only one level is followed.
                                FillComboBoxFromProject(host, combo, reference.Project(), elementToShow, elementToShow2, Definitions.ReferenceScope.ProjectOnly, Definitions.ClearMode2.KeepItems)
                            End If
                        Next
                    End If
                End If
            End If

            ' Sorting now orders every item added above, including those from nested calls, and
            ' the edit text is then cleared.
            combo.Sorted = True
            combo.Text = ""

            ' The list opens automatically only when the host is running the ListMembers command.
            If host.RunMode = Definitions.CommandDefinition.ListMembers Then
                combo.DroppedDown = True
            End If

        Catch ex As Exception
            ' Errors are reported through the host instead of propagating, and the Finally block
            ' restores the cursor either way.
            host.ShowException(ex, "")
        Finally
            Cursor.Current = currentCursor
        End Try

    End Sub

    ''' <summary>
    ''' Reflection writes nested type names with "+", as in "Outer+Inner". Every "+" is replaced, so
    ''' the result reads "Outer.Inner", and empty or Nothing input is returned unchanged.
    ''' </summary>
    Friend Shared Function NormalizeNestedTypeName(ByVal text As String) As String

        NormalizeNestedTypeName = text
        If NormalizeNestedTypeName <> "" Then
            NormalizeNestedTypeName = NormalizeNestedTypeName.Replace("+", ".")
        End If

    End Function

    ''' <summary>
    ''' Adds the types found in an Assembly to a Combo 
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="combo"></param>
    ''' <param name="assemblyInspector"></param>
    ''' <remarks></remarks>
    Friend Shared Sub AddAssemblyTypeItems(ByVal host As AddInHost, ByVal combo As ComboBox, ByVal assemblyInspector As LoadedAssembly, ByVal elementToShow As Definitions.TypeFilter)

        Dim addItem As Boolean
        Dim comboItems As ComboBox.ObjectCollection
        Dim types As List(Of ComboSource)
        Dim type As ComboSource

        types = assemblyInspector.GetTypes(Definitions.ItemSource.ExportedTypes)
        ' When the inspector returns Nothing, the combo is left untouched.
        If types Is Nothing Then
            Exit Sub
        End If

        With combo
            ' Items are ComboSource objects rather than strings; DisplayMember makes the combo
            ' show each one's FullName.
            .DisplayMember = "FullName"
            .Sorted = False
            comboItems = .Items
        End With

        For Each type In types
            ' Non-public types are never added. The filter below decides for the rest, and a
            ' filter value with no case here adds nothing.
            If type.IsPublic() Then

                addItem = False

                Select Case elementToShow
                    Case Definitions.TypeFilter.AllTypes
                        addItem = True
                    Case Definitions.TypeFilter.Classes
                        If type.Kind() = Definitions.NameSource.ClassType Then
                            addItem = True
                        End If
                    Case Definitions.TypeFilter.Enums
                        If type.Kind() = Definitions.NameSource.EnumType Then
                            addItem = True
                        End If
                    Case Definitions.TypeFilter.Structures
                        If type.Kind() = Definitions.NameSource.ValueType Then
                            addItem = True
                        End If
                    Case Definitions.TypeFilter.Interfaces
                        If type.Kind() = Definitions.NameSource.InterfaceType Then
                            addItem = True
                        End If
                    Case Definitions.TypeFilter.Delegates
                        If type.Kind() = Definitions.NameSource.DelegateType Then
                            addItem = True
                        End If
                    ' A class counts as creatable either directly or when IsComponent reports it
                    ' with the PublicConstructor flag.
                    Case Definitions.TypeFilter.CreatableClasses
                        If type.IsCreatable() Then
                            addItem = True
                        ElseIf type.IsComponent(Definitions.MemberFlag.PublicConstructor) Then
                            addItem = True
                        End If
                    Case Definitions.TypeFilter.VisualClasses
                        ' Show windows visual classes
                        Select Case type.BaseTypeFullName()
                            Case "System.Windows.Forms.Control", "System.Windows.Forms.Form"
                                addItem = True
                            Case Else
                                If type.Kind() = Definitions.NameSource.ClassType Then
                                    If type.IsComponent(Definitions.MemberFlag.Designable) Then
                                        addItem = True
                                    ElseIf type.IsCreatable() Then
                                        addItem = True
                                    End If
                                End If
                        End Select
                End Select


                If addItem Then
                    comboItems.Add(type)
                End If
            End If
        Next
        ' Turning Sorted back on orders the items added above.
        combo.Sorted = True

    End Sub

    Friend Shared Sub AddReferenceTypeItems(ByVal host As AddInHost, ByVal combo As ComboBox, ByVal reference As ReferenceInfo, ByVal elementToShow As Definitions.TypeFilter)

        Dim addItem As Boolean = True

        ' For CreatableClasses and VisualClasses a few assemblies are skipped by name, compared in
        ' upper case so that "System.Xml" and "system.xml" both match. Every other filter loads
        ' the reference.
        Select Case elementToShow
            Case Definitions.TypeFilter.CreatableClasses, Definitions.TypeFilter.VisualClasses
                Select Case reference.AssemblyName().ToUpper()
                    Case "SYSTEM.DRAWING", "SYSTEM.XML", "VJSLIB"
                        addItem = False
                End Select
        End Select

        If addItem Then
            Dim referencedAssembly As System.Reflection.Assembly = AssemblyScanner.LoadReferencedAssembly(reference, Definitions.AssemblyPathKind.Default)
            ' A reference whose assembly cannot be loaded gives Nothing and contributes no items.
            If referencedAssembly IsNot Nothing Then

                Dim assemblyInspector As New LoadedAssembly(host, referencedAssembly)
                ReflectionHelper.AddAssemblyTypeItems(host, combo, assemblyInspector, elementToShow)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds to the list of names the full names of the types contained in the code elements
    ''' that match the kind of types to show, looking also inside namespaces, classes and modules.
    ''' </summary>
    ''' <param name="typeNames">The list to be updated</param>
    ''' <param name="elements">The input code elements</param>
    ''' <param name="scopeToShow">Indicates which kind of types we are looking for</param>
    ''' <remarks></remarks>
    Private Shared Sub AddTypesToItemsFromFileCodeModels(ByVal typeNames As List(Of String), ByVal elements As List(Of CodeModelItem), ByVal scopeToShow As Definitions.TypeFilter)

        Dim codeElement As CodeModelItem
        Dim codeElements As List(Of CodeModelItem)
        Dim kind As AddInSupport.DeclarationKind

        ' A Nothing list quietly ends that branch of the recursion.
        If elements Is Nothing Then
            Exit Sub
        End If

        ' Recurses through namespaces, classes and modules, descending only into children that are
        ' types. Enums, structures, interfaces and delegates are leaves, added only when the
        ' filter asks for their kind.
        For Each codeElement In elements

            kind = codeElement.GetKind()

            Select Case kind
                Case AddInSupport.DeclarationKind.Namespace

                    ' Namespace
                    codeElements = codeElement.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.Types)
                    AddTypesToItemsFromFileCodeModels(typeNames, codeElements, scopeToShow)

                Case AddInSupport.DeclarationKind.Class

                    ' Class
                    Select Case scopeToShow
                        ' Under Classes every class is listed; under CreatableClasses or
                        ' VisualClasses only those reported as components or user controls. Other
                        ' filters add no class but still look inside it.
                        Case Definitions.TypeFilter.Classes
                            ' Add all classes
                            typeNames.Add(codeElement.FullName())
                        Case Definitions.TypeFilter.CreatableClasses, Definitions.TypeFilter.VisualClasses
                            ' Only add components and user controls
                            If codeElement.IsComponentType() Then
                                typeNames.Add(codeElement.FullName())
                            ElseIf codeElement.IsUserControlType() Then
                                typeNames.Add(codeElement.FullName())
                            End If
                    End Select

                    ' Analyze if the class has nested classes
                    codeElements = codeElement.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.Types)
                    ' Nested types are visited whatever the filter, so a nested enum is found even
                    ' when its containing class is not listed.
                    AddTypesToItemsFromFileCodeModels(typeNames, codeElements, scopeToShow)

                Case AddInSupport.DeclarationKind.Enum

                    ' Enums
                    If scopeToShow = Definitions.TypeFilter.Enums Then
                        typeNames.Add(codeElement.FullName())
                    End If

                Case AddInSupport.DeclarationKind.Structure

                    ' Structs
                    If scopeToShow = Definitions.TypeFilter.Structures Then
                        typeNames.Add(codeElement.FullName())
                    End If

                Case AddInSupport.DeclarationKind.Interface

                    ' Interfaces
                    If scopeToShow = Definitions.TypeFilter.Interfaces Then
                        typeNames.Add(codeElement.FullName())
                    End If

                Case AddInSupport.DeclarationKind.Delegate

                    ' Delegates
                    If scopeToShow = Definitions.TypeFilter.Delegates Then
                        typeNames.Add(codeElement.FullName())
                    End If

                Case AddInSupport.DeclarationKind.Module

                    ' Modules
                    codeElements = codeElement.GetChildren(AddInSupport.SearchScope.DirectChildren, Definitions.ChildQuery.Types)
                    AddTypesToItemsFromFileCodeModels(typeNames, codeElements, scopeToShow)

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Tests if the type or base type of an object equals a full name
    ''' </summary>
    ''' <param name="type">Object to test</param>
    ''' <param name="baseTypeFullName">The full name of the type to test</param>
    ''' <returns>True if it ocurrs, false else</returns>
    ''' <remarks></remarks>
    Friend Shared Function DerivesFromTypeName(ByVal type As Type, ByVal baseTypeFullName As String) As Boolean

        ' Recurses up BaseType until the names match or the chain ends in Nothing, which gives
        ' False. For System.String against "System.Object", String fails, then Object matches and
        ' True is returned. Interfaces have no BaseType, so only their own name is compared.
        DerivesFromTypeName = False

        If type IsNot Nothing Then
            If type.FullName = baseTypeFullName Then
                DerivesFromTypeName = True
            Else
                DerivesFromTypeName = DerivesFromTypeName(type.BaseType, baseTypeFullName)
            End If
        End If

    End Function

    Friend Shared Function IsFlagsEnum(ByVal type As Type) As Boolean

        IsFlagsEnum = False
        If type IsNot Nothing Then

            If type.IsEnum Then

                ' Passing False for inherit looks only at attributes declared on the enum itself;
                ' any FlagsAttribute found makes the result True.
                Dim attributes() As Object = type.GetCustomAttributes(GetType(FlagsAttribute), False)
                If attributes.Length > 0 Then
                    IsFlagsEnum = True
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the language type name given a type name, keeping the text that follows the open bracket
    ''' </summary>
    ''' <param name="fullOrPartialTypeName"></param>
    ''' <param name="options"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ResolveQualifiedName(ByVal fullOrPartialTypeName As String, ByVal options As ExecutionFlags) As String

        Dim separatorIndex As Integer

        Dim result As String = ""
        Dim appendedText As String = ""
        Dim openBracket As String = ""

        If fullOrPartialTypeName <> "" Then
            openBracket = LanguageSyntax.GetOpenBracket(options)
            ' An empty bracket from LanguageSyntax skips the split, and the whole name is
            ' converted.
            If openBracket <> "" Then
                ' Get only the type name
                separatorIndex = fullOrPartialTypeName.IndexOf(openBracket)
                ' Greater than 0, so a bracket at index 0 leaves the text whole. Example: with the
                ' bracket at index 5 of a 12-character input, characters 0 to 4 become the name
                ' and characters 5 to 11 are appended after it is converted.
                If separatorIndex > 0 Then
                    appendedText = fullOrPartialTypeName.Substring(separatorIndex)
                    fullOrPartialTypeName = fullOrPartialTypeName.Substring(0, separatorIndex)
                End If
            End If

            ' The language keyword for the type is preferred; when LanguageSyntax has none, the
            ' name is shortened by StringHelpers.RemoveQualifierBefore instead.
            result = LanguageSyntax.GetTypeKeyword(fullOrPartialTypeName, options)
            If result = "" Then
                result = StringHelpers.RemoveQualifierBefore(fullOrPartialTypeName, options)
            End If

            If appendedText <> "" Then
                result &= appendedText
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns the Properties collection of an object, or nothing if not possible
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetProjectProperties(ByVal obj As Object) As EnvDTE.Properties

        Dim properties As EnvDTE.Properties = Nothing
        Try
            Dim value As Object
            ' Reads a property named Properties by late binding, so any object exposing it works
            ' without a compile-time type. A missing property, a value of another type or a
            ' Nothing obj raises an exception that is swallowed unless fatal, giving Nothing.
            Dim type As Type = obj.GetType()
            value = type.InvokeMember("Properties", BindingFlags.GetProperty, Nothing, obj, New Object() {})
            properties = CType(value, EnvDTE.Properties)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return properties

    End Function

    ''' <summary>
    ''' Returns the full type name given an object
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetObjectTypeName(ByVal obj As Object) As String

        Dim type As Type

        ' Stays empty when obj is Nothing or its type cannot be read.
        Dim typeName As String = ""
        If obj IsNot Nothing Then
            Try
                type = ReflectionHelper.GetObjectType(obj)
                If type IsNot Nothing Then
                    typeName = type.FullName
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return typeName

    End Function

    Friend Shared Function GetObjectType(ByVal obj As Object) As Type

        Dim type As Type = Nothing
        Try
            ' GetType on a Nothing obj throws NullReferenceException, which lands in the Catch: it
            ' is rethrown only if IsFatalException flags it, and otherwise Nothing is returned.
            type = obj.GetType()
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return type

    End Function

    ''' <summary>
    ''' Returns the full name of the primitive type whose language type name is the given name
    ''' </summary>
    ''' <param name="name">Language type name</param>
    ''' <param name="options"></param>
    ''' <returns>The full name of the primitive type or an empty string</returns>
    ''' <remarks></remarks>
    Friend Shared Function FindPrimitiveTypeFullName(ByVal name As String, ByVal options As ExecutionFlags) As String

        Dim typeFullName As String
        Dim keyword As String
        Dim typeFullNames() As String

        Dim result As String = ""

        ' A name containing a dot is treated as already qualified and yields an empty result. Name
        ' must not be Nothing, since IndexOf is called on it.
        If name.IndexOf(".") = -1 Then

            typeFullNames = ReflectionHelper.GetPrimitiveTypeNames()

            ' Scans the primitive list in order and returns the first full name whose language
            ' keyword equals name exactly, case included; types with no keyword are skipped.
            For Each typeFullName In typeFullNames
                keyword = LanguageSyntax.GetTypeKeyword(typeFullName, options)
                If keyword <> "" Then
                    If name = keyword Then
                        result = typeFullName
                        Exit For
                    End If
                End If
            Next
        End If

        Return result

    End Function

    ''' <summary>
    ''' Find if an assembly contains a given name space
    ''' </summary>
    ''' <param name="assemblyName">the name of the assembly containing</param>
    ''' <param name="namespaceToVerify">the name of the namespace being checked</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsSystemAssemblyFor(ByVal assemblyName As String, ByVal namespaceToVerify As String) As Boolean

        IsSystemAssemblyFor = False

        ' Returns False for an empty assembly name or namespace. Both are upper-cased so the
        ' checks ignore case, and each listed assembly accepts only namespaces starting with its
        ' prefixes. For example, "System.Xml" with "System.Xml.XmlDocument" is True, while
        ' "System.Drawing" with "System.Xml.XmlNode" is False.
        If assemblyName <> "" Then
            If namespaceToVerify <> "" Then
                namespaceToVerify = namespaceToVerify.ToUpper()
                assemblyName = assemblyName.ToUpper()

                Select Case assemblyName
                    Case "MSCORLIB".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM") Then
                            Return True
                        ElseIf namespaceToVerify.StartsWith("MICROSOFT.WIN32") Then
                            Return True
                        End If
                    Case "SYSTEM".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM") Then
                            Return True
                        ElseIf namespaceToVerify.StartsWith("MICROSOFT") Then
                            Return True
                        End If
                    Case "MICROSOFT.VISUALBASIC".ToUpper()
                        If namespaceToVerify.StartsWith("MICROSOFT.VISUALBASIC") Then
                            Return True
                        End If
                    Case "SYSTEM.WINDOWS.FORMS".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.RESOURCES") Then
                            Return True
                        ElseIf namespaceToVerify.StartsWith("SYSTEM.WINDOWS.FORMS") Then
                            Return True
                        End If
                    Case "SYSTEM.DRAWING".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.DRAWING") Then
                            Return True
                        End If
                    Case "SYSTEM.WEB".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.WEB") Then
                            Return True
                        End If
                    Case "SYSTEM.XML".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.XML") Then
                            Return True
                        End If
                    Case "SYSTEM.DATA".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.XML") Then
                            Return True
                        ElseIf namespaceToVerify.StartsWith("SYSTEM.DATA") Then
                            Return True
                        End If
                    Case "SYSTEM.DESIGN".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM") Then
                            Return True
                        End If
                    Case "STDOLE".ToUpper()
                        If namespaceToVerify.StartsWith("STDOLE") Then
                            Return True
                        End If
                    Case "SYSTEM.CONFIGURATION.INSTALL".ToUpper()
                        If namespaceToVerify.StartsWith("SYSTEM.CONFIGURATION.INSTALL") Then
                            Return True
                        ElseIf namespaceToVerify.StartsWith("SYSTEM.DIAGNOSTICS") Then
                            Return True
                        End If
                    Case "OFFICE".ToUpper()
                        If namespaceToVerify.StartsWith("MICROSOFT.OFFICE.CORE") Then
                            Return True
                        End If
                    Case "ENVDTE".ToUpper()
                        If namespaceToVerify.StartsWith("ENVDTE") Then
                            Return True
                        End If
                    Case "EXTENSIBILITY".ToUpper()
                        If namespaceToVerify.StartsWith("EXTENSIBILITY") Then
                            Return True
                        End If
                    ' Any assembly not listed accepts every name, so FindType still searches it.
                    Case Else
                        Return True
                End Select
            End If
        End If

    End Function

    ''' <summary>
    ''' Get the type with a specific name contained in an assemmbly
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="assembly"></param>
    ''' <param name="name">The name of the type to retrieve. This parameter can contain the simple name or the full name depending on nameMatch parameter</param>
    ''' <param name="nameMatch">Specifies if the name parameter contains the full name of the type or only the simple name</param>
    ''' <returns>A Type object for the specified class</returns>
    ''' <remarks></remarks>
    Friend Shared Function FindType(ByVal host As AddInHost, ByVal assembly As System.Reflection.Assembly, ByVal name As String, ByVal nameMatch As Definitions.LookupMode2) As System.Type

        Dim exportedTypes() As Type
        Dim genericType As Type
        Dim outerType As Type
        Dim full As String
        Dim nestedName As String
        Dim outerTypeName As String

        Dim type As System.Type = Nothing

        If assembly IsNot Nothing Then
            ' Listed assemblies whose prefixes do not fit the name are not searched at all, and
            ' Nothing is returned.
            If ReflectionHelper.IsSystemAssemblyFor(assembly.GetName().Name, name) Then
                Select Case nameMatch
                    Case Definitions.LookupMode2.FullName

                        ' We know the full name so if the type is in that Assembly simply load it by its name
                        type = assembly.GetType(name, False, True)
                    Case Definitions.LookupMode2.SimpleName
                        ' Find a generic type whose full name starts with the name
                        exportedTypes = ReflectionHelper.GetExportedTypesSafe(host, assembly, Definitions.ErrorPolicy.Silent)
                        If exportedTypes IsNot Nothing Then

                            For Each genericType In exportedTypes
                                If genericType.IsGenericType Then

                                    full = genericType.FullName
                                    ' Generic full names carry a backtick and arity, so
                                    ' "System.Collections.Generic.List" matches
                                    ' "System.Collections.Generic.List`1", ignoring case; the
                                    ' first exported match wins.
                                    If full.StartsWith(name & "`", StringComparison.OrdinalIgnoreCase) Then
                                        type = genericType
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                End Select

                ' When nothing matched, the name is split at its last dot. For "Ns.Outer.Inner",
                ' "Ns.Outer" is looked up by full name, recursively so deeper nesting also
                ' resolves, and "Inner" is then sought among its nested types.
                If type Is Nothing Then
                    ' Check the case of nested types
                    ' Get the outer type first
                    outerTypeName = StringHelpers.TextBeforeLast(name, ".", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
                    If outerTypeName <> "" Then
                        outerType = ReflectionHelper.FindType(host, assembly, outerTypeName, Definitions.LookupMode2.FullName)
                        If outerType IsNot Nothing Then
                            nestedName = StringHelpers.TextAfterLast(name, ".", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
                            ' GetNestedType does not return nested types declared on base classes,
                            ' so the loop tries each base class in turn until one declares the
                            ' name or BaseType runs out.
                            Do
                                ' Find the nested type
                                type = outerType.GetNestedType(nestedName, BindingFlags.Public Or BindingFlags.NonPublic)
                                If type IsNot Nothing Then
                                    Exit Do
                                Else
                                    ' Try the base class if not found
                                    outerType = outerType.BaseType
                                    If outerType Is Nothing Then
                                        Exit Do
                                    End If
                                End If
                            Loop
                        End If
                    End If
                End If
            End If
        End If

        Return type

    End Function

    ''' <summary>
    ''' Attempts to get assembly types or returns nothing if not possible
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="assembly"></param>
    ''' <param name="options"></param>
    ''' <returns>The list of types or nothing</returns>
    ''' <remarks></remarks>
    Friend Shared Function GetExportedTypesSafe(ByVal host As AddInHost, ByVal assembly As System.Reflection.Assembly, ByVal options As Definitions.ErrorPolicy) As System.Type()

        ' Stays Nothing when assembly is Nothing or its types cannot be read.
        Dim types() As System.Type = Nothing

        If assembly IsNot Nothing Then
            Try
                ' TypeLoadException is always swallowed without a message, whatever options says.
                ' Other non-fatal errors are shown only under ShowMessage.
                types = assembly.GetExportedTypes()
            Catch ex As System.TypeLoadException
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
                Select Case options
                    Case Definitions.ErrorPolicy.ShowMessage
                        host.ShowException(ex, "")
                    Case Definitions.ErrorPolicy.Silent
                End Select
            End Try
        End If

        Return types

    End Function

End Class
