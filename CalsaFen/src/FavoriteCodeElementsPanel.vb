' Lists favorite code elements in a tool-window page by overriding hooks of its base page.
' InitializePage stores the host and the add-current command, and CreateToolbar then registers
' five buttons. EnableAction and ExecuteAction match on the same button ids to decide state and
' act. CreateListItem turns each FavoriteItem into a row, and navigation looks the element up
' again by the row's FilePath in the options page's Elements dictionary. Around each load,
' OnBeforeLoadItems caches the solution's projects for IsFavorite and OnAfterLoadItems drops that
' cache. Host events for added favorites and for a solution opening or closing update the list.
Imports System.Windows.Forms

Friend NotInheritable Class FavoriteCodeElementsPanel

#Region "Constantes"

    ''' <summary>
    ''' Toolbar registration and both action handlers match on these strings, so each id must stay
    ''' identical in all three places.
    ''' </summary>
    Friend Const GotoCommandId As String = "ID_BUTTON_GOTO_FAVORITE_CODE_ELEMENT"
    Friend Const GotoAndCloseCommandId As String = "ID_BUTTON_GOTO_FAVORITE_CODE_ELEMENT_AND_CLOSE_WINDOW"
    Friend Const RemoveCommandId As String = "ID_BUTTON_REMOVE_FAVORITE_CODE_ELEMENT"
    Friend Const AddCurrentCommandId As String = "ID_BUTTON_ADD_CURRENT_CODE_ELEMENT_TO_FAVORITES"
    Friend Const OptionsCommandId As String = "ID_BUTTON_OPTIONS"

#End Region

#Region "Variables"

	Private WithEvents m_AddinContext As AddInHost
	Private WithEvents m_CodeElementsManager As ToolbarManager
	Private m_AddCurrentCodeElementToFavorites As AddCurrentCodeElementCommand
	''' <summary>
	''' Project snapshot that exists only between OnBeforeLoadItems and OnAfterLoadItems. Outside a
	''' load it is Nothing, so IsFavorite returns False.
	''' </summary>
	Private m_FavoriteCodeElements As List(Of ProjectInfo)

#End Region

#Region "Constructor"

    Public Sub New()

        ' The InitializeComponent() call is required for Windows Forms designer support.
        InitializeComponent()

    End Sub

#End Region

#Region "Methods"

	''' <summary>
	''' CreateToolbar and the other overrides read m_AddinContext, so they rely on this having run
	''' first. ColumnCount 5 matches the five headers set in UpdateColumnHeaders.
	''' </summary>
	Protected Overrides Sub InitializePage(ByRef CommandName As String, ByRef ColumnCount As Integer, ByRef SortColumnOptionName As String)

		m_AddinContext = Me.Host

		m_AddCurrentCodeElementToFavorites = CType(m_AddinContext.GetCommand("AddCurrentCodeElementToFavorites"), AddCurrentCodeElementCommand)

		CommandName = "Favorite_Code_Elements"
		ColumnCount = 5
		SortColumnOptionName = m_AddinContext.GetRegistryPath(Definitions.RegistryArea.FavoriteCodeElements, m_AddinContext.Ide.VersionString)

	End Sub


	Protected Overrides Function CreateToolbar() As ToolbarManager

		m_CodeElementsManager = New ToolbarManager(m_AddinContext, "FavoriteCodeElements", MyBase.ButtonToolStrip, Definitions.ImageKind.FavoriteCodeElements, Definitions.ToolbarMode.Standard)

		' Image indexes 0 to 4 follow button order. The first three are image-only buttons flagged
		' eCheckbox_Selected, and the last two show image and text. Options alone uses the
		' command-bar-only context.
		m_CodeElementsManager.GetItems().AddItem(GotoCommandId, "TextGoToCodeElement", 0, Definitions.CheckState3.eButtonPosition_Left, Definitions.CommandGroup.eButtonStyle_Image, Definitions.CommandFlags.eCheckbox_Selected Or Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.eContext_All)
		m_CodeElementsManager.GetItems().AddItem(GotoAndCloseCommandId, "TextGoToCodeElementAndCloseWindow", 1, Definitions.CheckState3.eButtonPosition_Left, Definitions.CommandGroup.eButtonStyle_Image, Definitions.CommandFlags.eCheckbox_Selected Or Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.eContext_All)
		m_CodeElementsManager.GetItems().AddItem(RemoveCommandId, "TextRemoveCodeElement", 2, Definitions.CheckState3.eButtonPosition_Left, Definitions.CommandGroup.eButtonStyle_Image, Definitions.CommandFlags.eCheckbox_Selected Or Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.eContext_All)
		m_CodeElementsManager.GetItems().AddItem(AddCurrentCommandId, "TextCommandAddCurrentCodeElementToFavorites", 3, Definitions.CheckState3.eButtonPosition_Left, Definitions.CommandGroup.eButtonStyle_ImageAndText, Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.eContext_All)
		m_CodeElementsManager.GetItems().AddItem(OptionsCommandId, "TextOptions", 4, Definitions.CheckState3.eButtonPosition_Left, Definitions.CommandGroup.eButtonStyle_ImageAndText, Definitions.CommandFlags.Enabled, AddInSupport.CommandCategory.eContext_CommandBarOnly)

		Return m_CodeElementsManager
	End Function

    Protected Overrides Sub UpdateColumnHeaders()
        MyBase.FavoriteItemsListView.Columns(0).Text = m_AddinContext.GetString("TextFavoriteCodeElementName")
        MyBase.FavoriteItemsListView.Columns(1).Text = m_AddinContext.GetString("TextFavoriteCodeElementLineText")
        MyBase.FavoriteItemsListView.Columns(2).Text = m_AddinContext.GetString("TextFile")
        MyBase.FavoriteItemsListView.Columns(3).Text = m_AddinContext.GetString("TextFavoriteCodeElementKind")
        MyBase.FavoriteItemsListView.Columns(4).Text = m_AddinContext.GetString("TextProject")
    End Sub

    ''' <summary>
    ''' Selecting an item here actually navigates to it, and the navigation result becomes the
    ''' answer. A null item gives False.
    ''' </summary>
    Protected Overrides Function IsSelectableItem(ByVal Item As SolutionItem) As Boolean
        Dim Success As Boolean = False

        If Not Item Is Nothing Then
            Success = GotoDocumentAndSelectCodeElement(Item)
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Any input that is not a FavoriteItem yields Nothing. The row is keyed by the element's
    ''' unique key, and its ImageKind enum value is used directly as the image index.
    ''' </summary>
    Protected Overrides Function CreateListItem(ByVal UserItem As Object) As SolutionItem
		Dim CodeElement As FavoriteItem
		Dim Item As SolutionItem = Nothing

        If TypeOf UserItem Is FavoriteItem Then
            CodeElement = UserItem

            Item = New SolutionItem(CodeElement.GetUniqueKey())
			CodeElement.PopulateListViewItem(Item)
            Item.ImageIndex = CType(CodeElement.ImageKind, Integer)

        End If

        Return Item
	End Function

	Protected Overrides Function GetOptions() As OptionsPageBase

		Dim Options As FavoriteCodeElementsOptions

		Options = m_AddinContext.OptionsManager.GetPage(Of FavoriteCodeElementsOptions)()

		Return Options

	End Function


	Protected Overrides Function GetElementDictionary(ByVal Options As OptionsPageBase) As IDictionary

		Return CType(Options, FavoriteCodeElementsOptions).Elements

	End Function

	''' <summary>
	''' True only when the element has a non-empty project name and file name and its project unique
	''' name matches a project in the cached snapshot. For example, with a snapshot holding projects
	''' X and Y, an element in Y gives True and one in Z gives False. The file name is checked only
	''' for being non-empty.
	''' </summary>
	Protected Overrides Function IsFavorite(ByVal UserItem As Object) As Boolean
		Dim Result As Boolean = False

		If Not UserItem Is Nothing AndAlso TypeOf UserItem Is FavoriteItem Then
			Dim CodeElement As FavoriteItem = UserItem
			If CodeElement.ProjectUniqueName <> "" And CodeElement.ProjectItemFileName <> "" Then
				Dim ProjectsManager As SolutionManager
				Dim ProjectUniqueName As String
				Dim Project As ProjectInfo

				ProjectsManager = m_AddinContext.SolutionManager
				If Not ProjectsManager Is Nothing Then
					ProjectUniqueName = CodeElement.ProjectUniqueName

					If Not Me.m_FavoriteCodeElements Is Nothing Then

						For Each Project In Me.m_FavoriteCodeElements
							If Project.UniqueName = ProjectUniqueName Then
								Result = True
								Exit For
							End If
						Next
					End If
				End If
			End If
		End If

		Return Result
	End Function

    ''' <summary>
    ''' Setting the WithEvents fields to Nothing unhooks their handlers, so toolbar and host events
    ''' no longer reach this page after Detach.
    ''' </summary>
    Protected Overrides Sub Detach()
        m_CodeElementsManager.DisposeMenus()
        m_CodeElementsManager = Nothing
        m_AddinContext = Nothing
    End Sub

	Protected Overrides Sub OnBeforeLoadItems()

		If Not m_AddinContext Is Nothing Then
			Dim ProjectsManager As SolutionManager = m_AddinContext.SolutionManager
			If Not ProjectsManager Is Nothing Then
				' The snapshot is refreshed before every load, so IsFavorite sees the projects
				' present at that moment.
				m_FavoriteCodeElements = ProjectsManager.GetProjects(ExecutionFlags.Option1)
			End If
		End If

	End Sub


	Protected Overrides Sub OnAfterLoadItems()
		If Not Me.m_FavoriteCodeElements Is Nothing Then
			' The snapshot is cleared and released after each load, so it never outlives one.
			Me.m_FavoriteCodeElements.Clear()
			Me.m_FavoriteCodeElements = Nothing
		End If
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' Nothing before CreateToolbar has run and again after Detach.
	''' </summary>
	Friend ReadOnly Property PublicToolbar() As ToolbarManager
		Get
			Return m_CodeElementsManager
		End Get
	End Property

#End Region

#Region "Events"

    Private Sub OnFavoriteCodeElementAdded(ByVal CodeElement As FavoriteItem) Handles m_AddinContext.FavoriteCodeElementAdded
        ' A newly added favorite is shown at once rather than waiting for a reload.
        AddItemToList(CodeElement, AddInSupport.ForceDisplay.Force)
    End Sub

    Private Sub OnSolutionChanged() Handles m_AddinContext.SolutionOpened, m_AddinContext.SolutionClosed
        ' Opening and closing a solution both trigger a reload with the sort kept, because the set
        ' of projects, and with it IsFavorite, changes.
        LoadItems(AddInSupport.RefreshMode.KeepSort)
    End Sub

#End Region

#Region "Actions"


    ''' <summary>
    ''' Enable starts False, so an unknown id stays disabled. Only the first selected row counts:
    ''' Goto, GotoAndClose and Remove need a selection. AddCurrent follows the other command's
    ''' QueryStatus, and Options is always enabled.
    ''' </summary>
    Private Sub EnableAction(ByVal Action As String, ByRef Enable As Boolean) Handles m_CodeElementsManager.ItemStateQuery
        Dim Item As SolutionItem = Nothing
        If MyBase.FavoriteItemsListView.SelectedItems.Count <> 0 Then
            Item = CType(MyBase.FavoriteItemsListView.SelectedItems(0), SolutionItem)
        End If

        Enable = False
        Select Case Action
            Case GotoCommandId
                If Not Item Is Nothing Then
                    Enable = True
                End If
            Case GotoAndCloseCommandId
                If Not Item Is Nothing Then
                    Enable = True
                End If
            Case RemoveCommandId
                If Not Item Is Nothing Then
                    Enable = True
                End If
            Case AddCurrentCommandId
                If m_AddCurrentCodeElementToFavorites.QueryStatus() = AddInSupport.CommandStatusFlags.SupportedAndEnabled Then
                    Enable = True
                End If
            Case OptionsCommandId
                Enable = True
        End Select
    End Sub

    ''' <summary>
    ''' Item can be Nothing when no row is selected. Exceptions from any action are shown through
    ''' the host instead of propagating out of the click handler.
    ''' </summary>
    Private Sub ExecuteAction(ByVal Action As String) Handles m_CodeElementsManager.ItemClicked
        Dim Item As SolutionItem = Nothing

        If MyBase.FavoriteItemsListView.SelectedItems.Count <> 0 Then
            Item = CType(MyBase.FavoriteItemsListView.SelectedItems(0), SolutionItem)
        End If

        Try
            Select Case Action
                Case GotoCommandId
                    GotoDocumentAndSelectCodeElement(Item)

                Case GotoAndCloseCommandId
                    ' The window is hidden only if repositioning reported success, so a failed
                    ' jump leaves it open.
                    If GotoDocumentAndSelectCodeElement(Item) Then
                        Me.CommandState.CloseWindow(AddInSupport.CloseMode.Hide)
                    End If

                Case RemoveCommandId
                    Me.RemoveItem(Item)

                Case AddCurrentCommandId
                    AddCurrentCodeElementCommand.AddCurrentCodeElement(m_AddinContext)

                Case OptionsCommandId
                    Me.OpenItemProperties()
            End Select
        Catch ex As Exception
            m_AddinContext.ShowException(ex, "")
        End Try
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' The options page is fetched afresh on each call, and the element is found by the row's
    ''' FilePath in its Elements dictionary. The result is whatever Reposition returns, and a null
    ''' item gives False.
    ''' </summary>
    Private Function GotoDocumentAndSelectCodeElement(ByVal Item As SolutionItem) As Boolean
        Dim Success As Boolean = False

        If Not Item Is Nothing Then
            Dim CodeElement As FavoriteItem
            Dim CodeElementsOptions As FavoriteCodeElementsOptions = m_AddinContext.OptionsManager.GetPage(Of FavoriteCodeElementsOptions)()
            CodeElement = CodeElementsOptions.Elements(Item.FilePath)
            Success = CodeElement.Reposition()
        End If

        Return Success
    End Function

#End Region

End Class
