' Selects the References folder of the active project in Solution Explorer and then lets the
' command processor query that project. The processor runs only when the selection succeeds. The
' result is False when there is no active project.
Imports System.Windows.Forms

Friend Class FindReferencesOperation
    Inherits OperationCommand

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo)
        MyBase.New(host, project)
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean = False
        Cursor.Current = Cursors.WaitCursor

        Dim project As ProjectInfo = GetProject(AddInSupport.ScopeSelector.Active)
        If project IsNot Nothing Then
            ' The project found above serves only as a presence check, because the selection uses
            ' the stored unique project name.
            result = Me.Host.SelectInSolutionExplorer(Me.ProjectUniqueName, "References", Definitions.ReferenceMessageKind.ReferencesFolder, AddInSupport.ExpandMode.Default)

            If result AndAlso processor IsNot Nothing Then
                processor.InvokeItemQueryNamed(context, text, command, project, arguments)
            End If
        End If

        Cursor.Current = Cursors.Default
        Return result
    End Function
End Class
