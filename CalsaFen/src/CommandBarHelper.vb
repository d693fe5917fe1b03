''' <summary>
''' Represents a helper class for commandbars.
''' </summary>
Friend Class CommandBarHelper

#Region "Private fields"

    ''' <summary>
    ''' The ToolbarVisible value name.
    ''' </summary>
    Private Const ToolbarVisibleValueName As String = "ToolbarVisible"

    ''' <summary>
    ''' The ToolbarLeft value name.
    ''' </summary>
    Private Const ToolbarLeftValueName As String = "ToolbarLeft"

    ''' <summary>
    ''' The ToolbarTop value name.
    ''' </summary>
    Private Const ToolbarTopValueName As String = "ToolbarTop"

    ''' <summary>
    ''' The ToolbarRowIndex value name.
    ''' </summary>
    Private Const ToolbarRowIndexValueName As String = "ToolbarRowIndex"

    ''' <summary>
    ''' The ToolbarPosition value name.
    ''' </summary>
    Private Const ToolbarPositionValueName As String = "ToolbarPosition"

    ''' <summary>
    ''' The ToolbarWidth value name.
    ''' </summary>
    Private Const ToolbarWidthValueName As String = "ToolbarWidth"

    ''' <summary>
    ''' The ToolbarHeight value name.
    ''' </summary>
    Private Const ToolbarHeightValueName As String = "ToolbarHeight"

    ''' <summary>
    ''' The value used when no value is stored.
    ''' </summary>
    Private Const UndefinedValue As Integer = -1

    ''' <summary>
    ''' The stored value for true.
    ''' </summary>
    Private Const TrueValue As Integer = 1

    ''' <summary>
    ''' The stored value for false.
    ''' </summary>
    Private Const FalseValue As Integer = 0

#End Region

    ''' <summary>
    ''' All members are Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Sub SetButtonProperties(ByVal context As AddInHost, ByVal cmdButton As Microsoft.VisualStudio.CommandBars.CommandBarButton, ByVal beginGroup As Boolean, ByVal caption As String, ByVal style As Microsoft.VisualStudio.CommandBars.MsoButtonStyle)

        If cmdButton IsNot Nothing Then

            Try
                ' Set button properties
                With cmdButton
                    ' Each property is written only when it differs from the current value.
                    If .Caption <> caption Then .Caption = caption
                    If .BeginGroup <> beginGroup Then .BeginGroup = beginGroup
                    If .Style <> style Then .Style = style
                    ' The tooltip is set only for VS2005. It is the caption passed through
                    ' RemoveAccelerators.
                    If context.Ide.Version = PageKindRequest.VS2005 Then
                        Dim tooltip As String = StringHelpers.RemoveAccelerators(caption)
                        If .TooltipText <> tooltip Then .TooltipText = tooltip
                    End If
                End With

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(ex, "")
            End Try
        End If

    End Sub

    Friend Shared Sub SetButtonPicture(ByVal context As AddInHost, ByVal button As Microsoft.VisualStudio.CommandBars.CommandBarButton, ByVal bitmap As System.Drawing.Bitmap, ByVal maskColor As System.Drawing.Color)
        Select Case context.Ide.Version
            ' VS2005 and VS2008 get an explicit mask built from the bitmap with fully transparent
            ' black as the mask colour. Other versions get only Picture.
            Case PageKindRequest.VS2005, PageKindRequest.VS2008
                Dim mask As System.Drawing.Bitmap = ImageUtilities.ToMonochromeMask(bitmap, System.Drawing.Color.FromArgb(0, 0, 0, 0))

                ' Set both the Picture and Mask properties
                button.Picture = ImageUtilities.ToPictureDisp(bitmap)
                button.Mask = ImageUtilities.ToPictureDisp(mask)
                mask.Dispose()
            Case Else
                ' Just set Picture properties
                button.Picture = ImageUtilities.ToPictureDisp(bitmap)
        End Select
    End Sub

    Friend Shared Function AddButton(ByVal owner As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal command As CommandBase, ByVal beginGroup As Boolean) As Microsoft.VisualStudio.CommandBars.CommandBarButton
        Dim button As Microsoft.VisualStudio.CommandBars.CommandBarButton = Nothing

        If owner IsNot Nothing AndAlso command IsNot Nothing Then

            ' Add a control to the parent
            button = command.AddControl(owner, owner.Controls.Count + 1)
            If button IsNot Nothing Then

                Dim style As Microsoft.VisualStudio.CommandBars.MsoButtonStyle

                ' Style
                If owner.Type = Microsoft.VisualStudio.CommandBars.MsoBarType.msoBarTypeNormal Then
                    Select Case command.Category
                        Case AddInSupport.CommandCategory.IconAndCaption
                            style = Microsoft.VisualStudio.CommandBars.MsoButtonStyle.msoButtonIconAndCaption
                        Case AddInSupport.CommandCategory.CaptionOnly
                            style = Microsoft.VisualStudio.CommandBars.MsoButtonStyle.msoButtonCaption
                        Case AddInSupport.CommandCategory.IconOnly
                            style = Microsoft.VisualStudio.CommandBars.MsoButtonStyle.msoButtonIcon
                    End Select
                Else
                    style = Microsoft.VisualStudio.CommandBars.MsoButtonStyle.msoButtonIconAndCaption
                End If

                Dim caption As String = command.Caption

                ' Uses the command's own context (command.Host) rather than an outside one.
                SetButtonProperties(command.Host, button, beginGroup, caption, style)
            End If
        End If

        Return button
    End Function

    ''' <summary>
    ''' Gets the collection of commandbars
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <returns>CommandBars collection</returns>
    Friend Shared Function GetCommandBars(ByVal context As AddInHost) As Microsoft.VisualStudio.CommandBars.CommandBars
        Dim cmdbars As Microsoft.VisualStudio.CommandBars.CommandBars = Nothing
        If context IsNot Nothing Then
            Try
                ' Returns Nothing when context is Nothing or reading the commandbars throws.
                cmdbars = context.Ide.CommandBars
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(ex, "")
            End Try
        End If
        Return cmdbars
    End Function

    ''' <summary>
    ''' Creates a popup commandbar with a given name.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="name">The commandbar name.</param>
    ''' <returns>The commandbar, Nothing if the commandbar couldn't be created.</returns>
    Friend Shared Function CreateFloatingCommandBar(ByVal context As AddInHost, ByVal name As String) As Microsoft.VisualStudio.CommandBars.CommandBar
        Dim commandbars As Microsoft.VisualStudio.CommandBars.CommandBars
        Dim cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar = Nothing
        Try
            commandbars = GetCommandBars(context)
            If commandbars IsNot Nothing Then
                ' Created as a temporary popup bar.
                cmdbar = commandbars.Add(name, Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarPopup, , True)
                cmdbar.Name = name
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            context.ShowException(ex, "CommandBar name: " & name)
        End Try
        Return cmdbar
    End Function

    ''' <summary>
    ''' Adds a command to popup to a commandbar.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="parentCommandbar">The commandbar where to add a popup.</param>
    ''' <param name="commandbarKey">The name of the commandbar.</param>
    ''' <param name="caption">The caption of the popup.</param>
    ''' <param name="beginGroup">yes to add a separator bar on the left side of the popup.</param>
    ''' <param name="newPosition">Position where to add the popup.</param>
    ''' <returns>The popup</returns>
    ''' <remarks>When the popup is added via code, its name is 'CalsaFen7.' + commandbarName; 
    ''' the value of the Tag property is set to that name; it will be used by other methods.</remarks>
    Friend Shared Function AddPopup(ByVal context As AddInHost, ByVal parentCommandbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal commandbarKey As String, ByVal caption As String, ByVal beginGroup As Definitions.CommandGroup, ByVal commDic As CommandBarEntry, Optional ByVal newPosition As Integer = -1) As Microsoft.VisualStudio.CommandBars.CommandBarPopup
        ' The Tag holds the prefixed name "CalsaFen7." & commandbarKey. Lookups through
        ' FindPopupControl and FindPopupCommandBar must therefore pass the prefixed name, not
        ' commandbarKey.
        Dim name As String = "CalsaFen7." & commandbarKey
        Dim popupAsControl As Microsoft.VisualStudio.CommandBars.CommandBarControl = Nothing
        Dim popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup = Nothing

        If parentCommandbar IsNot Nothing Then

            ' Add new control
            If newPosition = -1 Then newPosition = parentCommandbar.Controls.Count + 1
            Try
                popupAsControl = parentCommandbar.Controls.Add(Microsoft.VisualStudio.CommandBars.MsoControlType.msoControlPopup, _
                        , , newPosition)
                popup = CType(popupAsControl, Microsoft.VisualStudio.CommandBars.CommandBarPopup)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(New ApplicationException("Error adding commandbar popup with name '" & name & _
                                                       "' to parent '" & parentCommandbar.Name & "' before position " & newPosition.ToString & _
                                                       " due to the following cause: " & ex.Message), "")
            End Try
        End If

        ' If Controls.Add failed, nothing is set and Nothing is returned.
        If popup IsNot Nothing Then
            popup.Caption = caption
            SetPopupTag(popup, name)
            If beginGroup = Definitions.CommandGroup.BeginGroup Then
                popup.BeginGroup = True
            Else
                popup.BeginGroup = False
            End If

            ' Buttons is checked against the unprefixed commandbarKey. The popup is still created,
            ' only hidden.
            If commDic IsNot Nothing AndAlso commDic.Buttons IsNot Nothing AndAlso commDic.Buttons.Contains(commandbarKey) Then
                popupAsControl.Visible = False
            End If
        End If

        Return popup
    End Function

    Friend Shared Sub SetPopupTag(ByVal popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup, ByVal tag As String)
        popup.Tag = tag
    End Sub

    ''' <summary>
    ''' Gets the key name of a commandbar popup.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="popup">The commandbar popup.</param>
    ''' <returns>The key stored in the tag of the popup, or the name of its commandbar if there is no tag.</returns>
    ''' <remarks>If the popup wasn't added by code GetPopupName returns the commandbar name.</remarks>
    Friend Shared Function GetPopupName(ByVal context As AddInHost, ByVal popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup) As String
        Dim key As String = ""

        If popup IsNot Nothing Then

            ' Retrieve key from tag
            key = popup.Tag
            ' A popup without a tag, such as one not added by AddPopup, is identified by the Name
            ' of its own sub-commandbar. The result is "" if that cannot be read either.
            If key = "" Then
                ' If no tag, the commandbar name is returned
                Dim cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar = GetPopupCommandBar(context, popup)
                If cmdbar IsNot Nothing Then key = cmdbar.Name
            End If
        End If

        Return key
    End Function

    Friend Shared Sub DeleteCommandBar(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar)
        Dim success As Boolean = False
        Dim name As String

        If cmdbar IsNot Nothing Then

            ' Get name
            Try
                ' Delete is attempted only when the name could be read, since the name goes into
                ' the error message.
                name = cmdbar.Name
                success = True
            Catch ex As Exception
            End Try

            ' Delete
            If success Then
                Try
                    cmdbar.Delete()
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    context.ShowException(New ApplicationException("Error deleting commandbar with name '" & name & _
                                                              "' due to the following cause: " & ex.Message), "")
                End Try
            End If

        End If
    End Sub

    Friend Shared Sub DeletePopup(ByVal context As AddInHost, ByVal popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup)
        Dim success As Boolean = False
        Dim name As String

        If popup IsNot Nothing Then

            ' Get name
            Try
                ' Same rule as DeleteCommandBar: no delete unless GetPopupName succeeded.
                name = GetPopupName(context, popup)
                success = True
            Catch ex As Exception
            End Try

            ' Delete
            If success Then
                Try
                    popup.Delete()
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    context.ShowException(New ApplicationException("Error deleting commandbar popup with commandbar name '" & name & _
                                                              "' due to the following cause: " & ex.Message), "")
                End Try
            End If

        End If
    End Sub


    ''' <summary>
    ''' Creates a commandbar with given name, replacing an existing one with the same name.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="name">Commandbar name</param>
    ''' <returns>The new commandbar, Nothing if it couldn't be created.</returns>
    Friend Shared Function CreateOrReplaceCommandBar(ByVal context As AddInHost, ByVal name As String) As Microsoft.VisualStudio.CommandBars.CommandBar
        Dim cmdbars As Microsoft.VisualStudio.CommandBars.CommandBars = GetCommandBars(context)
        Dim cmdbar, existingCmdbar As Microsoft.VisualStudio.CommandBars.CommandBar

        If cmdbars IsNot Nothing Then
            Try
                ' The last argument of Add makes the bar temporary. If Add throws, for example
                ' because a bar with this name already exists, the catch leaves cmdbar as Nothing.
                cmdbar = cmdbars.Add(name, Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarTop, , True)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                ' Catch error condition
            End Try
            ' Second attempt: the bar with this name is deleted and Add is called again. Returns
            ' Nothing if this also fails.
            If cmdbar Is Nothing Then
                ' The commandbar couldn't be added: delete an existing commandbar with the same name and add it again
                Try
                    existingCmdbar = cmdbars(name)
                    If existingCmdbar IsNot Nothing Then existingCmdbar.Delete()
                Catch ex As Exception
                    ' Do nothing; avoid an unhandled exception which would result in add-in deactivation
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try
                Try
                    cmdbar = cmdbars.Add(name, Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarTop, , True)
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    context.ShowException(ex, "")
                End Try
            End If
        End If

        Return cmdbar
    End Function

    ''' <summary>
    ''' Gets the popup with a given key in a commandbar.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="commandbar">The commandbar.</param>
    ''' <param name="key">Popup key</param>
    ''' <returns>The popup, Nothing if the popup wasn't found.</returns>
    ''' <remarks>A popup is supposed to have a key i.e. to be added by VB code.</remarks>
    Friend Shared Function FindPopupControl(ByVal context As AddInHost, ByVal commandbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As String) As Microsoft.VisualStudio.CommandBars.CommandBarControl
        Dim control As Microsoft.VisualStudio.CommandBars.CommandBarControl = Nothing

        If commandbar IsNot Nothing AndAlso key <> "" Then
            Try
                ' Only popup controls are compared, and the first match wins. An exception during
                ' the scan ends it and returns Nothing.
                For Each c As Microsoft.VisualStudio.CommandBars.CommandBarControl In commandbar.Controls
                    If c.Type = Microsoft.VisualStudio.CommandBars.MsoControlType.msoControlPopup Then

                        ' Is tagged ?
                        Dim popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup = CType(c, Microsoft.VisualStudio.CommandBars.CommandBarPopup)
                        If popup IsNot Nothing Then

                            ' Get popup key
                            Dim popupKey As String = GetPopupName(context, popup)

                            ' Is the popup we are searching for ?
                            If popupKey = key Then
                                control = c
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(ex, "")
            End Try
        End If

        Return control
    End Function

    ''' <summary>
    ''' Gets the commandbar of the popup with a given key in a commandbar.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="commandbar">The commandbar.</param>
    ''' <param name="key">Popup key</param>
    ''' <returns>The commandbar of the popup, Nothing if the popup wasn't found.</returns>
    ''' <remarks>A popup is supposed to have a key. It is a popup created by VB code.</remarks>
    Friend Shared Function FindPopupCommandBar(ByVal context As AddInHost, ByVal commandbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As String) As Microsoft.VisualStudio.CommandBars.CommandBar
        Dim cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar = Nothing

        If commandbar IsNot Nothing AndAlso key <> "" Then
            Try
                For Each c As Microsoft.VisualStudio.CommandBars.CommandBarControl In commandbar.Controls
                    If c.Type = Microsoft.VisualStudio.CommandBars.MsoControlType.msoControlPopup Then

                        ' Is tagged ?
                        Dim popup As Microsoft.VisualStudio.CommandBars.CommandBarPopup = CType(c, Microsoft.VisualStudio.CommandBars.CommandBarPopup)
                        If popup IsNot Nothing Then

                            ' Get popup key
                            Dim popupKey As String = GetPopupName(context, popup)

                            ' Is the popup we are searching for ?
                            If popupKey = key Then
                                ' Returns the popup's own sub-commandbar, not the commandbar that
                                ' was searched.
                                cmdbar = GetPopupCommandBar(context, popup)
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(ex, "")
            End Try
        End If

        Return cmdbar
    End Function

    ''' <summary>
    ''' Gets the commandbar of a popup.
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <returns>The commandbar, Nothing if the popup is not embedded in a commandbar.</returns>
    Private Shared Function GetPopupCommandBar(ByVal context As AddInHost, ByVal p As Microsoft.VisualStudio.CommandBars.CommandBarPopup) As Microsoft.VisualStudio.CommandBars.CommandBar
        Dim cmdBar As Microsoft.VisualStudio.CommandBars.CommandBar = Nothing

        If p IsNot Nothing Then
            Try
                ' This is the bar that holds the popup's items, not the bar that contains the
                ' popup.
                cmdBar = p.CommandBar
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                context.ShowException(ex, "")
            End Try
        End If

        Return cmdBar
    End Function

    ''' <summary>
    ''' All seven values are written on every call. Unreadable properties fall back to msoBarTop,
    ''' visible True and defaultRowIndex.
    ''' </summary>
    Friend Shared Sub SaveToolbarState(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String, ByVal defaultRowIndex As Integer)
        Dim visible As Boolean
        Dim position As Microsoft.VisualStudio.CommandBars.MsoBarPosition
        Dim positionValue, leftPosition, topPosition, rowIndexPosition, visibleValue As Integer
        Dim height As Integer
        Dim width As Integer

        If cmdbar IsNot Nothing Then

            ' Get toolbar new position
            Try
                position = cmdbar.Position
            Catch ex As Exception
                position = Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarTop
            End Try
            positionValue = position

            ' Get visible
            Try
                visible = cmdbar.Visible
            Catch ex As Exception
                visible = True
            End Try

            ' Get rowindex
            Try
                rowIndexPosition = cmdbar.RowIndex
            Catch ex As Exception
                rowIndexPosition = defaultRowIndex
            End Try

            ' Get coordinates & size of floating toolbar
            Select Case context.Ide.Version
                ' Left, top, width and height are read only for VS2005 and VS2008. For any other
                ' version they are saved as 0, and restore treats 0 as a real value because only
                ' -1 means missing.
                Case PageKindRequest.VS2005, PageKindRequest.VS2008
                    ' The four reads share one Try. If one throws, the values after it stay 0. For
                    ' example, if Width throws, Left and Top are kept and Width and Height are
                    ' saved as 0.
                    Try
                        leftPosition = cmdbar.Left
                        topPosition = cmdbar.Top
                        width = cmdbar.Width
                        height = cmdbar.Height
                    Catch ex As Exception
                        ' Do nothing; avoid a unhandled exception and deactivation of the add-in
                    End Try
            End Select

            ' Stored as 1 or 0, and RestoreVisibleProperty only looks for 0.
            If visible Then
                visibleValue = TrueValue
            Else
                visibleValue = FalseValue
            End If

            ' Save commandbar state in the registry
            Save(context, key, section, ToolbarVisibleValueName, visibleValue)
            Save(context, key, section, ToolbarPositionValueName, positionValue)
            Save(context, key, section, ToolbarRowIndexValueName, rowIndexPosition)
            Save(context, key, section, ToolbarLeftValueName, leftPosition)
            Save(context, key, section, ToolbarTopValueName, topPosition)
            Save(context, key, section, ToolbarWidthValueName, width)
            Save(context, key, section, ToolbarHeightValueName, height)
        End If

    End Sub

    Private Shared Sub Save(ByVal context As AddInHost, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String, ByVal name As String, ByVal value As Integer)
        RegistryHelper.WriteIntegerValue(context, key, section, name, value)
    End Sub

    Private Shared Sub RestoreRowIndex(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String, ByVal defaultRowIndex As Integer)
        Dim pos As Integer
        ' defaultRowIndex applies when no row index is stored.
        Dim position As Integer = defaultRowIndex

        If restore(context, key, section, ToolbarRowIndexValueName, pos) Then
            position = pos
        End If

        Try
            cmdbar.RowIndex = position
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    Private Shared Sub RestoreFloatingToolbarCoordinates(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String)
        Dim pos As Integer

        ' Get toolbar coordinates
        If restore(context, key, section, ToolbarLeftValueName, pos) Then
            Try
                cmdbar.Left = pos
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If restore(context, key, section, ToolbarTopValueName, pos) Then
            Try
                cmdbar.Top = pos
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If

        ' Get toolbar size
        If restore(context, key, section, ToolbarWidthValueName, pos) Then
            Try
                cmdbar.Width = pos
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
        If restore(context, key, section, ToolbarHeightValueName, pos) Then
            Try
                cmdbar.Height = pos
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Sub

    Private Shared Function RestoreFloatingToolbarPosition(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String) As Microsoft.VisualStudio.CommandBars.MsoBarPosition
        Dim defaultPosition As Microsoft.VisualStudio.CommandBars.MsoBarPosition = Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarTop
        Dim pos As Integer

        ' defaultPosition takes the stored value before Position is set, so the stored value is
        ' returned even if setting Position throws. The caller then branches on what was saved,
        ' not on what the bar accepted.
        If restore(context, key, section, ToolbarPositionValueName, pos) Then
            Try
                defaultPosition = pos
                cmdbar.Position = defaultPosition
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If

        ' When nothing is stored this is msoBarTop, so RestoreToolbarState restores a row index
        ' rather than coordinates.
        Return defaultPosition
    End Function

    Private Shared Sub RestoreVisibleProperty(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String)
        Dim visible As Boolean = True
        Dim pos As Integer

        ' A missing value leaves visible True. Only a stored 0 hides, which matches the 1 or 0
        ' written by SaveToolbarState.
        If restore(context, key, section, ToolbarVisibleValueName, pos) Then
            If pos = FalseValue Then visible = False
        End If

        ' Visible is only ever set to True here. For a stored 0 the bar keeps whatever visibility
        ' it already has.
        If visible Then
            Try
                cmdbar.Visible = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Position is restored first because its result decides whether coordinates or a row index are
    ''' applied; visibility comes last. Any exception from these steps is caught here, so a failure
    ''' can leave the toolbar only partly restored.
    ''' </summary>
    Friend Shared Sub RestoreToolbarState(ByVal context As AddInHost, ByVal cmdbar As Microsoft.VisualStudio.CommandBars.CommandBar, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String, ByVal defaultRowIndex As Integer)
        Try
            If cmdbar IsNot Nothing Then
                Dim position As Microsoft.VisualStudio.CommandBars.MsoBarPosition

                ' Position
                position = RestoreFloatingToolbarPosition(context, cmdbar, key, section)

                ' Row Index
                Select Case position
                    Case Microsoft.VisualStudio.CommandBars.MsoBarPosition.msoBarFloating
                        ' Coordinates & size
                        RestoreFloatingToolbarCoordinates(context, cmdbar, key, section)
                    Case Else
                        RestoreRowIndex(context, cmdbar, key, section, defaultRowIndex)
                End Select

                ' Visible
                RestoreVisibleProperty(context, cmdbar, key, section)
            End If
        Catch ex As Exception
            context.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' A value equal to UndefinedValue (-1) counts as missing, so a stored -1 cannot be told apart
    ''' from no value and is never applied. On False, value is set to -1 as well.
    ''' </summary>
    Private Shared Function restore(ByVal context As AddInHost, ByVal key As Microsoft.Win32.RegistryHive, ByVal section As String, ByVal name As String, ByRef value As Integer) As Boolean
        Dim success As Boolean = False
        Dim defaultValue As Integer = UndefinedValue
        Dim v As Integer

        value = defaultValue
        v = RegistryHelper.ReadIntegerValue(context, key, section, name, UndefinedValue)
        If v <> UndefinedValue Then
            value = v
            success = True
        End If

        Return success
    End Function

    Friend Shared Function GetCommandShortName(ByVal name As String) As String
        Dim clean As String = ""

        ' Text after the last ".". For example, "TalsaLin.Edit.Copy" gives "Copy". An empty name
        ' gives "".
        If name <> "" Then clean = StringHelpers.TextAfterLast(name, ".", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)

        Return clean
    End Function

    Friend Shared Function GetFullCommandName(ByVal name As String) As String
        ' "Copy" becomes "TalsaLin.Copy", the name the IDE gives a command the add-in registers.
        ' An empty name stays "", so the prefix alone is never returned.
        If name <> "" Then
            Return AppConstants.AddInProgId & "." & name
        Else
            Return ""
        End If
    End Function

#Region "DTE Commands"

    ''' <summary>
    ''' Gets the commandbar with given GUID and ID.
    ''' </summary>
    ''' <param name="context">Context.</param>
    ''' <param name="se">DTE command provider interface</param>
    ''' <param name="commandGuid">The commandbar GUID.</param>
    ''' <param name="commandId">The commandbar ID.</param>
    ''' <param name="cmt">How an error is reported</param>
    ''' <returns>The commandbar or Nothing.</returns>
    Friend Shared Function FindCommandBarByGuid(ByVal context As AddInHost, ByVal se As EnvDTE.IVsProfferCommands, ByVal commandGuid As String, ByVal commandId As UInteger, ByVal cmt As Definitions.CommandBarLookupError) As Microsoft.VisualStudio.CommandBars.CommandBar
        Dim value As Object
        Dim commandbar As Microsoft.VisualStudio.CommandBars.CommandBar

        Try
            ' commandGuid must be in a format the Guid constructor accepts. A parse failure is
            ' handled like a lookup failure, by ShowError, by LogError, or silently for any other
            ' cmt value, and Nothing is returned.
            value = se.FindCommandBar(IntPtr.Zero, New Guid(commandGuid), commandId)
            commandbar = CType(value, Microsoft.VisualStudio.CommandBars.CommandBar)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            Select Case cmt
                Case Definitions.CommandBarLookupError.ShowError
                    context.ShowException(ex, "CommandBar Guid: '" & commandGuid & "', Id: '" & commandId.ToString & "'")
                Case Definitions.CommandBarLookupError.LogError
                    context.ShowException(ex, "CommandBar Guid: '" & commandGuid & "', Id: '" & commandId.ToString & "'")
            End Select
        End Try

        Return commandbar
    End Function

    Friend Shared Function GetDictionaryValue(ByVal dic As Dictionary(Of String, Object), ByVal key As String) As Object
        Dim value As Object = Nothing

        ' Nothing is returned for a missing key, an empty key or a Nothing dictionary, and also
        ' for a key whose stored value is Nothing. These cases cannot be told apart.
        If dic IsNot Nothing AndAlso key <> "" AndAlso dic.ContainsKey(key) Then
            value = dic(key)
        End If

        Return value
    End Function

    Friend Shared Function IsCommandAvailable(ByVal command As EnvDTE.Command) As Boolean
        Dim success As Boolean = False

        Try
            If command IsNot Nothing Then
                ' False when command is Nothing or IsAvailable throws.
                success = command.IsAvailable
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

        Return success
    End Function

    Friend Shared Function IsCommandAvailableByName(ByVal context As AddInHost, ByVal commandName As String) As Boolean
        Dim success As Boolean = False

        Try
            Dim cmd As EnvDTE.Command = FindCommand(context, commandName, Definitions.ErrorPolicy.Silent)
            If cmd IsNot Nothing Then success = IsCommandAvailable(cmd)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

        Return success
    End Function

    Friend Shared Function ExecuteCommandByName(ByVal context As AddInHost, ByVal commandName As String, ByVal displayError As Definitions.ErrorPolicy) As Boolean
        Dim success As Boolean = False
        Dim command As EnvDTE.Command = FindCommand(context, commandName, displayError)

        If command IsNot Nothing Then
            success = ExecuteCommand(context, command, displayError)
        End If

        Return success
    End Function

    Friend Shared Function ExecuteCommand(ByVal context As AddInHost, ByVal command As EnvDTE.Command, ByVal displayError As Definitions.ErrorPolicy) As Boolean
        Dim success As Boolean = False

        If command IsNot Nothing Then
            Try
                ' Runs the command by its full name through the DTE that owns it. success is True
                ' only if ExecuteCommand does not throw.
                command.DTE.ExecuteCommand(command.Name)
                success = True
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
                If displayError = Definitions.ErrorPolicy.ShowMessage Then
                    Dim s As String = context.GetString("MsgErrorExecuting", command.Name, ex.GetBaseException.Message)
                    context.ShowMessage(s, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End If
            End Try
        End If

        Return success
    End Function

    ''' <summary>
    ''' Looks up the prefixed name, but passes the short name to AddNamedCommand. Returns Nothing
    ''' without adding when the existing command cannot be deleted.
    ''' </summary>
    Friend Shared Function GetOrAddCommand(ByVal context As AddInHost, ByVal name As String, ByVal caption As String, ByVal status As Integer, ByVal displayError As Definitions.ErrorPolicy) As EnvDTE.Command
        Dim success As Boolean
        Dim bindings As Object
        Dim command As EnvDTE.Command
        Dim fullCommandName As String = GetFullCommandName(name)

        ' Does the command already exists ?
        command = FindCommand(context, fullCommandName, Definitions.ErrorPolicy.Silent)
        If command Is Nothing Then
            bindings = Nothing
            success = True
        Else
            ' Yes: memoize its bindings to preserve it
            bindings = GetCommandBindings(command)

            ' Delete existing command to replace it
            success = DeleteCommand(context, command, displayError)
        End If

        ' Add command
        If success Then
            Return AddNamedCommand(context, name, caption, status, bindings, displayError)
        End If
    End Function

    Friend Shared Function GetCommandBindings(ByVal command As EnvDTE.Command) As Object
        Dim value As Object = Nothing

        Try
            ' Returns Nothing when Bindings cannot be read, which GetOrAddCommand then treats as
            ' "no bindings".
            value = command.Bindings
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Translates localized key names of a binding to English.
    ''' </summary>
    Private Shared Function ToEnglishKeyNames(ByVal context As AddInHost, ByVal tab As String) As String
        ' Loads each localized key name from shell package strings and replaces it with its
        ' English name, so bindings read back from one command can be written to the new one.
        Dim shell As Microsoft.VisualStudio.Shell.Interop.IVsShell = CType(context.GetService(context.Ide.ServiceProvider, GetType(Microsoft.VisualStudio.Shell.Interop.IVsShell)), Microsoft.VisualStudio.Shell.Interop.IVsShell)
        Dim result As Integer
        Dim CtrlText As String
        Dim AltText As String
        Dim ShiftText As String
        Dim BkspceText As String
        Dim TabText As String
        Dim BreakText As String
        Dim BreakText2 As String
        Dim SpaceText As String
        Dim PgUpText As String
        Dim PgDnText As String
        Dim HomeText As String
        Dim InsText As String
        Dim DelText As String
        Dim LeftArrowText As String
        Dim RightArrowText As String
        Dim UpArrowText As String
        Dim DownArrowText As String
        Dim EndText As String
        Dim EnterText As String
        Dim EscText As String
        Dim ClearText As String

        Dim VsShell5Pkg As New Guid("4A9B7E50-AA16-11d0-A8C5-00A0C921A4D2")
        result = shell.LoadPackageString(VsShell5Pkg, 13358, CtrlText)
        result = shell.LoadPackageString(VsShell5Pkg, 13359, AltText)
        result = shell.LoadPackageString(VsShell5Pkg, 13360, ShiftText)
        result = shell.LoadPackageString(VsShell5Pkg, 13361, BkspceText)
        result = shell.LoadPackageString(VsShell5Pkg, 13362, TabText)
        result = shell.LoadPackageString(VsShell5Pkg, 13363, BreakText)
        result = shell.LoadPackageString(VsShell5Pkg, 13364, BreakText2)
        result = shell.LoadPackageString(VsShell5Pkg, 13365, SpaceText)
        result = shell.LoadPackageString(VsShell5Pkg, 13366, PgUpText)
        result = shell.LoadPackageString(VsShell5Pkg, 13367, PgDnText)
        result = shell.LoadPackageString(VsShell5Pkg, 13368, HomeText)
        result = shell.LoadPackageString(VsShell5Pkg, 13369, InsText)
        result = shell.LoadPackageString(VsShell5Pkg, 13370, DelText)
        result = shell.LoadPackageString(VsShell5Pkg, 13387, LeftArrowText)
        result = shell.LoadPackageString(VsShell5Pkg, 13388, RightArrowText)
        result = shell.LoadPackageString(VsShell5Pkg, 13389, UpArrowText)
        result = shell.LoadPackageString(VsShell5Pkg, 13390, DownArrowText)
        result = shell.LoadPackageString(VsShell5Pkg, 13391, EndText)
        result = shell.LoadPackageString(VsShell5Pkg, 13392, EnterText)
        result = shell.LoadPackageString(VsShell5Pkg, 13393, EscText)

        ' The Clear key name is loaded, and later replaced, only when the version is not VS2005.
        Select Case context.Ide.Version
            Case PageKindRequest.VS2005

            Case Else
                result = shell.LoadPackageString(VsShell5Pkg, 13394, ClearText)
        End Select

        ' Replacements run in this order, each one applied to the output of the one before it.
        Dim value As String = tab
        value = value.Replace(CtrlText, "Ctrl")
        value = value.Replace(AltText, "Alt")
        value = value.Replace(ShiftText, "Shift")
        value = value.Replace(BkspceText, "Bkspce")
        value = value.Replace(TabText, "Tab")
        value = value.Replace(BreakText, "Break")
        value = value.Replace(BreakText2, "Break")
        value = value.Replace(SpaceText, "Space")
        value = value.Replace(PgUpText, "PgUp")
        value = value.Replace(PgDnText, "PgDn")
        value = value.Replace(HomeText, "Home")
        value = value.Replace(InsText, "Ins")
        value = value.Replace(DelText, "Del")
        value = value.Replace(LeftArrowText, "Left Arrow")
        value = value.Replace(RightArrowText, "Right Arrow")
        value = value.Replace(UpArrowText, "Up Arrow")
        value = value.Replace(DownArrowText, "Down Arrow")
        value = value.Replace(EndText, "End")
        value = value.Replace(EnterText, "Enter")
        value = value.Replace(EscText, "Esc")

        Select Case context.Ide.Version
            Case PageKindRequest.VS2005

            Case Else
                value = value.Replace(ClearText, "Clear")
        End Select

        Return value
    End Function

    ''' <summary>
    ''' Translates the localized key names of bindings to English.
    ''' </summary>
    ''' <param name="tabs">Array of bindings (String).</param>
    ''' <returns>Converted bindings.</returns>
    Private Shared Function convertBindings(ByVal context As AddInHost, ByVal tabs As Object) As Object
        Dim result As Object = Nothing
        Dim l As New List(Of Object)

        result = tabs
        ' When context.Ide.LocaleId equals &H409, or tabs is not an Object array, the bindings pass
        ' through unchanged.
        If context.Ide.LocaleId <> &H409 AndAlso tabs IsNot Nothing AndAlso TypeOf (tabs) Is Object() Then
            Dim bindings As Object() = CType(tabs, Object())

            For Each t As Object In bindings
                Dim s As String = CType(t, String)
                ' Each binding is split at the first "::". For example, "Global::Ctrl+S" gives
                ' scope "Global" and keys "Ctrl+S", which are then rebuilt as scope & "::" &
                ' translated keys.
                Dim scope As String = StringHelpers.TextBeforeFirst(s, "::", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                Dim tab As String = StringHelpers.TextAfterFirst(s, "::", Definitions.NotFoundBehavior.ReturnEmpty, StringComparison.InvariantCulture)
                Dim convertedTab As String = ToEnglishKeyNames(context, tab)
                l.Add(scope & "::" & convertedTab)
            Next

            ' The result is a new Object array; the array that was passed in is not modified.
            result = l.ToArray
        End If

        Return result
    End Function

    Private Shared Sub SetBindings(ByVal context As AddInHost, ByVal command As EnvDTE.Command, ByVal bindings As Object)
        If command IsNot Nothing Then
            Try
                ' Nothing becomes an empty array, so the recreated command starts with no bindings
                ' rather than any default ones.
                If bindings Is Nothing Then
                    command.Bindings = New Object() {}
                Else
                    Dim b As Object = convertBindings(context, bindings)
                    command.Bindings = b
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds a DTE command.
    ''' </summary>
    ''' <param name="context">Context.</param>
    ''' <param name="name">Name of the command.</param>
    ''' <param name="caption">Caption or Nothing.</param>
    ''' <param name="status">Command status.</param>
    ''' <param name="bindings">Bindings.</param>
    ''' <returns>The command or Nothing.</returns>
    Friend Shared Function AddNamedCommand(ByVal context As AddInHost, ByVal name As String, ByVal caption As String, ByVal status As Integer, ByVal bindings As Object, ByVal displayError As Definitions.ErrorPolicy) As EnvDTE.Command
        Dim commands2 As EnvDTE80.Commands2
        Dim command As EnvDTE.Command = Nothing
        Dim tooltip As String = StringHelpers.RemoveAccelerators(caption)

        Try
            commands2 = CType(context.Ide.Commands, EnvDTE80.Commands2)
            ' status goes into the Bitmap parameter of AddNamedCommand2, read as a bitmap ID from
            ' the add-in's resources because MSOButton is False. The new command is marked
            ' supported and enabled.
            command = commands2.AddNamedCommand2(context.AddInInstance, name, caption, tooltip, False, status, Nothing, _
                                         EnvDTE.vsCommandStatus.vsCommandStatusSupported Or EnvDTE.vsCommandStatus.vsCommandStatusEnabled, _
                                         EnvDTE80.vsCommandStyle.vsCommandStylePict, _
                                         EnvDTE80.vsCommandControlType.vsCommandControlTypeButton)
            ' Bindings are applied after creation. A failure there is swallowed in SetBindings and
            ' does not undo the new command.
            If command IsNot Nothing Then SetBindings(context, command, bindings)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If displayError = Definitions.ErrorPolicy.ShowMessage Then
                context.ShowException(New ApplicationException("Error adding the DTE command with name '" & name & _
                                                      "' due to the following cause: " & ex.Message), "")
            End If
        End Try

        Return command
    End Function

    Friend Shared Function DeleteCommand(ByVal context As AddInHost, ByVal command As EnvDTE.Command, ByVal displayError As Definitions.ErrorPolicy) As Boolean
        Dim name As String
        Dim success As Boolean = True

        If command IsNot Nothing Then

            ' Delete DTE command
            Try
                ' The name is read only for the error message. Returns True when command is
                ' Nothing and False only if Name or Delete throws.
                name = command.Name
                command.Delete()
            Catch ex As Exception
                success = False
                If FilterHelper.IsFatalException(ex) Then Throw
                If displayError = Definitions.ErrorPolicy.ShowMessage Then context.ShowException(ex, "Command name: " & name)
            End Try
        End If

        Return success
    End Function

    ''' <summary>
    ''' Every command whose name starts with the add-in's ProgId is deleted. If dic is not Nothing, its
    ''' bindings are first stored under the full command name.
    ''' </summary>
    Friend Shared Sub BackupAndRemoveCommands(ByVal context As AddInHost, ByVal dic As Dictionary(Of String, Object))
        Dim bindings As Object
        Dim command As EnvDTE.Command
        Dim name As String

        If context IsNot Nothing Then

            ' List DTE commands (beginning with the ProgId) and save them
            For Each command In context.Ide.Commands
                ' Get command name
                name = ""
                Try
                    name = command.Name
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try

                ' Save command with name beginning with the ProgId
                If name <> "" AndAlso name.StartsWith(AppConstants.AddInProgId & ".") Then

                    ' Save bindings
                    If dic IsNot Nothing Then
                        bindings = GetCommandBindings(command)
                        ' Dictionary.Add throws on a duplicate key, so dic must not already hold
                        ' any of these names.
                        dic.Add(name, bindings)
                    End If

                    ' Delete command
                    DeleteCommand(context, command, Definitions.ErrorPolicy.Silent)
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Indicates if name is the name of a DTE command added by the add-in.
    ''' </summary>
    ''' <param name="name">Name</param>
    ''' <returns>true if the DTE command has been added by the add-in.</returns>
    Friend Shared Function IsCalsaFenCommand(ByVal name As String) As Boolean
        Dim belongs As Boolean = False

        ' StartsWith without a comparison argument uses the current culture.
        If name <> "" AndAlso name.StartsWith(AppConstants.AddInProgId & ".") Then belongs = True

        Return belongs
    End Function

    ''' <summary>
    ''' Gets the first binding.
    ''' </summary>
    ''' <param name="command">Command</param>
    ''' <returns>The first binding.</returns>
    Friend Shared Function GetFirstBindingString(ByVal command As EnvDTE.Command) As String
        Dim binding As String = ""
        Dim bindings As Object = GetCommandBindings(command)

        ' Get the key binding
        If bindings IsNot Nothing AndAlso TypeOf (bindings) Is Array Then
            Dim arr As Array = CType(bindings, Array)
            If arr.Length > 0 Then
                Dim b As Object = arr.GetValue(0)
                If TypeOf (b) Is String Then
                    binding = CType(b, String)
                End If
            End If
        End If

        Return binding
    End Function

    Friend Shared Function FindCommand(ByVal context As AddInHost, ByVal CommandFullName As String, ByVal displayError As Definitions.ErrorPolicy) As EnvDTE.Command
        Dim commands As EnvDTE.Commands
        Dim command As EnvDTE.Command = Nothing

        Try
            ' Get DTE commands
            commands = context.Ide.Commands
            If commands IsNot Nothing Then
                ' Commands.Item throws for an unknown name. A command that is not found therefore
                ' ends up in the catch and returns Nothing, which is why existence checks pass
                ' Silent.
                command = commands.Item(CommandFullName)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If displayError = Definitions.ErrorPolicy.ShowMessage Then context.ShowException(ex, "CommandFullName: '" & CommandFullName & "'")
        End Try

        Return command
    End Function

#End Region

End Class
