''' <summary>
''' A combo-box-style picker that shows the chosen color's swatch and name, with a drop-down panel
''' holding two owner-drawn lists on tabs: one of named colors and one of system colors. Both lists
''' are filled by reflection when the control loads and store only names, which Color.FromName turns
''' back into colors for drawing and picking. Opening and closing go through ToogleDropDown,
''' OpenColorBox and CloseColorBox, with m_opened tracking whether the panel is shown. Every path
''' that sets a color, including the SelectedColor property, ends in SelectColor(Color), which
''' updates the labels and raises ColorChanged. SetImageManager must run before the tabs are drawn,
''' since tab drawing uses the stored host.
''' </summary>
Friend Class ColorSelector
    Inherits System.Windows.Forms.UserControl

    Friend Delegate Sub ColorChangedHandler()

    ''' <summary>
    ''' Raised at the end of every SelectColor(Color) call, even when the new color equals the old
    ''' one.
    ''' </summary>
    Friend Event ColorChanged As ColorChangedHandler

    ''' <summary>
    ''' Set by SetImageManager and used both for the button images and for drawing the tab headers.
    ''' </summary>
    Private m_host As AddInHost
    ''' <summary>
    ''' Stays Color.Empty until a color is chosen; an empty color hides the swatch and clears both
    ''' list selections.
    ''' </summary>
    Private m_backcolor As Color
    ''' <summary>
    ''' Kept in step with the panel's visibility by OpenColorBox and CloseColorBox, so toggling and
    ''' key handling decide by it.
    ''' </summary>
    Private m_opened As Boolean = False

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend Sub SetImageManager(ByVal host As AddInHost)
        m_host = host
        Me.ColorButton.ImageList = host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ColorSelector).ImageList
    End Sub

#Region "Properties"

    Friend Property SelectedColor() As System.Drawing.Color
        Get
            Return m_backcolor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Goes through the same path as a user pick, so lists, labels and the event all
            ' update, but the drop-down is left as it is.
            Me.SelectColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Escape only acts while the drop-down is open and Enter only while it is closed; any other
    ''' case falls through to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim handled As Boolean = False

        Select Case keyData
            Case Keys.Escape
                If m_opened Then
                    Me.ToogleDropDown()
                    handled = True
                End If
            Case Keys.Enter
                If Not m_opened Then
                    Me.ToogleDropDown()
                    handled = True
                End If
        End Select

        If Not handled Then
            handled = MyBase.ProcessDialogKey(keyData)
        End If

        Return handled
    End Function

    ''' <summary>
    ''' Base OnResize raises Resize, which runs ResizeComboBox; the lists are hidden during that and
    ''' shown again afterwards.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Me.KnownColorListBox.Visible = False
        Me.SystemColorListBox.Visible = False

        MyBase.OnResize(e)

        Me.KnownColorListBox.Visible = True
        Me.SystemColorListBox.Visible = True
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The button fills the row height at the right edge and the name label stretches up to it,
    ''' e.g. client width 150 and button width 17 give button Left 133, so a label at Left 20 gets
    ''' width 113.
    ''' </summary>
    Private Sub ResizeComboBox()
        Me.ColorButton.Height = Me.ComboPanel.ClientSize.Height
        Me.ColorButton.Left = Me.ComboPanel.ClientSize.Width - Me.ColorButton.Width
        Me.BackgroundLabel.Height = Me.ComboPanel.ClientSize.Height
        Me.ColorNameLabel.Height = Me.ComboPanel.ClientSize.Height
        Me.ColorNameLabel.Width = Me.ColorButton.Left - Me.ColorNameLabel.Left
    End Sub

    ''' <summary>
    ''' With no selection the first item is selected, then that item is scrolled to the top; this
    ''' does not call SelectColor, which only runs on click or Enter.
    ''' </summary>
    Private Sub ScrollToSelectedItem(ByVal list As ListBox)
        If list.SelectedIndex = -1 Then
            list.SelectedIndex = 0
        End If
        list.TopIndex = list.SelectedIndex
    End Sub

    ''' <summary>
    ''' Called on load, when focus leaves the control, and after a color is picked.
    ''' </summary>
    Private Sub CloseColorBox()
        Me.BackgroundPanel.Visible = False
        m_opened = False
    End Sub

    Private Sub OpenColorBox()
        ' Scroll to the selected index
        Me.KnownColorListBox.ItemHeight = Me.ComboPanel.Height - 5
        ' Both lists take their row height from the combo row, e.g. a panel height of 21 gives
        ' rows of 16.
        Me.SystemColorListBox.ItemHeight = Me.KnownColorListBox.ItemHeight
        Me.ScrollToSelectedItem(Me.KnownColorListBox)
        Me.ScrollToSelectedItem(Me.SystemColorListBox)

        ' Show the drop-down panel
        Me.BackgroundPanel.Visible = True
        ' Moves focus forward to the first tab-stop control inside the tab control, nested and
        ' wrapping, so keys go to the visible list.
        Me.TabControl.SelectNextControl(Me.TabControl, True, True, True, True)
        m_opened = True
    End Sub

    ''' <summary>
    ''' Checks each KnownColor name for a static property of SystemColors with the same name and
    ''' adds the name only when that property exists and yields a system color.
    ''' </summary>
    Private Sub AddSystemsColorsToListBox(ByVal list As ListBox)
        Dim value As System.Enum
        Dim colorType As Type = GetType(System.Drawing.SystemColors)
        For Each value In System.Enum.GetValues(GetType(System.Drawing.KnownColor))
            Dim info As System.Reflection.PropertyInfo = colorType.GetProperty(value.ToString())
            If Not info Is Nothing Then
                Dim obj As [Object] = info.GetValue(Nothing, Nothing)
                Dim itemColor As System.Drawing.Color = CType(obj, System.Drawing.Color)
                If itemColor.IsSystemColor Then
                    list.Items.Add(value.ToString())
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Color-typed properties of Color are its static named colors, so the target passed to
    ''' GetValue is ignored; only names whose value IsNamedColor are added.
    ''' </summary>
    Private Sub AddRegularColorsToListBox(ByVal list As ListBox)
        Dim itemColor As Drawing.Color
        Dim colorType As Type = GetType(System.Drawing.Color)
        For Each info As System.Reflection.PropertyInfo In colorType.GetProperties()
            If info.PropertyType Is colorType Then
                Dim obj As [Object] = info.GetValue(colorType, Nothing)
                itemColor = CType(obj, System.Drawing.Color)
                If itemColor.IsNamedColor Then
                    list.Items.Add(info.Name)
                End If
            End If
        Next
    End Sub

    ' Select the text and colors associated with the selected item
    Private Sub SelectColor(ByVal list As ListBox)
        ' A click or Enter with no item selected does nothing and leaves the drop-down open.
        If list.SelectedItem Is Nothing Then Return

        Dim colorName As String = list.SelectedItem.ToString()
        Dim itemColor As Color = Color.FromName(colorName)
        SelectColor(itemColor)
        CloseColorBox()
    End Sub

    ''' <summary>
    ''' The known list is searched first and then the system list, switching to the matching tab; a
    ''' color found in neither leaves the list selection and tab as they were but still shows its
    ''' name and swatch.
    ''' </summary>
    Private Sub SelectColor(ByVal newColor As Color)
        Dim colorName As String

        If newColor.IsEmpty Then
            colorName = ""
            Me.KnownColorListBox.SelectedIndex = -1
            Me.SystemColorListBox.SelectedIndex = -1
        Else
            colorName = newColor.Name
            Dim index As Integer = Me.KnownColorListBox.FindStringExact(colorName)
            If index <> -1 Then
                Me.KnownColorListBox.SelectedIndex = index
                Me.TabControl.SelectedTab = Me.KnownColorTab
            Else
                index = Me.SystemColorListBox.FindStringExact(colorName)
                If index <> -1 Then
                    Me.SystemColorListBox.SelectedIndex = index
                    Me.TabControl.SelectedTab = Me.SystemColorTab
                End If
            End If
        End If

        Me.ColorNameLabel.Text = colorName
        If colorName = "" Then
            Me.ColorLabel.Visible = False
        Else
            Me.ColorLabel.Visible = True
            Me.ColorLabel.BackColor = newColor
        End If
        m_backcolor = newColor

        RaiseEvent ColorChanged()
    End Sub

    ''' <summary>
    ''' Focus is taken first, so the Leave handler later closes the drop-down when focus moves away,
    ''' even if the toggle came from a label.
    ''' </summary>
    Private Sub ToogleDropDown()
        Me.Focus()
        If m_opened Then
            CloseColorBox()
        Else
            OpenColorBox()
        End If
    End Sub

#End Region

#Region "ColorSelector Events"

    ''' <summary>
    ''' The panel is hidden before the lists are filled, so the control starts closed; the lists are
    ''' filled here only.
    ''' </summary>
    Private Sub ColorSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CloseColorBox()
        Me.AddRegularColorsToListBox(Me.KnownColorListBox)
        Me.AddSystemsColorsToListBox(Me.SystemColorListBox)
    End Sub

    Private Sub ColorSelector_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.CloseColorBox()
    End Sub

    Private Sub ColorSelector_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.ResizeComboBox()
    End Sub

#End Region

#Region "Button Events"

    Private Sub ColorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorButton.Click
        Me.ToogleDropDown()
    End Sub

    ''' <summary>
    ''' Down only opens the drop-down and skips the Focus call, since the button already has focus.
    ''' </summary>
    Private Sub ColorButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ColorButton.KeyDown
        If e.KeyCode = Keys.Down Then
            Me.OpenColorBox()
        End If
    End Sub

#End Region

#Region "ListBox Events"

    ''' <summary>
    ''' One handler serves both lists; the sender decides which list's selection is used.
    ''' </summary>
    Private Sub ListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SystemColorListBox.Click, KnownColorListBox.Click
        Me.SelectColor(CType(sender, ListBox))
    End Sub

    Private Sub ListBox_Keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SystemColorListBox.KeyDown, KnownColorListBox.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Me.SelectColor(CType(sender, ListBox))
        End Select
    End Sub

    ''' <summary>
    ''' Each row gets a highlight or list-colored background, then a black-bordered swatch 20 wide
    ''' inset by 1, then the text at 24; e.g. bounds at left 0, top 32, height 16 give a swatch at
    ''' (1,33) sized 20 by 13 and text at x 24.
    ''' </summary>
    Private Sub ListBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles SystemColorListBox.DrawItem, KnownColorListBox.DrawItem
        Dim list As ListBox = CType(sender, ListBox)
        Dim itemText As String = list.Items(e.Index).ToString()
        Dim colorValue As System.Drawing.Color = System.Drawing.Color.FromName(itemText)

        Dim brushBackGround As Brush
        Dim brushText As Brush

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            ' Selected
            brushBackGround = New SolidBrush(SystemColors.Highlight)
            Using brushBackGround
                e.Graphics.FillRectangle(brushBackGround, e.Bounds)
            End Using
            brushText = New SolidBrush(SystemColors.HighlightText)
        Else
            ' Not selected
            brushBackGround = New SolidBrush(list.BackColor)
            Using brushBackGround
                e.Graphics.FillRectangle(brushBackGround, e.Bounds)
            End Using
            brushText = New SolidBrush(list.ForeColor)
        End If

        Using brushText
            brushBackGround = New SolidBrush(colorValue)
            Using brushBackGround
                Using penBorder As New Pen(Color.Black)
                    ' Get the item color rectangle
                    Dim rectColor As New Rectangle(e.Bounds.Left + 1, e.Bounds.Top + 1, 20, e.Bounds.Height - 3)

                    ' Draw the item background
                    e.Graphics.FillRectangle(brushBackGround, rectColor)
                    e.Graphics.DrawRectangle(penBorder, rectColor)

                    ' Draw the item text
                    e.Graphics.DrawString(itemText, e.Font, brushText, e.Bounds.Left + 1 + 20 + 3, e.Bounds.Top)
                End Using
            End Using
        End Using
    End Sub

#End Region

#Region "Label Events"

    Private Sub ColorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorLabel.Click
        Me.ToogleDropDown()
    End Sub

    Private Sub ColorNameLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorNameLabel.Click
        Me.ToogleDropDown()
    End Sub

#End Region

#Region "TabControl Events"

    ''' <summary>
    ''' Tab headers are drawn by the theme manager, which needs m_host set by SetImageManager.
    ''' </summary>
    Private Sub TabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles TabControl.DrawItem
        m_host.ThemeManager.DrawTabItem(Me.TabControl, e)
    End Sub

#End Region

End Class
