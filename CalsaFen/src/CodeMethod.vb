Imports EnvDTE

''' <summary>
''' Where a code template goes: a document, the caret position the command started from, and
''' how the code element there is looked for.
''' </summary>
Friend Class CodeMethod

    Private _document As DocumentWrapper
    Private _point As EditPoint
    Private _scope As AddInSupport.SearchScope

    Friend Sub New(ByVal document As DocumentWrapper, ByVal point As EditPoint, ByVal scope As AddInSupport.SearchScope)
        _document = document
        _point = point
        _scope = scope
    End Sub

    Friend Function GetDocument() As DocumentWrapper
        Return _document
    End Function

    Friend Function GetOriginalEditPoint() As EditPoint
        Return _point
    End Function

    Friend Function GetLanguage() As ExecutionFlags
        Return _document.GetProjectKind()
    End Function

    ''' <summary>
    ''' The innermost code element at the original point, Nothing outside any element and on an
    ''' Imports / using statement (the file's head, where the file header goes).
    ''' </summary>
    Friend Function FindActiveCodeElement() As CodeModelItem
        If _point Is Nothing Then Return Nothing
        Dim result As CodeModelItem = CodeModelItem.FindElementInDocument(_document.GetAddIn(), _point, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.Default, _scope, Nothing)
        If result IsNot Nothing AndAlso result.GetKind() = AddInSupport.DeclarationKind.ImportStatement Then Return Nothing
        Return result
    End Function

End Class
