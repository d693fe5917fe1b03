''' <summary>
''' Base for operations that act on one project item, which is kept as the project's unique name and
''' the item's name so that it can be found again later. The item, its name and the scope kind are
''' stored only when both project and item are given. Otherwise ResolveSymbol returns Nothing for
''' every selector, since Original returns the unset stored item. TryGetSymbol resolves the item by
''' name and opens it if needed. A folder is selected in Solution Explorer and its window output
''' stays Nothing. Any other item has its window for the stored kind opened and activated.
''' </summary>
Friend MustInherit Class ScopedOperationBase
    Inherits INodeBuilder

    Private mItem As ProjectItemWrapper
    Private mProjectName As String
    Private mItemName As String
    Private mKind As ScopeFlags

    Protected Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal kind As ScopeFlags)
        MyBase.New(host)
        If project IsNot Nothing Then
            mProjectName = project.UniqueName()
            If item IsNot Nothing Then
                mItemName = item.Name()
                mKind = kind
                mItem = item
            End If
        End If
    End Sub

    Friend ReadOnly Property Kind() As ScopeFlags
        Get
            Return mKind
        End Get
    End Property

    Protected Function TryGetSymbol(ByRef item As ProjectItemWrapper, ByRef window As WindowWrapper) As Boolean
        Dim result As Boolean = False
        item = ResolveSymbol(Definitions.FileOptions.OpenIfNeeded, AddInSupport.ScopeSelector.Active)
        If item IsNot Nothing Then
            If item.IsFolder() Then
                result = Me.Host.SelectInSolutionExplorer(mProjectName, mItemName, Definitions.ReferenceMessageKind.ProjectItem, AddInSupport.ExpandMode.Default)
            Else
                window = item.GetWindow(mKind, Definitions.ErrorPolicy.ShowMessage, Definitions.LookupMode.Default)
                If window IsNot Nothing Then
                    window.Activate()
                    result = True
                End If
            End If
        End If
        Return result
    End Function

    Friend Function ResolveSymbol(ByVal options As Definitions.FileOptions, ByVal selector As AddInSupport.ScopeSelector) As ProjectItemWrapper
        Dim result As ProjectItemWrapper = Nothing
        If selector = AddInSupport.ScopeSelector.Original Then
            result = mItem
        ElseIf mProjectName <> "" And mItemName <> "" Then
            result = ProjectItemWrapper.FindProjectItem(Me.Host, mProjectName, mItemName, Definitions.ItemOptions.ByFullName, options)
        End If
        Return result
    End Function
End Class
