' Adds the code element under the caret in the active document to the favorites. The constructor
' registers the command, and the command needs an active text window, a valid document and an
' active project. AddCurrentCodeElement finds the document, the selection start, the enclosing
' code element and its project item, in that order. It builds a FavoriteItem that records the
' caret's line offset from the element's start. It stores the item in the
' FavoriteCodeElementsOptions dictionary under its unique key, and it saves and raises the added
' event only when that key is new.
Option Strict On
Option Explicit On
Option Infer Off

Friend Class AddCurrentCodeElementCommand
    Inherits CommandBase

    ' Methods
    Friend Sub New(ByVal application As AddInHost)
        MyBase.New(application, "AddCurrentCodeElementToFavorites", 105, AddInSupport.CommandFlags2.RequireActiveTextWindow Or AddInSupport.CommandFlags2.RequireValidDocument Or AddInSupport.CommandFlags2.RequireActiveProject, AddInSupport.CommandFlags2.ActiveDocument, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.Any)
    End Sub

    Protected Overrides Function Execute() As Boolean
        Return AddCurrentCodeElement(Me.Host)
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Me.Host.GetString("TextCommandAddCurrentCodeElementToFavorites")
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the document, selection start, element, project item or project cannot be
    ''' found. Otherwise it returns the result of Save, or True if an equal key was already stored.
    ''' </summary>
    Friend Shared Function AddCurrentCodeElement(ByVal application As AddInHost) As Boolean
        Dim flag As Boolean = False
        Dim elementStartLine As Integer
        Dim relativeLine As Integer
        Dim point As EnvDTE.EditPoint
        Dim element As CodeModelItem
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(application, Definitions.ElementSource.ActiveDocument, ExecutionFlags.Option2 Or ExecutionFlags.Option4, Definitions.ErrorPolicy.Silent)
        If (document IsNot Nothing) Then
            point = EditHelper.GetSelectionStart(application, document)
            If (point IsNot Nothing) Then
                ' The wait cursor is set only once a selection point exists. The Default reset
                ' below runs whether or not an element was found.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim model As FavoriteItem
                Dim options As FavoriteCodeElementsOptions
                Dim project As ProjectInfo
                Dim item As ProjectItemWrapper
                Dim lineText As String
                Dim containerUniqueName As String
                element = CodeModelItem.FindElementInDocument(application, point, Definitions.ErrorPolicy.Silent, Definitions.ElementKind.All, AddInSupport.SearchScope.Exact, New AddInSupport.DeclarationKind() {AddInSupport.DeclarationKind.All})
                If (element IsNot Nothing) Then
                    item = document.GetProjectItem()
                    If (item IsNot Nothing) Then
                        project = item.Project
                        If (project IsNot Nothing) Then
                            containerUniqueName = item.GetPath(Definitions.NameKind.FileName)
                            elementStartLine = element.GetStartLine()
                            relativeLine = (point.Line - elementStartLine)
                            lineText = EditHelper.GetLineText(application, document, point.Line)
                            model = New FavoriteItem(application, project.UniqueName, containerUniqueName, element.FullName, element.Name(AddInSupport.AttributeNameKind.ShortName), relativeLine, lineText, element.GetDeclarationKeyword(), element.GetGlyph(), element.GetDeclarationText(AddInSupport.DeclarationKind.Complete))
                            options = application.OptionsManager.GetPage(Of FavoriteCodeElementsOptions)()
                            ' The page is loaded before the key check so the check sees the stored
                            ' favorites and not an empty dictionary.
                            options.EnsureLoaded()
                            ' A duplicate key is treated as success, and nothing is saved and no
                            ' event is raised.
                            If Not options.Elements.ContainsKey(model.GetUniqueKey()) Then
                                options.Elements.Add(model.GetUniqueKey(), model)
                                flag = options.Save()
                                ' The event is raised after Save whatever Save returned, so
                                ' listeners see the new item even when the result is False.
                                application.RaiseFavoriteCodeElementAdded(model)
                            Else
                                flag = True
                            End If
                        End If
                    End If
                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
        End If
        Return flag
    End Function

End Class
