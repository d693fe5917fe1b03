' Shows a check-box tree with one top-level node per command bar and, under each, one node per
' command button or popup menu on that bar, then writes the choices back to a
' ToolbarsAndMenusOptions page. LoadOptions builds the image list and lays out the controls. It
' then adds the bar nodes, then the button nodes, and expands the top level. While nodes are
' built, and while a child's check is pushed up to its parent, _doNotHandleEvent stops AfterCheck
' from reacting to checks set by code. SaveOptions turns each bar's check into its Visible flag
' and stores the keys of unchecked children in that bar entry's Buttons list.
Imports Microsoft.VisualStudio.CommandBars

''' <summary>
''' Options page to select the visible toolbars, menus and buttons
''' </summary>
''' <remarks></remarks>
Friend Class ToolbarOptionsPage
    Implements IOptionsPage

    ' Host reference
    Private _host As AddInHost

    ' Change in progress, do not handle treeview event
    Private _doNotHandleEvent As Boolean = False

    ' Next image index for button nodes
    Private _imageIndex As Integer

    ' Images of the tree nodes
    Private _imageList As ImageList

#Region "Implementation"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Initialize page
    ''' </summary>
    ''' <param name="page"></param>
    ''' <remarks></remarks>
    Private Sub InitializePropertyPage(ByVal page As OptionsPageBase) Implements IOptionsPage.LoadOptions

        ' page must be a ToolbarsAndMenusOptions, or CType throws before anything is set up.
        Dim options As ToolbarsAndMenusOptions = CType(page, ToolbarsAndMenusOptions)
        _host = options.Host
        Me._imageList = New ImageList()

        Dim node As TreeNode

        ' The general images are copied first. Bar nodes take their image index from entry.Scope,
        ' popup nodes use index 2, and command nodes start at index 3.
        For Each buttonImage As Image In _host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images
            Me._imageList.Images.Add(buttonImage)
        Next

        Try
            Me.ButtonsLabel.Left = 0
            Me.ButtonsLabel.Top = 0
            Me.ButtonsLabel.Text = _host.GetString("TextSelectToolbarButtons")

            ' The tree sits 10 pixels under the label, fills the rest of the client area, and is
            ' anchored on all sides so it resizes with the page.
            Me.OptionsTree.Left = Me.ButtonsLabel.Left
            Me.OptionsTree.Width = Me.ClientSize.Width - Me.OptionsTree.Left
            Me.OptionsTree.Top = Me.ButtonsLabel.Bottom + 10
            Me.OptionsTree.Height = Me.ClientSize.Height - Me.OptionsTree.Top
            Me.OptionsTree.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            ' Command bitmaps added later are recolored with this same chroma key, so that color
            ' is drawn transparent in the tree.
            Me._imageList.TransparentColor = ImageUtilities.GetChromaKeyColor()
            Me.OptionsTree.ImageList = Me._imageList

            ' Setting Checked while building raises AfterCheck. Without this flag, a child checked
            ' by code would be handled like a user click.
            _doNotHandleEvent = True

            ' AddButtonNodes walks the nodes already in OptionsTree, so the bar nodes must exist
            ' before it runs.
            AddBarNodes(options)
            AddButtonNodes(options, Me._imageList)

            For Each node In Me.OptionsTree.Nodes
                ' Expand top node
                node.Expand()
            Next

            ' Ensure that the first node is visible
            Me.OptionsTree.Nodes(0).EnsureVisible()

        Catch ex As Exception
            _host.ShowException(ex, "")
        Finally
            ' The flag is cleared in Finally so that user clicks are handled even when building
            ' failed.
            _doNotHandleEvent = False
        End Try
    End Sub

    Private Sub SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' _host is set only by LoadOptions, so before that this call does nothing.
        If _host IsNot Nothing Then
            ' DisableControls takes the opposite sense, so isReadOnly is negated.
            _host.ThemeManager.SetControlsEnabled(Me.Controls, Not isReadOnly)
        End If
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Toolbars_and_Menus_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_ExplanationText() As String Implements IOptionsPage.Description
        Get
            ' This uses _host, so LoadOptions must have run first.
            Return _host.GetString("TextToolbarsAndButtonsAdminOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Standard
        End Get
    End Property

    Private Sub AddBarNodes(ByVal options As ToolbarsAndMenusOptions)
        Dim visible As Boolean
        Dim bar As CommandBar
        Dim entry As CommandBarEntry

        ' Built-in bars start checked whatever their current visibility, and other bars start with
        ' their current Visible state. Bars the host cannot supply get no node.
        For Each entry In options.BarEntries.Values
            bar = options.Host.GetCommandBar(entry.Kind)
            If bar IsNot Nothing Then
                If bar.BuiltIn Then
                    visible = True
                Else
                    visible = bar.Visible
                End If
                AddBarNode(entry, visible)
            End If
        Next
    End Sub

    Private Function AddBarNode(ByVal entry As CommandBarEntry, ByVal visible As Boolean) As ToolbarTreeNode
        Dim node As New ToolbarTreeNode(entry.Kind, entry.Name)
        node.Text = _host.GetString(entry.Title)
        ' The numeric value of entry.Scope is used directly as the image index.
        node.ImageIndex = CInt(entry.Scope)
        node.SelectedImageIndex = node.ImageIndex
        node.Checked = visible
        Me.OptionsTree.Nodes.Add(node)
        Return node
    End Function

    ''' <summary>
    ''' For each bar node, the popup flags owned by that bar are collected first, then every command
    ''' is walked. A command whose BarFlags include the bar's flag becomes a button node. The first
    ''' command carrying one of the popup flags places that popup's node and consumes the flag, so
    ''' each popup appears at most once.
    ''' </summary>
    Private Sub AddButtonNodes(ByVal options As ToolbarsAndMenusOptions, ByVal images As ImageList)
        Dim flags As New List(Of AddInSupport.CommandFlags2)
        ' The counter restarts on every build and advances once per command node, because indices
        ' 0 to 2 belong to bar and popup nodes.
        _imageIndex = 3

        Dim flag, popupFlag, barFlag, ownerFlag As AddInSupport.CommandFlags2
        Dim index As Integer
        Dim command As CommandBase
        Dim popupBar As CommandBar
        Dim popup As CommandBarPopup
        Dim bar As CommandBar
        Dim entry As CommandBarEntry
        Dim popupControl As CommandBarControl
        Dim barNode As ToolbarTreeNode
        Dim popupName, caption As String

        For Each barNode In Me.OptionsTree.Nodes
            ' flags holds only the popup flags owned by the current bar.
            flags.Clear()
            barFlag = barNode.Kind
            entry = options.BarEntries(barFlag)
            bar = _host.GetCommandBar(barFlag)
            If bar IsNot Nothing Then

                For Each flag In [Enum].GetValues(GetType(AddInSupport.CommandFlags2))
                    ownerFlag = _host.GetOwnerBar(flag)
                    If ownerFlag = barFlag Then
                        flags.Add(flag)
                    End If
                Next

                For Each command In _host.Commands
                    ' BarFlags is a bit combination. For example, if barFlag is 4 and BarFlags is
                    ' 4 Or 8, the And gives 4, which is nonzero, so the command belongs on this
                    ' bar.
                    If (command.BarFlags And barFlag) <> 0 Then
                        AddCommandNode(barNode, entry, command, images)
                    End If

                    ' The loop runs backwards because flags.RemoveAt shrinks the list, and indices
                    ' below the removed one stay valid.
                    For index = flags.Count - 1 To 0 Step -1
                        popupFlag = flags(index)
                        If (command.BarFlags And popupFlag) <> 0 Then
                            popupBar = _host.GetPopupCommandBar(popupFlag)
                            If popupBar IsNot Nothing Then
                                popup = CType(popupBar.Parent, CommandBarPopup)
                                popupName = CommandBarHelper.GetPopupName(_host, popup)
                                popupControl = CommandBarHelper.FindPopupControl(_host, bar, popupName)
                                If popupControl IsNot Nothing Then
                                    caption = popupControl.Caption
                                    AddPopupNode(barNode, entry, caption, popupName)
                                End If
                                ' The flag is removed whether or not a popup control was found, so
                                ' the same popup is not looked up again on this bar.
                                flags.RemoveAt(index)
                            End If
                        End If
                    Next
                Next

            End If
        Next
    End Sub

    Private Sub AddPopupNode(ByVal parentNode As ToolbarTreeNode, ByVal entry As CommandBarEntry, ByVal caption As String, ByVal popupName As String)
        Dim node As ToolbarTreeNode
        ' The short name is the key that SaveOptions stores in entry.Buttons, so both must
        ' agree.
        Dim key As String = CommandBarHelper.GetCommandShortName(popupName)

        ' Child nodes carry CommandFlags2.None, because only the Kind of top-level nodes is read,
        ' in AddButtonNodes and SaveOptions.
        node = New ToolbarTreeNode(AddInSupport.CommandFlags2.None, key)
        node.Text = StringHelpers.RemoveAccelerators(caption)
        node.ImageIndex = 2
        node.SelectedImageIndex = node.ImageIndex
        parentNode.Nodes.Add(node)

        ' A child starts checked only when its bar is checked and its key is absent from
        ' entry.Buttons, the list of unchecked keys that SaveOptions writes.
        If parentNode.Checked Then
            If Not entry.Buttons.Contains(key) Then
                node.Checked = True
            End If
        End If
    End Sub

    Private Sub AddCommandNode(ByVal parentNode As ToolbarTreeNode, ByVal entry As CommandBarEntry, ByVal command As CommandBase, ByVal images As ImageList)
        ' Commands with ImageId -1 get no node and do not advance _imageIndex.
        If command.ImageId <> -1 Then
            Dim buttonBitmap, maskedBitmap As Bitmap
            Dim node As New ToolbarTreeNode(AddInSupport.CommandFlags2.None, command.Name)
            node.Text = StringHelpers.RemoveAccelerators(command.Caption)

            ' While _imageIndex points inside the list, the image already there is reused. Once it
            ' passes the end, the command's bitmap is fetched, recolored and appended. For
            ' example, with 10 images (indices 0 to 9), the first seven command nodes use 3 to 9
            ' and the eighth appends image 10.
            If _imageIndex > images.Images.Count - 1 Then
                buttonBitmap = _host.GetBitmap(command.ImageId)
                maskedBitmap = _host.ThemeManager.RecolorBitmap(buttonBitmap, ImageUtilities.GetChromaKeyColor())
                images.Images.Add(maskedBitmap)
                node.ImageIndex = images.Images.Count - 1
            Else
                node.ImageIndex = _imageIndex
            End If

            node.SelectedImageIndex = node.ImageIndex
            parentNode.Nodes.Add(node)

            If parentNode.Checked Then
                If Not entry.Buttons.Contains(command.Name) Then
                    node.Checked = True
                End If
            End If

            _imageIndex += 1
        End If
    End Sub

    Private Sub SaveOptions(ByVal page As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions
        Dim childNode As ToolbarTreeNode
        Dim entry As CommandBarEntry
        Dim options As ToolbarsAndMenusOptions = CType(page, ToolbarsAndMenusOptions)
        Dim barNode As ToolbarTreeNode

        ' Each entry's Buttons list is rebuilt from scratch, so it ends up holding exactly the
        ' keys of that bar's unchecked children. cancel and errorMessage are left unchanged.
        For Each barNode In Me.OptionsTree.Nodes
            entry = options.BarEntries(barNode.Kind)
            entry.Visible = barNode.Checked
            entry.Buttons.Clear()

            For Each childNode In barNode.Nodes
                If Not childNode.Checked Then
                    entry.Buttons.Add(childNode.Key)
                End If
            Next
        Next
    End Sub

    Private Sub DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private Sub SetPageHosts(ByVal pages As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub SetContext(ByVal context As Object) Implements IOptionsPage.Navigate
    End Sub

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Check child nodes if node is checked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OptionsTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles OptionsTree.AfterCheck
        ' A top-level node's check state is copied to all of its children. Checking a child forces
        ' its bar on, while unchecking a child leaves the bar as it is.
        Try

            If _doNotHandleEvent Then
                Return
            End If

            Dim node As TreeNode = e.Node
            If node Is Nothing Then
                Return
            End If

            If node.Parent Is Nothing Then
                For Each childNode As TreeNode In node.Nodes

                    ' Only children whose state differs are set, since each assignment raises
                    ' AfterCheck again for that child.
                    If childNode.Checked <> node.Checked Then
                        childNode.Checked = node.Checked
                    End If

                Next
            ElseIf node.Checked Then
                ' The flag keeps the parent's own AfterCheck from cascading, which would otherwise
                ' check every sibling.
                _doNotHandleEvent = True
                node.Parent.Checked = True
                _doNotHandleEvent = False
            End If

        Catch ex As Exception
            _host.ShowException(ex, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Top-level nodes hold the bar's flag in Kind and its entry name in Key. Child nodes hold None
    ''' and the command name or popup short name that SaveOptions stores.
    ''' </summary>
    Private Class ToolbarTreeNode
        Inherits TreeNode

        Private _key As String
        Private _kind As AddInSupport.CommandFlags2

        Friend Sub New(ByVal kind As AddInSupport.CommandFlags2, ByVal key As String)
            _kind = kind
            _key = key
        End Sub

        Friend ReadOnly Property Key() As String
            Get
                Return _key
            End Get
        End Property

        Friend ReadOnly Property Kind() As AddInSupport.CommandFlags2
            Get
                Return _kind
            End Get
        End Property

    End Class

End Class
