Imports EnvDTE

''' <summary>
''' Rewrites the lines of the selection through a per-line callback, as one undo step.
''' </summary>
Friend NotInheritable Class SelectedLinesHelper

    ''' <summary>
    ''' Receives the selected lines (without line ends) to change in place, and names the undo
    ''' step through undoText.
    ''' </summary>
    Friend Delegate Sub LinesCallback(ByVal document As DocumentWrapper, ByVal lines As List(Of String), ByRef undoText As String)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The whole lines the selection touches (a selection ending at the start of a line leaves
    ''' that line out) are given to callback and replaced by what it leaves in the list; the
    ''' lines stay selected, re-indented by the IDE. False without a selection or when the text
    ''' cannot be replaced.
    ''' </summary>
    Friend Shared Function ProcessSelectedLines(ByVal host As AddInHost, ByVal document As DocumentWrapper, ByVal callback As LinesCallback) As Boolean
        Dim result As Boolean = False
        Dim selection As TextSelection = document.GetTextSelection()
        If selection Is Nothing OrElse selection.IsEmpty Then
            Return False
        End If
        Dim firstLine As Integer = selection.TopPoint.Line
        Dim lastLine As Integer = selection.BottomPoint.Line
        If lastLine > firstLine AndAlso selection.BottomPoint.AtStartOfLine Then
            lastLine -= 1
        End If

        Dim startPoint As EditPoint = selection.TopPoint.CreateEditPoint()
        startPoint.StartOfLine()
        Dim endPoint As EditPoint = startPoint.CreateEditPoint()
        endPoint.MoveToLineAndOffset(lastLine, 1)
        endPoint.EndOfLine()

        Dim text As String = startPoint.GetText(endPoint)
        Dim lineBreak As String = If(text.Contains(vbCrLf) OrElse Not text.Contains(vbLf), vbCrLf, vbLf)
        Dim lines As New List(Of String)(text.Replace(vbCrLf, vbLf).Split(ChrW(10)))
        Dim undoText As String = ""
        callback(document, lines, undoText)

        Dim undo As UndoContext = host.Ide.UndoContext
        Dim openedUndo As Boolean = False
        Try
            If undo IsNot Nothing AndAlso Not undo.IsOpen Then
                undo.Open(undoText, False)
                openedUndo = True
            End If
            startPoint.ReplaceText(endPoint, String.Join(lineBreak, lines.ToArray()), CInt(vsEPReplaceTextOptions.vsEPReplaceTextKeepMarkers Or vsEPReplaceTextOptions.vsEPReplaceTextAutoformat))
            result = True
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If openedUndo Then undo.Close()
        End Try

        If result Then
            selection.MoveToLineAndOffset(firstLine, 1, False)
            selection.MoveToLineAndOffset(firstLine + lines.Count - 1, 1, True)
            selection.EndOfLine(True)
        End If
        Return result
    End Function

End Class
