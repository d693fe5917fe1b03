Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

''' <summary>
''' Window helpers of the lists, trees and rich text boxes: sort marks and indent levels of list
''' columns and rows, redraw and scroll control, and window messages. Messages go to a control's
''' own window procedure through NativeWindow, so no system library is called directly.
''' </summary>
Friend NotInheritable Class ColumnSorting

    Private Const WM_SETREDRAW As Integer = &HB
    Private Const WM_NCPAINT As Integer = &H85
    Private Const WM_HSCROLL As Integer = &H114
    Private Const WM_VSCROLL As Integer = &H115
    Private Const WM_THEMECHANGED As Integer = &H31A
    Private Const SB_TOP As Integer = 6
    Private Const EM_LINESCROLL As Integer = &HB6
    Private Const LVM_GETHEADER As Integer = &H101F

    ''' <summary>
    ''' The sort mark of each column, kept as long as the column lives.
    ''' </summary>
    Private Shared ReadOnly _sortOrders As New ConditionalWeakTable(Of ColumnHeader, StrongBox(Of SortOrder))

    ''' <summary>
    ''' Named values attached to windows (the theme the host gives a window's scroll bars, the
    ''' visual theme of a window).
    ''' </summary>
    Private Shared ReadOnly _windowProperties As New Dictionary(Of IntPtr, Dictionary(Of String, Object))

    Private Sub New()
    End Sub

#Region "Messages"

    ''' <summary>
    ''' Sends a message to the window procedure of a window of this process. Returns zero when
    ''' the window is not one of the add-in's controls.
    ''' </summary>
    Friend Shared Function SendMessage(ByVal handle As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Dim window As NativeWindow = NativeWindow.FromHandle(handle)
        If window Is Nothing Then Return IntPtr.Zero
        Dim message As Message = Message.Create(handle, msg, wParam, lParam)
        window.DefWndProc(message)
        Return message.Result
    End Function

    ''' <summary>
    ''' Stops (Locked) or resumes the painting of a window.
    ''' </summary>
    Friend Shared Sub SetRedraw(ByVal handle As IntPtr, ByVal state As Definitions.PaintState)
        Dim redraw As Integer = 1
        If state = Definitions.PaintState.Locked OrElse state = Definitions.PaintState.Suspended Then redraw = 0
        SendMessage(handle, WM_SETREDRAW, New IntPtr(redraw), IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Repaints a window: its frame and scroll bars (a), then its client area at once (b).
    ''' </summary>
    Friend Shared Sub RedrawWindow(ByVal handle As IntPtr, ByVal state As Definitions.PaintState)
        Dim control As Control = Control.FromHandle(handle)
        If state = Definitions.PaintState.a Then
            SendMessage(handle, WM_NCPAINT, New IntPtr(1), IntPtr.Zero)
            If control IsNot Nothing Then control.Invalidate(True)
        ElseIf control IsNot Nothing Then
            control.Update()
        End If
    End Sub

    ''' <summary>
    ''' Scrolls a window to its left edge or its top.
    ''' </summary>
    Friend Shared Sub ScrollToStart(ByVal handle As IntPtr, ByVal direction As Definitions.ScrollDirection)
        If direction = Definitions.ScrollDirection.Horizontal Then
            SendMessage(handle, WM_HSCROLL, New IntPtr(SB_TOP), IntPtr.Zero)
        Else
            SendMessage(handle, WM_VSCROLL, New IntPtr(SB_TOP), IntPtr.Zero)
        End If
    End Sub

    ''' <summary>
    ''' The window of a list's column header.
    ''' </summary>
    Friend Shared Function GetHeaderHandle(ByVal list As ListView) As IntPtr
        Return SendMessage(list.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero)
    End Function

    Friend Shared Sub SetProp(ByVal handle As IntPtr, ByVal name As String, ByVal value As IntPtr)
        SetWindowProperty(handle, name, value)
    End Sub

    Private Shared Sub SetWindowProperty(ByVal handle As IntPtr, ByVal name As String, ByVal value As Object)
        SyncLock _windowProperties
            Dim properties As Dictionary(Of String, Object) = Nothing
            If Not _windowProperties.TryGetValue(handle, properties) Then
                properties = New Dictionary(Of String, Object)
                _windowProperties.Add(handle, properties)
            End If
            properties(name) = value
        End SyncLock
    End Sub

    Friend Shared Sub RemoveProp(ByVal handle As IntPtr, ByVal name As String)
        SyncLock _windowProperties
            Dim properties As Dictionary(Of String, Object) = Nothing
            If _windowProperties.TryGetValue(handle, properties) Then
                properties.Remove(name)
                If properties.Count = 0 Then _windowProperties.Remove(handle)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Records the visual theme asked for a window (Nothing: the default theme) and has the
    ''' window load its theme again.
    ''' </summary>
    Friend Shared Sub SetWindowTheme(ByVal handle As IntPtr, ByVal appName As String, ByVal idList As String)
        SetWindowProperty(handle, "Theme", appName)
        SendMessage(handle, WM_THEMECHANGED, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region "Text and trees"

    ''' <summary>
    ''' The first line of a rich text box shown at its top.
    ''' </summary>
    Friend Shared Function GetFirstVisibleLine(ByVal box As RichTextBox) As Integer
        Return box.GetLineFromCharIndex(box.GetCharIndexFromPosition(New Point(1, 1)))
    End Function

    ''' <summary>
    ''' Scrolls a rich text box so that the given line is at its top.
    ''' </summary>
    Friend Shared Sub ScrollToLine(ByVal box As RichTextBox, ByVal line As Integer)
        Dim delta As Integer = line - GetFirstVisibleLine(box)
        If delta <> 0 Then
            SendMessage(box.Handle, EM_LINESCROLL, IntPtr.Zero, New IntPtr(delta))
        End If
    End Sub

    Friend Shared Function MeasureTextWidth(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font) As Single
        Return graphics.MeasureString(text, font).Width
    End Function

    ''' <summary>
    ''' The horizontal resolution of the screen.
    ''' </summary>
    Friend Shared Function GetPixelsPerInch() As Integer
        Using graphics As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return CInt(graphics.DpiX)
        End Using
    End Function

    ''' <summary>
    ''' The node whose state image (its check box) is at the given client point, or Nothing.
    ''' </summary>
    Friend Shared Function GetStateImageNodeAt(ByVal tree As TreeView, ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim hit As TreeViewHitTestInfo = tree.HitTest(x, y)
        If hit IsNot Nothing AndAlso hit.Location = TreeViewHitTestLocations.StateImage Then
            Return hit.Node
        End If
        Return Nothing
    End Function

#End Region

#Region "Lists"

    ''' <summary>
    ''' The level of a row in a list that shows a tree (0 for a top row).
    ''' </summary>
    Friend Shared Function GetIndentLevel(ByVal item As ListViewItem) As Integer
        Return item.IndentCount
    End Function

    Friend Shared Sub SetIndentLevel(ByVal item As ListViewItem, ByVal level As Integer)
        item.IndentCount = Math.Max(0, level)
    End Sub

    ''' <summary>
    ''' The order a column is sorted in, None when it is not the sorted column.
    ''' </summary>
    Friend Shared Function GetSortOrder(ByVal list As ListView, ByVal column As ColumnHeader) As SortOrder
        Dim box As StrongBox(Of SortOrder) = Nothing
        If column IsNot Nothing AndAlso _sortOrders.TryGetValue(column, box) Then
            Return box.Value
        End If
        Return SortOrder.None
    End Function

    Friend Shared Sub SetSortOrder(ByVal list As ListView, ByVal column As ColumnHeader, ByVal order As SortOrder)
        If column Is Nothing Then Return
        _sortOrders.Remove(column)
        If order <> SortOrder.None Then
            _sortOrders.Add(column, New StrongBox(Of SortOrder)(order))
        End If
    End Sub

#End Region

End Class
