''' <summary>
''' Keeps one list of named commands and presents them both as ToolStrip buttons and as two context
''' popups, one for when something is selected and one for when nothing is. Commands are registered
''' through GetItems().AddItem, which creates a button only for entries flagged Toolbar. Popups are
''' built on demand from the same list, filtered by each entry's Command flags. Before a popup is
''' shown, QueryItemStates asks subscribers through ItemStateQuery whether each entry is enabled.
''' Clicks from either popup come back by name through ExecuteItem, which toggles checkable entries
''' and raises ItemClicked.
''' </summary>
Friend Class ToolbarManager

    Friend Delegate Sub ItemClickHandler(ByVal name As String)
    ''' <summary>
    ''' The handler writes its answer into enabled; QueryItemStates passes False first, so an entry
    ''' with no answer is disabled.
    ''' </summary>
    Friend Delegate Sub ItemStateQueryHandler(ByVal name As String, ByRef enabled As Boolean)

    Friend Event ItemClicked As ItemClickHandler
    Friend Event ItemStateQuery As ItemStateQueryHandler

    Private Class KeyedToolStripButton
        Inherits ToolStripButton

        ''' <summary>
        ''' Set to the name the button was created with, so a button can be matched to its entry by
        ''' name.
        ''' </summary>
        Private m_key As String

        Friend Sub New(ByVal key As String)
            m_key = key
        End Sub

        Friend ReadOnly Property Key() As String
            Get
                Return m_key
            End Get
        End Property
    End Class

    Friend Class ToolbarItemList
        Inherits List(Of ToolbarEntry)

        Private m_owner As ToolbarManager

        Friend Sub New(ByVal owner As ToolbarManager)
            m_owner = owner
        End Sub

        ''' <summary>
        ''' Linear scan that returns the first entry with an equal name, so a later duplicate is
        ''' never found; returns Nothing when no entry matches.
        ''' </summary>
        Friend ReadOnly Property FindByName(ByVal name As String) As ToolbarEntry
            Get
                For Each _item As ToolbarEntry In Me
                    If _item.Name = name Then
                        Return _item
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Friend Function AddItem(ByVal name As String, ByVal title As String, ByVal imageIndex As Integer, _
                                ByVal checkMode As Definitions.CheckState3, ByVal group As Definitions.CommandGroup, _
                                ByVal flags As Definitions.CommandFlags, _
                                Optional ByVal display As AddInSupport.CommandCategory = AddInSupport.CommandCategory.IconOnly) As ToolbarEntry
            Dim newButton As ToolStripButton = Nothing

            ' Without the Toolbar flag the entry gets no button and newButton stays Nothing, but
            ' the entry is still listed and can appear in popups.
            If (flags And Definitions.CommandFlags.Toolbar) <> 0 Then
                newButton = m_owner.AddToolStripButton(name, imageIndex, group, display)
            End If

            Dim item As New ToolbarEntry( _
                m_owner, name, title, imageIndex, group, checkMode, newButton, flags)

            Me.Add(item)
            Return item

        End Function
    End Class

#Region "Private fields"

    Private m_addIn As AddInHost
    Private m_CommandBarName As String
    Private m_items As ToolbarItemList
    Private m_imageKind As Definitions.ImageKind
    Private m_imageList As ImageList
    ''' <summary>
    ''' Popups are created lazily and set back to Nothing when destroyed; WithEvents routes their
    ''' ButtonInvoked events to the handlers below.
    ''' </summary>
    Private WithEvents m_popupWithSelectedItem As CommandBarManager
    Private WithEvents m_popupWithoutSelectedItem As CommandBarManager
    Private WithEvents m_toolStrip As ToolStrip
    Private m_mode As Definitions.ToolbarMode
    Private m_disposed As Boolean = False

#End Region

#Region "Constructors"

    Friend Sub New(ByVal addIn As AddInHost, ByVal commandBarName As String, ByVal toolStrip As ToolStrip, _
                   ByVal imageKind As Definitions.ImageKind, ByVal mode As Definitions.ToolbarMode)

        m_addIn = addIn
        m_CommandBarName = commandBarName
        m_toolStrip = toolStrip
        m_items = New ToolbarItemList(Me)
        m_imageKind = imageKind

        ' Initialize the list of images
        m_imageList = addIn.ThemeManager.GetPrimaryImages(imageKind).ImageList

        ' A Nothing toolStrip is tolerated here so the manager can serve popups only.
        If toolStrip IsNot Nothing Then

            ' Remove the grip
            toolStrip.GripStyle = ToolStripGripStyle.Hidden

            ' Attach the image list
            toolStrip.ImageList = addIn.ThemeManager.GetSecondaryImages(imageKind).ImageList
        End If

        m_mode = mode

    End Sub

#End Region

#Region "Friend properties and methods"

    Friend Sub RefreshImageList()
        ' Attach the image list
        m_toolStrip.ImageList = m_addIn.ThemeManager.GetSecondaryImages(m_imageKind).ImageList
    End Sub

    Friend ReadOnly Property GetItems() As ToolbarItemList
        Get
            Return m_items
        End Get
    End Property

    Friend Sub DetachMenus()
        ' Captions and tooltips are re-read before the popups are dropped; the next Show call
        ' rebuilds them.
        RefreshItems()
        If m_popupWithSelectedItem IsNot Nothing Then
            DestroyPopupWithSelectedItem()
        End If

        If m_popupWithoutSelectedItem IsNot Nothing Then
            DestroyPopupWithoutSelectedItem()
        End If
    End Sub

    Friend Sub DisposeMenus()
        m_disposed = True
        DestroyPopupWithSelectedItem()
        DestroyPopupWithoutSelectedItem()
    End Sub

    Friend Sub QueryItemStates()
        Dim enabled As Boolean
        For Each item As ToolbarEntry In m_items
            ' Reset on each pass so a value written for one entry does not carry over to the next.
            enabled = False
            Try

                ' Raise the event
                RaiseEvent ItemStateQuery(item.Name, enabled)
            Catch ex As Exception
                m_addIn.ShowException(ex, "")
            End Try
            item.Enabled = enabled
            ' In HideDisabled mode visibility follows enabled; in other modes disabled entries
            ' stay visible.
            If m_mode = Definitions.ToolbarMode.HideDisabled Then
                item.Visible = enabled
            End If
        Next
    End Sub

    Friend Sub ShowWithSelectionMenu(ByVal location As Point)
        ' The selection popup is rebuilt on every show, while the no-selection popup below is
        ' created once and reused until it is destroyed.
        If m_popupWithSelectedItem IsNot Nothing Then
            DestroyPopupWithSelectedItem()
        End If
        CreatePopupWithSelectedItem()
        If m_popupWithSelectedItem IsNot Nothing Then
            QueryItemStates()
            m_popupWithSelectedItem.ShowPopup(location)
        End If
    End Sub

    Friend Sub ShowWithoutSelectionMenu(ByVal location As Point)
        If m_popupWithoutSelectedItem Is Nothing Then
            CreatePopupWithoutSelectedItem()
        End If
        If m_popupWithoutSelectedItem IsNot Nothing Then
            QueryItemStates()
            m_popupWithoutSelectedItem.ShowPopup(location)
        End If
    End Sub

    Friend Sub ExecuteItem(ByVal name As String)
        Try
            Dim item As ToolbarEntry = Me.GetItems.FindByName(name)
            ' Only Toggle entries flip their check state, and they do so before subscribers are
            ' told, so handlers see the new state.
            If item.CheckMode = Definitions.CheckState3.Toggle Then
                item.Checked = Not item.Checked
            End If

            ' Raise the event
            RaiseEvent ItemClicked(name)
        Catch ex As Exception
            m_addIn.ShowException(ex, "")
        End Try
    End Sub

#End Region

#Region "Private methods"

    Private Sub AddToolStripSeparator()
        Dim separator As New ToolStripSeparator()
        m_toolStrip.Items.Add(separator)
    End Sub

    Private Function AddToolStripButton(ByVal text As String, ByVal imageIndex As Integer, _
                                         ByVal group As Definitions.CommandGroup, _
                                         ByVal display As AddInSupport.CommandCategory) As ToolStripButton

        ' BeginGroup puts a separator just before the new button, so a group starts with a divider
        ' even at the start of the strip.
        If group = Definitions.CommandGroup.BeginGroup Then
            AddToolStripSeparator()
        End If

        Dim newButton As New KeyedToolStripButton(text)
        newButton.ImageIndex = imageIndex
        ' A category other than these three leaves the button's default display style.
        Select Case display
            Case AddInSupport.CommandCategory.IconOnly
                newButton.DisplayStyle = ToolStripItemDisplayStyle.Image
            Case AddInSupport.CommandCategory.CaptionOnly
                newButton.DisplayStyle = ToolStripItemDisplayStyle.Text
            Case AddInSupport.CommandCategory.IconAndCaption
                newButton.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        End Select
        m_toolStrip.Items.Add(newButton)
        Return newButton
    End Function

    Private Sub CreatePopupWithoutSelectedItem()
        m_popupWithoutSelectedItem = CreatePopupMenu("PopupMenuWithoutSelectedItem" + m_CommandBarName, Definitions.CommandFlags.PopupWithoutSelection)
    End Sub

    Private Sub CreatePopupWithSelectedItem()
        m_popupWithSelectedItem = CreatePopupMenu("PopupMenuWithSelectedItem" + m_CommandBarName, Definitions.CommandFlags.PopupWithSelection)
    End Sub

    Private Function CreatePopupMenu(ByVal name As String, ByVal context As Definitions.CommandFlags) As CommandBarManager
        Dim popup As New CommandBarManager(m_addIn, name, m_imageList)

        For Each item As ToolbarEntry In m_items
            ' Bitwise test, so one entry flagged for both contexts appears in both popups.
            If (item.Command And context) <> 0 Then
                Dim newMenuItem As ToolbarButton = popup.Buttons.CreateEntry( _
                    m_addIn.GetString(item.Title), _
                    item.Name, item.Category, item.ImageIndex)
                ' The created menu item is recorded on the entry, PrimaryMenu for the selection
                ' popup and SecondaryMenu for the other, so the entry can reach its menu item.
                Select Case context
                    Case Definitions.CommandFlags.PopupWithSelection
                        item.PrimaryMenu = newMenuItem
                    Case Definitions.CommandFlags.PopupWithoutSelection
                        item.SecondaryMenu = newMenuItem
                End Select
            End If
        Next
        Return popup
    End Function

    Private Sub DestroyPopupWithSelectedItem()
        If m_popupWithSelectedItem IsNot Nothing Then
            ' Delete is called before the reference is cleared, so a later show builds a new
            ' popup.
            m_popupWithSelectedItem.Delete()
            m_popupWithSelectedItem = Nothing
        End If
    End Sub

    Private Sub DestroyPopupWithoutSelectedItem()
        If m_popupWithoutSelectedItem IsNot Nothing Then
            m_popupWithoutSelectedItem.Delete()
            m_popupWithoutSelectedItem = Nothing
        End If
    End Sub

    Private Sub RefreshItems()
        For Each item As ToolbarEntry In m_items
            item.Caption = m_addIn.GetString(item.Title)
            ' The tooltip is the same localized title with accelerator markers removed, while the
            ' caption keeps them.
            item.ToolTipText = StringHelpers.RemoveAccelerators(m_addIn.GetString(item.Title))
        Next
    End Sub

    ''' <summary>
    ''' Both popups route clicks through ExecuteItem, so a command behaves the same whichever menu
    ''' invoked it.
    ''' </summary>
    Private Sub OnPopupWithSelectedItemClick(ByVal name As String) Handles m_popupWithSelectedItem.ButtonInvoked
        Me.ExecuteItem(name)
    End Sub

    Private Sub OnPopupWithoutSelectedItemClick(ByVal name As String) Handles m_popupWithoutSelectedItem.ButtonInvoked
        Me.ExecuteItem(name)
    End Sub

#End Region

End Class
