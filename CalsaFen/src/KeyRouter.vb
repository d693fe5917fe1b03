Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Window and keyboard helpers shared by the add-in's windows. Windows are reached through the
''' managed controls that own their handles, so a handle of no control of this process is seen as
''' a window without class, text, parent or children.
''' </summary>
Friend NotInheritable Class KeyRouter

    Private Const WM_GETMINMAXINFO As Integer = &H24

    ''' <summary>
    ''' Called for each child window; return 0 to stop the enumeration, anything else to go on.
    ''' </summary>
    Friend Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Integer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A message box owned by the window of handle owner (none for IntPtr.Zero).
    ''' </summary>
    Friend Shared Sub ShowMessage(ByVal owner As IntPtr, ByVal text As String, ByVal caption As String)
        Dim ownerControl As Control = Nothing
        If owner <> IntPtr.Zero Then ownerControl = Control.FromHandle(owner)
        If ownerControl IsNot Nothing Then
            MessageBox.Show(ownerControl, text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a folder, starting at currentFolder; returns "" when cancelled.
    ''' </summary>
    Friend Shared Function SelectFolder(ByVal host As AddInHost, ByVal owner As IWin32Window, ByVal description As String, ByVal currentFolder As String) As String
        Using dialog As New FolderBrowserDialog()
            dialog.Description = description
            If currentFolder <> "" AndAlso System.IO.Directory.Exists(currentFolder) Then
                dialog.SelectedPath = currentFolder
            End If
            If dialog.ShowDialog(owner) = DialogResult.OK Then
                Return dialog.SelectedPath
            End If
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' The keys a tool window or dialog of the add-in handles before the control does: F1 opens
    ''' the help topic of helpKeyword. True when the key was handled.
    ''' </summary>
    Friend Shared Function ProcessCommandKey(ByVal host As AddInHost, ByVal control As Control, ByRef msg As Message, ByVal keyData As Keys, ByVal window As WindowWrapper, ByVal context As Integer, ByVal helpKeyword As String) As Boolean
        If keyData = Keys.F1 AndAlso helpKeyword <> "" Then
            HelpService.ShowHelpTopic(host, helpKeyword)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keeps a form from being sized below minimumSize: answers WM_GETMINMAXINFO with it. True
    ''' when the message was answered, so the form's own handling is skipped.
    ''' </summary>
    Friend Shared Function CalculateSizeOnResize(ByRef m As Message, ByVal minimumSize As Size) As Boolean
        If m.Msg = WM_GETMINMAXINFO AndAlso m.LParam <> IntPtr.Zero AndAlso Not minimumSize.IsEmpty Then
            ' MINMAXINFO: ptReserved, ptMaxSize, ptMaxPosition, ptMinTrackSize (x, y), ...
            Marshal.WriteInt32(m.LParam, 24, minimumSize.Width)
            Marshal.WriteInt32(m.LParam, 28, minimumSize.Height)
            m.Result = IntPtr.Zero
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The index of the tab whose header holds the point, or -1.
    ''' </summary>
    Friend Shared Function HitTest(ByVal tabs As TabControl, ByVal x As Integer, ByVal y As Integer) As Integer
        For index As Integer = 0 To tabs.TabCount - 1
            If tabs.GetTabRect(index).Contains(x, y) Then Return index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Calls callback for every descendant of parent, depth first, until it returns 0.
    ''' </summary>
    Friend Shared Sub EnumChildWindows(ByVal parent As IntPtr, ByVal callback As EnumWindowsProc, ByVal lParam As Integer)
        Dim parentControl As Control = Control.FromHandle(parent)
        If parentControl IsNot Nothing Then
            EnumChildren(parentControl, callback, lParam)
        End If
    End Sub

    Private Shared Function EnumChildren(ByVal parent As Control, ByVal callback As EnumWindowsProc, ByVal lParam As Integer) As Boolean
        For Each child As Control In parent.Controls
            If callback(child.Handle, lParam) = 0 Then Return False
            If Not EnumChildren(child, callback, lParam) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The handle of an open window, or of a window inside one, whose text is caption.
    ''' </summary>
    Friend Shared Function FindWindowByCaption(ByVal caption As String) As IntPtr
        For Each form As Form In Application.OpenForms
            Dim found As Control = FindByText(form, caption)
            If found IsNot Nothing Then Return found.Handle
        Next
        Return IntPtr.Zero
    End Function

    Private Shared Function FindByText(ByVal control As Control, ByVal caption As String) As Control
        If control.Text = caption Then Return control
        For Each child As Control In control.Controls
            Dim found As Control = FindByText(child, caption)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The window class the control was created with (e.g. "SysTreeView32" for a tree view), or
    ''' its type name when it is a window of its own class; "" for an unknown handle.
    ''' </summary>
    Friend Shared Function GetClassName(ByVal hWnd As IntPtr) As String
        Dim control As Control = Control.FromHandle(hWnd)
        If control Is Nothing Then Return ""
        Dim createParamsProperty As PropertyInfo = GetType(Control).GetProperty("CreateParams", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim parameters As CreateParams = DirectCast(createParamsProperty.GetValue(control, Nothing), CreateParams)
        If parameters IsNot Nothing AndAlso parameters.ClassName <> "" Then Return parameters.ClassName
        Return control.GetType().Name
    End Function

    Friend Shared Function GetParentWindow(ByVal hWnd As IntPtr) As IntPtr
        Dim control As Control = Control.FromHandle(hWnd)
        If control Is Nothing OrElse control.Parent Is Nothing Then Return IntPtr.Zero
        Return control.Parent.Handle
    End Function

    Friend Shared Function GetWindowText(ByVal hWnd As IntPtr) As String
        Dim control As Control = Control.FromHandle(hWnd)
        If control Is Nothing Then Return ""
        Return control.Text
    End Function

End Class
