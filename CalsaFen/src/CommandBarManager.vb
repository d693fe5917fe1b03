' Owns one floating command bar and its buttons, and turns their clicks into a single event keyed
' by button name. Buttons are created through Buttons.CreateEntry, which calls the private
' AddButton to put a control on the bar and wraps the result in a ToolbarButton stored under its
' name. A click travels from ToolbarButton.OnClick to OnButtonInvoked, which raises ButtonInvoked
' with that name. Delete unbinds every button before removing the bar.
Imports Microsoft.VisualStudio.CommandBars

Friend Class CommandBarManager

    Friend Event ButtonInvoked As ButtonClickHandler

    Private mHost As AddInHost
    Private mCommandBar As CommandBar
    Private mImageList As ImageList
    Private mButtons As ButtonMap

    Friend Sub New(ByVal host As AddInHost, ByVal name As String, ByVal imageList As ImageList)
        mHost = host
        mHost.VerifyState()
        ' The bar's name is the given name with a fixed prefix added in front of it.
        mCommandBar = CommandBarHelper.CreateFloatingCommandBar(host, "CalsaFen7" & name)
        mImageList = imageList
        mButtons = New ButtonMap(Me)
    End Sub

    Friend Sub ShowPopup(ByVal location As Point)
        ' Nothing is shown for a bar with no buttons or when the bar was not created.
        If mButtons.Count > 0 AndAlso mCommandBar IsNot Nothing Then
            mCommandBar.ShowPopup(location.X, location.Y)
        End If
    End Sub

    Friend Sub Delete()
        Dim button As ToolbarButton
        ' The map keeps its entries after the bindings are released and the bar is deleted.
        For Each button In mButtons.Values
            button.Unbind()
        Next
        mHost.VerifyState()
        CommandBarHelper.DeleteCommandBar(mHost, mCommandBar)
    End Sub

    Friend ReadOnly Property Buttons() As ButtonMap
        Get
            Return mButtons
        End Get
    End Property

    Friend Sub OnButtonInvoked(ByVal button As ToolbarButton)
        RaiseEvent ButtonInvoked(button.Name)
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no bar, or when a non-fatal error was shown to the user; fatal
    ''' exceptions are rethrown. An imageIndex of -1 means no picture. A group other than BeginGroup
    ''' or None leaves BeginGroup as the new control already had it.
    ''' </summary>
    Private Function AddButton(ByVal caption As String, Optional ByVal group As Definitions.CommandGroup = Definitions.CommandGroup.None, Optional ByVal imageIndex As Integer = -1) As CommandBarButton
        Dim button As CommandBarButton = Nothing
        If mCommandBar IsNot Nothing Then
            Try
                Dim control As CommandBarControl = mCommandBar.Controls.Add(MsoControlType.msoControlButton)
                button = CType(control, CommandBarButton)
                If button.Style <> MsoButtonStyle.msoButtonIconAndCaption Then
                    button.Style = MsoButtonStyle.msoButtonIconAndCaption
                End If
                If caption <> "" Then
                    control.Caption = caption
                End If
                If imageIndex <> -1 Then
                    Dim picture As Bitmap
                    Dim image As Image = mImageList.Images(imageIndex)
                    picture = CType(image, Bitmap)
                    ' The picture is passed to the helper with a fully transparent colour
                    ' argument.
                    CommandBarHelper.SetButtonPicture(mHost, button, picture, Color.FromArgb(0, 0, 0, 0))
                End If
                Select Case group
                    Case Definitions.CommandGroup.BeginGroup
                        button.BeginGroup = True
                    Case Definitions.CommandGroup.None
                        button.BeginGroup = False
                End Select
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                mHost.ShowException(ex, "")
            End Try
        End If
        Return button
    End Function

    Friend Class ButtonMap
        Inherits Dictionary(Of String, ToolbarButton)

        Private mOwner As CommandBarManager

        Friend Sub New(ByVal owner As CommandBarManager)
            mOwner = owner
        End Sub

        ''' <summary>
        ''' If AddButton returns Nothing, this returns Nothing and adds no entry. The name is the
        ''' dictionary key, so a repeated name makes Add throw ArgumentException.
        ''' </summary>
        Friend Function CreateEntry(ByVal caption As String, ByVal name As String, Optional ByVal group As Definitions.CommandGroup = Definitions.CommandGroup.None, Optional ByVal imageIndex As Integer = -1) As ToolbarButton
            Dim barButton As CommandBarButton = mOwner.AddButton(caption, group, imageIndex)
            Dim button As ToolbarButton = Nothing
            If barButton IsNot Nothing Then
                button = New ToolbarButton(mOwner.mHost, barButton, name, mOwner)
                Add(name, button)
            End If
            Return button
        End Function
    End Class

    Friend Delegate Sub ButtonClickHandler(ByVal name As String)

End Class
