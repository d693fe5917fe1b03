' Finds a named control in the window of a project item and, when it is found, passes the control
' to the command processor. The constructor keeps only the control's name. Execute opens the item
' again through TryGetSymbol and looks the control up by that name. It returns True only when the
' control exists.
Imports System.Windows.Forms

Friend Class FindItemOperation
    Inherits ScopedOperationBase

    Private mControlName As String

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal control As ControlWrapper)
        MyBase.New(host, project, item, ScopeFlags.Scope2)
        If control IsNot Nothing Then
            mControlName = control.Name()
        End If
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean = False
        Cursor.Current = Cursors.WaitCursor

        Dim control As ControlWrapper
        Dim item As ProjectItemWrapper = Nothing
        Dim window As WindowWrapper = Nothing
        ' A control passed as Nothing leaves the name Nothing, and VB compares that equal to an
        ' empty string. The lookup is then skipped and False is returned.
        If TryGetSymbol(item, window) AndAlso mControlName <> "" Then
            control = window.FindControl(mControlName)
            If control IsNot Nothing Then
                result = True
                control = window.FindControl(mControlName)
                If processor IsNot Nothing Then
                    processor.InvokeExecuteWithCode(context, command, text, control, arguments)
                End If
            End If
        End If

        ' The wait cursor set at the start is restored on every normal return.
        Cursor.Current = Cursors.Default
        Return result
    End Function
End Class
