Imports EnvDTE

''' <summary>
''' A project item of the solution (file, folder or item hosting a sub-project) with the views,
''' the document and the code elements the commands work on.
''' </summary>
Friend Class ProjectItemWrapper

    Private _host As AddInHost
    Private _item As ProjectItem
    ''' <summary>
    ''' Cached. When Nothing, the Project property builds it from _dteProject or the item's
    ''' containing project.
    ''' </summary>
    Private _project As ProjectInfo
    ''' <summary>
    ''' When set, this is used in place of _item.ContainingProject, and it is handed on to the
    ''' wrappers of child and parent items.
    ''' </summary>
    Private _dteProject As EnvDTE.Project
    ''' <summary>
    ''' Cached. ParentItem looks it up from the item's collection the first time it is Nothing;
    ''' child wrappers get their creator here.
    ''' </summary>
    Private _parent As ProjectItemWrapper

    ''' <summary>
    ''' project, dteProject and parent may be Nothing; they are then found from the item when
    ''' asked for.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal item As ProjectItem, ByVal project As ProjectInfo, ByVal dteProject As EnvDTE.Project, ByVal parent As ProjectItemWrapper)
        _host = host
        _item = item
        _project = project
        _dteProject = dteProject
        _parent = parent
    End Sub

    Friend Function ProjectItem() As ProjectItem
        Return _item
    End Function

    Friend ReadOnly Property Name() As String
        Get
            Dim result As String = ""
            ' As in the rest of this class, a failing DTE call is swallowed and gives the default
            ' ("" here), unless FilterHelper.IsFatalException marks the exception as one to
            ' rethrow.
            Try
                result = _item.Name
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The file name without its folder.
    ''' </summary>
    Friend ReadOnly Property FileName() As String
        Get
            Return Me.GetPath(Definitions.NameKind.FileName)
        End Get
    End Property

    ''' <summary>
    ''' FileName gives the name with its extension, CleanFileName the name without it, any
    ''' other kind the full path. Items without a file give "".
    ''' </summary>
    Friend Function GetPath(ByVal kind As Definitions.NameKind) As String
        Dim result As String = ""
        Try
            ' Reads the item's first file name. The FileNames index starts at 1.
            If _item.FileCount > 0 Then
                result = _item.FileNames(1)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        ' FileNames can give Nothing. It is turned into "" so that the comparison and the TrimEnd
        ' below work.
        If result Is Nothing Then result = ""
        If result <> "" Then
            Select Case kind
                Case Definitions.NameKind.FileName
                    ' A folder path ends in a backslash, and GetFileName of "C:\P\Sub\" is "".
                    ' Trimming first gives "Sub".
                    result = System.IO.Path.GetFileName(result.TrimEnd("\"c))
                Case Definitions.NameKind.CleanFileName
                    result = System.IO.Path.GetFileNameWithoutExtension(result.TrimEnd("\"c))
            End Select
        End If
        Return result
    End Function

    Friend Function ItemKeyName() As String
        ' Example: "ITEM:C:\SRC\FORM1.VB:Form1.vb". The path is upper-cased and the name keeps its
        ' case. An item with no file gives "ITEM::" followed by its name.
        Return "ITEM:" & Me.GetPath(Definitions.NameKind.FullPath).ToUpperInvariant() & ":" & Me.Name
    End Function

    Private ReadOnly Property Extension() As String
        Get
            ' This is taken from Name, not from the file path. It is lower-cased so that
            ' "Form1.VB" still matches ".vb" below.
            Return System.IO.Path.GetExtension(Me.Name).ToLowerInvariant()
        End Get
    End Property

    Private Function GetFileCodeModel() As FileCodeModel
        Dim result As FileCodeModel = Nothing
        Try
            result = _item.FileCodeModel
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Language of the file: from its code model, else from its extension.
    ''' </summary>
    Friend ReadOnly Property Language() As ExecutionFlags
        Get
            Dim result As ExecutionFlags = ExecutionFlags.None
            Dim model As FileCodeModel = Me.GetFileCodeModel()
            If model IsNot Nothing Then
                Try
                    ' The language GUID is upper-cased before the lookup. If the lookup gives None
                    ' or fails, the extension decides instead.
                    result = LanguageSyntax.GetLanguageFromGuid(model.Language.ToUpperInvariant())
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
            End If
            If result = ExecutionFlags.None Then
                Select Case Me.Extension
                    Case ".vb"
                        ' .vb maps to Option2 and .cs to Option4. Any other extension stays None.
                        result = ExecutionFlags.Option2
                    Case ".cs"
                        result = ExecutionFlags.Option4
                End Select
            End If
            Return result
        End Get
    End Property

    Friend ReadOnly Property Project() As ProjectInfo
        Get
            ' Built once and cached. If no containing project is found, _project stays Nothing and
            ' the lookup is tried again on the next read.
            If _project Is Nothing Then
                Dim containing As EnvDTE.Project = _dteProject
                Try
                    If containing Is Nothing Then containing = _item.ContainingProject
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
                If containing IsNot Nothing Then
                    _project = New ProjectInfo(_host, containing, Nothing)
                End If
            End If
            Return _project
        End Get
    End Property

    ''' <summary>
    ''' The open document of the item, Nothing when the item is not open.
    ''' </summary>
    Friend ReadOnly Property Document() As DocumentWrapper
        Get
            Dim result As DocumentWrapper = Nothing
            Try
                Dim doc As EnvDTE.Document = _item.Document
                If doc IsNot Nothing Then
                    ' A new DocumentWrapper is made on every read; it is not cached.
                    result = New DocumentWrapper(_host, doc)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            Return result
        End Get
    End Property

    Friend Function TextDocument() As EnvDTE.TextDocument
        Dim result As EnvDTE.TextDocument = Nothing
        Dim doc As DocumentWrapper = Me.Document
        If doc IsNot Nothing Then
            result = doc.GetTextDocument()
        End If
        Return result
    End Function

    Friend ReadOnly Property Properties() As EnvDTE.Properties
        Get
            Dim result As EnvDTE.Properties = Nothing
            Try
                result = _item.Properties
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            Return result
        End Get
    End Property

    Private Function GetPropertyText(ByVal propertyName As String) As String
        Dim result As String = ""
        Try
            ' A missing property, a failing read or a Nothing value all give "".
            Dim value As Object = _item.Properties.Item(propertyName).Value
            If value IsNot Nothing Then result = value.ToString()
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

#Region "Code elements"

    ''' <summary>
    ''' The top-level code elements of the file; an empty list when it has no code model.
    ''' </summary>
    Friend ReadOnly Property CodeElements() As List(Of CodeModelItem)
        Get
            Dim result As New List(Of CodeModelItem)
            Dim model As FileCodeModel = Me.GetFileCodeModel()
            If model IsNot Nothing Then
                Try
                    ' If enumeration fails partway through, the elements already added are kept in
                    ' the result.
                    For Each element As CodeElement In model.CodeElements
                        result.Add(New CodeModelItem(_host, element, Me))
                    Next
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
            End If
            Return result
        End Get
    End Property

    Friend Function FindCodeElement(ByVal fullName As String, Optional ByVal declaration As String = "") As CodeModelItem
        Return CodeModelItem.FindByNameAndType(Me.CodeElements, fullName, declaration)
    End Function

    ''' <summary>
    ''' The Imports / using statements written in the file.
    ''' </summary>
    Friend ReadOnly Property ImportDeclarations() As List(Of AttributeDeclaration)
        Get
            Dim result As New List(Of AttributeDeclaration)
            For Each element As CodeModelItem In Me.CodeElements
                ' Only the top-level elements returned by CodeElements are scanned.
                If element.GetKind() = AddInSupport.DeclarationKind.ImportStatement Then
                    result.Add(element.GetCodeImport())
                End If
            Next
            Return result
        End Get
    End Property

    Friend Function HasImport(ByVal importName As String) As Boolean
        Dim result As Boolean = False
        For Each declaration As AttributeDeclaration In Me.ImportDeclarations
            ' The ignoreCase argument is True for a Basic file, so "system.io" matches "System.IO"
            ' there; otherwise the comparison is exact.
            If String.Compare(declaration.Target, importName, LanguageSyntax.IsBasicFileType(Me.Language)) = 0 Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

#End Region

#Region "Views and windows"

    Private Shared Function GetViewKind(ByVal flags As ScopeFlags) As String
        ' Precedence is Scope4 (code), then Scope2 (designer), then Scope8 (text). For example,
        ' Scope2 Or Scope4 opens the code view. Scope1 alone, or no flag, gives the primary view.
        Dim result As String = EnvDTE.Constants.vsViewKindPrimary
        If (flags And ScopeFlags.Scope4) <> 0 Then
            result = EnvDTE.Constants.vsViewKindCode
        ElseIf (flags And ScopeFlags.Scope2) <> 0 Then
            result = EnvDTE.Constants.vsViewKindDesigner
        ElseIf (flags And ScopeFlags.Scope8) <> 0 Then
            result = EnvDTE.Constants.vsViewKindTextView
        End If
        Return result
    End Function

    Friend Function IsOpen(Optional ByVal flags As ScopeFlags = ScopeFlags.Scope1) As Boolean
        Dim result As Boolean = False
        Try
            result = _item.IsOpen(GetViewKind(flags))
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    Friend Function IsOpenAndTextDocumentAvailable() As Boolean
        ' AndAlso means TextDocument is only looked up once the code view is known to be open.
        Return Me.IsOpen(ScopeFlags.Scope4) AndAlso Me.TextDocument() IsNot Nothing
    End Function

    ''' <summary>
    ''' The window of the view the flags name; the item is opened in that view when needed.
    ''' </summary>
    Friend Function GetWindow(ByVal flags As ScopeFlags, ByVal policy As Definitions.ErrorPolicy, ByVal mode As Definitions.LookupMode) As WindowWrapper
        Dim result As WindowWrapper = Nothing
        Dim window As EnvDTE.Window = Nothing
        Try
            ' Open gives the window of that view and opens it when needed. The window is not
            ' activated here; ShowView does that.
            window = _item.Open(GetViewKind(flags))
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        If window IsNot Nothing Then
            result = New WindowWrapper(_host, window)
        ElseIf policy = Definitions.ErrorPolicy.ShowMessage Then
            _host.ShowMessage(_host.GetString("MsgFileNotSupported", Me.Name), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Opens the item in the view the flags name without showing it.
    ''' </summary>
    Friend Sub Prepare(ByVal flags As ScopeFlags)
        If Not Me.IsOpen(flags) Then
            ' The window is discarded. Silent keeps a failure from showing a message.
            Me.GetWindow(flags, Definitions.ErrorPolicy.Silent, Definitions.LookupMode.Default)
        End If
    End Sub

    Friend Sub ShowView(ByVal flags As ScopeFlags)
        Dim window As WindowWrapper = Me.GetWindow(flags, Definitions.ErrorPolicy.Silent, Definitions.LookupMode.Default)
        If window IsNot Nothing Then
            window.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Shows the code of the item with the given range selected.
    ''' </summary>
    Friend Sub ShowTextDocument(ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer)
        ' The code view is opened and activated first, so that TextDocument can find the open
        ' document. For an item that is not open, it would otherwise be Nothing and nothing would
        ' be selected.
        Me.ShowView(ScopeFlags.Scope4)
        Dim document As EnvDTE.TextDocument = Me.TextDocument()
        If document IsNot Nothing Then
            Try
                ' The first move (extend False) puts the caret at the start. The second (extend
                ' True) stretches the selection to the end, leaving the active point at the end.
                document.Selection.MoveToLineAndOffset(startLine, startColumn, False)
                document.Selection.MoveToLineAndOffset(endLine, endColumn, True)
                document.Selection.ActivePoint.TryToShow(vsPaneShowHow.vsPaneShowCentered)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Sub

#End Region

#Region "Kind"

    Friend ReadOnly Property ItemKind() As Definitions.ItemKind
        Get
            Dim kind As String = ""
            Dim result As Definitions.ItemKind = Definitions.ItemKind.Other
            Try
                ' Kind is upper-cased and compared with upper-cased constants, so the case of the
                ' GUID text does not matter. If the read fails, kind stays "" and matches neither
                ' folder constant.
                kind = _item.Kind.ToUpperInvariant()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            If kind = EnvDTE.Constants.vsProjectItemKindPhysicalFolder.ToUpperInvariant() Then
                result = Definitions.ItemKind.Folder
            ElseIf kind = EnvDTE.Constants.vsProjectItemKindVirtualFolder.ToUpperInvariant() Then
                result = Definitions.ItemKind.VirtualFolder
            ElseIf Me.IsSolutionFolder() Then
                result = Definitions.ItemKind.SolutionFolder
            Else
                ' Example: SubType "Form" gives Form. A missing or unknown SubType leaves Other.
                Select Case Me.GetPropertyText("SubType").ToUpperInvariant()
                    Case "CODE"
                        result = Definitions.ItemKind.Code
                    Case "FORM"
                        result = Definitions.ItemKind.Form
                    Case "USERCONTROL"
                        result = Definitions.ItemKind.UserControl
                    Case "COMPONENT"
                        result = Definitions.ItemKind.Component
                    Case "ASPXCODEBEHIND"
                        result = Definitions.ItemKind.AspxCodeBehind
                End Select
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' True for an item that hosts a solution folder.
    ''' </summary>
    Private Function IsSolutionFolder() As Boolean
        Dim hosted As EnvDTE.Project = GetSubProject(_item)
        Dim result As Boolean = False
        If hosted IsNot Nothing Then
            Try
                ' Compared ignoring case, so either case of the GUID matches.
                result = String.Compare(hosted.Kind, EnvDTE80.ProjectKinds.vsProjectKindSolutionFolder, True) = 0
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    Friend ReadOnly Property IsFolder() As Boolean
        Get
            ' ItemKind is worked out again on every call; nothing is cached.
            Select Case Me.ItemKind
                Case Definitions.ItemKind.Folder, Definitions.ItemKind.VirtualFolder, Definitions.ItemKind.SolutionFolder
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True for an item that holds others: a folder, or an item that hosts a project (a project
    ''' in a solution folder).
    ''' </summary>
    Friend ReadOnly Property IsProject() As Boolean
        Get
            ' Also True for a file item that hosts a project through SubProject.
            Return Me.IsFolder OrElse Me.SubProject IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property HasCode() As Boolean
        Get
            ' Folders never have code. A file has code when it has a code model or is named .vb or
            ' .cs, even with no code model.
            Return Not Me.IsFolder AndAlso (Me.GetFileCodeModel() IsNot Nothing OrElse Me.Extension = ".vb" OrElse Me.Extension = ".cs")
        End Get
    End Property

    Friend Function IsCodeFile() As Boolean
        Return Me.HasCode
    End Function

    ''' <summary>
    ''' True for an item that no window shows: a folder, or a file with no code, markup or designer.
    ''' </summary>
    Friend ReadOnly Property IsNonCodeFile() As Boolean
        Get
            ' A folder that hosts no project is True here unless its name ends in a markup
            ' extension or .xaml, since HasCode is False for folders and HasMarkup reads only the
            ' extension.
            Return Me.SubProject Is Nothing AndAlso Not Me.HasCode AndAlso Not Me.HasMarkup AndAlso Not Me.HasDesigner
        End Get
    End Property

    Friend ReadOnly Property HasDesigner() As Boolean
        Get
            Select Case Me.ItemKind
                Case Definitions.ItemKind.Form, Definitions.ItemKind.UserControl, Definitions.ItemKind.Component
                    Return True
            End Select
            ' .xaml counts as both designer and markup (see HasMarkup).
            Return Me.Extension = ".xaml"
        End Get
    End Property

    Friend ReadOnly Property HasMarkup() As Boolean
        Get
            Select Case Me.Extension
                Case ".aspx", ".ascx", ".asmx", ".master", ".htm", ".html", ".xaml"
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Files written by a designer or a tool: *.Designer.*, *.g.* and custom tool output.
    ''' </summary>
    Friend ReadOnly Property IsGenerated() As Boolean
        Get
            Dim lowerName As String = Me.Name.ToLowerInvariant()
            ' Examples: "Form1.Designer.vb" matches ".designer." and "App.g.cs" matches ".g.". The
            ' custom-tool property is compared with "True" ignoring case. A missing property reads
            ' as "" and does not match.
            Return lowerName.Contains(".designer.") OrElse lowerName.Contains(".g.") OrElse String.Compare(Me.GetPropertyText("IsCustomToolOutput"), "True", True) = 0
        End Get
    End Property

    Friend Function IsSolutionItemsOrMiscFiles() As Boolean
        Dim result As Boolean = False
        ' An item that hosts no project is always False. Otherwise the hosted project is wrapped,
        ' with this item's Project as its parent, and asked.
        If Me.SubProject IsNot Nothing Then
            result = New ProjectInfo(_host, Me.SubProject, Me.Project).IsSolutionItemsOrMiscFiles
        End If
        Return result
    End Function

    ''' <summary>
    ''' True when the item matches one of the views in flags (Scope1 any file, Scope2
    ''' designer, Scope4 code, Scope8 markup), the availability and file options, and the
    ''' languages (any with Option1).
    ''' </summary>
    Friend Function MatchesScope(ByVal flags As ScopeFlags, ByVal availability As Definitions.AvailabilityKind, ByVal fileOptions As Definitions.FileOptions, Optional ByVal languages As ExecutionFlags = ExecutionFlags.Option1) As Boolean
        Dim result As Boolean = False
        If Not Me.IsFolder Then
            ' The view flags are ORed, and any one view that fits sets the result. Folders never
            ' match. The tests below can only turn a match off.
            If (flags And ScopeFlags.Scope1) <> 0 Then result = True
            If (flags And ScopeFlags.Scope2) <> 0 AndAlso Me.HasDesigner Then result = True
            If (flags And ScopeFlags.Scope4) <> 0 AndAlso Me.HasCode Then result = True
            If (flags And ScopeFlags.Scope8) <> 0 AndAlso Me.HasMarkup Then result = True
        End If
        If result AndAlso availability = Definitions.AvailabilityKind.CodeFiles AndAlso Not Me.HasCode Then
            result = False
        End If
        ' Generated files are excluded by either setting: availability ExcludeGenerated or
        ' fileOptions SkipGenerated.
        If result AndAlso (availability = Definitions.AvailabilityKind.ExcludeGenerated OrElse fileOptions = Definitions.FileOptions.SkipGenerated) AndAlso Me.IsGenerated Then
            result = False
        End If
        ' None and Option1 both mean any language. Example: languages Option2 on "Form1.cs"
        ' (Option4) gives Option4 And Option2 = 0, so False.
        If result AndAlso languages <> ExecutionFlags.None AndAlso languages <> ExecutionFlags.Option1 AndAlso (Me.Language And languages) = 0 Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' False for a generated file under SkipGenerated and for a read-only file under Editable.
    ''' </summary>
    Friend Function IsIncluded(ByVal fileOptions As Definitions.FileOptions) As Boolean
        Dim result As Boolean = True
        If fileOptions = Definitions.FileOptions.SkipGenerated AndAlso Me.IsGenerated Then
            result = False
        ElseIf fileOptions = Definitions.FileOptions.Editable Then
            Dim path As String = Me.GetPath(Definitions.NameKind.FullPath)
            ' Under Editable, an item with no path or a file that does not exist counts as
            ' included. Only an existing file with the ReadOnly attribute is left out.
            If path <> "" AndAlso System.IO.File.Exists(path) Then
                result = (System.IO.File.GetAttributes(path) And System.IO.FileAttributes.ReadOnly) = 0
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' True when the item is a text file whose whole text can be rewritten.
    ''' </summary>
    Friend Function Supports(ByVal lookup As Definitions.LookupOption) As Boolean
        ' The TextDocument is only looked up when the item has neither code nor markup, and it is
        ' non-Nothing only for a document that is open.
        Return Not Me.IsFolder AndAlso (Me.HasCode OrElse Me.HasMarkup OrElse Me.TextDocument() IsNot Nothing)
    End Function

#End Region

#Region "Hierarchy"

    Friend ReadOnly Property SubProject() As EnvDTE.Project
        Get
            Return GetSubProject(_item)
        End Get
    End Property

    Friend Shared Function GetSubProject(ByVal item As ProjectItem) As EnvDTE.Project
        Dim result As EnvDTE.Project = Nothing
        If item IsNot Nothing Then
            Try
                ' SubProject is tried first, then the item's Object when that is a Project. A
                ' Nothing item gives Nothing.
                result = item.SubProject
                If result Is Nothing AndAlso TypeOf item.Object Is EnvDTE.Project Then
                    result = DirectCast(item.Object, EnvDTE.Project)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The project or project item whose collection holds this item.
    ''' </summary>
    Friend Function ParentObject() As Object
        Dim result As Object = Nothing
        Try
            ' For a top-level item, Parent is the Project; for a nested item, it is the
            ' ProjectItem that holds it.
            result = _item.Collection.Parent
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    Friend Function ParentItem() As ProjectItemWrapper
        If _parent Is Nothing Then
            ' TryCast gives Nothing when the parent is a Project, so a top-level item has no
            ' ParentItem. The new parent shares this item's project fields.
            Dim parentProjectItem As ProjectItem = TryCast(Me.ParentObject(), ProjectItem)
            If parentProjectItem IsNot Nothing Then
                _parent = New ProjectItemWrapper(_host, parentProjectItem, _project, _dteProject, Nothing)
            End If
        End If
        Return _parent
    End Function

    ''' <summary>
    ''' True for a file nested under another file (Form1.Designer.vb under Form1.vb).
    ''' </summary>
    Friend Function IsChildItem() As Boolean
        Dim parent As ProjectItemWrapper = Me.ParentItem()
        ' Example: Form1.Designer.vb sits under Form1.vb, which is not a folder, so it is a child
        ' item. Directly under a folder or the project, it is not.
        Return parent IsNot Nothing AndAlso Not parent.IsFolder
    End Function

    Friend Function CountParents(ByVal kind As Definitions.DepthKind) As Integer
        Dim count As Integer = 0
        Dim parent As ProjectItemWrapper = Me.ParentItem()
        ' Walks up to the project level, where ParentItem is Nothing, counting only folders.
        ' Example: A\B\Form1.Designer.vb under Form1.vb gives 2.
        Do While parent IsNot Nothing
            If parent.IsFolder Then count += 1
            parent = parent.ParentItem()
        Loop
        Return count
    End Function

    ''' <summary>
    ''' Direct gives the items under this one (or the items of the project it hosts); Dependent
    ''' gives the files nested under a file and nothing for a folder.
    ''' </summary>
    Friend Function GetChildItems(ByVal relation As Definitions.ChildRelation) As List(Of ProjectItemWrapper)
        Dim result As New List(Of ProjectItemWrapper)
        Dim items As ProjectItems = Nothing
        Dim hosted As EnvDTE.Project = Me.SubProject
        ' The Dependent relation on a folder stops here. Otherwise Direct and Dependent enumerate
        ' the same collection.
        If relation = Definitions.ChildRelation.Dependent AndAlso Me.IsFolder Then
            Return result
        End If
        Try
            ' For an item that hosts a project, that project's items take the place of the item's
            ' own children.
            If hosted IsNot Nothing Then
                items = hosted.ProjectItems
            Else
                items = _item.ProjectItems
            End If
            If items IsNot Nothing Then
                For Each child As ProjectItem In items
                    ' Children get this wrapper as their parent, so their ParentItem needs no
                    ' lookup.
                    result.Add(New ProjectItemWrapper(_host, child, _project, _dteProject, Me))
                Next
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

#End Region

#Region "Images"

    Friend Function GetImageIndex() As Integer
        Dim result As AddInSupport.GlyphKind = AddInSupport.GlyphKind.File
        ' Order matters: a solution folder also has a SubProject, so it is tested first, and a
        ' hosted project is tested before the folder kinds.
        If Me.ItemKind = Definitions.ItemKind.SolutionFolder Then
            result = AddInSupport.GlyphKind.SolutionFolder
        ElseIf Me.SubProject IsNot Nothing Then
            result = AddInSupport.GlyphKind.Project
        ElseIf Me.IsFolder Then
            result = AddInSupport.GlyphKind.ProjectFolder
        ElseIf Me.HasDesigner Then
            result = AddInSupport.GlyphKind.Form
        End If
        Return CInt(result)
    End Function

    ''' <summary>
    ''' An item hosting a project takes the image of that project; other items their own.
    ''' </summary>
    Friend Function GetTargetCode(ByVal target As Definitions.TargetCodeKind) As Integer
        Dim result As Integer = Me.GetImageIndex()
        If Me.SubProject IsNot Nothing Then
            Dim code As Integer = New ProjectInfo(_host, Me.SubProject, Me.Project).GetTargetCode(target)
            ' A code of 0 from the hosted project keeps the item's own image index.
            If code <> 0 Then result = code
        End If
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Finds an item of the solution from the unique name (or name) of its project and its
    ''' name, title or path; options other than those three look a rooted path up by path and
    ''' anything else by name. FileOptions.Open also opens the item's code.
    ''' </summary>
    Friend Shared Function FindProjectItem(ByVal host As AddInHost, ByVal projectName As String, ByVal itemName As String, ByVal options As Definitions.ItemOptions, ByVal fileOptions As Definitions.FileOptions) As ProjectItemWrapper
        Dim result As ProjectItemWrapper = Nothing
        ' The project's unique name is tried first, then its display name.
        Dim project As ProjectInfo = host.SolutionManager().FindProject(projectName, Definitions.ProjectMatchKind.ByUniqueName, fileOptions)
        If project Is Nothing Then
            project = host.SolutionManager().FindProject(projectName, Definitions.ProjectMatchKind.ByName, fileOptions)
        End If
        If project IsNot Nothing Then
            Dim lookup As Definitions.ItemOptions = options
            If lookup <> Definitions.ItemOptions.ByName AndAlso lookup <> Definitions.ItemOptions.ByTitle AndAlso lookup <> Definitions.ItemOptions.ByFullPath Then
                ' Example: for an option other than those three, "C:\src\a.vb" is looked up by
                ' full path and "a.vb" by name.
                lookup = If(System.IO.Path.IsPathRooted(itemName), Definitions.ItemOptions.ByFullPath, Definitions.ItemOptions.ByName)
            End If
            result = project.FindProjectItem(itemName, lookup, fileOptions)
        End If
        If result IsNot Nothing AndAlso fileOptions = Definitions.FileOptions.Open Then
            ' Only a found item is prepared: its code view is opened without being activated.
            result.Prepare(ScopeFlags.Scope4)
        End If
        Return result
    End Function

End Class
