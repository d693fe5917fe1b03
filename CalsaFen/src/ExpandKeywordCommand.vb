Imports EnvDTE

''' <summary>
''' Code template expand keyword command
''' </summary>
Friend Class ExpandKeywordCommand
    Inherits CommandBase

    Friend Sub New(ByVal applicationObject As AddInHost)
        MyBase.New(applicationObject, "ExpandKeyword", -1, AddInSupport.CommandFlags2.a, AddInSupport.CommandFlags2.a, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandExpandKeyword")
        End Get
    End Property

    ''' <summary>
    ''' Check if the keyword at the insert point is followed with a whitespace or is at the end of
    ''' the line
    ''' </summary>
    Private Function AfterWhitespace(ByVal wordInsertPoint As EnvDTE.EditPoint) As Boolean

        ' A Nothing edit point gives False.
        Dim result As Boolean = False
        If wordInsertPoint IsNot Nothing Then
            Dim previousCharacter As String = EditHelper.GetTextMoved(Host, wordInsertPoint, AddInSupport.EditAction.CharRight)
            Select Case previousCharacter
                ' An empty result counts as a boundary, so a word at the edge of the document
                ' still qualifies.
                Case "", " ", vbTab, vbCr, vbCrLf, vbLf
                    result = True
            End Select
        End If

        Return result

    End Function


    ''' <summary>
    ''' Expand a keyword
    ''' </summary>
    Protected NotOverridable Overrides Function Execute() As Boolean

        Dim found As Boolean = False
        Dim activeDocument As DocumentWrapper = DocumentFactory.GetDocument(Host, Definitions.ElementSource.ActiveCodeDocument, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If activeDocument IsNot Nothing Then

            ' Determine if the cursor points to a keyword
            ' ===========================================

            ' Get the full word at the cursor position
            Dim wordInsertPoint As EditPoint = EditHelper.GetSelectionStart(Host, activeDocument)
            ' The command gives up without reading the word when there is no selection start or
            ' the boundary test fails.
            If wordInsertPoint Is Nothing OrElse AfterWhitespace(wordInsertPoint) = False Then
                Return found
            End If
            Dim wordEndPoint As EditPoint = EditHelper.CreateEditPoint(Host, wordInsertPoint)
            ' If the cursor cannot be moved to the word end, found stays False.
            If wordEndPoint IsNot Nothing AndAlso EditHelper.MoveCursor(Host, wordEndPoint, AddInSupport.EditAction.WordLeft) Then
                Dim wordAtInsertPoint As String = EditHelper.GetTextRange(Host, wordInsertPoint, wordEndPoint)
                ' An empty word never reaches the keyword lookup.
                If wordAtInsertPoint <> "" Then

                    ' At this point, wordAtInsertPoint is the word before the cursor
                    ' Is it a keyword ?

                    ' Check if the previous word is a keyword, then expand the keyword if it exists
                    found = Host.ExpandKeyword(wordAtInsertPoint, wordInsertPoint, wordEndPoint)

                End If
            End If
        End If

        ' This is True only when Host.ExpandKeyword reported an expansion.
        Return found


    End Function

End Class
