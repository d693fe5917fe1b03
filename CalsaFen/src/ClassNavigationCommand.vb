''' <summary>
''' Moves the caret to the start or end of the body of the type that contains the caret. Each
''' subclass fixes the direction through the mode passed to this constructor, and Execute uses that
''' stored mode on every call.
''' </summary>
Friend MustInherit Class ClassNavigationCommand
    Inherits CommandBase

    Private _mode As AddInSupport.NavigationPoint

    Friend Sub New(ByVal addIn As AddInHost, ByVal name As String, ByVal id As Integer, ByVal initialStatus As AddInSupport.CommandFlags2, ByVal mode As AddInSupport.NavigationPoint)
        MyBase.New(addIn, name, id, AddInSupport.CommandFlags2.Option4 Or AddInSupport.CommandFlags2.Option16, initialStatus, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.General)
        _mode = mode
    End Sub

    Protected Overrides Function Execute() As Boolean
        Execute = GoToBeginningOrEndOfClass(_mode)
    End Function

    Private Function GoToBeginningOrEndOfClass(ByVal mode As AddInSupport.NavigationPoint) As Boolean
        Dim tp As EnvDTE.TextPoint
        Dim item As CodeModelItem = Nothing
        Dim txt As DocumentWrapper = Nothing

        tp = Nothing
        ' On success, txt holds the active document and item holds the type found at the caret. On
        ' failure, the function falls through and returns the Boolean default, False.
        If EditHelper.TryGetTypeAt(Host, ExecutionFlags.Option2 Or ExecutionFlags.Option4, Definitions.ErrorPolicy.ShowMessage, txt, item) Then
            If Not txt Is Nothing Then
                Select Case mode
                    Case AddInSupport.NavigationPoint.Beginning
                        tp = item.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
                    Case AddInSupport.NavigationPoint.Ending
                        tp = item.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Body)
                End Select
                ' tp stays Nothing for a mode other than Beginning or Ending, and then no
                ' selection is made.
                If Not tp Is Nothing Then
                    ' The body boundary's line and column are handed to SelectLines on the same
                    ' document the type was found in.
                    EditHelper.SelectLines(Host, txt, tp.Line, tp.LineCharOffset)
                    GoToBeginningOrEndOfClass = True
                End If
            End If
        End If
    End Function

End Class
