' Defines an IDE command that reloads the active document from disk, together with its dependent
' child files and the chain of parent files above it. Execute locates the active window and its
' project item, asks for confirmation unless the host runs with automatic yes, then calls
' ReloadDocuments and re-activates the window by its caption. ReloadDocuments records which views
' each file shows, closes designer windows and then the files themselves, and reopens every file
' in the views it recorded. Recording comes first because closing removes the windows those views
' are read from.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports EnvDTE

Friend Class ReloadActiveDocumentFromDiskCommand
    Inherits CommandBase

    Friend Sub New(ByVal host As AddInHost)
        ' Registers the command under its name with the given flags, usable both at design time
        ' and at run time.
        MyBase.New(host, "ReloadActiveDocumentFromDisk", _
                   118, _
                   AddInSupport.CommandFlags2.DesignTime Or AddInSupport.CommandFlags2.RunTime, _
                   AddInSupport.CommandFlags2.None, _
                   SearchOptions.Option1, _
                   AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Returns True only when confirmation was given and the reload ran; every message or refusal
    ''' path returns False.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim confirmed As Boolean
        Dim success As Boolean = False
        Dim document As DocumentWrapper
        Dim projectItem As ProjectItemWrapper
        Dim activeWindow As WindowWrapper
        Dim caption As String
        Dim message As String = ""

        ' Find the active window
        activeWindow = Me.GetActiveWindow(Definitions.ErrorPolicy.ShowMessage)
        If Not activeWindow Is Nothing Then
            ' Kept before the reload because the original window object is closed; the caption is
            ' the only link back to it.
            caption = activeWindow.Caption
            document = activeWindow.Document()
            If document Is Nothing Then
                ' Here message is still empty, so the failure text carries no file name.
                Me.Host().ShowMessage(Me.Host().GetString("MsgExecuteCommandOnSelectedFilesFailed", New String() {message}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                message = document.GetFullName()
                projectItem = document.GetProjectItem()
                If projectItem Is Nothing Then
                    Me.Host().ShowMessage(Me.Host().GetString("MsgExecuteCommandOnSelectedFilesFailed", New String() {message}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    ' Confirm
                    confirmed = False
                    ' Automatic-yes run mode skips the Yes/No prompt entirely.
                    If Me.Host().RunMode = Definitions.CommandDefinition.AutomaticYes Then
                        confirmed = True
                    Else
                        If Me.Host().ShowMessage(Me.Host().GetString("MsgConfirmReload"), _
                                                 MessageBoxButtons.YesNo, _
                                                 MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                            confirmed = True
                        End If
                    End If

                    ' Reload and activate the window again
                    If confirmed Then
                        success = ReloadDocuments(document)
                        ActivateWindow(caption)
                    End If
                End If
            End If
        End If

        ' Return result
        Execute = success
    End Function

    ''' <summary>
    ''' Activates only the first window whose caption matches; if none matches, nothing happens.
    ''' </summary>
    Private Sub ActivateWindow(ByVal caption As String)
        Dim windows As List(Of WindowWrapper) = DocumentFactory.GetOpenWindows(Me.Host())
        Dim window As WindowWrapper

        If Not windows Is Nothing Then
            For Each window In windows
                If window.Caption = caption Then
                    window.Activate()
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The order is fixed: gather files, record views, close designers, close files, reopen. The
    ''' dictionary is keyed by full name, so Add needs each file in fileList to be distinct. Success
    ''' is set True whenever this point is reached, even when document is Nothing.
    ''' </summary>
    Private Function ReloadDocuments(ByVal document As DocumentWrapper) As Boolean
        Dim success As Boolean = False
        Dim fileList As New List(Of DocumentWrapper)
        Dim viewKindsByFullName As New Dictionary(Of String, List(Of String))
        Dim viewKinds As List(Of String)
        Dim windows As List(Of WindowWrapper)
        Dim file As DocumentWrapper
        Dim projectItem As ProjectItemWrapper
        Dim window As WindowWrapper
        Dim fullName As String

        If Not document Is Nothing Then
            ' Get list of all the files to reload
            projectItem = document.GetProjectItem()
            If Not projectItem Is Nothing Then
                ' The active document comes first, then its dependents, then its ancestors.
                fileList.Add(document)
                AddChildItems(projectItem, fileList)
                AddParentItems(projectItem, fileList)
            End If

            ' For each file, get the views that are visible
            For Each file In fileList
                ' Views must be read now, before any close below removes the windows.
                viewKinds = GetViewKinds(file)
                viewKindsByFullName.Add(file.GetFullName(), viewKinds)
            Next

            ' First, close the windows that are open in the designer
            For Each file In fileList
                windows = file.GetWindows()
                If Not windows Is Nothing Then
                    For Each window In windows
                        ' Designer windows are closed before the files themselves.
                        If window.IsDesignerOpen() Then
                            window.CloseWindow(AddInSupport.CloseMode.Default)
                        End If
                    Next
                End If
            Next

            ' We now close the files
            For Each file In fileList
                file.Close(AddInSupport.CloseMode.Default)
            Next

            ' Reopen the files in the same views
            For Each fullName In viewKindsByFullName.Keys
                viewKinds = viewKindsByFullName(fullName)
                OpenViews(fullName, viewKinds)
            Next
        End If

        success = True
        Return success
    End Function

    ''' <summary>
    ''' Walks upward recursively, stopping at the first item that is not a child or whose parent has
    ''' no document.
    ''' </summary>
    Private Sub AddParentItems(ByVal projectItem As ProjectItemWrapper, ByVal fileList As List(Of DocumentWrapper))
        If Not projectItem Is Nothing Then
            If projectItem.IsChildItem() Then
                Dim file As DocumentWrapper
                Dim parentItem As ProjectItemWrapper = projectItem.ParentItem()
                If Not parentItem Is Nothing Then
                    file = parentItem.Document()
                    If Not file Is Nothing Then
                        fileList.Add(file)
                        AddParentItems(parentItem, fileList)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds only direct dependent children with a document; it does not recurse into grandchildren.
    ''' </summary>
    Private Sub AddChildItems(ByVal projectItem As ProjectItemWrapper, ByVal fileList As List(Of DocumentWrapper))
        Dim childItems As List(Of ProjectItemWrapper)
        Dim childItem As ProjectItemWrapper
        Dim file As DocumentWrapper

        If Not projectItem Is Nothing Then
            childItems = projectItem.GetChildItems(Definitions.ChildRelation.Dependent)
            If Not childItems Is Nothing Then
                For Each childItem In childItems
                    file = childItem.Document()
                    If Not file Is Nothing Then
                        fileList.Add(file)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only visible windows count, and each yields at most one view kind, checked in order:
    ''' designer support, then an open designer (recorded as code view), then a plain editor. A form
    ''' showing both its designer and its code window therefore yields two entries.
    ''' </summary>
    Private Function GetViewKinds(ByVal file As DocumentWrapper) As List(Of String)
        Dim viewKinds As New List(Of String)
        Dim window As WindowWrapper

        If Not file Is Nothing Then
            For Each window In file.GetWindows()
                If window.Visible Then
                    If window.SupportsView(Definitions.DocumentFlag.Designer) Then
                        viewKinds.Add(EnvDTE.Constants.vsViewKindDesigner)
                    ElseIf window.IsDesignerOpen() Then
                        viewKinds.Add(EnvDTE.Constants.vsViewKindCode)
                    ElseIf window.IsEditorWindow() Then
                        viewKinds.Add(EnvDTE.Constants.vsViewKindTextView)
                    End If
                End If
            Next
        End If

        Return viewKinds
    End Function

    ''' <summary>
    ''' An empty list reopens nothing, so a file with no visible windows stays closed after the
    ''' reload.
    ''' </summary>
    Private Sub OpenViews(ByVal fullName As String, ByVal viewKinds As List(Of String))
        Dim docWindow As Window
        Dim viewKind As String

        If Not viewKinds Is Nothing Then
            For Each viewKind In viewKinds
                ' Each recorded view kind opens its own window through the DTE ItemOperations
                ' object.
                docWindow = CType(Me.Host().Ide().DTE(), EnvDTE._DTE).ItemOperations.OpenFile(fullName, viewKind)
                If Not docWindow Is Nothing Then
                    docWindow.Visible = True
                End If
            Next
        End If
    End Sub

    Private Function GetActiveWindow(ByVal policy As Definitions.ErrorPolicy) As WindowWrapper
        ' The error policy passed in decides how a missing active window is reported; Execute asks
        ' for a message.
        Dim activeWindow As WindowWrapper = DocumentFactory.GetWindow(Me.Host(), Definitions.ElementSource.ActiveWindow, ExecutionFlags.Option1, policy)
        GetActiveWindow = activeWindow
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            CommandText = Me.Host().GetString("TextCommandReloadActiveDocumentFromDisk")
        End Get
    End Property

End Class
