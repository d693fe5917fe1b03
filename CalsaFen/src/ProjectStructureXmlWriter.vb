' Exports a Visual Studio solution, its projects or a set of files as one XML document. It walks
' from the solution to its projects, files, designer components and code-model elements, and
' writes each as a nested element with a Properties child. BeginExport creates the shared
' XmlTextWriter and opens the top-level elements for the command kind. ExecuteOnItem then opens a
' Project and its Files element for each project, ExecuteOnRange writes one File, ProcessItem
' closes the project, and PrepareCommand closes the top-level elements and the writer, so the tags
' only balance when they run in that order. CompleteCommand instead closes the writer and deletes
' the output file. Code elements are written recursively, with MustWrite dropping non-public types
' and members when simplified output is requested, and each written element can name a PNG image
' saved once into an images folder.
Option Strict On
Option Explicit On

Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj80
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Writes the structure of a solution, its projects and files in XML format
''' </summary>
Friend MustInherit Class ProjectStructureXmlWriter
    Inherits CodeOperationBase

    ' Constants
    Private Const SolutionTag As String = "Solution"
    Private Const ProjectsTag As String = "Projects"
    Private Const ProjectTag As String = "Project"
    Private Const FilesTag As String = "Files"
    Private Const FileTag As String = "File"
    Private Const ReferencesTag As String = "References"
    Private Const ReferenceTag As String = "Reference"
    Private Const WebReferencesTag As String = "WebReferences"
    Private Const WebReferenceTag As String = "WebReference"
    Private Const PropertiesTag As String = "Properties"
    Private Const DesignerTag As String = "Designer"
    Private Const ImportsTag As String = "Imports"
    Private Const ImportTag As String = "Import"
    Private Const ComponentsTag As String = "Components"
    Private Const ComponentTag As String = "Component"
    Private Const CodeElementsTag As String = "CodeElements"
    Private Const CodeElementTag As String = "CodeElement"
    Private Const CommentLinesTag As String = "CommentLines"
    Private Const CommentLineTag As String = "CommentLine"
    Private Const ParametersTag As String = "Parameters"
    Private Const ParameterTag As String = "Parameter"
    Private Const AttributesTag As String = "Attributes"
    Private Const AttributeTag As String = "Attribute"
    Private Const BasesTag As String = "Bases"
    Private Const BaseTag As String = "Base"
    Private Const ImplementedInterfacesTag As String = "ImplementedInterfaces"
    Private Const ImplementedInterfaceTag As String = "ImplementedInterface"
    ''' <summary>
    ''' NameProperty and ItemNameProperty both write the element name Name, and TypeProperty and
    ''' ItemTypeProperty both write Type, so either constant of a pair produces the same XML.
    ''' </summary>
    Private Const NameProperty As String = "Name"
    Private Const AliasProperty As String = "Alias"
    Private Const ValueProperty As String = "Value"
    Private Const FullPathProperty As String = "FullPath"
    Private Const FileNameProperty As String = "FileName"
    Private Const TypeFullNameProperty As String = "TypeFullName"
    Private Const TypeNameProperty As String = "TypeName"
    Private Const TypeAliasedNameProperty As String = "TypeAliasedName"
    Private Const TypeProperty As String = "Type"
    Private Const ItemNameProperty As String = "Name"
    Private Const ItemTypeProperty As String = "Type"
    Private Const SubTypeProperty As String = "SubType"
    Private Const KindProperty As String = "Kind"
    Private Const DocCommentProperty As String = "DocComment"
    Private Const XmlDocCommentProperty As String = "XmlDocComment"
    Private Const FullNameProperty As String = "FullName"
    Private Const AccessProperty As String = "Access"
    Private Const GetterAccessProperty As String = "GetterAccess"
    Private Const SetterAccessProperty As String = "SetterAccess"
    Private Const IsAbstractProperty As String = "IsAbstract"
    Private Const NamespaceProperty As String = "Namespace"
    Private Const IsOverridableProperty As String = "IsOverridable"
    Private Const IsOverridesProperty As String = "IsOverrides"
    Private Const IsNotOverridableProperty As String = "IsNotOverridable"
    Private Const IsShadowsProperty As String = "IsShadows"
    Private Const MethodKindProperty As String = "MethodKind"
    Private Const IsOverloadedProperty As String = "IsOverloaded"
    Private Const IsStaticProperty As String = "IsStatic"
    Private Const DeclarationProperty As String = "Declaration"
    Private Const InitExpressionProperty As String = "InitExpression"
    Private Const IsConstantProperty As String = "IsConstant"
    Private Const ModifiersProperty As String = "Modifiers"
    Private Const ReadWriteProperty As String = "ReadWrite"
    ''' <summary>
    ''' Element carrying the image file name of the element being written; WriteImage emits it only
    ''' when an images folder is set, as a sibling that follows the Properties element.
    ''' </summary>
    Private Const ImageFileNameTag As String = "_ImageFileName"
    ''' <summary>
    ''' Text values written by WriteSubType under SubType; ComponentSubType is also the tag
    ''' WriteComponents uses for each component, the same string as ComponentTag.
    ''' </summary>
    Private Const CodeSubType As String = "Code"
    Private Const FormSubType As String = "Form"
    Private Const UserControlSubType As String = "UserControl"
    Private Const ComponentSubType As String = "Component"
    Private Const AspxCodeBehindSubType As String = "ASPXCodeBehind"
    Private Const OtherSubType As String = "Other"

    ' Variables
    Private _writer As Xml.XmlTextWriter
    ''' <summary>
    ''' Set by BeginExport and read by MustWrite: when True, types and the listed member kinds that
    ''' are not public are left out of the code tree.
    ''' </summary>
    Private _simplifyOutput As Boolean
    ''' <summary>
    ''' Set by BeginExport; an empty value turns off every image element and image file, while a
    ''' non-empty value is the folder that SaveImage writes PNG files into.
    ''' </summary>
    Private _imagesFolder As String

    ''' <summary>
    ''' Get an export path
    ''' </summary>
    ''' <param name="folder">Select path from this folder. If it's empty, the directory of the solution will be used</param>
    ''' <param name="extension">File extension (without dot)</param>
    Protected Function ResolveOutputPath(ByVal folder As String, ByVal extension As String) As String

        ' Builds the output name from the solution file name with its extension replaced, placed
        ' in the expanded folder or, when folder is empty, next to the solution; for
        ' MySolution.sln and extension xml the result is MySolution.xml in that folder.
        Dim currentSolution As SolutionManager
        Dim outputPath As String

        currentSolution = Me.Host.SolutionManager

        If Not currentSolution Is Nothing Then

            Dim newFileName, solutionPath, targetFolder As String
            Dim solutionFileName, solutionDirectory As String

            ' Path depends on selected solution
            solutionPath = currentSolution.GetSolutionPath(Definitions.NameKind.b, Definitions.FileOptions.a)
            If solutionPath <> "" Then

                ' Solution directory
                solutionDirectory = IO.Path.GetDirectoryName(solutionPath)

                ' Solution Name with extension
                solutionFileName = IO.Path.GetFileName(solutionPath)

                ' Target directory
                If folder = "" Then
                    targetFolder = solutionDirectory
                Else
                    ' The folder may contain variables that the host expands first; the expanded
                    ' folder is created when missing, so the later file write has a directory to
                    ' go into.
                    targetFolder = Me.Host.ExpandVariables(folder, Nothing, Nothing, Definitions.ExpansionMode.a)
                    If Not (FileHelper.FolderExists(Me.Host, targetFolder, Definitions.FileOptions.a)) Then
                        ' Create directory
                        IO.Directory.CreateDirectory(targetFolder)
                    End If
                End If

                ' Name with new extension
                newFileName = IO.Path.ChangeExtension(solutionFileName, "." & extension)

                ' Add file name
                outputPath = IO.Path.Combine(targetFolder, newFileName)

            End If
        End If

        ' Returns Nothing when there is no solution manager or the solution path is empty, because
        ' outputPath is assigned only inside the inner If.
        Return outputPath

    End Function

    ''' <summary>
    ''' Write XML file header information
    ''' </summary>
    ''' <param name="imagesFolder">Folder where the images are saved</param>
    ''' <param name="simplifyOutput">Export only useful data</param>
    ''' <param name="encoding">File Encoding</param>
    ''' <param name="filePath">Path of file to save the code in XML format</param>
    ''' <param name="kind">Export Object type</param>
    ''' <param name="cancel">Set to True if the file could not be created</param>
    Protected Sub BeginExport(ByVal imagesFolder As String, ByVal simplifyOutput As Boolean, _
                    ByVal encoding As System.Text.Encoding, _
                    ByVal filePath As String, _
                    ByVal kind As Definitions.CommandKind, ByRef cancel As Boolean)

        ' Initializations
        Me._imagesFolder = imagesFolder
        Me._simplifyOutput = simplifyOutput
        ' A Nothing writer ends the export before any element is written, and the failure is
        ' reported to the caller through cancel.
        Me._writer = FileHelper.CreateXmlWriter(Me.Host, filePath, encoding, Definitions.ErrorPolicy.ShowMessage)

        ' Exit if the file could not be created
        If Me._writer Is Nothing Then
            cancel = True
            Exit Sub
        End If

        ' Header
        Select Case kind

            ' The Solution element stays open with its Properties and image written first, then
            ' Projects is opened; PrepareCommand closes both for the same kind.
            Case Definitions.CommandKind.f

                ' Solution
                Me._writer.WriteStartElement(SolutionTag)

                ' Properties
                Me.WriteSolutionProperties(Me.Host.SolutionManager)

                ' Image
                Me.WriteImage(SolutionManager.DetermineSolutionKind(Me.Host))

                ' Projects
                Me._writer.WriteStartElement(ProjectsTag)

            ' Only Projects is opened, so it becomes the document root and ExecuteOnItem adds
            ' Project elements directly under it.
            Case Definitions.CommandKind.e

                ' Projects
                Me._writer.WriteStartElement(ProjectsTag)

            ' Only Files is opened and ExecuteOnItem opens nothing for this kind, so File elements
            ' go straight under the root; any other kind opens no element here.
            Case Definitions.CommandKind.d

                ' Files
                Me._writer.WriteStartElement(FilesTag)

        End Select

    End Sub

    ''' <summary>
    ''' Closes, in reverse order, exactly the elements that BeginExport opened for this command
    ''' kind, then closes the writer. command.Kind must therefore carry the same kind that was
    ''' passed to BeginExport.
    ''' </summary>
    Protected Overrides Sub PrepareCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        ' The wait text is shown before the final end tags and Close, which finish the document
        ' and flush it to the file.
        Me.ShowProgressText(Me.Host.GetString("MsgWaitPlease"))

        Select Case command.Kind

            Case Definitions.CommandKind.f

                ' Close "Projects" tag
                Me._writer.WriteEndElement()

                ' Close "Solution" tag
                Me._writer.WriteEndElement()

            Case Definitions.CommandKind.e

                ' close "Projects" tag
                Me._writer.WriteEndElement()

            Case Definitions.CommandKind.d

                ' Close "Files" tag
                Me._writer.WriteEndElement()

        End Select

        ' Closing the writer flushes the buffered XML and releases the output file; _writer still
        ' refers to the closed writer afterwards.
        Me._writer.Close()

    End Sub

    ''' <summary>
    ''' Runs the base completion, closes the writer and then deletes the file named by the command's
    ''' OutputFileName, so no partial output is left on disk. The command is converted through
    ''' Object to GeneratorOptionsBase, which throws InvalidCastException when it is not one.
    ''' </summary>
    Protected Overrides Sub CompleteCommand(ByVal operation As ContextualOperation, ByVal command As CodeCommand)
        MyBase.CompleteCommand(operation, command)

        'Close the file if error found
        If Not (Me._writer Is Nothing) Then
            Try
                Me._writer.Close()
            Catch ex As Exception
                ' Non-fatal failures from Close are ignored so the deletion below still runs;
                ' exceptions that FilterHelper judges fatal are rethrown.
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If

        'Delete the output file
        Dim outputFile As String = CType(CObj(command), GeneratorOptionsBase).OutputFileName
        ' The existence check keeps DeleteFile from running on a path that was never created, for
        ' example when BeginExport could not open the file.
        If FileHelper.FileExists(Me.Host, outputFile, Definitions.FileOptions.a) Then FileHelper.DeleteFile(outputFile)

    End Sub


    ''' <summary>
    ''' For project and solution exports, opens Project, writes its Properties, References,
    ''' WebReferences and Imports, then leaves Project and an inner Files element open for the File
    ''' elements that ExecuteOnRange writes. A Nothing project writes nothing.
    ''' </summary>
    Protected Overrides Sub ExecuteOnItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, _
                              ByVal project As ProjectInfo, ByRef cancel As Boolean)

        If Not (project Is Nothing) Then
            Try
                Select Case command.Kind

                    ' These kinds must match those in ProcessItem exactly, since ProcessItem
                    ' closes the two elements opened here; for any other kind neither method
                    ' writes anything.
                    Case Definitions.CommandKind.e, Definitions.CommandKind.f

                        ' Project tag
                        Me._writer.WriteStartElement(ProjectTag)

                        ' Properties tag
                        Me.WriteProjectProperties(project)

                        ' References tag
                        Me.WriteReferences(project)

                        ' WebReferences tag
                        Me.WriteWebReferences(project)

                        ' Imports tag
                        Me.WriteImports(project)

                        ' Files tag
                        Me._writer.WriteStartElement(FilesTag)

                End Select

            Catch ex As Exception

                ' Any failure cancels the operation; cancel is set before a fatal exception is
                ' rethrown, and other exceptions are shown to the user.
                cancel = True
                If FilterHelper.IsFatalException(ex) Then Throw
                Me.Host.ShowException(ex, "")

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Closes, innermost first, the Files and Project elements that ExecuteOnItem opened for the
    ''' same command kinds.
    ''' </summary>
    Protected Overrides Sub ProcessItem(ByVal operation As ContextualOperation, ByVal command As CodeCommand, _
                              ByVal project As ProjectInfo, ByRef cancel As Boolean)

        Select Case command.Kind

            Case Definitions.CommandKind.e, Definitions.CommandKind.f

                ' Files end tag
                Me._writer.WriteEndElement()

                ' Project end tag
                Me._writer.WriteEndElement()

        End Select

    End Sub

    ''' <summary>
    ''' Writes one File element: its Properties and image, a Designer section when a designer host
    ''' is given, and the code-model tree when the item has code. Errors are shown and reported
    ''' through cancel instead of being thrown.
    ''' </summary>
    Protected Overrides Sub ExecuteOnRange(ByVal operation As ContextualOperation, _
                              ByVal command As CodeCommand, _
                              ByVal item As ProjectItemWrapper, _
                              ByVal startPoint As EditPoint, _
                              ByVal endPoint As EditPoint, _
                              ByVal designerHost As System.ComponentModel.Design.IDesignerHost, _
                              ByRef cancel As Boolean)

        Dim succeeded As Boolean = True

        Try

            ' File tag
            Me._writer.WriteStartElement(FileTag)

            ' Properties
            Me.WriteFileProperties(item)

            ' Designer
            Me.WriteDesigner(item, designerHost)

            ' Code
            If (item.HasCode) Then

                ' Code elements
                Dim codeElements As List(Of CodeModelItem) = item.CodeElements
                ' A Nothing list writes no CodeElements element at all, whereas an empty list
                ' writes an empty one.
                If Not (codeElements Is Nothing) Then

                    Me.WriteCodeElements(codeElements)

                End If

            End If

            ' End file tag
            Me._writer.WriteEndElement()

        Catch ex As Exception
            Me.Host.ShowException(ex, "")
            succeeded = False
        End Try

        ' cancel is only ever set to True here and never reset, so a cancellation the caller has
        ' already made is kept.
        If Not (succeeded) Then cancel = True

    End Sub

    ''' <summary>
    ''' Write solution information
    ''' </summary>
    ''' <param name="solutionInfo">Solution information</param>
    Private Sub WriteSolutionProperties(ByVal solutionInfo As SolutionManager)

        ' Properties tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        If Not (solutionInfo Is Nothing) Then

            ' A Nothing solution still produces an empty Properties element, so the Solution
            ' element keeps the same shape.
            Me.WriteValue(NameProperty, solutionInfo.GetSolutionName)
            Me.WriteValue(FileNameProperty, solutionInfo.GetSolutionPath(Definitions.NameKind.a, Definitions.FileOptions.a))
            Me.WriteValue(FullPathProperty, solutionInfo.GetSolutionPath(Definitions.NameKind.b, Definitions.FileOptions.a))

        End If

        ' End properties tag
        Me._writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Write project item information
    ''' </summary>
    ''' <param name="item">Project item information</param>
    Private Sub WriteFileProperties(ByVal item As ProjectItemWrapper)

        ' Properties tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteValue(FileNameProperty, item.FileName)
        ' FileName, FullPath and SubType are written first and passed as exclusions to
        ' WriteProperties, so DTE properties with the same names are not written twice; the image
        ' then follows as a sibling of Properties.
        Me.WriteValue(FullPathProperty, item.GetPath(Definitions.NameKind.b))

        ' Sub type
        Me.WriteSubType(item)

        ' Other properties
        Me.WriteProperties(item.Properties, PropertyValueMode.Enumerated, FileNameProperty, FullPathProperty, SubTypeProperty)

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Picture file
        Me.WriteImage(item.GetImageIndex)

    End Sub

    ''' <summary>
    ''' Writes a Designer element only when a root component can be read from the designer host: the
    ''' root's properties come first, then a Components list.
    ''' </summary>
    Private Sub WriteDesigner(ByVal item As ProjectItemWrapper, ByVal designerHost As System.ComponentModel.Design.IDesignerHost)

        Dim components As NamedItemList = Nothing
        Dim designer As DesignerContext = Nothing
        Dim rootComponent As ControlWrapper = Nothing

        ' Get properties
        If Not (designerHost Is Nothing) Then

            ' The designer context uses the item's language. Non-fatal exceptions while reading
            ' the root or collecting components are swallowed, so a failure after the root is read
            ' still writes a Designer element, just without Components.
            designer = New DesignerContext(Me.Host, designerHost, item.Language)

            Try

                ' Get component
                rootComponent = designer.RootComponent()

                ' Get components
                components = designer.CollectComponents(Definitions.ChildScope.a, _
                          Definitions.SelectionSource.Root Or Definitions.SelectionSource.Selection, _
                          Definitions.ArrangeFlags.b Or Definitions.ArrangeFlags.d, _
                          Definitions.SortMode.a)

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try

        End If

        If Not (rootComponent Is Nothing) Then

            ' Designer tag
            Me._writer.WriteStartElement(DesignerTag)

            ' Properties
            Me.WriteComponentProperties(rootComponent)

            ' Components
            If Not (components Is Nothing) Then

                Me.WriteComponents(components)

            End If

            ' End tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Writes the fixed project values first, then every other readable DTE project property
    ''' through the Mapped conversion. The fixed names are excluded so they appear only once;
    ''' OutputType is excluded because it is written above in readable form.
    ''' </summary>
    Private Sub WriteProjectProperties(ByVal project As ProjectInfo)

        ' Properties tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteValue(NameProperty, project.ProjectName)
        Me.WriteValue(FileNameProperty, project.GetPath(Definitions.NameKind.a))
        Me.WriteValue(FullPathProperty, project.GetPath(Definitions.NameKind.b))
        Me.WriteValue("LanguageGUID", project.CodeLanguage)
        Me.WriteValue("LanguageDescription", LanguageNameMap.GetDisplayName(Me.Host, project.Language, AddInSupport.DisplayScope.a))

        Dim outputType As Integer
        Try
            ' outputType keeps its default 0 when reading the property fails, and CInt of Nothing
            ' also gives 0. Since prjOutputTypeWinExe is 0, such a project is written as Windows
            ' Application.
            outputType = CInt(project.GetProjectPropertyValue("OutputType"))
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

        Select Case outputType

            Case VSLangProj.prjOutputType.prjOutputTypeExe
                Me.WriteValue("OutputType", "Console Application")

            Case VSLangProj.prjOutputType.prjOutputTypeWinExe
                Me.WriteValue("OutputType", "Windows Application")

            Case VSLangProj.prjOutputType.prjOutputTypeLibrary
                Me.WriteValue("OutputType", "Class Library")

            Case Else
                ' Any other value is written as its number, for example 3 becomes the text 3.
                Me.WriteValue("OutputType", outputType.ToString)
        End Select

        ' Other properties
        Me.WriteProperties(project.ProjectProperties, PropertyValueMode.Mapped, NameProperty, FileNameProperty, FullPathProperty, "OutputType", _
             "LanguageGUID", _
             "LanguageDescription")

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Image
        Me.WriteImage(project.GetFrameworkCode)

    End Sub

    ''' <summary>
    ''' Writes a References element for a non-Nothing project, with one Reference per entry holding
    ''' a Properties element and a fixed image index.
    ''' </summary>
    Private Sub WriteReferences(ByVal project As ProjectInfo)

        Dim referenceType As String

        If Not (project Is Nothing) Then

            ' References tag
            Me._writer.WriteStartElement(ReferencesTag)

            ' References
            Dim references As List(Of ReferenceInfo) = project.References
            If Not (references Is Nothing) Then

                For Each reference As ReferenceInfo In references

                    ' One Reference

                    ' Reference tag
                    Me._writer.WriteStartElement(ReferenceTag)

                    ' Properties tag
                    Me._writer.WriteStartElement(PropertiesTag)

                    ' Properties
                    Me.WriteValue(ItemNameProperty, reference.AssemblyName)
                    Me.WriteValue(FileNameProperty, reference.GetPath(Definitions.NameKind.a))
                    Me.WriteValue(FullPathProperty, reference.GetPath(Definitions.NameKind.b))
                    ' Description
                    On Error Resume Next
                    ' Between On Error Resume Next and On Error GoTo 0, a failing property read or
                    ' write is skipped and the next line runs, so one unreadable value does not
                    ' lose the rest. Errors after GoTo 0 propagate to ExecuteOnItem, which
                    ' cancels.
                    Me.WriteValue("Description", reference.Description)

                    Me.WriteValue("StrongName", reference.StrongName)
                    Me.WriteValue("CopyLocal", reference.CopyLocal.ToString)
                    Me.WriteValue("Identity", reference.Identity)
                    Me.WriteValue("Culture", reference.Culture)
                    Me.WriteValue("Version", reference.Version)
                    Me.WriteValue("MajorVersion", reference.MajorVersion.ToString)
                    Me.WriteValue("MinorVersion", reference.MinorVersion.ToString)
                    Me.WriteValue("BuildNumber", reference.BuildNumber.ToString)
                    Me.WriteValue("RevisionNumber", reference.RevisionNumber.ToString)
                    On Error GoTo 0

                    ' Type
                    referenceType = Me.GetReferenceTypeName(reference.Kind)
                    ' A reference kind that GetReferenceTypeName does not map is written as an
                    ' empty Type value.
                    Me.WriteValue(TypeProperty, referenceType)

                    ' End properties tag
                    Me._writer.WriteEndElement()

                    ' Image
                    Me.WriteImage(250)

                    ' End tag Reference
                    Me._writer.WriteEndElement()

                Next reference

            End If

            ' End tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Get the string given the enum
    ''' </summary>
    Private Function GetReferenceTypeName(ByVal kind As Definitions.ReferenceType) As String

        Dim typeName As String

        Select Case kind

            Case Definitions.ReferenceType.c
                typeName = "ActiveX"
            Case Definitions.ReferenceType.b
                typeName = "Assembly"
            Case Definitions.ReferenceType.e
                typeName = "ClientProject"
            Case Definitions.ReferenceType.d
                typeName = "WebConfig"
            ' Kinds without a case return an empty string rather than raising an error.
            Case Else
                typeName = ""
        End Select

        Return typeName

    End Function


    ''' <summary>
    ''' Writes WebReferences only when the project has a web references folder. Each child item
    ''' becomes a WebReference with its raw DTE properties and a Files list of its own child items,
    ''' both gathered with ChildRelation.a.
    ''' </summary>
    Private Sub WriteWebReferences(ByVal project As ProjectInfo)

        If Not (project Is Nothing) Then

            ' Get web reference
            Dim webReferencesFolder As ProjectItemWrapper = project.WebReferencesFolder
            If Not (webReferencesFolder Is Nothing) Then

                ' WebReferences tag
                Me._writer.WriteStartElement(WebReferencesTag)

                Dim webReferences As List(Of ProjectItemWrapper) = webReferencesFolder.GetChildItems(Definitions.ChildRelation.a)
                If Not (webReferences Is Nothing) Then

                    For Each webReference As ProjectItemWrapper In webReferences

                        ' WebReference tag
                        Me._writer.WriteStartElement(WebReferenceTag)

                        ' Properties tag
                        Me._writer.WriteStartElement(PropertiesTag)

                        ' Properties
                        Me.WriteProperties(webReference.Properties, PropertyValueMode.Enumerated)

                        ' End properties tag
                        Me._writer.WriteEndElement()

                        ' Files tag
                        Me._writer.WriteStartElement(FilesTag)

                        Dim files As List(Of ProjectItemWrapper) = webReference.GetChildItems(Definitions.ChildRelation.a)
                        If Not (files Is Nothing) Then

                            For Each file As ProjectItemWrapper In files

                                ' File tag
                                Me._writer.WriteStartElement(FileTag)

                                ' Properties tag
                                Me._writer.WriteStartElement(PropertiesTag)

                                ' Properties
                                Me.WriteProperties(file.Properties, PropertyValueMode.Enumerated)

                                ' End properties tag
                                Me._writer.WriteEndElement()

                                ' End tag File
                                Me._writer.WriteEndElement()

                            Next
                        End If

                        ' End tag Files
                        Me._writer.WriteEndElement()

                        ' End tag WebReference
                        Me._writer.WriteEndElement()

                    Next
                End If

                ' End tag WebReferences
                Me._writer.WriteEndElement()

            End If
        End If

    End Sub

    ''' <summary>
    ''' The Imports element is written even for a Nothing project or a Nothing list, then empty;
    ''' each import name becomes an Import element with the name as its text.
    ''' </summary>
    Private Sub WriteImports(ByVal project As ProjectInfo)

        ' Imports tag
        Me._writer.WriteStartElement(ImportsTag)

        ' Imports
        If Not (project Is Nothing) Then

            Dim importNames As List(Of String) = project.[Imports]
            If Not (importNames Is Nothing) Then

                For Each importName As String In importNames

                    ' One Import
                    Me._writer.WriteElementString(ImportTag, importName)

                Next

            End If
        End If

        ' End tag
        Me._writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Maps the item kind to one of the sub type strings, writing Other for any kind not listed.
    ''' </summary>
    Private Sub WriteSubType(ByVal item As ProjectItemWrapper)

        Dim subType As String

        Select Case item.ItemKind

            Case Definitions.ItemKind.b
                subType = CodeSubType

            Case Definitions.ItemKind.c
                subType = FormSubType

            Case Definitions.ItemKind.d
                subType = UserControlSubType

            Case Definitions.ItemKind.e
                subType = ComponentSubType

            Case Definitions.ItemKind.f
                subType = AspxCodeBehindSubType

            Case Else
                subType = OtherSubType

        End Select

        Me.WriteValue(SubTypeProperty, subType)

    End Sub

    Private Sub WriteComponents(ByVal components As NamedItemList)

        ' "Components" tag
        Me._writer.WriteStartElement(ComponentsTag)

        ' Value
        If Not (components Is Nothing) Then

            ' The loop converts each list entry to ControlWrapper; each component gets its
            ' properties and a fixed image index inside a Component element.
            For Each component As ControlWrapper In components

                ' "Component" tag
                Me._writer.WriteStartElement(ComponentSubType)

                ' Value
                Me.WriteComponentProperties(component)

                ' Image
                Me.WriteImage(136)

                ' End "Component" tag
                Me._writer.WriteEndElement()

            Next

        End If

        ' "Components" end tag
        Me._writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Writes Name and the component type's full name, then every editable property that
    ''' ComboSource finds for that type, read from the live component and turned into text with
    ''' ToString.
    ''' </summary>
    Private Sub WriteComponentProperties(ByVal component As ControlWrapper)

        If Not (component Is Nothing) Then

            ' Properties tag
            Me._writer.WriteStartElement(PropertiesTag)

            ' Get all publics properties from this object and from IComponent
            Dim descriptors As Dictionary(Of String, PropertyDescriptorItem) = Nothing
            Dim source As ComboSource = Nothing
            Dim componentType As System.Type = component.ComponentType
            Dim value As Object
            source = New ComboSource(Me.Host, componentType)

            ' Types of objects
            descriptors = source.GetProperties(Definitions.PropertyScope.All, Definitions.PropertyFilter.Editable, Definitions.NamesMode.Exclude, Definitions.TabIndexMode.Exclude, Definitions.ExpansionMode.None)

            ' Type
            Me.WriteValue(ItemNameProperty, component.Name)
            Me.WriteValue(ItemTypeProperty, componentType.FullName)

            ' Properties
            If Not (descriptors Is Nothing) Then

                For Each descriptor As PropertyDescriptorItem In descriptors.Values

                    Dim propertyName As String = ""
                    Try
                        propertyName = descriptor.Name
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then Throw
                    End Try

                    ' If a property has no name, it's certainly an indexed property
                    If (propertyName <> "") And (propertyName <> ItemNameProperty) Then

                        ' Get value, prevents from error:
                        value = Nothing
                        Try
                            ' A property whose read fails is still written, with an empty value,
                            ' instead of being left out.
                            value = descriptor.ReadValue(component.Component)
                        Catch ex As Exception
                            If FilterHelper.IsFatalException(ex) Then Throw
                        End Try

                        ' Get Value as string
                        Dim valueText As String = ""
                        If Not value Is Nothing Then
                            ' A Char holding NUL is written as empty text because XML 1.0 cannot
                            ' carry that character; any other value uses ToString and falls back
                            ' to empty text if ToString throws.
                            If Not TypeOf (value) Is Char OrElse CType(value, Char) <> Chr(0) Then
                                Try
                                    valueText = value.ToString
                                Catch ex As Exception
                                    If FilterHelper.IsFatalException(ex) Then Throw
                                End Try
                            End If
                        End If

                        ' Write the property
                        Me.WriteValue(propertyName, valueText)

                    End If
                Next descriptor
            End If

            ' End properties tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Wraps a list of code elements in CodeElements. Each child goes through WriteCodeElement,
    ''' which calls back here for namespaces and types, so the XML nesting mirrors the code nesting.
    ''' </summary>
    Private Sub WriteCodeElements(ByVal elements As List(Of CodeModelItem))

        ' CodeElements tag
        Me._writer.WriteStartElement(CodeElementsTag)

        If Not (elements Is Nothing) Then

            For Each element As CodeModelItem In elements
                Me.WriteCodeElement(element)
            Next

        End If

        ' End CodeElements tag
        Me._writer.WriteEndElement()

    End Sub

    Private Sub WriteCodeElement(ByVal element As CodeModelItem)

        Dim writeIt As Boolean

        If Not element Is Nothing Then

            ' Get if we write this element or not
            writeIt = Me.MustWrite(element)
            ' A rejected element is left out together with everything nested under it, because its
            ' children are only written inside its own CodeElement.
            If writeIt Then

                ' CodeElement tag
                Me._writer.WriteStartElement(CodeElementTag)

                ' Value
                If element.IsCodeTypeElement Then

                    ' Type
                    Me.WriteTypeElement(element)
                Else

                    ' Non-type elements are dispatched by kind; a kind with no case here still
                    ' produces a CodeElement element with no content.
                    Select Case element.GetKind

                        Case AddInSupport.DeclarationKind.ImportStatement

                            ' Import
                            Me.WriteImport(element)

                        Case AddInSupport.DeclarationKind.Namespace

                            ' Namespace
                            Me.WriteNamespace(element)

                        Case AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration

                            ' Method
                            Me.WriteMethod(element, OverloadScope.Overloadable)

                        ' Properties use the overload without a method keyword, so no MethodKind
                        ' value is written for them.
                        Case AddInSupport.DeclarationKind.Property

                            ' Property
                            Me.WriteMember(element, ParametersOption.Include, OverloadScope.Overloadable)

                        Case AddInSupport.DeclarationKind.ClassConstant, AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.ModuleConstant, _
                             AddInSupport.DeclarationKind.ModuleField, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.StructField, _
                             AddInSupport.DeclarationKind.EnumMember

                            ' Constant, field or enum item
                            Me.WriteVariable(element)

                        Case AddInSupport.DeclarationKind.Event

                            ' Event
                            Me.WriteEvent(element)

                    End Select

                End If

                Me._writer.WriteEndElement()

            End If

        End If

    End Sub

    ''' <summary>
    ''' A Nothing list writes nothing, while an empty list writes an empty Parameters element. Each
    ''' parameter is wrapped in its Parameter element here, because WriteParameter writes only the
    ''' content.
    ''' </summary>
    Private Sub WriteParameters(ByVal parameters As List(Of CodeModelItem))
        If Not (parameters Is Nothing) Then
            ' Parameters tag
            Me._writer.WriteStartElement(ParametersTag)

            ' Parameters
            For Each parameter As CodeModelItem In parameters
                Me._writer.WriteStartElement(ParameterTag)
                Me.WriteParameter(parameter)
                Me._writer.WriteEndElement()
            Next

            ' End tag
            Me._writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Writes only the inner content; WriteAttributes supplies the surrounding Attribute element.
    ''' </summary>
    Private Sub WriteAttribute(ByVal element As CodeModelItem)
        If Not (element Is Nothing) Then
            Me.WriteAttributeProperties(element)
        End If
    End Sub

    ''' <summary>
    ''' Import statements get only Kind, Name and the alias from GetCodeImport, followed by a fixed
    ''' image index.
    ''' </summary>
    Private Sub WriteImport(ByVal element As CodeModelItem)

        If Not element Is Nothing Then

            ' Properties
            Me._writer.WriteStartElement(PropertiesTag)

            Me.WriteKind(element)
            Me.WriteValue(NameProperty, element.Name(AddInSupport.AttributeNameKind.a))
            Me.WriteValue(AliasProperty, element.GetCodeImport.Alias)

            ' End of properties
            Me._writer.WriteEndElement()

            ' Image
            Me.WriteImage(151)

        End If
    End Sub

    ''' <summary>
    ''' Writes the namespace's properties and then recurses into its children, so nested namespaces
    ''' and types appear inside it.
    ''' </summary>
    Private Sub WriteNamespace(ByVal element As CodeModelItem)

        If Not element Is Nothing Then

            ' Declaration
            Me.WriteNamespaceProperties(element)

            ' Code
            Me.WriteCodeElements(element.GetChildren(AddInSupport.SearchScope.a, Definitions.ChildQuery.b))

        End If
    End Sub

    ''' <summary>
    ''' For a type element, writes in order its comment lines, properties, attributes, the
    ''' kind-specific base and interface lists, and finally its members through WriteCodeElements.
    ''' </summary>
    Private Sub WriteTypeElement(ByVal element As CodeModelItem)

        Dim baseTypes, interfaces As List(Of CodeModelItem)

        If Not (element Is Nothing) Then

            If element.IsCodeTypeElement Then

                ' Comment lines
                Me.WriteCommentLines(element)

                ' Properties
                Me.WriteTypeProperties(element)

                ' Attributes
                Me.WriteAttributes(element.GetAttributes)

                ' Bases and Implemented Interfaces
                Select Case element.GetKind
                    ' baseTypes and interfaces start as Nothing and are set only by the cases
                    ' below. Classes get both lists, structures only interfaces, and interfaces
                    ' only bases. Delegates get Parameters instead, and other type kinds get
                    ' neither list.
                    Case AddInSupport.DeclarationKind.Delegate
                        ' Delegate
                        Me.WriteParameters(element.Parameters)
                    Case AddInSupport.DeclarationKind.Class
                        ' Classes
                        baseTypes = element.GetBaseTypes(Definitions.ChildQuery.a)
                        interfaces = element.GetImplementedInterfaces(Definitions.ChildQuery.a)
                    Case AddInSupport.DeclarationKind.Structure
                        ' Structures
                        interfaces = element.GetImplementedInterfaces(Definitions.ChildQuery.a)
                    Case AddInSupport.DeclarationKind.Interface
                        ' Interfaces
                        baseTypes = element.GetBaseTypes(Definitions.ChildQuery.a)
                End Select

                ' Bases
                If Not baseTypes Is Nothing Then
                    Me.WriteTypeList(baseTypes, BasesTag, BaseTag)
                End If

                ' Implemented interfaces
                If Not interfaces Is Nothing Then
                    Me.WriteTypeList(interfaces, ImplementedInterfacesTag, ImplementedInterfaceTag)
                End If

                ' Code
                Me.WriteCodeElements(element.GetChildren(AddInSupport.SearchScope.a, Definitions.ChildQuery.b))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Events get comment lines, properties with modifiers, and attributes; unlike most other
    ''' elements, no image is written for them.
    ''' </summary>
    Private Sub WriteEvent(ByVal element As CodeModelItem)
        If Not (element Is Nothing) Then
            ' Comment lines
            Me.WriteCommentLines(element)

            ' Properties
            Me.WriteEventProperties(element)

            ' Attributes
            Me.WriteAttributes(element.GetAttributes)
        End If
    End Sub

    ''' <summary>
    ''' Used for constants, fields and enum members: comment lines, properties including the
    ''' initializer, and attributes.
    ''' </summary>
    Private Sub WriteVariable(ByVal element As CodeModelItem)
        If Not (element Is Nothing) Then
            ' Comment lines
            Me.WriteCommentLines(element)

            ' Properties
            Me.WriteVariableProperties(element)

            ' Attributes
            Me.WriteAttributes(element.GetAttributes)
        End If
    End Sub

    Private Sub WriteMethod(ByVal element As CodeModelItem, ByVal scope As OverloadScope)
        If Not (element Is Nothing) Then
            ' The element's declaration keyword is written as MethodKind, which tells methods
            ' apart from properties, since properties pass an empty kind.
            Dim methodKind As String = element.GetDeclarationKeyword
            Me.WriteMember(element, methodKind, ParametersOption.Include, scope)
        End If
    End Sub

    Private Sub WriteMember(ByVal element As CodeModelItem, ByVal parameterOption As ParametersOption, ByVal scope As OverloadScope)
        If Not (element Is Nothing) Then
            ' An empty method kind makes WriteMemberProperties skip the MethodKind value.
            Me.WriteMember(element, "", parameterOption, scope)
        End If
    End Sub

    ''' <summary>
    ''' Shared by methods and properties: writes comment lines, properties, attributes and, when
    ''' parameterOption is Include, the parameter list, in that order.
    ''' </summary>
    Private Sub WriteMember(ByVal element As CodeModelItem, ByVal methodKind As String, ByVal parameterOption As ParametersOption, ByVal scope As OverloadScope)

        If Not (element Is Nothing) Then

            ' Comment lines
            Me.WriteCommentLines(element)

            ' Properties
            Me.WriteMemberProperties(element, methodKind, scope)

            ' Attributes
            Me.WriteAttributes(element.GetAttributes)

            ' Parameters
            If parameterOption = ParametersOption.Include Then
                Me.WriteParameters(element.Parameters)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one parameter's properties and attributes; the caller writes the surrounding
    ''' Parameter element.
    ''' </summary>
    Private Sub WriteParameter(ByVal element As CodeModelItem)
        If Not (element Is Nothing) Then
            ' Properties
            Me.WriteParameterProperties(element)

            ' Attributes
            Me.WriteAttributes(element.GetAttributes)
        End If
    End Sub

    ''' <summary>
    ''' Attribute content: the common properties plus the attribute's value text, then the element's
    ''' own glyph as its image.
    ''' </summary>
    Private Sub WriteAttributeProperties(ByVal element As CodeModelItem)

        If Not (element Is Nothing) Then

            ' Properties tag
            Me._writer.WriteStartElement(PropertiesTag)

            ' Properties
            Me.WriteCommonProperties(element)
            Me.WriteValue(ValueProperty, element.GetAttributeValue)

            ' End properties tag
            Me._writer.WriteEndElement()

            ' Image
            Me.WriteImage(element.GetGlyph)

        End If
    End Sub

    ''' <summary>
    ''' Namespaces write only the common properties and a fixed image index; their children are
    ''' written by WriteNamespace.
    ''' </summary>
    Private Sub WriteNamespaceProperties(ByVal element As CodeModelItem)

        If Not (element Is Nothing) Then

            ' Properties tag
            Me._writer.WriteStartElement(PropertiesTag)

            ' Properties
            Me.WriteCommonProperties(element)

            ' End properties tag
            Me._writer.WriteEndElement()

            ' Image
            Me.WriteImage(152)

        End If
    End Sub

    Private Sub WriteTypeProperties(ByVal element As CodeModelItem)

        Dim kind As AddInSupport.DeclarationKind
        Dim isAbstract As String

        ' Properties tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteCommonProperties(element)
        Me.WriteValue(IsShadowsProperty, element.IsShadows.ToString)
        Me.WriteValue(NamespaceProperty, element.FullNamespaceName)

        ' MethodKind
        kind = element.GetKind
        Select Case kind

            ' Only classes get IsAbstract and only delegates get MethodKind; other type kinds
            ' write just the common values, IsShadows and Namespace.
            Case AddInSupport.DeclarationKind.Class
                ' Class
                isAbstract = element.IsAbstractMember.ToString
                If isAbstract <> "" Then
                    Me.WriteValue(IsAbstractProperty, isAbstract)
                End If

            Case AddInSupport.DeclarationKind.Delegate
                ' Delegate
                Dim memberKind As AddInSupport.MemberRole = element.GetMemberKind
                ' A delegate's MethodKind is looked up with DeclarationKind.Method, the kind that
                ' WriteCodeElement uses for methods.
                Dim kindText As String = CodeModelItem.GetKindText(Me.Host, AddInSupport.DeclarationKind.Method, element.GetLanguage, memberKind)
                Me.WriteValue(MethodKindProperty, kindText)

        End Select

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Image
        Me.WriteImage(element.GetGlyph)

    End Sub

    Private Sub WriteEventProperties(ByVal element As CodeModelItem)

        ' Properties Tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteCommonProperties(element)

        ' Events share WriteModifiers with methods and properties, so the same six modifier flags
        ' appear for them.
        Me.WriteModifiers(element)

        ' End properties tag
        Me._writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Variables do not go through WriteModifiers, so IsStatic and IsShadows are written here
    ''' directly, along with the initializer text and IsConstant.
    ''' </summary>
    Private Sub WriteVariableProperties(ByVal element As CodeModelItem)

        ' Properties Tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteCommonProperties(element)
        Me.WriteValue(InitExpressionProperty, element.GetInitializerText)
        Me.WriteValue(IsConstantProperty, element.IsConstantVariable.ToString)
        Me.WriteValue(IsStaticProperty, element.IsSharedMember.ToString)
        Me.WriteValue(IsShadowsProperty, element.IsShadows.ToString)

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Image
        Me.WriteImage(element.GetGlyph)

    End Sub

    Private Sub WriteModifiers(ByVal element As CodeModelItem)

        If Not (element Is Nothing) Then

            Me.WriteValue(IsStaticProperty, element.IsSharedMember.ToString)
            Me.WriteValue(IsShadowsProperty, element.IsShadows.ToString)
            ' IsOverridable comes from CanBeModified with RefactorMode.a rather than from a
            ' separate overridable flag.
            Me.WriteValue(IsOverridableProperty, element.CanBeModified(Definitions.RefactorMode.a).ToString)
            Me.WriteValue(IsAbstractProperty, element.IsAbstractMember.ToString)
            Me.WriteValue(IsOverridesProperty, element.IsOverrides.ToString)
            Me.WriteValue(IsNotOverridableProperty, element.IsNotOverridable.ToString)

        End If
    End Sub

    Private Sub WriteMemberProperties(ByVal element As CodeModelItem, ByVal methodKind As String, ByVal scope As OverloadScope)

        Dim kind As AddInSupport.DeclarationKind

        ' Properties Tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteCommonProperties(element)

        ' Property Get and Property Set access
        kind = element.GetKind
        ' Getter and setter access levels are written only for properties, and only for accessors
        ' that the element returns; each is then still subject to WriteAccess skipping NotSet.
        If kind = AddInSupport.DeclarationKind.Property Then

            ' Get
            Dim getter As CodeModelItem = element.GetGetterMember
            If Not getter Is Nothing Then
                Me.WriteAccess(GetterAccessProperty, getter.GetAccessLevel, element.GetLanguage)
            End If

            ' Set
            Dim setter As CodeModelItem = element.GetSetterMember
            If Not setter Is Nothing Then
                Me.WriteAccess(SetterAccessProperty, setter.GetAccessLevel, element.GetLanguage)
            End If

        End If

        ' Property declaration: read, write, readwrite
        If kind = AddInSupport.DeclarationKind.Property Then
            ' The first matching check wins, in the order ReadOnly, WriteOnly, read-write; if none
            ' matches, no ReadWrite element is written. The read-write case writes the text
            ' ReadWrite, the same string as the element name.
            If element.IsReadOnlyProperty Then
                Me.WriteValue(ReadWriteProperty, "ReadOnly")
            ElseIf element.IsWriteOnlyProperty Then
                Me.WriteValue(ReadWriteProperty, "WriteOnly")
            ElseIf element.IsReadWriteProperty Then
                Me.WriteValue(ReadWriteProperty, ReadWriteProperty)
            End If
        End If

        ' Method kind (function, sub)
        If methodKind <> "" Then
            Me.WriteValue(MethodKindProperty, methodKind)
        End If

        ' Method kind (overload)
        If scope = OverloadScope.Overloadable Then
            ' Both callers in WriteCodeElement pass Overloadable, so IsOverloaded is written for
            ' every method and property reached from there.
            Me.WriteValue(IsOverloadedProperty, element.IsOverloadedMember.ToString)
        End If

        Me.WriteModifiers(element)

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Image
        Me.WriteImage(element.GetGlyph)

    End Sub

    ''' <summary>
    ''' Parameters write the common properties plus their Modifiers text and a fixed image index.
    ''' </summary>
    Private Sub WriteParameterProperties(ByVal element As CodeModelItem)

        ' Properties Tag
        Me._writer.WriteStartElement(PropertiesTag)

        ' Properties
        Me.WriteCommonProperties(element)
        Me.WriteValue(ModifiersProperty, element.Modifiers)

        ' End properties tag
        Me._writer.WriteEndElement()

        ' Image
        Me.WriteImage(202)

    End Sub

    Private Sub WriteCommentLines(ByVal element As CodeModelItem)

        If Not (element Is Nothing) Then

            ' CommentLines tag
            Me._writer.WriteStartElement(CommentLinesTag)

            ' Comment lines
            Dim lines As List(Of String) = element.GetTextLines(Definitions.ElementQuery.b, Definitions.ClearMode.b)
            ' GetTextLines must return a list rather than Nothing, since the loop reads it
            ' directly; each line becomes its own CommentLine element.
            For Each line As String In lines

                ' A comment line
                Me._writer.WriteElementString(CommentLineTag, line)

            Next

            ' End CommentLines tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Maps a declaration kind to a display label. Constants and fields of classes, structures and
    ''' modules share the labels Constant and Field, and any unlisted kind gives Unknown.
    ''' </summary>
    Private Function GetKindName(ByVal kind As AddInSupport.DeclarationKind, ByVal language As ExecutionFlags) As String

        Dim kindName As String

        ' Label
        Select Case kind

            Case AddInSupport.DeclarationKind.ImportStatement
                ' Import statements are labelled by language: Using for ExecutionFlags.Option4 and
                ' Import for Option2; for any other language flag, kindName stays Nothing.
                Select Case language
                    Case ExecutionFlags.Option4
                        kindName = "Using"
                    Case ExecutionFlags.Option2
                        kindName = "Import"
                End Select

            Case AddInSupport.DeclarationKind.Namespace
                kindName = "Namespace"

            Case AddInSupport.DeclarationKind.Class
                kindName = "Class"

            Case AddInSupport.DeclarationKind.Structure
                kindName = "Struct"

            Case AddInSupport.DeclarationKind.Module
                kindName = "Module"

            Case AddInSupport.DeclarationKind.Enum
                kindName = "Enum"

            Case AddInSupport.DeclarationKind.Interface
                kindName = "Interface"

            Case AddInSupport.DeclarationKind.Delegate
                kindName = "Delegate"

            Case AddInSupport.DeclarationKind.Event
                kindName = "Event"

            Case AddInSupport.DeclarationKind.Property
                kindName = "Property"

            Case AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration
                kindName = "Method"

            Case AddInSupport.DeclarationKind.ClassConstant
                kindName = "Constant"

            Case AddInSupport.DeclarationKind.ClassField
                kindName = "Field"

            Case AddInSupport.DeclarationKind.StructConstant
                kindName = "Constant"

            Case AddInSupport.DeclarationKind.StructField
                kindName = "Field"

            Case AddInSupport.DeclarationKind.ModuleConstant
                kindName = "Constant"

            Case AddInSupport.DeclarationKind.ModuleField
                kindName = "Field"

            Case AddInSupport.DeclarationKind.EnumMember
                kindName = "Enum Item"

            Case AddInSupport.DeclarationKind.Attribute
                kindName = "Attribute"

            Case AddInSupport.DeclarationKind.Parameter
                kindName = "Parameter"

            Case Else
                kindName = "Unknown"

        End Select

        Return kindName

    End Function


    ''' <summary>
    ''' Write the kind of a CodeElement
    ''' </summary>
    ''' <param name="element">CodeElement information</param>
    Private Sub WriteKind(ByVal element As CodeModelItem)

        Dim kind As AddInSupport.DeclarationKind = element.GetKind
        ' The label depends on both the kind and the element's language, which GetKindName needs
        ' for import statements.
        Dim kindName As String = Me.GetKindName(kind, element.GetLanguage)
        Me.WriteValue(KindProperty, kindName)

    End Sub

    ''' <summary>
    ''' Writes the values shared by every code element: Name, FullName, the doc comment twice, Kind,
    ''' Declaration, Access and, when the element has a type, three forms of its type name.
    ''' </summary>
    Private Sub WriteCommonProperties(ByVal element As CodeModelItem)
        If Not (element Is Nothing) Then

            ' Properties
            Me.WriteValue(NameProperty, element.Name(AddInSupport.AttributeNameKind.a))
            Me.WriteValue(FullNameProperty, element.FullName)
            Dim typeFullName, typeAliasedName, typeName As String

            ' XML doc comment
            Dim docComment As String = element.GetDocComment
            ' The doc comment is written once as escaped text under DocComment, and once parsed as
            ' XML under XmlDocComment, where its tags become real child elements.
            Me.WriteValue(DocCommentProperty, docComment)
            Me.WriteDocComment(XmlDocCommentProperty, docComment)

            ' Kind
            Me.WriteKind(element)

            ' Declaration
            Me.WriteValue(DeclarationProperty, element.GetDeclarationText(AddInSupport.DeclarationKind.ImportStatement))

            ' Access
            Me.WriteAccess(AccessProperty, element.GetAccessLevel, element.GetLanguage)

            ' datatype
            typeFullName = element.GetTypeName(Definitions.TypeFormat.b)

            ' All three type values are skipped when GetTypeName returns an empty string;
            ' otherwise TypeName and TypeAliasedName are both derived from the full name with the
            ' element's language.
            If typeFullName <> "" Then
                typeName = StringHelpers.RemoveQualifierBefore(typeFullName, element.GetLanguage)
                typeAliasedName = ReflectionHelper.ResolveQualifiedName(typeFullName, element.GetLanguage)
                Me.WriteValue(TypeFullNameProperty, typeFullName)
                Me.WriteValue(TypeNameProperty, typeName)
                Me.WriteValue(TypeAliasedNameProperty, typeAliasedName)
            End If

        End If
    End Sub

    Private Sub WriteAccess(ByVal propertyName As String, ByVal access As AddInSupport.AccessLevel, ByVal language As ExecutionFlags)
        ' An access level of NotSet writes nothing; otherwise the keyword that LanguageSyntax
        ' gives for that level and language is written.
        If access <> AddInSupport.AccessLevel.NotSet Then
            Dim accessText As String = LanguageSyntax.GetAccessModifier(access, language)
            Me.WriteValue(propertyName, accessText)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing list writes nothing, while an empty list writes an empty Attributes element; each
    ''' attribute is wrapped in its own Attribute element here.
    ''' </summary>
    Private Sub WriteAttributes(ByVal attributes As List(Of CodeModelItem))

        ' "Attributes"
        If Not (attributes Is Nothing) Then

            ' "Attributes" tag
            Me._writer.WriteStartElement(AttributesTag)

            For Each attribute As CodeModelItem In attributes

                ' "Attribute" tag
                Me._writer.WriteStartElement(AttributeTag)

                ' "Attribute"
                Me.WriteAttribute(attribute)

                ' End "Attribute tag"
                Me._writer.WriteEndElement()

            Next

            ' End "Attributes" tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Used for both Bases and ImplementedInterfaces: listTag wraps the list, and each type gets an
    ''' itemTag element with a Properties child holding only Name and FullName, without an image.
    ''' </summary>
    Private Sub WriteTypeList(ByVal types As List(Of CodeModelItem), ByVal listTag As String, ByVal itemTag As String)

        If Not (types Is Nothing) Then

            ' Tag opening
            Me._writer.WriteStartElement(listTag)

            ' Properties
            For Each typeElement As CodeModelItem In types

                ' Item begin tag
                Me._writer.WriteStartElement(itemTag)

                ' Property
                Me._writer.WriteStartElement(PropertiesTag)
                Me.WriteValue("Name", typeElement.Name(AddInSupport.AttributeNameKind.a))
                Me.WriteValue(FullNameProperty, typeElement.FullName)
                Me._writer.WriteEndElement()

                ' Item end tag
                Me._writer.WriteEndElement()

            Next

            ' Closing tag
            Me._writer.WriteEndElement()

        End If

    End Sub

    ''' <summary>
    ''' Write the options of a project or project item
    ''' </summary>
    ''' <param name="properties">Options</param>
    ''' <param name="mode">How the values are converted</param>
    ''' <param name="excludedNames">Options that are not written</param>
    Private Sub WriteProperties(ByVal properties As EnvDTE.Properties, ByVal mode As PropertyValueMode, ByVal ParamArray excludedNames() As String)

        ' Reads every DTE property and writes each one that has a name and a plain value as an
        ' element named after the property. mode picks the text conversion; GetEnumeratorSafe is
        ' checked first, and if enumeration cannot start, no property is written.
        If Not (properties Is Nothing) Then

            ' Get properties and exclude unreadable properties
            If FilterHelper.GetEnumeratorSafe(Me.Host, properties, Definitions.ErrorPolicy.Silent) IsNot Nothing Then

                Dim feasible As Boolean

                For Each dteProperty As EnvDTE.Property In properties

                    Dim value As Object
                    Dim valueType As System.Type
                    Dim propertyName As String = ""
                    Dim valueText As String

                    Try
                        ' A name that cannot be read stays empty, and the property is then
                        ' skipped.
                        propertyName = dteProperty.Name
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then Throw
                    End Try

                    ' If a property has no name, it's certainly an indexed property
                    If propertyName <> "" Then

                        ' Write one property
                        feasible = False
                        valueText = ""
                        Try
                            value = dteProperty.Value

                            ' If value is nothing, exit
                            If Not (value Is Nothing) Then

                                ' If it's an object, exit
                                valueType = value.GetType
                                ' COM objects and arrays are skipped with feasible left False,
                                ' since their ToString would give a type name rather than a value.
                                If valueType.IsCOMObject Then Exit Try
                                If valueType.IsArray Then Exit Try

                                ' OK found a feasible property
                                feasible = True

                                ' feasible is already True here, so a conversion that throws still
                                ' writes the property with empty text; for example, an
                                ' ApplicationException from FormatEnumValue leaves valueText
                                ' empty.
                                Select Case mode

                                    Case PropertyValueMode.Mapped
                                        ' Project options
                                        valueText = Me.FormatProjectPropertyValue(propertyName, value)

                                    Case PropertyValueMode.Enumerated
                                        ' Project item options
                                        valueText = Me.FormatItemPropertyValue(propertyName, value)

                                    Case PropertyValueMode.Plain
                                        valueText = value.ToString

                                End Select

                            End If

                        Catch ex As Exception
                            If FilterHelper.IsFatalException(ex) Then Throw
                        End Try


                        ' Write if not excluded
                        If feasible Then
                            ' Array.IndexOf compares strings ordinally and case-sensitively, so
                            ' excluding FileName does not hide a property named filename. With no
                            ' exclusions passed, the ParamArray is empty and nothing is excluded.
                            If Array.IndexOf(Of String)(excludedNames, propertyName) < 0 Then
                                Me.WriteValue(propertyName, valueText)
                            End If
                        End If

                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Write a property
    ''' </summary>
    ''' <param name="name">Name</param>
    ''' <param name="value">Value</param>
    Private Sub WriteValue(ByVal name As String, ByVal value As String)

        ' The name becomes the element name and the value its escaped text, so every name passed
        ' here, including DTE and designer property names, must be a valid XML name.
        Me._writer.WriteElementString(name, value)

    End Sub

    ''' <summary>
    ''' Get the proper filename to save the image in the export directory
    ''' </summary>
    ''' <param name="imageIndex">Image index</param>
    Protected Function GetImageFileName(ByVal imageIndex As Integer) As String

        ' For index 136 this gives Image136.png; because the name depends only on the index,
        ' SaveImage can recognise files it has already written.
        Return "Image" & imageIndex.ToString & ".png"

    End Function

    ''' <summary>
    ''' Write an image and its file name
    ''' </summary>
    ''' <param name="imageIndex">Image index</param>
    Private Sub WriteImage(ByVal imageIndex As Integer)

        Dim imageFileName As String

        ' With no images folder nothing is written. Index 0 writes a fixed placeholder name and
        ' saves no file; any other index writes and saves ImageN.png.
        If Me._imagesFolder <> "" Then

            ' Image
            If imageIndex = 0 Then
                ' No image file
                Me._writer.WriteElementString(ImageFileNameTag, "ImageMissingReportIt.png")
            Else
                ' Get image file name
                imageFileName = GetImageFileName(imageIndex)

                ' Write the filename
                Me._writer.WriteElementString(ImageFileNameTag, imageFileName)

                ' Write the image
                SaveImage(imageFileName, imageIndex)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Save an image to the disk
    ''' </summary>
    ''' <param name="fileName">Image File Name (without path)</param>
    ''' <param name="imageIndex">Image index in Image-list responsible of the generation of the image</param>
    Protected Sub SaveImage(ByVal fileName As String, ByVal imageIndex As Integer)

        Dim imagePath As String
        Dim image As System.Drawing.Image

        imagePath = IO.Path.Combine(Me._imagesFolder, fileName)
        ' An existing file is kept, so each image index is saved at most once per folder.
        ' Otherwise the image is taken by index from the host theme's general image list, whose
        ' indexer throws for an index outside the list.
        If Not (FileHelper.FileExists(Me.Host, imagePath, Definitions.FileOptions.a)) Then

            ' File doesn't exists. Write it now.

            ' Get image
            image = Me.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(imageIndex)

            ' Save image on disk
            image.Save(imagePath, System.Drawing.Imaging.ImageFormat.Png)

        End If

    End Sub

    ''' <summary>
    ''' Write a doc comment
    ''' </summary>
    ''' <param name="elementName">Name of the comment. Can be "DocComment" or "XmlDocComment"</param>
    ''' <param name="xmlText">XML formatted comments</param>
    Private Sub WriteDocComment(ByVal elementName As String, ByVal xmlText As String)

        ' The element is always written, and it stays empty when the text is empty or cannot be
        ' parsed.
        Me._writer.WriteStartElement(elementName)

        If xmlText <> "" Then

            Dim commentDocument As New Xml.XmlDocument
            ' Clearing XmlResolver keeps LoadXml from resolving external DTDs or entities
            ' referenced in the comment text.
            commentDocument.XmlResolver = Nothing
            Try
                ' LoadXml needs one well-formed document, so text such as two sibling top-level
                ' elements throws and leaves the element empty; when it succeeds, WriteContentTo
                ' nests the parsed nodes inside the current element.
                commentDocument.LoadXml(xmlText)
                commentDocument.WriteContentTo(Me._writer)
            Catch ex As Xml.XmlException
            Catch ex As Exception
            End Try

        End If

        Me._writer.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Get Enum Name
    ''' </summary>
    ''' <param name="value">Enum value</param>
    ''' <param name="enumType">Enum Type</param>
    Private Function FormatEnumValue(ByVal value As Object, ByVal enumType As System.Type) As String

        ' Turns a stored value into the enum member name without its type prefix; non-enum types
        ' keep value.ToString.
        Dim text As String = ""
        Dim enumValue As Object

        If Not (value Is Nothing) Then

            ' Value
            text = value.ToString()

            ' Name
            If enumType.IsEnum Then

                ' Enum must be public. See other comment below.
                If Not (enumType.IsPublic) Then
                    ' This throw happens before the Try, so it reaches the caller; in
                    ' WriteProperties, that leaves the property written with empty text.
                    Throw New ApplicationException("Enum " & enumType.FullName & " must be public. Otherwise it can be obfuscated and decoding would not work.")
                End If

                Try
                    ' Can only be run on public enums. If not, probably
                    ' have been obfuscated and so not accessible
                    enumValue = System.Enum.Parse(enumType, text)
                    ' Parsing the text 1 with prjOptionStrict gives prjOptionStrictOn, and
                    ' removing the type name leaves On; a number with no matching member stays
                    ' numeric, for example 9, and keeps no prefix to strip.
                    text = enumValue.ToString

                    ' Remove the enum name before value
                    If text.StartsWith(enumType.Name) Then
                        text = text.Substring(enumType.Name.Length)
                    End If

                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try

            End If


        End If

        Return text

    End Function

    ''' <summary>
    ''' Convert value to enum for projects
    ''' </summary>
    ''' <param name="name">Option Name</param>
    ''' <param name="value">Option Value</param>
    Private Function FormatProjectPropertyValue(ByVal name As String, ByVal value As Object) As String

        ' Only the option names listed below are turned into enum member names; every other
        ' project property keeps value.ToString.
        Dim text As String = ""

        If Not (value Is Nothing) Then

            ' Default value
            text = value.ToString

            Dim optionName As String = name

            Select Case optionName

                Case "AssemblyOriginatorKeyMode"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjOriginatorKeyMode))

                Case "DefaultClientScript"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjScriptLanguage))

                Case "DefaultHTMLPageLayout"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjHTMLPageLayout))

                Case "DefaultTargetSchema"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjTargetSchema))

                Case "OptionCompare"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjCompare))

                Case "OptionExplicit"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjOptionExplicit))

                Case "OptionStrict"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjOptionStrict))

                Case "ProjectType"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjProjectType))

                Case "WebAccessMethod"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjWebAccessMethod))

            End Select

        End If

        Return text

    End Function

    ''' <summary>
    ''' Convert value to enum for project items
    ''' </summary>
    ''' <param name="name">Option name</param>
    ''' <param name="value">Option value</param>
    Private Function FormatItemPropertyValue(ByVal name As String, ByVal value As Object) As String

        Dim text As String = ""

        If Not (value Is Nothing) Then

            ' Default value
            text = value.ToString

            Dim optionName As String = name

            Select Case optionName

                ' BuildAction is the only item option that is converted; a value of 1 becomes
                ' prjBuildActionCompile and then Compile.
                Case "BuildAction"
                    text = FormatEnumValue(value, GetType(VSLangProj.prjBuildAction))

            End Select

        End If

        Return text

    End Function

    ''' <summary>
    ''' Check if we have to write this specific code element or not
    ''' </summary>
    ''' <param name="element">code element to check</param>
    ''' <returns>True if the code element must be written</returns>
    ''' <remarks>It checks the SimplifyOutput boolean variable</remarks>
    Private Function MustWrite(ByVal element As CodeModelItem) As Boolean

        ' Without simplified output, every non-Nothing element is written. With it, type elements
        ' and the member kinds listed below pass only at PublicAccess, and other kinds are not
        ' access-checked; for example, a Private field returns False and is dropped.
        Dim checkAccess As Boolean = False
        Dim result As Boolean = False

        If Not (element Is Nothing) Then

            result = True

            If Me._simplifyOutput Then

                If element.IsCodeTypeElement Then
                    checkAccess = True
                Else

                    Select Case element.GetKind

                        Case AddInSupport.DeclarationKind.Property, AddInSupport.DeclarationKind.Method, AddInSupport.DeclarationKind.ExternalDeclaration, AddInSupport.DeclarationKind.ClassConstant, _
                             AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.ModuleConstant, AddInSupport.DeclarationKind.ModuleField, _
                             AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.StructField

                            ' Do not write non public elements
                            checkAccess = True

                    End Select
                End If

                If checkAccess Then
                    ' Any access level other than PublicAccess, including NotSet, fails the check.
                    If element.GetAccessLevel <> AddInSupport.AccessLevel.PublicAccess Then result = False
                End If

            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Chooses whether WriteMember also writes a Parameters element for the member.
    ''' </summary>
    Private Enum ParametersOption
        Omit = 0
        Include = 1
    End Enum

    ''' <summary>
    ''' IsOverloaded is written only when the scope is Overloadable.
    ''' </summary>
    Private Enum OverloadScope
        Overloadable = 0
        NonOverloadable = 1
    End Enum

    ''' <summary>
    ''' Selects the text conversion in WriteProperties: Mapped uses the project option map,
    ''' Enumerated the project item map, and Plain uses ToString alone.
    ''' </summary>
    Private Enum PropertyValueMode
        Mapped = 1
        Enumerated = 2
        Plain = 3
    End Enum

End Class
