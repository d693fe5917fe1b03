' Opens the favorite-code-elements tool window and refreshes its list. The first Execute creates
' the panel and registers it as a floating tool window, so its first load is a full refresh. Later
' calls reuse the same panel and reload it with the current sort kept. A wait cursor is shown
' while this runs, and the Panel property exposes the panel to other code.
Imports System.Windows.Forms

Friend Class FavoriteCodeElementsCommand
    Inherits CommandBase

#Region "Variables"

    Private m_UserControlFavoriteCodeElements As FavoriteCodeElementsPanel

#End Region

#Region "Constructor"

    Friend Sub New(ByVal AddinContext As AddInHost)
        MyBase.New(AddinContext, "FavoriteCodeElements", 112, AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.eCodeWindowScope_All, AddInSupport.CommandFlags2.eCommandPlacement_ToolsMenu, SearchOptions.Option1 Or SearchOptions.Option2, AddInSupport.CommandCategory.eContext_All)
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function Execute() As Boolean
        Dim Success As Boolean = False
        ' KeepSort is the default for repeat opens. It changes to Full only in the branch below,
        ' which runs once, when the panel is first built.
        Dim State As AddInSupport.RefreshMode = AddInSupport.RefreshMode.KeepSort

        Cursor.Current = Cursors.WaitCursor

        If m_UserControlFavoriteCodeElements Is Nothing Then
            m_UserControlFavoriteCodeElements = New FavoriteCodeElementsPanel()
            Dim CommandName As String = Host.GetString("TextCommandFavoriteCodeElements")
            Host.CreateToolWindow(m_UserControlFavoriteCodeElements, Name, CommandName, ImageId, Definitions.ToolWindowKind.eWindowPosition_Floating)

            State = AddInSupport.RefreshMode.Full
        End If

        ' Once the block above has run, the field is set, so this branch runs and Execute reports
        ' success.
        If Not m_UserControlFavoriteCodeElements Is Nothing Then
            m_UserControlFavoriteCodeElements.LoadItemsAndFocus(State)
            Success = True
        End If

        Cursor.Current = Cursors.Default

        Return Success
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandFavoriteCodeElements")
        End Get
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nothing until Execute has run at least once.
    ''' </summary>
    Friend ReadOnly Property Panel() As FavoriteCodeElementsPanel
        Get
            Return m_UserControlFavoriteCodeElements
        End Get
    End Property

#End Region

End Class
