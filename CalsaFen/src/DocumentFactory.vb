Imports EnvDTE

''' <summary>
''' Finds the documents and windows of the IDE the commands work on.
''' </summary>
Friend NotInheritable Class DocumentFactory

    Private Sub New()
    End Sub

    Private Shared Sub Report(ByVal host As AddInHost, ByVal policy As Definitions.ErrorPolicy, ByVal key As String, ByVal ParamArray args() As Object)
        If policy = Definitions.ErrorPolicy.ShowMessage Then
            host.ShowMessage(host.GetString(key, args), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' The active document. Text and code sources require a text document; languages other
    ''' than Option1 (any) restrict the document's language. Nothing (with the code's message
    ''' under ShowMessage) when there is no such document.
    ''' </summary>
    Friend Shared Function GetDocument(ByVal host As AddInHost, ByVal source As Definitions.ElementSource, ByVal languages As ExecutionFlags, ByVal policy As Definitions.ErrorPolicy) As DocumentWrapper
        Dim document As Document = Nothing
        Try
            If source = Definitions.ElementSource.ActiveCodeWindow OrElse source = Definitions.ElementSource.ActiveWindow Then
                Dim window As Window = host.Ide.ActiveWindow
                If window IsNot Nothing Then document = window.Document
            Else
                document = host.Ide.ActiveDocument
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        If document Is Nothing Then
            Report(host, policy, "MsgNoActiveDocumentWindow")
            Return Nothing
        End If
        Dim result As New DocumentWrapper(host, document)
        If source <> Definitions.ElementSource.ActiveDocument AndAlso result.GetTextDocument() Is Nothing Then
            Report(host, policy, "MsgNoActiveDocumentWindow")
            Return Nothing
        End If
        If languages <> ExecutionFlags.None AndAlso languages <> ExecutionFlags.Option1 AndAlso (result.GetProjectKind() And languages) = 0 Then
            Report(host, policy, "MsgFileNotSupported", IO.Path.GetFileName(result.GetFullName()))
            Return Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' The active window; ActiveDesigner requires a forms designer in it and the document
    ''' sources a document. Nothing (with the code's message under ShowMessage) otherwise.
    ''' </summary>
    Friend Shared Function GetWindow(ByVal host As AddInHost, ByVal source As Definitions.ElementSource, ByVal languages As ExecutionFlags, ByVal policy As Definitions.ErrorPolicy) As WindowWrapper
        Dim window As Window = Nothing
        Try
            window = host.Ide.ActiveWindow
            ' Active: while a tool window (an assistant itself) has the focus, the window of the document worked on.
            If source = Definitions.ElementSource.Active AndAlso window IsNot Nothing AndAlso window.Type = vsWindowType.vsWindowTypeToolWindow AndAlso host.Ide.ActiveDocument IsNot Nothing Then window = host.Ide.ActiveDocument.ActiveWindow
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Dim accepted As Boolean = window IsNot Nothing
        Try
            If accepted AndAlso source = Definitions.ElementSource.ActiveDesigner Then
                accepted = TypeOf window.Object Is System.ComponentModel.Design.IDesignerHost
            ElseIf accepted AndAlso (source = Definitions.ElementSource.ActiveDocument OrElse source = Definitions.ElementSource.ActiveCodeWindow) Then
                accepted = window.Document IsNot Nothing
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            accepted = False
        End Try
        If Not accepted Then
            Report(host, policy, "MsgNoActiveDocumentWindow")
            Return Nothing
        End If
        Return New WindowWrapper(host, window)
    End Function

    ''' <summary>
    ''' A tool window of the IDE by its kind GUID (Solution Explorer, Toolbox...).
    ''' </summary>
    Friend Shared Function FindToolWindow(ByVal host As AddInHost, ByVal kind As String) As WindowWrapper
        Dim result As WindowWrapper = Nothing
        Try
            Dim window As Window = host.Ide.Windows.Item(kind)
            If window IsNot Nothing Then result = New WindowWrapper(host, window)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    Friend Shared Function GetOpenDocuments(ByVal host As AddInHost) As List(Of DocumentWrapper)
        Dim result As New List(Of DocumentWrapper)
        Try
            For Each document As Document In host.Ide.Documents
                result.Add(New DocumentWrapper(host, document))
            Next
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    Friend Shared Function GetOpenWindows(ByVal host As AddInHost) As List(Of WindowWrapper)
        Dim result As New List(Of WindowWrapper)
        Try
            For Each window As Window In host.Ide.Windows
                result.Add(New WindowWrapper(host, window))
            Next
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

End Class
