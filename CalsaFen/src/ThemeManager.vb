' Reads the IDE's colors through the Visual Studio shell services, decides between a dark and a
' light palette, and applies that palette to WinForms forms, user controls and their descendants.
' The constructor registers for shell broadcasts and calls LoadColors, which fills the color
' fields and builds the shared pens and brushes. ThemeForm, ThemeUserControl and AddThemedControl
' walk the control tree through ThemeChildControls and ThemeControl, and the owner-draw helpers
' paint tabs and list items with the shared brushes. A system-color or theme broadcast disposes
' and rebuilds the palette, then asks every view the host reports to reapply it. Image lists are
' created per kind on first request and cached, and Shutdown must run last to unregister from
' broadcasts and dispose the drawing resources.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Windows.Forms
Imports System.Drawing

Partial Friend Class ThemeManager
    Implements IVsBroadcastMessageEvents

    ''' <summary>
    ''' Same text as the literal passed to SetProp in ThemeForm and to RemoveProp in
    ''' RemoveScrollbarThemeProperty; the set and remove calls must name the same window property.
    ''' </summary>
    Private Const ScrollbarThemeProperty As String = "VisualStudio.ScrollbarThemeMode"

    Private _host As AddInHost
    Private _icons As IconResourceForm
    ''' <summary>
    ''' Filled lazily by CreateImageListSet on the first request for each kind and never cleared; a
    ''' theme change does not rebuild it because ImageListSet chooses its list at call time.
    ''' </summary>
    Private _imageListSets As Dictionary(Of Definitions.ImageKind, ImageListSet) = New Dictionary(Of Definitions.ImageKind, ImageListSet)
    ''' <summary>
    ''' Written only by LoadColors, and it can become True only while IsThemingEnabled is True, so
    ''' it is always False on the IDE versions where theming is off.
    ''' </summary>
    Private _isDarkTheme As Boolean
    Private _shell As IVsShell
    Private _uiShell2 As IVsUIShell2
    ''' <summary>
    ''' Stays Nothing when the UI shell object does not implement this interface; RecolorBitmap and
    ''' ApplyNativeListViewTheme check for that before using it.
    ''' </summary>
    Private _uiShell5 As Internal.IVsUIShell5
    ''' <summary>
    ''' Cookie returned by AdviseBroadcastMessages; Shutdown passes it back to stop the broadcasts.
    ''' </summary>
    Private _broadcastCookie As UInteger

    ''' <summary>
    ''' The palette is written in full by each branch of LoadColors; in the dark branch many fields
    ''' alias one of a few shell colors, and in the light branch they come from SystemColors.
    ''' </summary>
    Private _backColor As Color
    Private _surfaceColor As Color
    Private _foreColor As Color
    Private _highlightColor As Color
    Private _highlightTextColor As Color
    Private _linkColor As Color
    Private _editBackColor As Color
    Private _editForeColor As Color
    Private _readOnlyBackColor As Color
    Private _readOnlyForeColor As Color
    Private _disabledTextColor As Color
    Private _enabledBackColor As Color
    Private _disabledBackColor As Color
    Private _enabledForeColor As Color
    Private _disabledForeColor As Color
    Private _treeNodeColor As Color
    Private _gridBackColor As Color
    Private _gridForeColor As Color
    Private _gridLineColor As Color
    Private _gridViewBackColor As Color
    Private _gridViewForeColor As Color
    ''' <summary>
    ''' Created by LoadColors and disposed by DisposeResources, then re-created on every theme
    ''' change, so drawing code should fetch them through the manager rather than keep a reference.
    ''' </summary>
    Private _focusPen As Pen
    Private _borderPen As Pen
    Private _stripBackBrush As Brush
    Private _stripTextBrush As Brush
    Private _tabBackBrush As Brush
    Private _tabTextBrush As Brush
    Private _comboDisabledBackBrush As Brush
    Private _comboFocusBackBrush As Brush
    Private _comboBackBrush As Brush
    Private _itemFocusBackBrush As Brush
    Private _itemBackBrush As Brush
    Private _comboDisabledTextBrush As Brush
    Private _comboFocusTextBrush As Brush
    Private _comboTextBrush As Brush
    Private _itemFocusTextBrush As Brush
    Private _itemTextBrush As Brush

    ''' <summary>
    ''' GetVsColor reads _uiShell2, so the shell services must be resolved before LoadColors runs.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost)
        _host = host
        _shell = CType(_host.GetService(_host.Ide().ServiceProvider(), GetType(IVsShell)), IVsShell)
        ' From here on OnBroadcastMessage can call RefreshTheme, until Shutdown unregisters.
        _shell.AdviseBroadcastMessages(Me, _broadcastCookie)

        Dim uiShellService As Object = _host.GetService(_host.Ide().ServiceProvider(), GetType(SVsUIShell))
        _uiShell2 = CType(uiShellService, IVsUIShell2)

        ' The TypeOf test avoids a cast exception; without this interface _uiShell5 stays Nothing
        ' and bitmap and header theming are skipped.
        If TypeOf _uiShell2 Is Internal.IVsUIShell5 Then
            _uiShell5 = CType(_uiShell2, Internal.IVsUIShell5)
        End If

        LoadColors()
    End Sub

    ''' <summary>
    ''' Null checks let this run before LoadColors has created anything. The fields are not set to
    ''' Nothing afterwards, so they point at disposed objects until LoadColors replaces them;
    ''' RefreshTheme relies on exactly that order.
    ''' </summary>
    Private Sub DisposeResources()
        If _focusPen IsNot Nothing Then
            _focusPen.Dispose()
        End If

        If _tabBackBrush IsNot Nothing Then
            _tabBackBrush.Dispose()
        End If

        If _tabTextBrush IsNot Nothing Then
            _tabTextBrush.Dispose()
        End If

        If _borderPen IsNot Nothing Then
            _borderPen.Dispose()
        End If

        If _stripBackBrush IsNot Nothing Then
            _stripBackBrush.Dispose()
        End If

        If _stripTextBrush IsNot Nothing Then
            _stripTextBrush.Dispose()
        End If

        If _comboDisabledBackBrush IsNot Nothing Then
            _comboDisabledBackBrush.Dispose()
        End If

        If _comboFocusBackBrush IsNot Nothing Then
            _comboFocusBackBrush.Dispose()
        End If

        If _comboBackBrush IsNot Nothing Then
            _comboBackBrush.Dispose()
        End If

        If _itemFocusBackBrush IsNot Nothing Then
            _itemFocusBackBrush.Dispose()
        End If

        If _itemBackBrush IsNot Nothing Then
            _itemBackBrush.Dispose()
        End If

        If _comboDisabledTextBrush IsNot Nothing Then
            _comboDisabledTextBrush.Dispose()
        End If

        If _comboFocusTextBrush IsNot Nothing Then
            _comboFocusTextBrush.Dispose()
        End If

        If _comboTextBrush IsNot Nothing Then
            _comboTextBrush.Dispose()
        End If

        If _itemFocusTextBrush IsNot Nothing Then
            _itemFocusTextBrush.Dispose()
        End If

        If _itemTextBrush IsNot Nothing Then
            _itemTextBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Unregisters before disposing, so no later broadcast starts a refresh while the manager is
    ''' shutting down. After this call the pens and brushes are disposed, and the icon form is
    ''' released so the next IconResources access would create a new one.
    ''' </summary>
    Friend Sub Shutdown()
        _shell.UnadviseBroadcastMessages(_broadcastCookie)

        DisposeResources()

        If _icons IsNot Nothing Then
            _icons.Dispose()
            _icons = Nothing
        End If
    End Sub

    Friend ReadOnly Property IsDarkTheme() As Boolean
        Get
            Return _isDarkTheme
        End Get
    End Property

    ''' <summary>
    ''' Returns the source instance itself in a light theme or when IVsUIShell5 is missing;
    ''' otherwise it returns a new bitmap that the caller owns.
    ''' </summary>
    Friend Function RecolorBitmap(ByVal source As Bitmap, ByVal transparentColor As Color) As Bitmap
        Dim data As BitmapData
        Dim pointer As IntPtr
        Dim size As Integer
        Dim themePixels As Byte()
        Dim rect As Rectangle
        Dim bmp As Bitmap = source

        If IsDarkTheme AndAlso _uiShell5 IsNot Nothing Then
            ' Works on a copy, so the caller's bitmap is never modified; the transparent color is
            ' cleared before the pixels are themed.
            bmp = New Bitmap(source)
            bmp.MakeTransparent(transparentColor)

            rect = New Rectangle(0, 0, bmp.Width, bmp.Height)
            data = bmp.LockBits(rect, ImageLockMode.ReadWrite, bmp.PixelFormat)
            pointer = data.Scan0
            ' Stride can be negative for bottom-up bitmaps, hence the Abs. For a 16x16 32bpp image
            ' the stride is 64 and size is 64*16 = 1024 bytes.
            size = Math.Abs(data.Stride) * bmp.Height
            ReDim themePixels(size - 1)

            ' The shell call needs a managed buffer, so the pixels are copied out of the locked
            ' bitmap, themed in place, then copied back.
            Marshal.Copy(pointer, themePixels, 0, size)
            ' Asks the shell for the themed color named CommandBarGradientBegin in the category
            ' with this GUID, with 0 as the default; ThemeDIBits themes the pixels against that
            ' background.
            Dim backgroundColor As UInteger = _uiShell5.GetThemedColor(New Guid("624ed9c3-bdfd-41fa-96c3-7c824ea32e3d"), "CommandBarGradientBegin", 0UI)
            _uiShell5.ThemeDIBits(CType(themePixels.Length, UInteger), themePixels, CType(bmp.Width, UInteger), CType(bmp.Height, UInteger), True, backgroundColor)
            Marshal.Copy(themePixels, 0, pointer, size)

            ' UnlockBits has to follow the copy-back so the changed bytes are committed to the
            ' bitmap.
            bmp.UnlockBits(data)
        End If

        Return bmp
    End Function

    ''' <summary>
    ''' Scales the font first so that layout scaling happens before colors are set. Form colors
    ''' change only in the dark theme, while the scrollbar property is set whenever theming is
    ''' enabled. Reading Handle creates the window handle if it does not exist yet.
    ''' </summary>
    Friend Sub ThemeForm(ByVal targetForm As Form)
        ScaleFont(targetForm)

        If IsDarkTheme Then
            targetForm.BackColor = _backColor
            targetForm.ForeColor = _foreColor
        End If

        If IsThemingEnabled Then
            ColumnSorting.SetProp(targetForm.Handle, "VisualStudio.ScrollbarThemeMode", New IntPtr(1))
        End If

        ' The form itself goes through no ThemeControl dispatch; only its descendants do.
        ThemeChildControls(targetForm)
    End Sub

    Friend Sub ApplyNativeListViewTheme(ByVal lv As ListView)
        ' Applies only in Details view with a visible header, because only then does the list view
        ' have a header window to theme.
        If IsThemingEnabled And IsDarkTheme AndAlso _uiShell5 IsNot Nothing AndAlso (lv.View = View.Details And lv.HeaderStyle <> ColumnHeaderStyle.None) Then
            Dim hwnd = ColumnSorting.GetHeaderHandle(lv)
            ' A zero handle means no header window was found, so nothing is themed.
            If Not hwnd.Equals(IntPtr.Zero) Then
                _uiShell5.ThemeWindow(hwnd)
            End If
        End If
    End Sub

    Friend Sub DisableListViewScrolling(ByVal lv As ListView)
        lv.Scrollable = False
    End Sub

    ''' <summary>
    ''' Counterpart of the SetProp call in ThemeForm, under the same IsThemingEnabled condition, so
    ''' it only removes a property that ThemeForm could have set.
    ''' </summary>
    Friend Sub RemoveScrollbarThemeProperty(ByVal targetForm As Form)
        If IsThemingEnabled Then
            ColumnSorting.RemoveProp(targetForm.Handle, "VisualStudio.ScrollbarThemeMode")
        End If
    End Sub

    ''' <summary>
    ''' Unlike ThemeForm, this sets the colors in both themes and sets no scrollbar property.
    ''' </summary>
    Friend Sub ThemeUserControl(ByVal userCtl As UserControl)
        ScaleFont(userCtl)
        userCtl.BackColor = _backColor
        userCtl.ForeColor = _foreColor
        ThemeChildControls(userCtl)
    End Sub

    ''' <summary>
    ''' Paints one tab header for tab controls that ThemeControl switched to OwnerDrawFixed. For
    ''' bounds X=2, W=60, H=20, a selected first tab fills X=6, W=56, H=20 with text at x=6. An
    ''' unselected tab fills X=2, W=60, H=22 with text at x=4.
    ''' </summary>
    Friend Sub DrawTabItem(ByVal tabs As TabControl, ByVal e As DrawItemEventArgs)
        Dim text As String = tabs.TabPages(e.Index).Text

        Dim bx As Integer = e.Bounds.X
        Dim by As Integer = e.Bounds.Y
        Dim width As Integer = e.Bounds.Width
        ' The extra 2 pixels cover the strip between the header and the page; only the selected
        ' first tab gives them up.
        Dim height As Integer = e.Bounds.Height + 2
        Dim x As Integer = e.Bounds.X
        Dim y As Integer = e.Bounds.Y

        If tabs.SelectedIndex = e.Index Then
            If e.Index = 0 Then
                bx = e.Bounds.X + 4
                by = e.Bounds.Y
                width = e.Bounds.Width - 4
                height = e.Bounds.Height
            End If

            x += 4
        Else
            x += 2
        End If

        e.Graphics.FillRectangle(_tabBackBrush, bx, by, width, height)

        '| Draw text
        e.Graphics.DrawString(text, e.Font, _tabTextBrush, x, y + 2)

        'Fill the rest of the tab strip area
        If tabs.TabPages.Count > 0 Then
            ' For a last tab with X=120, W=60 in a control 300 wide, the fill runs from 180 and is
            ' 120 wide.
            Dim rect As Rectangle = tabs.GetTabRect(tabs.TabPages.Count - 1)
            e.Graphics.FillRectangle(_tabBackBrush, rect.X + rect.Width, rect.Y, tabs.Width - (rect.X + rect.Width), rect.Height)
            e.Graphics.FillRectangle(_tabBackBrush, 0, 0, tabs.Width, 2)
        End If
    End Sub

    ''' <summary>
    ''' An imageIndex of 0 sets no padding; any other index reserves 20 pixels for the image and
    ''' indents by 20 per leading tab. The image at imageIndex is drawn in both cases. Brushes come
    ''' from GetBackgroundBrush and GetForegroundBrush according to the item state.
    ''' </summary>
    Friend Sub DrawListItem(ByVal e As DrawItemEventArgs, ByVal text As String, ByVal imageIndex As Integer)
        Dim padding As Integer

        If imageIndex = 0 Then
            padding = 0
        Else
            padding = 20
        End If

        Dim bx, by As Integer
        Dim cx As Integer
        Dim height As Integer
        Dim itemImage As Image, x_offset As Integer

        Dim rect As Rectangle = e.Bounds

        bx = rect.X
        by = rect.Y

        cx = rect.Width

        height = rect.Height

        'Draw background
        Dim backgroundBrush As Brush = GetBackgroundBrush(e)
        Dim foregroundBrush As Brush = GetForegroundBrush(e)

        ' The background is filled even when Index is -1, which is the case for an empty combo
        ' edit area.
        e.Graphics.FillRectangle(backgroundBrush, bx, by, cx, height)

        If e.Index <> -1 Then

            'Default horizontal position of the text
            x_offset = e.Bounds.Left + 1

            ' Leading tab characters encode nesting depth. For two tabs, imageIndex 5 and Left 0,
            ' x_offset is 1+2*20 = 41, the image is drawn at 41 and the text at 41+20+3 = 64.
            If text.StartsWith(vbTab) Then
                Dim text_new As String = text.TrimStart(ControlChars.Tab)

                '| Indent text
                If (e.State And DrawItemState.ComboBoxEdit) = 0 Then
                    Dim indent As Integer = text.Length - text_new.Length
                    x_offset += indent * padding
                End If

                text = text_new
            End If

            ' Draw the image
            itemImage = GetSecondaryImages(Definitions.ImageKind.General).ImageList.Images(imageIndex)
            ' The image is centred vertically: bounds 20 high with a 16-high image gives Y+2.
            e.Graphics.DrawImage(itemImage, x_offset, e.Bounds.Y + (e.Bounds.Height - itemImage.Height) \ 2)
            itemImage.Dispose()

            ' Draw the text
            e.Graphics.DrawString(text, e.Font, foregroundBrush, x_offset + padding + 3, e.Bounds.Y)
        End If

        'Draw focus rectangle
        If (e.State And DrawItemState.ComboBoxEdit) <> 0 And (e.State And DrawItemState.Focus) <> 0 Then
            e.Graphics.DrawRectangle(_focusPen, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1)
        End If
    End Sub

    ''' <summary>
    ''' Called by ThemeControl after each control so its scroll bars are redrawn under the current
    ''' theme.
    ''' </summary>
    Friend Sub RefreshScrollBars(ByVal ctl As Control)
        If TypeOf ctl Is TreeView Then
            ' Two redraw calls with different flags; each flag value is passed as it stands.
            ColumnSorting.RedrawWindow(ctl.Handle, Definitions.PaintState.a)
            ColumnSorting.RedrawWindow(ctl.Handle, Definitions.PaintState.b)
        ElseIf TypeOf ctl Is RichTextBox Then
            Dim rtb As RichTextBox = CType(ctl, RichTextBox)

            ' Setting ScrollBars to None and back leaves the setting unchanged while making the
            ' control apply it again. Single-line text boxes are skipped.
            Dim savedRichScrollBars As RichTextBoxScrollBars = rtb.ScrollBars
            rtb.ScrollBars = RichTextBoxScrollBars.None
            rtb.ScrollBars = savedRichScrollBars
        ElseIf TypeOf ctl Is TextBox Then
            Dim tbx As TextBox = CType(ctl, TextBox)
            If tbx.Multiline = True Then
                Dim savedScrollBars As ScrollBars = tbx.ScrollBars
                tbx.ScrollBars = ScrollBars.None
                tbx.ScrollBars = savedScrollBars
            End If
        End If
    End Sub

    ''' <summary>
    ''' The node color is yellow in the dark theme and blue in the light one, as set in LoadColors.
    ''' </summary>
    Friend Sub ThemeTreeNode(ByVal node As TreeNode)
        node.ForeColor = _treeNodeColor
    End Sub

    ''' <summary>
    ''' For ThemeChangeKind.b, editable boxes get the highlight colors; any other kind hands them to
    ''' the host's ThemeManager to reset. Read-only boxes are never touched, so they keep the
    ''' read-only colors ThemeControl gave them.
    ''' </summary>
    Friend Sub ApplyTextBoxColors(ByVal kind As Definitions.ThemeChangeKind, ByVal firstTextBox As TextBox, ByVal secondTextBox As TextBox)
        If kind = Definitions.ThemeChangeKind.b Then
            Dim backColor As Color
            Dim foreColor As Color

            If IsDarkTheme Then
                backColor = _highlightColor
                foreColor = _highlightTextColor
            Else
                backColor = _highlightColor
                foreColor = _highlightTextColor
            End If

            If Not firstTextBox.ReadOnly Then
                firstTextBox.BackColor = backColor
                firstTextBox.ForeColor = foreColor
            End If

            If Not secondTextBox.ReadOnly Then
                secondTextBox.BackColor = backColor
                secondTextBox.ForeColor = foreColor
            End If
        Else
            If Not firstTextBox.ReadOnly Then
                _host.ThemeManager.ResetTextBoxColors(firstTextBox)
            End If
            If Not secondTextBox.ReadOnly Then
                _host.ThemeManager.ResetTextBoxColors(secondTextBox)
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the dark theme the drop-down style is rewritten each time: disabling forces DropDownList
    ''' and enabling forces DropDown, so a combo designed as DropDownList becomes DropDown once
    ''' re-enabled. In the light theme only Enabled changes.
    ''' </summary>
    Friend Sub SetComboBoxEnabled(ByVal combo As ComboBox, ByVal enabled As Boolean)
        If IsDarkTheme Then
            If enabled Then
                combo.DropDownStyle = ComboBoxStyle.DropDown
                combo.Enabled = True
            Else
                combo.DropDownStyle = ComboBoxStyle.DropDownList
                combo.Enabled = False
            End If
        Else
            combo.Enabled = enabled
        End If
    End Sub

    ''' <summary>
    ''' Decides how one control reacts to an enable change. Containers and labels are skipped so
    ''' that SetControlsEnabled can still reach their children. Some controls stay enabled and only
    ''' change their look, so they keep scrolling and selection while editing is blocked.
    ''' </summary>
    Friend Sub SetControlEnabled(ByVal ctl As Control, ByVal enabled As Boolean)
        ' Handle special cases
        If TypeOf ctl Is TabControl Then
            'Do nothing.
        ElseIf TypeOf ctl Is TabPage OrElse TypeOf ctl Is SplitContainer OrElse TypeOf ctl Is Panel OrElse TypeOf ctl Is SplitterPanel Then
            'Do nothing.
        ElseIf TypeOf ctl Is HighlightingRichTextBox Then
            Dim highlightBox As HighlightingRichTextBox = CType(ctl, HighlightingRichTextBox)
            ' A highlighting rich text box is made read-only instead of disabled. Re-enabling
            ' clears ReadOnly only when IsReadOnly() reports False, so a box that is read-only by
            ' design stays that way.
            If Not enabled Then
                highlightBox.ReadOnly = True
            Else
                If highlightBox.IsReadOnly() Then
                    'Keep it read-only.
                Else
                    highlightBox.ReadOnly = False
                End If
            End If
        ElseIf TypeOf ctl Is GroupBox OrElse TypeOf ctl Is Label Then
            'Do nothing.
        ElseIf TypeOf ctl Is ListView Then
            ' The list view keeps Enabled as it is; disabling only shows its selection and
            ' switches to the disabled colors.
            Dim lv As ListView = CType(ctl, ListView)
            lv.HideSelection = Not enabled
            SetControlColors(lv, enabled)
        ElseIf TypeOf ctl Is TreeView Then
            Dim tv As TreeView = CType(ctl, TreeView)
            tv.Enabled = enabled
            tv.HideSelection = Not enabled
            SetControlColors(tv, enabled)
        ElseIf TypeOf ctl Is RadioButton Then
            ctl.Enabled = enabled
        Else
            ctl.Enabled = enabled
        End If
    End Sub

    ''' <summary>
    ''' Walks a control tree recursively; a Nothing collection ends that branch.
    ''' </summary>
    Friend Sub SetControlsEnabled(ByVal controls As Control.ControlCollection, ByVal enabled As Boolean)
        If controls Is Nothing Then Return

        For Each child As Control In controls
            ' A collection editor handles the change itself through SetEditable, and its children
            ' are not visited here.
            If TypeOf child Is CollectionEditorControl Then
                Dim collectionEditor As CollectionEditorControl = CType(child, CollectionEditorControl)
                collectionEditor.SetEditable(enabled)
            ElseIf TypeOf child Is UserControl Then
                SetControlsEnabled(child.Controls, enabled)
            Else
                SetControlEnabled(child, enabled)
                ' Non-user controls are changed first and then their children, so containers
                ' skipped by SetControlEnabled still pass the change down.
                SetControlsEnabled(child.Controls, enabled)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Visits every level of the tree. Only SymbolTreeNode instances of NodeKind.t are recolored,
    ''' but the children of every node are still visited.
    ''' </summary>
    Private Sub ThemeTreeNodes(ByVal nodes As TreeNodeCollection)
        Dim symbolNode As SymbolTreeNode

        For Each node As TreeNode In nodes
            If TypeOf node Is SymbolTreeNode Then
                symbolNode = CType(node, SymbolTreeNode)
                If symbolNode.GetKind() = Definitions.NodeKind.t Then
                    ThemeTreeNode(node)
                End If
            End If

            ThemeTreeNodes(node.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Used for tree views and list views to show the enabled state by color, because
    ''' SetControlEnabled does not disable list views.
    ''' </summary>
    Friend Sub SetControlColors(ByVal ctl As Control, ByVal enabled As Boolean)
        If enabled Then
            ctl.BackColor = _enabledBackColor
            ctl.ForeColor = _enabledForeColor
        Else
            ctl.BackColor = _disabledBackColor
            ctl.ForeColor = _disabledForeColor
        End If
    End Sub

    ''' <summary>
    ''' A TabPage under a TabControl must go into TabPages so that it appears as a tab; anything
    ''' else goes into Controls. The child and all its descendants are themed after they are added,
    ''' while the parent is not themed again.
    ''' </summary>
    Friend Sub AddThemedControl(ByVal parent As Control, ByVal child As Control)
        '| Add TabPages to the TabPages collection of a TabControl
        If TypeOf parent Is TabControl And TypeOf child Is TabPage Then
            Dim parentTabs As TabControl = CType(parent, TabControl)
            Dim page As TabPage = CType(child, TabPage)

            parentTabs.TabPages.Add(page)
        Else
            parent.Controls.Add(child)
        End If

        ThemeControl(child)

        ThemeChildControls(child)
    End Sub

    ''' <summary>
    ''' Gives the normal list when theming is off and the gray list otherwise, judged at the moment
    ''' of the call.
    ''' </summary>
    Friend Function GetPrimaryImages(ByVal kind As Definitions.ImageKind) As ThemedImageList
        Dim handler As ImageListSet = GetImageListSet(kind)
        Return handler.GetImagesForMode()
    End Function

    ''' <summary>
    ''' Like GetPrimaryImages, except that the dark theme gets the gray inverted list. DrawListItem
    ''' reads its images through this method.
    ''' </summary>
    Friend Function GetSecondaryImages(ByVal kind As Definitions.ImageKind) As ThemedImageList
        Dim handler As ImageListSet = GetImageListSet(kind)
        Return handler.GetImagesForState()
    End Function

    Friend Function GetTertiaryImages(ByVal kind As Definitions.ImageKind) As ThemedImageList
        Dim handler As ImageListSet = GetImageListSet(kind)
        Return handler.GetImagesForTheme()
    End Function

    ''' <summary>
    ''' Loads the bright, gray and inverted lists for one kind from the icon form and caches the
    ''' resulting set. Several kinds use one list for all three themes. A kind not listed leaves all
    ''' three lists as Nothing. Dictionary.Add throws on a duplicate key, so this may only be called
    ''' when the kind is absent, as GetImageListSet ensures.
    ''' </summary>
    Private Function CreateImageListSet(ByVal kind As Definitions.ImageKind) As ImageListSet
        Dim brightImageList As ImageList = Nothing
        Dim mediumImageList As ImageList = Nothing
        Dim darkImageList As ImageList = Nothing

        Select Case kind
            Case Definitions.ImageKind.General
                brightImageList = IconResources.GetGeneralIcons()
                mediumImageList = IconResources.GetGeneralIconsGray()
                darkImageList = IconResources.GetGeneralIconsGrayInverted()
            Case Definitions.ImageKind.FavoriteSolutions
                brightImageList = IconResources.GetFavoriteSolutionsIcons()
                mediumImageList = IconResources.GetFavoriteSolutionsIconsGray()
                darkImageList = IconResources.GetFavoriteSolutionsIconsGrayInverted()
            Case Definitions.ImageKind.FavoriteCodeElements
                brightImageList = IconResources.GetFavoriteCodeElementsIcons()
                mediumImageList = IconResources.GetFavoriteCodeElementsIconsGray()
                darkImageList = IconResources.GetFavoriteCodeElementsIconsGrayInverted()
            Case Definitions.ImageKind.TabIndexAssistant
                brightImageList = IconResources.GetTabIndexAssistantIcons()
                mediumImageList = IconResources.GetTabIndexAssistantIcons()
                darkImageList = IconResources.GetTabIndexAssistantIcons()
            Case Definitions.ImageKind.ControlExplorer
                brightImageList = IconResources.GetControlExplorerIcons()
                mediumImageList = IconResources.GetControlExplorerIconsGray()
                darkImageList = IconResources.GetControlExplorerIconsGrayInverted()
            Case Definitions.ImageKind.ToolbarButtonsAndMenus
                brightImageList = IconResources.GetToolbarButtonsAndMenusIcons()
                mediumImageList = IconResources.GetToolbarButtonsAndMenusIconsGray()
                darkImageList = IconResources.GetToolbarButtonsAndMenusIconsGrayInverted()
            Case Definitions.ImageKind.MoveableItemsListView
                brightImageList = IconResources.GetMoveableItemsListViewIcons()
                mediumImageList = IconResources.GetMoveableItemsListViewIcons()
                darkImageList = IconResources.GetMoveableItemsListViewIcons()
            Case Definitions.ImageKind.CollectionEditor
                brightImageList = IconResources.GetCollectionEditorIcons()
                mediumImageList = IconResources.GetCollectionEditorIconsGray()
                darkImageList = IconResources.GetCollectionEditorIconsGrayInverted()
            Case Definitions.ImageKind.ExplanationPanel
                brightImageList = IconResources.GetExplanationPanelIcons()
                mediumImageList = IconResources.GetExplanationPanelIconsGray()
                darkImageList = IconResources.GetExplanationPanelIconsGrayInverted()
            Case Definitions.ImageKind.MessageBoxAssistant
                brightImageList = IconResources.GetMessageBoxAssistantIcons()
                mediumImageList = IconResources.GetMessageBoxAssistantIconsGray()
                darkImageList = IconResources.GetMessageBoxAssistantIconsGrayInverted()
            Case Definitions.ImageKind.ResultWindow
                brightImageList = IconResources.GetResultWindowIcons()
                mediumImageList = IconResources.GetResultWindowIconsGray()
                darkImageList = IconResources.GetResultWindowIconsGrayInverted()
            Case Definitions.ImageKind.TristateTreeView
                brightImageList = IconResources.GetTristateTreeViewIcons()
                mediumImageList = IconResources.GetTristateTreeViewIconsGray()
                darkImageList = IconResources.GetTristateTreeViewIconsGrayInverted()
            Case Definitions.ImageKind.CodeLibrary
                brightImageList = IconResources.GetCodeLibraryIcons()
                mediumImageList = IconResources.GetCodeLibraryIconsGray()
                darkImageList = IconResources.GetCodeLibraryIconsGrayInverted()
            Case Definitions.ImageKind.ColorSelector
                brightImageList = IconResources.GetColorSelectorIcons()
                mediumImageList = IconResources.GetColorSelectorIcons()
                darkImageList = IconResources.GetColorSelectorIcons()
            Case Definitions.ImageKind.UnitTesting
                brightImageList = IconResources.GetUnitTestingIcons()
                mediumImageList = IconResources.GetUnitTestingIcons()
                darkImageList = IconResources.GetUnitTestingIcons()
        End Select

        Dim handler As New ImageListSet(_host, Me, brightImageList, mediumImageList, darkImageList)
        _imageListSets.Add(kind, handler)
        Return handler
    End Function

    ''' <summary>
    ''' Returns the cached set for a kind, or creates and caches it on first use.
    ''' </summary>
    Private Function GetImageListSet(ByVal kind As Definitions.ImageKind) As ImageListSet
        If (_imageListSets.ContainsKey(kind)) Then
            Return _imageListSets(kind)
        Else
            Return CreateImageListSet(kind)
        End If
    End Function

    ''' <summary>
    ''' The shell returns a Win32 COLORREF (0x00BBGGRR), and ColorTranslator.FromWin32 turns it into
    ''' a Color.
    ''' </summary>
    Private Function GetVsColor(ByVal colorIndex As __VSSYSCOLOREX) As Color
        Dim win32Color As UInteger
        _uiShell2.GetVSSysColorEx(CType(colorIndex, Integer), win32Color)

        Return ColorTranslator.FromWin32(CType(win32Color, Integer))
    End Function

    ''' <summary>
    ''' Rebuilds the whole palette and then the pens and brushes from it. It overwrites the resource
    ''' fields without disposing them, so a repeat call must be preceded by DisposeResources, as
    ''' RefreshTheme does. IsDarkTheme is reset to False first, so the light palette is used
    ''' whenever theming is off or the test fails.
    ''' </summary>
    Private Sub LoadColors()
        _isDarkTheme = False

        If IsThemingEnabled Then
            '| Check the background against the dark theme value to see whether the dark theme is active
            Dim dropDownBack As Color = GetVsColor(CType(-162, __VSSYSCOLOREX))
            ' All three channels must match exactly; any other background, including a close
            ' custom color, is treated as the light theme.
            If dropDownBack.R = 37 And dropDownBack.G = 37 And dropDownBack.B = 38 Then
                _isDarkTheme = True
            End If
        End If

        If IsDarkTheme Then
            'Theme-aware color values
            _backColor = GetVsColor(CType(-162, __VSSYSCOLOREX))
            _surfaceColor = GetVsColor(CType(-173, __VSSYSCOLOREX))
            _foreColor = GetVsColor(CType(-170, __VSSYSCOLOREX))
            _highlightColor = GetVsColor(CType(-121, __VSSYSCOLOREX))
            _highlightTextColor = _foreColor
            _linkColor = GetVsColor(CType(-101, __VSSYSCOLOREX))
            _editBackColor = _surfaceColor
            _editForeColor = _foreColor
            _readOnlyBackColor = _backColor
            _readOnlyForeColor = _foreColor
            ' A fixed gray, not taken from the shell, for disabled combo text.
            _disabledTextColor = Color.Gray
            _enabledBackColor = _surfaceColor
            _enabledForeColor = _foreColor
            _disabledBackColor = _backColor
            _disabledForeColor = _foreColor
            _treeNodeColor = Color.Yellow
            _gridBackColor = _surfaceColor
            _gridForeColor = _foreColor
            _gridLineColor = _surfaceColor
            _gridViewBackColor = _backColor
            _gridViewForeColor = _foreColor
        Else
            ' The light palette uses only SystemColors, so it follows the Windows color settings
            ' rather than the IDE's.
            _backColor = SystemColors.Control
            _surfaceColor = SystemColors.Control
            _foreColor = SystemColors.ControlText
            _highlightColor = SystemColors.Highlight
            _highlightTextColor = SystemColors.HighlightText
            _linkColor = SystemColors.HotTrack
            _editBackColor = SystemColors.Window
            _editForeColor = SystemColors.WindowText
            _readOnlyBackColor = SystemColors.Control
            _readOnlyForeColor = SystemColors.GrayText
            _disabledTextColor = SystemColors.GrayText
            _enabledBackColor = SystemColors.Window
            _enabledForeColor = SystemColors.WindowText
            _disabledBackColor = SystemColors.Control
            _disabledForeColor = SystemColors.WindowText
            _treeNodeColor = Color.Blue
            _gridBackColor = SystemColors.Control
            _gridForeColor = SystemColors.ControlText
            _gridLineColor = SystemColors.InactiveBorder
            _gridViewBackColor = SystemColors.Window
            _gridViewForeColor = SystemColors.WindowText
        End If

        'Themed Pens and Brushes
        _focusPen = New Pen(SystemColors.WindowText)
        _focusPen.DashStyle = DashStyle.Dot
        _tabBackBrush = New SolidBrush(_backColor)
        _tabTextBrush = New SolidBrush(_editForeColor)

        ' This border color is fixed and the same in both themes.
        _borderPen = New Pen(Color.FromArgb(63, 63, 70))
        _stripBackBrush = New SolidBrush(_backColor)
        _stripTextBrush = New SolidBrush(_editForeColor)

        ' Background brushes for list items
        _comboDisabledBackBrush = New SolidBrush(_backColor)
        _comboFocusBackBrush = New SolidBrush(_highlightColor)
        _comboBackBrush = New SolidBrush(_editBackColor)
        _itemFocusBackBrush = New SolidBrush(_highlightColor)
        _itemBackBrush = New SolidBrush(_editBackColor)

        ' Text brushes for list items
        _comboDisabledTextBrush = New SolidBrush(_disabledTextColor)
        _comboFocusTextBrush = New SolidBrush(_highlightTextColor)
        _comboTextBrush = New SolidBrush(_editForeColor)
        _itemFocusTextBrush = New SolidBrush(_highlightTextColor)
        _itemTextBrush = New SolidBrush(_foreColor)
    End Sub

    ''' <summary>
    ''' Depth-first: each child is themed before its own children, and excluded types such as option
    ''' pages still have their children themed.
    ''' </summary>
    Private Sub ThemeChildControls(ByVal parent As Control)
        Dim child As Control

        For Each child In parent.Controls
            ThemeControl(child)
            ThemeChildControls(child)
        Next
    End Sub

    ''' <summary>
    ''' Only enlarges the font, never shrinks it. With a control font of 8.25pt and a 9pt message
    ''' box font, the ratio is about 1.09 and the control and its children are scaled by that factor
    ''' so the layout grows with the text.
    ''' </summary>
    Private Sub ScaleFont(ByVal ctl As Control)
        Dim dialogFont As Font = SystemFonts.MessageBoxFont

        If dialogFont.Size <= ctl.Font.Size Then Return

        Dim fontRatio As Single = dialogFont.Size / ctl.Font.Size
        ctl.Font = dialogFont
        ctl.Scale(New SizeF(fontRatio, fontRatio))
    End Sub

    ''' <summary>
    ''' False for the three IDE versions listed and True for every other value, including ones not
    ''' listed. The host is queried on each read.
    ''' </summary>
    Friend ReadOnly Property IsThemingEnabled() As Boolean
        Get
            Dim ret As Boolean = True

            Select Case _host.Ide().Version()
                Case PageKindRequest.VS2005, PageKindRequest.VS2008, PageKindRequest.VS2010
                    ret = False
            End Select

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' The ComboBoxEdit flag separates a combo's edit area from its drop-down rows, and Disabled is
    ''' checked before Focus. State ComboBoxEdit plus Focus gives the combo focus brush, and a
    ''' focused drop-down row gives the item focus brush. The brushes belong to the manager and must
    ''' not be disposed by callers.
    ''' </summary>
    Private Function GetBackgroundBrush(ByVal e As DrawItemEventArgs) As Brush
        If (e.State And DrawItemState.ComboBoxEdit) <> 0 Then 'ComboBox edit area
            If (e.State And DrawItemState.Disabled) <> 0 Then
                Return _comboDisabledBackBrush
            ElseIf (e.State And DrawItemState.Focus) <> 0 Then
                Return _comboFocusBackBrush
            Else
                Return _comboBackBrush
            End If
        Else
            If (e.State And DrawItemState.Focus) <> 0 Then
                Return _itemFocusBackBrush
            Else
                Return _itemBackBrush
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the text brush with the same state tests as GetBackgroundBrush, so text and
    ''' background always come from the same state branch.
    ''' </summary>
    Private Function GetForegroundBrush(ByVal e As DrawItemEventArgs) As Brush
        If (e.State And DrawItemState.ComboBoxEdit) <> 0 Then 'ComboBox edit area
            If (e.State And DrawItemState.Disabled) <> 0 Then
                Return _comboDisabledTextBrush
            ElseIf (e.State And DrawItemState.Focus) <> 0 Then
                Return _comboFocusTextBrush
            Else
                Return _comboTextBrush
            End If
        Else
            If (e.State And DrawItemState.Focus) <> 0 Then
                Return _itemFocusTextBrush
            Else
                Return _itemTextBrush
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates the icon form on first access and keeps it until Shutdown disposes it.
    ''' </summary>
    Private ReadOnly Property IconResources() As IconResourceForm
        Get
            If _icons Is Nothing Then
                _icons = New IconResourceForm
            End If

            Return _icons
        End Get
    End Property

    ''' <summary>
    ''' The light theme passes "Explorer" as the application name, and the dark theme passes Nothing
    ''' for both arguments. Because IsDarkTheme is False whenever theming is off, older IDE versions
    ''' always get "Explorer".
    ''' </summary>
    Private Sub SetExplorerTheme(ByVal hwnd As IntPtr)
        If IsDarkTheme Then
            ColumnSorting.SetWindowTheme(hwnd, Nothing, Nothing)
        Else
            ColumnSorting.SetWindowTheme(hwnd, "Explorer", Nothing)
        End If
    End Sub

    Private Sub ApplyWindowTheme(ByVal tv As TreeView)
        SetExplorerTheme(tv.Handle)
    End Sub

    Private Sub ApplyWindowTheme(ByVal lv As ListView)
        SetExplorerTheme(lv.Handle)
    End Sub

    ''' <summary>
    ''' The property is found by name through reflection; when GetType(...).GetProperty finds no
    ''' such property it returns Nothing and the grid is left alone. Glyphs are off in the dark
    ''' theme and on in the light one, and any exception is swallowed so the rest of the theming
    ''' continues.
    ''' </summary>
    Private Sub SetPropertyGridGlyphs(ByVal grid As PropertyGrid)
        Try
            Dim prop As System.Reflection.PropertyInfo = GetType(PropertyGrid).GetProperty("CanShowVisualStyleGlyphs")

            If prop IsNot Nothing Then
                If IsDarkTheme Then
                    prop.SetValue(grid, False, Nothing)
                Else
                    prop.SetValue(grid, True, Nothing)
                End If
            End If
        Catch ex As Exception
            'Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Applies the palette to one control. The first matching TypeOf wins, so a control derived
    ''' from a type tested earlier takes that earlier branch. With theming off, only the window
    ''' theme of tree and list views and the property grid glyphs are set.
    ''' </summary>
    Private Sub ThemeControl(ByVal ctl As Control)
        If IsThemingEnabled Then
            ' Option pages are left as they are, but ThemeChildControls still themes their
            ' children.
            If TypeOf ctl Is OptionsTabPage Then
                'Do nothing.
            ElseIf TypeOf ctl Is IOptionsPage Then
                'Do nothing.
            ElseIf TypeOf ctl Is TabControl Then
                Dim tabs As TabControl = CType(ctl, TabControl)
                ctl.BackColor = _backColor
                ctl.ForeColor = _foreColor

                ' In the dark theme tab headers are owner-drawn and show only what a DrawItem
                ' handler paints; DrawTabItem paints one in this manager's colors.
                If IsDarkTheme Then
                    tabs.DrawMode = TabDrawMode.OwnerDrawFixed
                Else
                    tabs.DrawMode = TabDrawMode.Normal
                End If
            ElseIf TypeOf ctl Is Splitter Then
                ctl.BackColor = _backColor
                ctl.ForeColor = _foreColor
            ElseIf TypeOf ctl Is GroupBox Then
                ctl.ForeColor = _foreColor
            ElseIf TypeOf ctl Is CheckBox Then
                Dim cb As CheckBox = CType(ctl, CheckBox)
                ' Compatible text rendering is set for check boxes, radio buttons and buttons in
                ' both themes.
                cb.UseCompatibleTextRendering = True
                cb.BackColor = Color.Transparent
                cb.ForeColor = _foreColor
            ElseIf TypeOf ctl Is RadioButton Then
                Dim rb As RadioButton = CType(ctl, RadioButton)
                rb.UseCompatibleTextRendering = True
                ' A radio button that looks like a button gets a solid dark background; otherwise
                ' it stays transparent over its parent.
                If IsDarkTheme And rb.Appearance = Appearance.Button Then
                    rb.BackColor = _backColor
                Else
                    rb.BackColor = Color.Transparent
                End If

                rb.ForeColor = _foreColor
            ElseIf TypeOf ctl Is OwnerDrawComboBox Then
                Dim combo As OwnerDrawComboBox = CType(ctl, OwnerDrawComboBox)
                ' The combo receives the host before its colors and draw mode are set.
                combo.SetHost(_host)
                If IsDarkTheme Then
                    combo.BackColor = _editBackColor
                    combo.ForeColor = _editForeColor
                    combo.DrawMode = DrawMode.OwnerDrawFixed
                Else
                    combo.BackColor = SystemColors.Window
                    combo.ForeColor = SystemColors.WindowText
                    combo.DrawMode = DrawMode.Normal
                End If
            ElseIf TypeOf ctl Is TextBox Then
                Dim tbx As TextBox = CType(ctl, TextBox)
                If tbx.ReadOnly Then
                    ctl.BackColor = _readOnlyBackColor
                    ctl.ForeColor = _readOnlyForeColor
                Else
                    ctl.BackColor = _editBackColor
                    ctl.ForeColor = _editForeColor
                End If
            ElseIf TypeOf ctl Is ToolStrip Then
                ctl.BackColor = Color.Transparent
                ctl.ForeColor = _foreColor
            ElseIf TypeOf ctl Is StatusStrip Then
                ctl.BackColor = Color.Transparent
                ctl.ForeColor = _foreColor
            ElseIf TypeOf ctl Is TabPage Then
                Dim tp As TabPage = CType(ctl, TabPage)
                If IsDarkTheme Then
                    tp.UseVisualStyleBackColor = False
                    ctl.BackColor = _backColor
                    ctl.ForeColor = _foreColor
                Else
                    tp.UseVisualStyleBackColor = True
                End If
            ElseIf TypeOf ctl Is SplitContainer Then
                ctl.BackColor = Color.Transparent
                ctl.ForeColor = _foreColor
            ElseIf TypeOf ctl Is Panel Then
                ' Matched by Name, so renaming this panel drops it into the transparent branch; in
                ' the light theme it stays white.
                If ctl.Name = "PanelExplanation" Then
                    If IsDarkTheme Then
                        ctl.BackColor = _backColor
                        ctl.ForeColor = _foreColor
                    Else
                        ctl.BackColor = Color.White
                        ctl.ForeColor = SystemColors.ControlText
                    End If
                Else
                    ctl.BackColor = Color.Transparent
                    ctl.ForeColor = _foreColor
                End If
            ElseIf TypeOf ctl Is Button Then
                Dim btn As Button = CType(ctl, Button)
                btn.UseCompatibleTextRendering = True
                If IsDarkTheme Then
                    btn.UseVisualStyleBackColor = False
                    btn.BackColor = _backColor
                    btn.ForeColor = _foreColor
                Else
                    btn.BackColor = Color.Transparent
                    btn.UseVisualStyleBackColor = True
                    btn.ForeColor = _foreColor
                End If
            ElseIf TypeOf ctl Is LinkLabel Then
                Dim lnk As LinkLabel = CType(ctl, LinkLabel)
                lnk.LinkColor = _linkColor
            ElseIf TypeOf ctl Is PropertyGrid Then
                Dim grid As PropertyGrid = DirectCast(ctl, PropertyGrid)

                grid.BackColor = _gridBackColor
                grid.ForeColor = _gridForeColor
                grid.LineColor = _gridLineColor
                grid.ViewBackColor = _gridViewBackColor
                grid.ViewForeColor = _gridViewForeColor

                SetPropertyGridGlyphs(grid)
            ElseIf TypeOf ctl Is TreeView Then
                ' Colors follow the tree's current Enabled value, and node colors are applied to
                ' all levels.
                Dim tv As TreeView = CType(ctl, TreeView)
                ApplyWindowTheme(tv)
                SetControlColors(ctl, ctl.Enabled)
                ThemeTreeNodes(tv.Nodes)
            ElseIf TypeOf ctl Is ListView Then
                Dim lv As ListView = CType(ctl, ListView)
                ApplyWindowTheme(lv)
                SetControlColors(ctl, ctl.Enabled)
                ' Window theme and colors are set first, then the header is themed through the
                ' shell when that applies.
                ApplyNativeListViewTheme(lv)
            ElseIf TypeOf ctl Is ColorSelector Then
                Dim colorSelector As ColorSelector = CType(ctl, ColorSelector)

                If IsDarkTheme Then
                    ' The image index differs by theme; 1 for dark, 0 for light.
                    colorSelector.ColorButton.ImageIndex = 1
                Else
                    colorSelector.ColorButton.ImageIndex = 0
                End If

                colorSelector.BackColor = _backColor
                colorSelector.ForeColor = _foreColor
                colorSelector.ColorNameLabel.BackColor = _backColor
                colorSelector.BackgroundLabel.BackColor = _backColor
                colorSelector.ComboPanel.BackColor = _backColor
                colorSelector.BackgroundPanel.BackColor = _backColor
                colorSelector.KnownColorListBox.BackColor = _backColor
                colorSelector.SystemColorListBox.BackColor = _backColor

                colorSelector.KnownColorListBox.ForeColor = _foreColor
                colorSelector.SystemColorListBox.ForeColor = _foreColor
            ElseIf TypeOf ctl Is UserControl Then
                ctl.BackColor = Color.Transparent
                ctl.ForeColor = _foreColor
            End If

            ' Runs for every control when theming is on, including the excluded types and types no
            ' branch matched.
            RefreshScrollBars(ctl)
        Else
            If TypeOf ctl Is TreeView Then
                ApplyWindowTheme(CType(ctl, TreeView))
            ElseIf TypeOf ctl Is ListView Then
                ApplyWindowTheme(CType(ctl, ListView))
            ElseIf TypeOf ctl Is PropertyGrid Then
                SetPropertyGridGlyphs(CType(ctl, PropertyGrid))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Old resources are disposed before LoadColors replaces them, and only then do the host's
    ''' themed views reapply their theme, so they see the new palette. Cached image sets are kept
    ''' and pick their list again on the next request.
    ''' </summary>
    Private Sub RefreshTheme()
        DisposeResources()
        LoadColors()

        For Each themedControl As IFavoriteItemsView In _host.ThemedControls()
            themedControl.ApplyTheme()
        Next
    End Sub

    Private Sub OnThemeChanged()
        RefreshTheme()
    End Sub
#Region "IVsBroadcastMessageEvents Members"

    ''' <summary>
    ''' Only WM_SYSCOLORCHANGE and WM_THEMECHANGED start a refresh; every other message is ignored,
    ''' and 0 is always returned.
    ''' </summary>
    Private Function OnBroadcastMessage(ByVal vMsg As UInteger, ByVal vWParam As IntPtr, ByVal vLParam As IntPtr) As Integer Implements IVsBroadcastMessageEvents.OnBroadcastMessage
        Const WM_SYSCOLORCHANGE As UInteger = &H15
        Const WM_THEMECHANGED As UInteger = &H31A

        Select Case vMsg
            Case WM_SYSCOLORCHANGE, WM_THEMECHANGED
                OnThemeChanged()
        End Select

        Return 0
    End Function

#End Region


    ''' <summary>
    ''' Holds the three source lists for one image kind and wraps each one in a ThemedImageList the
    ''' first time it is asked for. The owner's state is read on every request, so after a theme
    ''' change the other list is returned without rebuilding anything.
    ''' </summary>
    Private Class ImageListSet
        Private _host As AddInHost
        Private _owner As ThemeManager
        Private _normalList As ImageList
        Private _grayList As ImageList
        Private _grayInvertedList As ImageList

        Private _normalImages As ThemedImageList
        Private _grayImages As ThemedImageList
        Private _grayInvertedImages As ThemedImageList

        Friend Sub New(ByVal host As AddInHost, ByVal owner As ThemeManager, ByVal normalList As ImageList, ByVal grayList As ImageList, ByVal grayInvertedList As ImageList)
            _host = host
            _owner = owner
            _normalList = normalList
            _grayList = grayList
            _grayInvertedList = grayInvertedList
        End Sub

        ''' <summary>
        ''' The wrapper is created once and reused on later calls.
        ''' </summary>
        Private Function NormalImages() As ThemedImageList
            If _normalImages Is Nothing Then
                _normalImages = New ThemedImageList(_host, _normalList)
            End If

            Return _normalImages
        End Function

        Private Function GrayImages() As ThemedImageList
            If _grayImages Is Nothing Then
                _grayImages = New ThemedImageList(_host, _grayList)
            End If

            Return _grayImages
        End Function

        Private Function GrayInvertedImages() As ThemedImageList
            If _grayInvertedImages Is Nothing Then
                _grayInvertedImages = New ThemedImageList(_host, _grayInvertedList)
            End If

            Return _grayInvertedImages
        End Function

        ''' <summary>
        ''' The color matrix maps each channel c to 1 - c and keeps alpha. A pixel (200, 100, 0)
        ''' becomes (55, 155, 255). The returned bitmap is new and owned by the caller.
        ''' </summary>
        Private Function InvertImage(ByVal source As Image) As Image
            Dim bmp As New Bitmap(source.Width, source.Height)
            Dim canvas As Graphics
            Dim attributes As ImageAttributes
            Dim matrix As ColorMatrix

            Dim matrixItems As Single()() = New Single(4)() {}
            matrixItems(0) = New Single() {-1, 0, 0, 0, 0}
            matrixItems(1) = New Single() {0, -1, 0, 0, 0}
            matrixItems(2) = New Single() {0, 0, -1, 0, 0}
            matrixItems(3) = New Single() {0, 0, 0, 1, 0}
            ' The last row is the translation row; it adds 1 to each color channel after the -1
            ' scaling.
            matrixItems(4) = New Single() {1, 1, 1, 0, 1}
            matrix = New ColorMatrix(matrixItems)

            attributes = New ImageAttributes
            Using attributes
                attributes.SetColorMatrix(matrix)

                canvas = Graphics.FromImage(bmp)
                Using canvas
                    canvas.DrawImage(source, New Rectangle(0, 0, source.Width, source.Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, attributes)
                End Using
            End Using

            Return bmp
        End Function

        ''' <summary>
        ''' Gives the normal list when theming is off and the gray list otherwise, judged at each
        ''' read.
        ''' </summary>
        Friend ReadOnly Property GetImagesForMode() As ThemedImageList
            Get
                If _owner.IsThemingEnabled = False Then
                    Return NormalImages()
                Else
                    Return GrayImages()
                End If
            End Get
        End Property

        ''' <summary>
        ''' Like GetImagesForMode, except that the dark theme gets the gray inverted list.
        ''' </summary>
        Friend ReadOnly Property GetImagesForState() As ThemedImageList
            Get
                If _owner.IsThemingEnabled = False Then
                    Return NormalImages()
                Else
                    If _owner.IsDarkTheme Then
                        Return GrayInvertedImages()
                    Else
                        Return GrayImages()
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gives the normal list when theming is off and the gray list otherwise, whatever the dark
        ''' setting is.
        ''' </summary>
        Friend ReadOnly Property GetImagesForTheme() As ThemedImageList
            Get
                If _owner.IsThemingEnabled = False Then
                    Return NormalImages()
                Else
                    Return GrayImages()
                End If
            End Get
        End Property
    End Class
End Class
