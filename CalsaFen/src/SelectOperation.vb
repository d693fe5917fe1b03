' Opens a project item's window for the stored scope kind and adjusts the view before handing the
' item to the processor. Scope4 and Scope8 both switch the item to the Scope1 view, and Scope2
' clears any designer selection. For a folder, only the Solution Explorer selection made by
' TryGetSymbol takes place.
Imports System.Windows.Forms

Friend Class SelectOperation
    Inherits ScopedOperationBase

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal kind As ScopeFlags)
        MyBase.New(host, project, item, kind)
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim item As ProjectItemWrapper = Nothing
        Dim window As WindowWrapper = Nothing
        Cursor.Current = Cursors.WaitCursor

        Dim result As Boolean = TryGetSymbol(item, window)
        If result Then
            If Not item.IsFolder() Then
                Dim flags As ScopeFlags = Me.Kind
                ' The bits are tested in this order, so a kind with both Scope4 and Scope2 set
                ' takes the Scope4 branch.
                If (flags And ScopeFlags.Scope4) <> 0 Then
                    item.ShowView(ScopeFlags.Scope1)
                ElseIf (flags And ScopeFlags.Scope8) <> 0 Then
                    item.ShowView(ScopeFlags.Scope1)
                ElseIf (flags And ScopeFlags.Scope2) <> 0 Then
                    Dim designer As DesignerContext = window.Context()
                    If designer IsNot Nothing Then
                        designer.ClearSelection()
                    End If
                End If
                If processor IsNot Nothing Then
                    processor.InvokeExecuteWithSource(context, command, text, item, arguments)
                End If
            End If
        End If

        Cursor.Current = Cursors.Default
        Return result
    End Function
End Class
