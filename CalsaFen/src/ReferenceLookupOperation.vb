' Selects a project reference in Solution Explorer by its assembly name, then passes the reference
' to the command processor. The constructor keeps only the name, and Execute looks it up again in
' the active project. If the reference is gone, the project node is selected instead, a message is
' shown and the result is False.
Imports System.Windows.Forms

Friend Class ReferenceLookupOperation
    Inherits OperationCommand

    Private mReferenceName As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal reference As ReferenceInfo)
        MyBase.New(host, project)
        mReferenceName = reference.AssemblyName()
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean = False
        Cursor.Current = Cursors.WaitCursor

        Dim project As ProjectInfo = GetProject(AddInSupport.ScopeSelector.Active)
        If project IsNot Nothing Then
            Dim reference As ReferenceInfo = project.FindReferenceByName(mReferenceName)
            If reference Is Nothing Then
                ' The result of this selection is ignored, so the method still returns False in
                ' this branch.
                Me.Host.SelectInSolutionExplorer(Me.ProjectUniqueName, "", Definitions.ReferenceMessageKind.Project, AddInSupport.ExpandMode.Default)
                Dim message As String = Me.Host.GetString("MsgReferenceNotFound", New String() {mReferenceName})
                Me.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ' The processor runs only when this selection reports success.
                result = Me.Host.SelectInSolutionExplorer(Me.ProjectUniqueName, mReferenceName, Definitions.ReferenceMessageKind.Reference, AddInSupport.ExpandMode.Default)
                If result AndAlso processor IsNot Nothing Then
                    processor.InvokeExecuteWithTarget(context, command, text, reference, arguments)
                End If
            End If
        End If

        Cursor.Current = Cursors.Default
        Return result
    End Function
End Class
