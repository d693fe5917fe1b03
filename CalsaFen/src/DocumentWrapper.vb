' Wraps an EnvDTE Document so that the add-in gets plain values instead of automation exceptions.
' Each accessor catches exceptions, rethrows only those that FilterHelper.IsFatalException flags,
' and otherwise returns a default such as "", False, 0, Nothing or an empty list. Text access goes
' through GetTextDocument, whose start and end points EditHelper turns into edit points. The
' project item is resolved lazily and cached in _projectItem, and GetProject and GetProjectKind
' read through it. IsSaved, Close and IsReadOnlyFile first check for a non-empty full name and
' otherwise return a default or do nothing.
Imports EnvDTE

Friend Class DocumentWrapper

    Private _host As AddInHost
    ''' <summary>
    ''' Cache filled by GetProjectItem. It stays Nothing until a lookup succeeds, so a failed lookup
    ''' is tried again on the next call.
    ''' </summary>
    Private _projectItem As ProjectItemWrapper
    Private _document As Document

    Friend Sub New(ByVal host As AddInHost, ByVal document As Document)
        _host = host
        _document = document
    End Sub

    Friend ReadOnly Property GetAddIn() As AddInHost
        Get
            Return _host
        End Get
    End Property

    Friend ReadOnly Property GetDocument() As Document
        Get
            Return _document
        End Get
    End Property

    ''' <summary>
    ''' Returns an edit point at the start of the text, or Nothing when the document has no text
    ''' document or StartPoint cannot be read. A non-fatal failure leaves point as Nothing, so the
    ''' check below decides the result.
    ''' </summary>
    Friend Function GetStartEditPoint() As EditPoint
        Dim result As EditPoint = Nothing
        Dim textDoc As TextDocument = Me.GetTextDocument
        Dim point As TextPoint = Nothing
        If textDoc IsNot Nothing Then
            Try
                point = textDoc.StartPoint
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            If point IsNot Nothing Then
                result = EditHelper.CreateEditPoint(_host, point)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirrors GetStartEditPoint but uses EndPoint, with the same Nothing results when the text
    ''' document or the point is unavailable.
    ''' </summary>
    Friend Function GetEndEditPoint() As EditPoint
        Dim result As EditPoint = Nothing
        Dim textDoc As TextDocument = Me.GetTextDocument
        Dim point As TextPoint = Nothing
        If textDoc IsNot Nothing Then
            Try
                point = textDoc.EndPoint
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            If point IsNot Nothing Then
                result = EditHelper.CreateEditPoint(_host, point)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns "" when Name cannot be read.
    ''' </summary>
    Friend ReadOnly Property GetName() As String
        Get
            Dim result As String = ""
            Try
                result = _document.Name
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when FullName cannot be read, and HasFullName depends on that empty value.
    ''' </summary>
    Friend ReadOnly Property GetFullName() As String
        Get
            Dim result As String = ""
            Try
                result = _document.FullName
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' False for a document without a path. Unlike the other accessors, a non-fatal failure is also
    ''' reported through _host.ShowException before False is returned.
    ''' </summary>
    Friend ReadOnly Property IsSaved() As Boolean
        Get
            Dim result As Boolean = False
            If HasFullName() Then
                Try
                    result = _document.Saved
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                    _host.ShowException(ex, "")
                End Try
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns 0, the Integer default, when IndentSize cannot be read.
    ''' </summary>
    Friend ReadOnly Property GetIndentSize() As Integer
        Get
            Dim result As Integer
            Try
                result = _document.IndentSize
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Does nothing for a document without a full name. FilterHelper.ToSaveChanges maps mode to the
    ''' save option. Non-fatal failures are swallowed, so the document can stay open without the
    ''' caller being told.
    ''' </summary>
    Friend Sub Close(ByVal mode As AddInSupport.CloseMode)
        If HasFullName() Then
            Try
                _document.Close(FilterHelper.ToSaveChanges(mode))
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Because GetFullName returns "" on failure, a document whose name cannot be read counts as
    ''' having no full name.
    ''' </summary>
    Private Function HasFullName() As Boolean
        Dim result As Boolean = True
        If Me.GetFullName = "" Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Nothing when GetProjectItem resolves no item.
    ''' </summary>
    Friend ReadOnly Property GetProject() As ProjectInfo
        Get
            Dim result As ProjectInfo = Nothing
            Dim item As ProjectItemWrapper = Me.GetProjectItem
            If item IsNot Nothing Then
                result = item.Project
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Checks through the host passed in, not the stored one. Returns False when the document
    ''' has no path.
    ''' </summary>
    Friend Function IsReadOnlyFile(ByVal host As AddInHost, ByVal lookup As Definitions.LookupOption) As Boolean
        Dim result As Boolean = False
        Dim fullName As String = Me.GetFullName
        If fullName <> "" Then
            result = FileHelper.IsReadOnlyFile(host, fullName, Definitions.FileOptions.None, lookup)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A new list is built on each call. If enumeration fails partway, the windows already wrapped
    ''' are still returned.
    ''' </summary>
    Friend ReadOnly Property GetWindows() As List(Of WindowWrapper)
        Get
            Dim docWindows As Windows
            Dim result As New List(Of WindowWrapper)
            Try
                docWindows = _document.Windows
                For Each win As Window In docWindows
                    Dim wrapper As New WindowWrapper(_host, win)
                    result.Add(wrapper)
                Next
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Resolution runs only while the cache is empty. It tries Document.ProjectItem first. If that
    ''' is Nothing, it searches the active window's project for the file on disk.
    ''' </summary>
    Friend ReadOnly Property GetProjectItem() As ProjectItemWrapper
        Get
            Dim dteProject As Project
            Dim info As ProjectInfo
            Dim item As ProjectItem = Nothing
            If _projectItem Is Nothing Then
                Dim filePath As String
                Try
                    item = _document.ProjectItem
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
                ' Fallback for documents that report no ProjectItem: the file must exist at Path
                ' plus Name before the project is searched recursively for it.
                If item Is Nothing Then
                    Try
                        ' For example, Path "C:\src\" and Name "Form1.vb" give "C:\src\Form1.vb".
                        filePath = System.IO.Path.Combine(_document.Path, _document.Name)
                        If FileHelper.FileExists(_host, filePath, Definitions.FileOptions.None) Then
                            dteProject = _document.ActiveWindow.Project
                            If dteProject IsNot Nothing Then
                                info = New ProjectInfo(_host, dteProject, Nothing)
                                ' On this branch the cache is set directly to the search result,
                                ' which can itself be Nothing.
                                _projectItem = info.FindProjectItem(filePath, Definitions.ItemOptions.Recursive, Definitions.FileOptions.None)
                            End If
                        End If
                    Catch ex As Exception
                        If FilterHelper.IsFatalException(ex) Then
                            Throw
                        End If
                    End Try
                End If
                ' Only an item that came straight from the document is wrapped here. The fallback
                ' branch has already written the cache.
                If item IsNot Nothing Then
                    _projectItem = New ProjectItemWrapper(_host, item, Nothing, Nothing, Nothing)
                End If
            End If
            Return _projectItem
        End Get
    End Property

    ''' <summary>
    ''' ExecutionFlags.None when no project item resolves, otherwise the item's Language.
    ''' </summary>
    Friend ReadOnly Property GetProjectKind() As ExecutionFlags
        Get
            Dim result As ExecutionFlags = ExecutionFlags.None
            Dim item As ProjectItemWrapper = Me.GetProjectItem
            If item IsNot Nothing Then
                result = item.Language
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Object("TextDocument") can return Nothing or an object of another type. Both give Nothing,
    ''' and so do read failures.
    ''' </summary>
    Friend ReadOnly Property GetTextDocument() As TextDocument
        Get
            Dim result As TextDocument = Nothing
            Try
                Dim obj As Object = _document.Object("TextDocument")
                If obj IsNot Nothing AndAlso TypeOf obj Is TextDocument Then
                    result = DirectCast(obj, TextDocument)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returned as Object because the selection's type depends on the kind of document.
    ''' GetTextSelection narrows it.
    ''' </summary>
    Friend ReadOnly Property GetSelection() As Object
        Get
            Dim result As Object = Nothing
            Try
                result = _document.Selection
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Nothing when there is no selection or it is not a TextSelection.
    ''' </summary>
    Friend ReadOnly Property GetTextSelection() As TextSelection
        Get
            Dim selection As Object = Me.GetSelection
            Dim result As TextSelection = Nothing
            If selection IsNot Nothing Then
                Try
                    If TypeOf selection Is TextSelection Then
                        result = DirectCast(selection, TextSelection)
                    End If
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
            End If
            Return result
        End Get
    End Property

End Class
