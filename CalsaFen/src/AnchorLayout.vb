' Computes where a designer control should sit and how large it should be along each axis, using
' the positions of its siblings and the client area of its parent, and sets anchor flags on
' buttons and tab controls. ArrangeAnchoredControls sorts every sibling into groups above, below,
' left and right of the control and reduces each group to the nearest edge, giving a bound and a
' margin for each side. Callers pass those bounds and the trimmed neighbor lists to
' ArrangeVerticalAnchors and ArrangeHorizontalAnchors, which both run ArrangeAlongAxis. That
' routine tries button-specific placement first, then fitting the control between its neighbors,
' then splitting the free space in halves, and finally writes position and size. Helpers take an
' axis and edge pair, so one code path serves both Left/Right and Top/Bottom, and -1 stands for
' "no bound found" throughout.
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Positions, sizes and anchors designer controls relative to their siblings and their parent.
''' </summary>
Friend Class AnchorLayout

    ''' <summary>
    ''' ArrangeAnchoredControls reads this only for label-like controls. If the nearest sibling that
    ''' is to the right and entirely above starts within this distance of controlRight, that sibling
    ''' is ignored when the right bound is chosen.
    ''' </summary>
    Private Const ControlSnapDistanceLimit As Integer = 16

    ''' <summary>
    ''' The private constructor stops instances from being created, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reapplies the layout of the children of <paramref name="control"/> if anchoring is enabled.
    ''' </summary>
    Friend Shared Sub AnchorContainerChildren(ByVal host As AddInHost, ByVal control As ControlWrapper, ByVal recurseMode As Definitions.RecurseMode)
        ' The layout options page is read on each call, so a change to the anchoring setting takes
        ' effect on the next call.
        Dim metrics As LayoutMetrics = host.OptionsManager.GetPage(Of LayoutMetrics)()
        If metrics.IsAnchoringEnabled() Then
            ' Tab indexes are written immediately, and recurseMode is passed through unchanged to
            ' decide how deep the children are collected.
            ReapplyChildAnchors(control, recurseMode, Definitions.UpdateMode.Immediate)
        End If
    End Sub

    ''' <summary>
    ''' Places <paramref name="control"/> below the single selected control when both share the same parent.
    ''' </summary>
    Friend Shared Sub ApplyAnchorOffset(ByVal context As DesignerContext, ByVal control As ControlWrapper, ByVal metrics As LayoutMetrics)
        ' Nothing happens unless exactly one component is selected and both controls report the
        ' same parent component.
        If control IsNot Nothing Then
            Dim parent, selectedParent As ControlWrapper
            Dim selected As ControlWrapper = GetSingleSelection(context)
            If selected IsNot Nothing Then
                parent = control.Parent
                If parent IsNot Nothing Then
                    selectedParent = selected.Parent
                    ' The parents are compared with IsSameComponent rather than by reference,
                    ' because each wrapper may be a separate object for the same component.
                    If selectedParent IsNot Nothing AndAlso parent.IsSameComponent(selectedParent) Then
                        control.Left = selected.Left
                        ' The new control goes one sibling gap below the selection. For example,
                        ' with the selection's Bottom at 50 and a separation of 6, Top becomes 56
                        ' and Left matches the selection.
                        control.Top = selected.Bottom + metrics.SeparationFromSiblingControl()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorts the siblings of <paramref name="control"/> around it and computes the bounds and margins
    ''' available to it on each side.
    ''' </summary>
    Friend Shared Sub ArrangeAnchoredControls(ByVal control As ControlWrapper, ByVal metrics As LayoutMetrics, _
        ByVal controlLeft As Integer, ByVal controlRight As Integer, ByVal controlHeight As Integer, ByVal controlWidth As Integer, _
        ByRef top As Integer, ByRef topMargin As Integer, ByRef bottom As Integer, ByRef bottomMargin As Integer, _
        ByVal leftControls As NamedItemList, ByVal rightControls As NamedItemList, _
        ByRef left As Integer, ByRef leftMargin As Integer, ByRef right As Integer, ByRef rightMargin As Integer, _
        ByVal aboveControls As NamedItemList, ByVal belowControls As NamedItemList)

        ' The eight diagonal lists are local. The four lists for direct neighbors belong to the
        ' caller: they are filled and then trimmed here, so the caller sees only the nearest
        ' siblings on each side.
        Dim belowBefore, belowAfter, leftAfter, leftBefore, rightAfter, rightBefore, aboveBefore As NamedItemList
        Dim aboveAfter As New NamedItemList()
        rightBefore = New NamedItemList()
        aboveBefore = New NamedItemList()
        leftBefore = New NamedItemList()
        belowAfter = New NamedItemList()
        rightAfter = New NamedItemList()
        belowBefore = New NamedItemList()
        leftAfter = New NamedItemList()

        ' If the control, its parent or the child list is Nothing, the ByRef bounds and margins
        ' are left exactly as the caller passed them.
        If control IsNot Nothing Then
            Dim children As NamedItemList
            Dim horizontalPosition, verticalPosition As RelativePosition
            Dim aboveBeforeBound, aboveAfterBound, topBound, rightAfterBound, rightBeforeBound, rightBound, leftAfterBound, leftBeforeBound, leftBound, belowBeforeBound, belowAfterBound, bottomBound As Integer
            Dim parent As ControlWrapper
            ' Siblings are told apart from the control by Name, so any sibling with the same name
            ' as the control is also skipped.
            Dim controlName As String = control.Name
            parent = control.Parent
            If parent IsNot Nothing Then
                children = parent.GetChildren()
                If children IsNot Nothing Then
                    For Each sibling As ControlWrapper In children
                        If sibling.Name <> controlName Then
                            ' Overlap is tested against controlWidth and controlHeight from the
                            ' caller rather than the control's current size, so a proposed size
                            ' can be tested before it is applied.
                            horizontalPosition = GetRelativePosition(control, controlWidth, sibling, AnchorAxis.Horizontal)
                            verticalPosition = GetRelativePosition(control, controlHeight, sibling, AnchorAxis.Vertical)

                            ' The comparisons are strict, so a sibling whose edge touches the
                            ' control's edge is not counted on that side. A diagonal sibling can
                            ' land in two groups, for example both aboveBefore and leftBefore.
                            If sibling.Bottom < control.Top Then
                                Select Case horizontalPosition
                                    Case RelativePosition.Before
                                        aboveBefore.Add(sibling)
                                    Case RelativePosition.Overlap
                                        aboveControls.Add(sibling)
                                    Case RelativePosition.After
                                        aboveAfter.Add(sibling)
                                End Select
                            End If

                            ' The lower edge is control.Top + controlHeight, the proposed height,
                            ' not the control's current Bottom.
                            If sibling.Top > control.Top + controlHeight Then
                                Select Case horizontalPosition
                                    Case RelativePosition.Before
                                        belowBefore.Add(sibling)
                                    Case RelativePosition.Overlap
                                        belowControls.Add(sibling)
                                    Case RelativePosition.After
                                        belowAfter.Add(sibling)
                                End Select
                            End If

                            If sibling.Right < control.Left Then
                                Select Case verticalPosition
                                    Case RelativePosition.Before
                                        leftBefore.Add(sibling)
                                    Case RelativePosition.Overlap
                                        leftControls.Add(sibling)
                                    Case RelativePosition.After
                                        leftAfter.Add(sibling)
                                End Select
                            End If

                            If sibling.Left > control.Left + controlWidth Then
                                Select Case verticalPosition
                                    Case RelativePosition.Before
                                        rightBefore.Add(sibling)
                                    Case RelativePosition.Overlap
                                        rightControls.Add(sibling)
                                    Case RelativePosition.After
                                        rightAfter.Add(sibling)
                                End Select
                            End If
                        End If
                    Next

                    ' The four direct bounds use no cross-axis limit (-1). They give the largest
                    ' Bottom above, the smallest Top below, the largest Right to the left and the
                    ' smallest Left to the right, and they also trim the caller's lists down to
                    ' the siblings at those edges.
                    topBound = ReduceToNearest(aboveControls, AnchorAxis.Vertical, AnchorEdge.Far, -1, AnchorEdge.Near)
                    bottomBound = ReduceToNearest(belowControls, AnchorAxis.Vertical, AnchorEdge.Near, -1, AnchorEdge.Near)
                    leftBound = ReduceToNearest(leftControls, AnchorAxis.Horizontal, AnchorEdge.Far, -1, AnchorEdge.Near)
                    rightBound = ReduceToNearest(rightControls, AnchorAxis.Horizontal, AnchorEdge.Near, -1, AnchorEdge.Near)
                    ' Diagonal siblings count only within the direct bounds. For example, with
                    ' leftBound 100, an above-left sibling whose Right is 80 is excluded, while
                    ' one whose Right is 120 has its Bottom counted. When the direct bound is -1,
                    ' nothing is excluded.
                    aboveBeforeBound = ReduceToNearest(aboveBefore, AnchorAxis.Vertical, AnchorEdge.Far, leftBound, AnchorEdge.Far)
                    aboveAfterBound = ReduceToNearest(aboveAfter, AnchorAxis.Vertical, AnchorEdge.Far, rightBound, AnchorEdge.Near)
                    belowBeforeBound = ReduceToNearest(belowBefore, AnchorAxis.Vertical, AnchorEdge.Near, leftBound, AnchorEdge.Far)
                    belowAfterBound = ReduceToNearest(belowAfter, AnchorAxis.Vertical, AnchorEdge.Near, rightBound, AnchorEdge.Near)
                    ' The left and right diagonals are limited in the same way by topBound and
                    ' bottomBound: a sibling above must have its Bottom at or below topBound, and
                    ' a sibling below must have its Top at or above bottomBound.
                    leftBeforeBound = ReduceToNearest(leftBefore, AnchorAxis.Horizontal, AnchorEdge.Far, topBound, AnchorEdge.Far)
                    leftAfterBound = ReduceToNearest(leftAfter, AnchorAxis.Horizontal, AnchorEdge.Far, bottomBound, AnchorEdge.Near)
                    rightBeforeBound = ReduceToNearest(rightBefore, AnchorAxis.Horizontal, AnchorEdge.Near, topBound, AnchorEdge.Far)
                    rightAfterBound = ReduceToNearest(rightAfter, AnchorAxis.Horizontal, AnchorEdge.Near, bottomBound, AnchorEdge.Near)

                    ' Label-like controls let diagonal siblings tighten a bound only when they
                    ' beat the direct bound by more than 7. For example, with topBound 40 and
                    ' diagonal bounds 45 and 60, the 45 is ignored (difference 5) and 60 is taken
                    ' (difference 20), so top becomes 60.
                    If IsLabelLike(control) Then
                        top = MaxWithinTolerance(topBound, aboveBeforeBound, aboveAfterBound, 7)
                        bottom = MinWithinTolerance(bottomBound, belowBeforeBound, belowAfterBound, 7)
                        left = MaxWithinTolerance(leftBound, leftBeforeBound, leftAfterBound, 7)
                        ' When rightBeforeBound is -1, the difference is negative for any
                        ' non-negative controlRight, so this branch is also taken and only the
                        ' direct and below-right bounds are considered.
                        If rightBeforeBound - controlRight <= ControlSnapDistanceLimit Then
                            right = MinOfBounds(rightBound, rightAfterBound)
                        Else
                            right = MinWithinTolerance(rightBound, rightBeforeBound, rightAfterBound, 7)
                        End If
                    Else
                        ' All other controls are bounded only by siblings that overlap them on the
                        ' cross axis.
                        top = topBound
                        bottom = bottomBound
                        left = leftBound
                        right = rightBound
                    End If

                    ' Each margin depends only on whether its bound was found. A found bound gets
                    ' the sibling gap, and a missing bound gets the container or form border gap.
                    topMargin = GetMargin(control, top, metrics)
                    leftMargin = GetMargin(control, left, metrics)
                    bottomMargin = GetMargin(control, bottom, metrics)
                    rightMargin = GetMargin(control, right, metrics)

                    ' With no sibling to the left, a check box or radio button inside a group box
                    ' uses the group box left-border separation instead of the generic container
                    ' margin.
                    If left = -1 AndAlso parent.IsGroupBox() AndAlso (control.IsRadioButton() Or control.IsCheckBox()) Then
                        leftMargin = metrics.SeparationFromGroupBoxLeftBorder()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places and sizes <paramref name="control"/> vertically.
    ''' </summary>
    Friend Shared Sub ArrangeVerticalAnchors(ByVal host As AddInHost, ByVal control As ControlWrapper, _
        ByVal nearBound As Integer, ByVal nearMargin As Integer, ByVal farBound As Integer, ByVal farMargin As Integer, _
        ByVal lineNeighbors As NamedItemList, ByVal fallbackNeighbors As NamedItemList, ByVal crossNeighbors As NamedItemList, ByVal oppositeNeighbors As NamedItemList, _
        ByVal position As Integer, ByVal size As Integer, ByVal keepSize As Boolean, ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions)
        ' The vertical wrapper only fixes the axis. Bounds, margins and neighbor lists must
        ' already be the top and bottom values from ArrangeAnchoredControls.
        ArrangeAlongAxis(host, control, AnchorAxis.Vertical, nearBound, nearMargin, farBound, farMargin, lineNeighbors, fallbackNeighbors, crossNeighbors, oppositeNeighbors, position, size, keepSize, metrics, options)
    End Sub

    ''' <summary>
    ''' Places and sizes <paramref name="control"/> horizontally.
    ''' </summary>
    Friend Shared Sub ArrangeHorizontalAnchors(ByVal host As AddInHost, ByVal control As ControlWrapper, _
        ByVal nearBound As Integer, ByVal nearMargin As Integer, ByVal farBound As Integer, ByVal farMargin As Integer, _
        ByVal lineNeighbors As NamedItemList, ByVal fallbackNeighbors As NamedItemList, ByVal crossNeighbors As NamedItemList, ByVal oppositeNeighbors As NamedItemList, _
        ByVal position As Integer, ByVal size As Integer, ByVal keepSize As Boolean, ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions)
        ' The horizontal wrapper only fixes the axis. Callers pass the left and right bounds and
        ' margins here, in the same parameter order as the vertical wrapper.
        ArrangeAlongAxis(host, control, AnchorAxis.Horizontal, nearBound, nearMargin, farBound, farMargin, lineNeighbors, fallbackNeighbors, crossNeighbors, oppositeNeighbors, position, size, keepSize, metrics, options)
    End Sub

    ''' <summary>
    ''' Anchors a button on a form to the bottom and/or right edge when it touches that edge.
    ''' </summary>
    Private Shared Sub AnchorButton(ByVal control As ControlWrapper, ByVal rightControls As NamedItemList, ByVal belowControls As NamedItemList, ByVal horizontalSpacing As Integer, ByVal verticalSpacing As Integer)
        ' Only buttons whose direct parent is a form are re-anchored. Any other control or parent
        ' leaves Anchor untouched.
        If control IsNot Nothing AndAlso control.IsButton() Then
            Dim atBottom, atRight As Boolean
            Dim anchorValue As Integer
            Dim parent As ControlWrapper = control.Parent
            If parent IsNot Nothing AndAlso parent.IsForm() Then
                ' The flags are adjusted by clearing and setting their bits. At the bottom
                ' edge, Top is cleared and Bottom set, and likewise Left for Right at the
                ' right edge.
                anchorValue = CInt(control.Anchor)
                atBottom = IsAtFarEdge(control, AnchorAxis.Vertical, parent, belowControls, verticalSpacing)
                atRight = IsAtFarEdge(control, AnchorAxis.Horizontal, parent, rightControls, horizontalSpacing)
                If atBottom Then
                    anchorValue = anchorValue And Not CInt(AnchorStyles.Top)
                    anchorValue = anchorValue Or CInt(AnchorStyles.Bottom)
                End If
                If atRight Then
                    anchorValue = anchorValue And Not CInt(AnchorStyles.Left)
                    anchorValue = anchorValue Or CInt(AnchorStyles.Right)
                End If
                ' Bits not named above are kept. For example, Top|Left touching both far edges
                ' becomes Bottom|Right, and touching only the bottom becomes Bottom|Left.
                control.Anchor = CType(anchorValue, AnchorStyles)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The far edge plus the spacing must exactly equal either the parent's client extent (when
    ''' there is no neighbor) or the first neighbor's near edge. For example, Bottom 280, spacing 8
    ''' and client height 288 gives True. A one-pixel difference gives False, and a Nothing list
    ''' gives False.
    ''' </summary>
    Private Shared Function IsAtFarEdge(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal parent As ControlWrapper, ByVal neighbors As NamedItemList, ByVal spacing As Integer) As Boolean
        Dim result As Boolean = False
        Dim farEdge As Integer
        Dim firstNeighbor As ControlWrapper = Nothing
        If neighbors IsNot Nothing Then
            If neighbors.Count > 0 Then
                firstNeighbor = neighbors.ItemAt(0)
            End If
            farEdge = GetEdge(control, axis, AnchorEdge.Far)
            If firstNeighbor Is Nothing Then
                If farEdge + spacing = GetClientExtent(parent, axis) Then
                    result = True
                End If
            ElseIf farEdge + spacing = GetEdge(firstNeighbor, axis, AnchorEdge.Near) Then
                ' Touching a neighbor counts only if that neighbor is itself anchored to the far
                ' side. This lets a row of buttons pick up the far anchor from the one next to the
                ' edge, as long as the neighbors are processed first.
                result = HasAnchor(firstNeighbor, axis, AnchorEdge.Far)
            End If
        End If
        Return result
    End Function

    Private Shared Function HasAnchor(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal edge As AnchorEdge) As Boolean
        Dim anchorStyle As AnchorStyles
        Dim result As Boolean = False
        If control IsNot Nothing Then
            ' Each axis and edge pair maps to one AnchorStyles flag: Horizontal gives Left or
            ' Right, and Vertical gives Top or Bottom.
            Select Case axis
                Case AnchorAxis.Horizontal
                    Select Case edge
                        Case AnchorEdge.Near
                            anchorStyle = AnchorStyles.Left
                        Case AnchorEdge.Far
                            anchorStyle = AnchorStyles.Right
                    End Select
                Case AnchorAxis.Vertical
                    Select Case edge
                        Case AnchorEdge.Near
                            anchorStyle = AnchorStyles.Top
                        Case AnchorEdge.Far
                            anchorStyle = AnchorStyles.Bottom
                    End Select
            End Select
            ' The flag is tested by masking, so other bits in Anchor do not affect the result.
            If (control.Anchor And anchorStyle) = anchorStyle Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Anchors buttons to the edges they touch and tab controls to all edges.
    ''' </summary>
    Friend Shared Sub AnchorToParentEdges(ByVal control As ControlWrapper, ByVal metrics As LayoutMetrics, ByVal rightControls As NamedItemList, ByVal belowControls As NamedItemList, ByVal horizontalSpacing As Integer, ByVal verticalSpacing As Integer)
        ' Nothing changes when anchoring is disabled in the options. Controls that are neither
        ' buttons nor tab controls are left alone.
        If control IsNot Nothing AndAlso metrics.IsAnchoringEnabled() Then
            If control.IsButton() Then
                AnchorButton(control, rightControls, belowControls, horizontalSpacing, verticalSpacing)
            ElseIf control.IsTabControl() Then
                ' Tab controls are anchored to all four edges regardless of where they sit, so
                ' they grow and shrink with their parent.
                control.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects all children in tab order (by position) without moving them. Only children reporting
    ''' IsWebOrReportControl with a writable TabIndex get their SortKey written back as the tab
    ''' index.
    ''' </summary>
    Friend Shared Sub ReapplyChildAnchors(ByVal control As ControlWrapper, ByVal recurseMode As Definitions.RecurseMode, ByVal updateMode As Definitions.UpdateMode)
        Dim children As NamedItemList
        Dim child As ControlWrapper
        If control IsNot Nothing Then
            children = New NamedItemList()
            ' ArrangeChildren only collects the children here (CollectOnly) and sorts them by tab
            ' order. The SortKey it assigns to each child is the value written back below.
            control.ArrangeChildren(Nothing, Nothing, Definitions.ChildScope.All, Definitions.ArrangeFlags.CollectOnly, Definitions.SortMode.ByTabOrder, recurseMode, "", 0, children)
            For Each child In children
                ' Children that fail either test keep their current tab index.
                If child.IsWebOrReportControl() AndAlso child.CanWriteTabIndex() Then
                    child.SetTabIndex(child.SortKey, updateMode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one component is selected. A non-fatal exception from the
    ''' selection query also gives Nothing, while fatal exceptions are rethrown.
    ''' </summary>
    Private Shared Function GetSingleSelection(ByVal context As DesignerContext) As ControlWrapper
        Dim selected As NamedItemList
        Dim result As ControlWrapper = Nothing
        If context IsNot Nothing Then
            Try
                selected = context.GetSelectedComponents()
                If selected IsNot Nothing AndAlso selected.Count = 1 Then
                    result = selected.ItemAt(0)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' A bound of -1 means no sibling on that side, so the border margin applies. The form margin
    ''' is used when the control's container is its direct parent, and the container margin
    ''' otherwise. A found bound gets the sibling separation, and a Nothing control gets 0.
    ''' </summary>
    Private Shared Function GetMargin(ByVal control As ControlWrapper, ByVal bound As Integer, ByVal metrics As LayoutMetrics) As Integer
        Dim result, containerMargin As Integer
        Dim formMargin As Integer = metrics.SeparationFromFormBorder()
        containerMargin = metrics.SeparationFromContainerBorder()
        Dim spacing As Integer = metrics.SeparationFromSiblingControl()
        If control IsNot Nothing Then
            If bound = -1 Then
                result = containerMargin
                Dim container As ControlWrapper
                Dim parent As ControlWrapper = control.Parent
                If parent IsNot Nothing Then
                    container = control.GetContainer()
                    If container IsNot Nothing AndAlso container.IsSameComponent(parent) Then
                        result = formMargin
                    End If
                End If
            Else
                result = spacing
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' -1 is the empty seed. For a Near edge the smallest position is kept, and for a Far edge the
    ''' largest. For example, current 40 with a Far edge at 55 gives 55.
    ''' </summary>
    Private Shared Function UpdateExtreme(ByVal current As Integer, ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal edge As AnchorEdge) As Integer
        Dim result As Integer = current
        Dim position As Integer = GetEdge(control, axis, edge)
        Select Case edge
            Case AnchorEdge.Near
                If current = -1 Then
                    result = position
                ElseIf position < current Then
                    result = position
                End If
            Case AnchorEdge.Far
                If current = -1 Then
                    result = position
                ElseIf position > current Then
                    result = position
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the nearest edge of <paramref name="controls"/> and removes the controls that are farther away.
    ''' </summary>
    Private Shared Function ReduceToNearest(ByVal controls As NamedItemList, ByVal axis As AnchorAxis, ByVal edge As AnchorEdge, ByVal limit As Integer, ByVal limitEdge As AnchorEdge) As Integer
        ' Two passes are made. The first finds the extreme edge among the items not excluded by
        ' the cross-axis limit. The second removes items lying beyond that extreme, walking
        ' backwards so RemoveAt does not shift items not yet visited. An empty or Nothing list
        ' returns -1.
        Dim crossAxis As AnchorAxis
        Dim excluded As Boolean
        Dim crossPosition, index As Integer
        Dim extreme As Integer = -1
        Select Case axis
            Case AnchorAxis.Horizontal
                crossAxis = AnchorAxis.Vertical
            Case AnchorAxis.Vertical
                crossAxis = AnchorAxis.Horizontal
        End Select
        If controls IsNot Nothing Then
            Dim position As Integer
            For Each item As ControlWrapper In controls
                excluded = False
                ' A limit of -1 turns the cross-axis filter off. Otherwise a Near limitEdge
                ' excludes items whose near cross edge is past the limit, and a Far limitEdge
                ' excludes items whose far cross edge is before it.
                If limit <> -1 Then
                    crossPosition = GetEdge(item, crossAxis, limitEdge)
                    Select Case limitEdge
                        Case AnchorEdge.Near
                            If crossPosition > limit Then
                                excluded = True
                            End If
                        Case AnchorEdge.Far
                            If crossPosition < limit Then
                                excluded = True
                            End If
                    End Select
                End If
                If Not excluded Then
                    extreme = UpdateExtreme(extreme, item, axis, edge)
                End If
            Next
            ' Items tied at the extreme are all kept. For example, Bottoms of 30, 45 and 45 return
            ' 45 and leave both 45 items in the list.
            For index = controls.Count - 1 To 0 Step -1
                position = GetEdge(controls.ItemAt(index), axis, edge)
                Select Case edge
                    Case AnchorEdge.Near
                        If position > extreme Then
                            controls.RemoveAt(index)
                        End If
                    Case AnchorEdge.Far
                        If position < extreme Then
                            controls.RemoveAt(index)
                        End If
                End Select
            Next
        End If
        Return extreme
    End Function

    ''' <summary>
    ''' The group-box top-border separation replaces the default offset only on the vertical axis.
    ''' It applies only when nearBound is 0, which ArrangeAlongAxis produces when no sibling was
    ''' found above.
    ''' </summary>
    Private Shared Function GetGroupBoxOffset(ByVal defaultOffset As Integer, ByVal parent As ControlWrapper, ByVal axis As AnchorAxis, ByVal nearBound As Integer, ByVal metrics As LayoutMetrics) As Integer
        Dim result As Integer = defaultOffset
        If parent IsNot Nothing AndAlso parent.IsGroupBox() Then
            Select Case axis
                Case AnchorAxis.Vertical
                    If nearBound = 0 Then
                        result = metrics.SeparationFromGroupBoxTopBorder()
                    End If
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' The far edge comes from the extent argument, not from the control's current size. Touching
    ''' counts as Overlap: with the control at 100..150, another control at 20..100 is not Before
    ''' because 100 is not less than 100.
    ''' </summary>
    Private Shared Function GetRelativePosition(ByVal control As ControlWrapper, ByVal extent As Integer, ByVal other As ControlWrapper, ByVal axis As AnchorAxis) As RelativePosition
        Dim result As RelativePosition
        Dim nearEdge As Integer = GetEdge(control, axis, AnchorEdge.Near)
        Dim farEdge As Integer = nearEdge + extent
        Dim otherNear, otherFar As Integer
        GetEdges(other, axis, otherNear, otherFar)
        If otherFar < nearEdge Then
            result = RelativePosition.Before
        ElseIf otherNear > farEdge Then
            result = RelativePosition.After
        Else
            result = RelativePosition.Overlap
        End If
        Return result
    End Function

    ''' <summary>
    ''' When bound is -1, the result is the largest candidate that is not -1. For example, -1, 30
    ''' and 50 give 50. Otherwise a candidate replaces bound only if it exceeds bound by more than
    ''' the tolerance.
    ''' </summary>
    Private Shared Function MaxWithinTolerance(ByVal bound As Integer, ByVal candidate1 As Integer, ByVal candidate2 As Integer, ByVal tolerance As Integer) As Integer
        Dim result As Integer = bound
        If candidate1 <> -1 Then
            If result = -1 Then
                result = candidate1
            ElseIf bound = -1 OrElse candidate1 - bound > tolerance Then
                result = Math.Max(result, candidate1)
            End If
        End If
        If candidate2 <> -1 Then
            If result = -1 Then
                result = candidate2
            ElseIf bound = -1 OrElse candidate2 - bound > tolerance Then
                result = Math.Max(result, candidate2)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' -1 means that bound is missing, so the other bound is returned. If both are -1, the result
    ''' is -1.
    ''' </summary>
    Private Shared Function MinOfBounds(ByVal bound1 As Integer, ByVal bound2 As Integer) As Integer
        Dim result As Integer
        If bound1 = -1 Then
            result = bound2
        ElseIf bound2 = -1 Then
            result = bound1
        Else
            result = Math.Min(bound1, bound2)
        End If
        Return result
    End Function

    ''' <summary>
    ''' This mirrors MaxWithinTolerance for lower and right bounds. For example, bound 200 with
    ''' candidates 195 and 180 ignores 195 (only 5 closer) and takes 180 (20 closer), giving 180.
    ''' </summary>
    Private Shared Function MinWithinTolerance(ByVal bound As Integer, ByVal candidate1 As Integer, ByVal candidate2 As Integer, ByVal tolerance As Integer) As Integer
        Dim result As Integer = bound
        If candidate1 <> -1 Then
            If result = -1 Then
                result = candidate1
            ElseIf bound = -1 OrElse bound - candidate1 > tolerance Then
                result = Math.Min(result, candidate1)
            End If
        End If
        If candidate2 <> -1 Then
            If result = -1 Then
                result = candidate2
            ElseIf bound = -1 OrElse bound - candidate2 > tolerance Then
                result = Math.Min(result, candidate2)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True if <paramref name="control"/> may be stretched along <paramref name="axis"/>.
    ''' </summary>
    Private Shared Function CanStretch(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal neighbors As NamedItemList) As Boolean
        ' A Nothing wrapper, or one with no underlying Control, cannot stretch. The type checks
        ' run in order, so the first matching branch decides.
        Dim result As Boolean = False
        If control IsNot Nothing Then
            Dim windowsControl As Control = control.AsControl()
            If windowsControl IsNot Nothing Then
                Select Case axis
                    Case AnchorAxis.Vertical
                        ' A button stretches only when its first neighbor is also a button, which
                        ' keeps a row of buttons the same size.
                        If TypeOf windowsControl Is Button Then
                            If neighbors IsNot Nothing Then
                                If neighbors.Count > 0 AndAlso neighbors.ItemAt(0).IsButton() Then
                                    result = True
                                End If
                            End If
                        ElseIf TypeOf windowsControl Is GroupBox Then
                            result = True
                        ElseIf TypeOf windowsControl Is Panel Then
                            result = True
                        ElseIf TypeOf windowsControl Is TabControl Then
                            result = True
                        ElseIf TypeOf windowsControl Is CheckedListBox Then
                            result = True
                        ElseIf TypeOf windowsControl Is CheckedListBox Then
                            result = True
                        ElseIf IsDataGridControl(control) Then
                            result = True
                        ElseIf TypeOf windowsControl Is ListBox Then
                            result = True
                        ElseIf TypeOf windowsControl Is ListView Then
                            result = True
                        ElseIf TypeOf windowsControl Is MonthCalendar Then
                            result = True
                        ElseIf TypeOf windowsControl Is PictureBox Then
                            result = True
                        ElseIf TypeOf windowsControl Is RichTextBox Then
                            result = True
                        ElseIf TypeOf windowsControl Is TreeView Then
                            result = True
                        ElseIf TypeOf windowsControl Is VScrollBar Then
                            result = False
                        End If

                    ' Horizontally almost everything stretches. The exceptions are NumericUpDown
                    ' and VScrollBar, which never stretch, and buttons, which stretch only beside
                    ' another button.
                    Case AnchorAxis.Horizontal
                        If TypeOf windowsControl Is NumericUpDown Then
                            result = False
                        ElseIf TypeOf windowsControl Is VScrollBar Then
                            result = False
                        ElseIf TypeOf windowsControl Is Button Then
                            If neighbors IsNot Nothing Then
                                If neighbors.Count > 0 AndAlso neighbors.ItemAt(0).IsButton() Then
                                    result = True
                                End If
                            End If
                        Else
                            result = True
                        End If
                End Select
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the default size of <paramref name="control"/> along <paramref name="axis"/>.
    ''' </summary>
    Private Shared Function GetDefaultSize(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal options As ComponentDefaultPropertiesOptions, ByVal useFallback As Boolean) As Integer
        ' 0 means "no default known". ArrangeAlongAxis then leaves the size alone.
        Dim propertyName As String = Nothing
        Dim result As Integer = 0
        Select Case axis
            Case AnchorAxis.Horizontal
                propertyName = "Size.Width"
            Case AnchorAxis.Vertical
                ' Single-line inputs get a fixed height of 20 without looking up the mapped
                ' options.
                If IsSingleLineInput(control) Then
                    result = 20
                Else
                    propertyName = "Size.Height"
                End If
        End Select
        If result = 0 Then
            ' In Visual Basic a Nothing string compares equal to "", so a missing mapping takes
            ' the fallback branch.
            Dim value As String = control.FindMappedValue(options, propertyName)
            If value <> "" Then
                Try
                    ' A non-numeric mapped value throws, the exception is swallowed, and the
                    ' result stays 0. The fallback is not used in that case because the value was
                    ' not empty.
                    result = CInt(value)
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
            ElseIf useFallback Then
                ' The fallback numbers are used only when useFallback is set. Types not listed
                ' here still return 0.
                Select Case axis
                    Case AnchorAxis.Vertical
                        If IsLabelLike(control) Then
                            result = 16
                        ElseIf control.IsButton() Then
                            result = 22
                        End If
                    Case AnchorAxis.Horizontal
                        If control.IsButton() Then
                            result = 74
                        End If
                End Select
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Text boxes, up-down controls, date pickers and combo boxes are treated as one-line inputs.
    ''' They get the fixed default height and are vertically centered against labels.
    ''' </summary>
    Private Shared Function IsSingleLineInput(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        Dim windowsControl As Control = control.AsControl()
        If windowsControl IsNot Nothing AndAlso (TypeOf windowsControl Is TextBox Or TypeOf windowsControl Is NumericUpDown Or TypeOf windowsControl Is DomainUpDown Or TypeOf windowsControl Is DateTimePicker Or TypeOf windowsControl Is ComboBox) Then
            result = True
        End If
        Return result
    End Function

    Private Shared Function IsButtonControl(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing AndAlso control.IsButton() Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Labels, check boxes and radio buttons share one treatment: diagonal-aware bounds, a fallback
    ''' height of 16, and centering against inputs and buttons.
    ''' </summary>
    Private Shared Function IsLabelLike(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing Then
            If control.IsLabel() OrElse control.IsCheckBox() OrElse control.IsRadioButton() Then
                result = True
            End If
        End If
        Return result
    End Function

    Private Shared Function IsDataGridControl(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing AndAlso control.IsDataGrid() Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' List views, list boxes and checked list boxes count as list controls. CanShareLine uses this
    ''' test to decide which controls may share a row.
    ''' </summary>
    Private Shared Function IsListControl(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing Then
            If control.IsListView() Then
                result = True
            ElseIf control.IsListBox() Then
                result = True
            ElseIf control.IsCheckedListBox() Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Group boxes, panels and tab controls count as containers. CanShareLine uses this to decide
    ''' whether two large controls may share a line.
    ''' </summary>
    Private Shared Function IsContainerControl(ByVal control As ControlWrapper) As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing Then
            If control.IsGroupBox() Then
                result = True
            ElseIf control.IsPanel() Then
                result = True
            ElseIf control.IsTabControl() Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the wrapper's Left, Right, Top or Bottom for the axis and edge. An axis value outside
    ''' the enum returns 0.
    ''' </summary>
    Private Shared Function GetEdge(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal edge As AnchorEdge) As Integer
        Dim result As Integer
        Select Case axis
            Case AnchorAxis.Horizontal
                Select Case edge
                    Case AnchorEdge.Near
                        result = control.Left
                    Case AnchorEdge.Far
                        result = control.Right
                End Select
            Case AnchorAxis.Vertical
                Select Case edge
                    Case AnchorEdge.Near
                        result = control.Top
                    Case AnchorEdge.Far
                        result = control.Bottom
                End Select
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Only the position along the axis is written. The other axis and the size are not touched.
    ''' </summary>
    Private Shared Sub SetPosition(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal position As Integer)
        Select Case axis
            Case AnchorAxis.Horizontal
                control.Left = position
            Case AnchorAxis.Vertical
                control.Top = position
        End Select
    End Sub

    ''' <summary>
    ''' The parent's client width or height is the far limit when no sibling bounds the control on
    ''' that side.
    ''' </summary>
    Private Shared Function GetClientExtent(ByVal control As ControlWrapper, ByVal axis As AnchorAxis) As Integer
        Dim result As Integer
        Dim clientArea As Size = control.ClientSize
        Select Case axis
            Case AnchorAxis.Horizontal
                result = clientArea.Width
            Case AnchorAxis.Vertical
                result = clientArea.Height
        End Select
        Return result
    End Function

    ''' <summary>
    ''' A failure to set the size is ignored unless it is fatal, so arranging continues and the
    ''' position already set stays in place.
    ''' </summary>
    Private Shared Sub SetExtent(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal size As Integer)
        Try
            Select Case axis
                Case AnchorAxis.Horizontal
                    control.Width = size
                Case AnchorAxis.Vertical
                    control.Height = size
            End Select
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing control leaves both ByRef values unchanged, so the caller keeps whatever it held
    ''' before.
    ''' </summary>
    Private Shared Sub GetEdges(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByRef nearEdge As Integer, ByRef farEdge As Integer)
        If control IsNot Nothing Then
            Select Case axis
                Case AnchorAxis.Horizontal
                    nearEdge = control.Left
                    farEdge = control.Right
                Case AnchorAxis.Vertical
                    nearEdge = control.Top
                    farEdge = control.Bottom
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Centers <paramref name="control"/> vertically on its only neighbor when that neighbor cannot stretch.
    ''' </summary>
    Private Shared Function TryCenterOnSingleNeighbor(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal neighbors As NamedItemList, ByVal options As ComponentDefaultPropertiesOptions, ByRef start As Integer, ByRef finish As Integer) As Boolean
        ' This is reached only for buttons. It applies on the vertical axis when there is exactly
        ' one line neighbor that neither stretches nor is a button. For example, a neighbor at Top
        ' 100 and Height 20 with a default height of 22 gives start 99 and finish 121.
        Dim result As Boolean = False
        If axis = AnchorAxis.Vertical AndAlso neighbors IsNot Nothing AndAlso neighbors.Count = 1 Then
            Dim defaultSize As Integer
            Dim neighbor As ControlWrapper = neighbors.ItemAt(0)
            If Not CanStretch(neighbor, AnchorAxis.Vertical, Nothing) Then
                If Not neighbor.IsButton() Then
                    defaultSize = GetDefaultSize(control, axis, options, True)
                    ' Integer division truncates toward zero. A default smaller than the neighbor
                    ' therefore moves start down, for example 16 against 20 gives 100 - (-2) =
                    ' 102.
                    start = neighbor.Top - (defaultSize - neighbor.Height) \ 2
                    finish = start + defaultSize
                    result = True
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Places a button on a form at the near or far end of the available space.
    ''' </summary>
    Private Shared Function TryPlaceButton(ByVal host As AddInHost, ByVal control As ControlWrapper, ByVal axis As AnchorAxis, _
        ByVal neighbors As NamedItemList, ByVal oppositeNeighbors As NamedItemList, ByVal position As Integer, _
        ByVal nearBound As Integer, ByVal farBound As Integer, ByVal nearMargin As Integer, ByVal farMargin As Integer, _
        ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions, ByRef start As Integer, ByRef finish As Integer) As Boolean
        ' Returns False when the parent is not a form or the first neighbor is a button. In those
        ' cases PlaceBetweenNeighbors lines the button up with the existing row instead.
        Dim isAligned As Boolean
        Dim result As Boolean = False
        If control IsNot Nothing Then
            Dim defaultSize, buttonAreaSize, available As Integer
            Dim extent As Integer = farBound - nearBound
            available = extent - farMargin - nearMargin
            defaultSize = GetDefaultSize(control, axis, options, True)
            Dim parent As ControlWrapper = control.Parent
            If parent IsNot Nothing AndAlso parent.IsForm() Then
                isAligned = True
                If neighbors.Count = 0 Then
                    isAligned = False
                ElseIf Not neighbors.ItemAt(0).IsButton() Then
                    isAligned = False
                End If
                If Not isAligned Then
                    ' The button strip height is the form margin, the button height and one
                    ' sibling gap. When the vertical free extent equals exactly that strip and
                    ' nothing lies on the opposite side, the button goes to the near end of the
                    ' strip.
                    buttonAreaSize = GetButtonAreaHeight(host, metrics, options) + metrics.SeparationFromSiblingControl()
                    If axis = AnchorAxis.Vertical And oppositeNeighbors.Count = 0 And buttonAreaSize = extent Then
                        start = nearBound + nearMargin
                        finish = start + Math.Min(defaultSize, available)
                    ElseIf position < nearBound + extent \ 2 Then
                        start = nearBound + nearMargin
                        finish = start + Math.Min(defaultSize, available)
                    Else
                        finish = farBound - farMargin
                        start = finish - Math.Min(defaultSize, available)
                    End If
                    result = True
                End If
            End If
        End If
        Return result
    End Function

    Private Shared Function TryPlaceSpecialControl(ByVal host As AddInHost, ByVal control As ControlWrapper, ByVal axis As AnchorAxis, _
        ByVal neighbors As NamedItemList, ByVal lineNeighbors As NamedItemList, ByVal oppositeNeighbors As NamedItemList, ByVal position As Integer, _
        ByVal nearBound As Integer, ByVal farBound As Integer, ByVal nearMargin As Integer, ByVal farMargin As Integer, _
        ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions, ByRef start As Integer, ByRef finish As Integer) As Boolean
        Dim result As Boolean = False
        ' Centering uses lineNeighbors only. The button placement then gets the neighbor list
        ' ArrangeAlongAxis chose, which may be the fallback list.
        result = TryCenterOnSingleNeighbor(control, axis, lineNeighbors, options, start, finish)
        If Not result Then
            result = TryPlaceButton(host, control, axis, neighbors, oppositeNeighbors, position, nearBound, farBound, nearMargin, farMargin, metrics, options, start, finish)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Defaults to True. The checks apply only when no size was given (size 0) and a first neighbor
    ''' exists. A False result makes PlaceBetweenNeighbors ignore the neighbors' span and use the
    ''' bounds with margins.
    ''' </summary>
    Private Shared Function CanShareLine(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal neighbors As NamedItemList, ByVal size As Integer) As Boolean
        Dim result As Boolean = True
        If neighbors IsNot Nothing AndAlso neighbors.Count > 0 AndAlso size = 0 Then
            Dim first As ControlWrapper = neighbors.ItemAt(0)
            Select Case axis
                Case AnchorAxis.Horizontal
                    ' A container, grid or list spans the neighbor's line horizontally only if
                    ' that neighbor is also one of those large controls.
                    If IsContainerControl(control) OrElse IsDataGridControl(control) OrElse IsListControl(control) Then
                        If IsContainerControl(first) OrElse IsDataGridControl(first) OrElse IsListControl(first) Then
                            result = True
                        Else
                            result = False
                        End If
                    End If
                Case AnchorAxis.Vertical
                    ' Vertically, a stretchable control does not take the span of a first neighbor
                    ' that cannot stretch.
                    If CanStretch(control, AnchorAxis.Vertical, Nothing) AndAlso Not CanStretch(first, AnchorAxis.Vertical, Nothing) Then
                        result = False
                    End If
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Aligns a control in a group box with the text of the check box or radio button next to it.
    ''' </summary>
    Private Shared Sub AlignToGroupedOption(ByVal control As ControlWrapper, ByVal neighbors As NamedItemList, ByVal position As Integer, ByRef nearPosition As Integer)
        If control IsNot Nothing Then
            Dim first As ControlWrapper
            Dim parent As ControlWrapper = control.Parent
            If parent IsNot Nothing AndAlso parent.IsGroupBox() AndAlso neighbors.Count > 0 Then
                first = neighbors.ItemAt(0)
                ' For example, with an option at Left 10 and a position of 40, start snaps to 26.
                ' Positions left of 26 keep their start, and a control of the same type as the
                ' option is not moved.
                If (first.IsCheckBox() Or first.IsRadioButton()) AndAlso Not control.IsSameType(first) AndAlso position >= first.Left + 16 Then
                    nearPosition = first.Left + 16
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Centers a label against an input control or button on the same line, and the other way round.
    ''' </summary>
    Private Shared Sub AlignVerticalCenter(ByVal control As ControlWrapper, ByVal neighbors As NamedItemList, ByVal options As ComponentDefaultPropertiesOptions, ByRef top As Integer)
        Dim match As ControlWrapper = Nothing
        If neighbors IsNot Nothing AndAlso neighbors.Count > 0 Then
            Dim controlHeight, matchHeight As Integer
            For Each item As ControlWrapper In neighbors
                ' The first neighbor whose vertical span contains top, inclusive at both ends,
                ' becomes the match. If none contains it, top is unchanged.
                If top >= item.Top And top <= item.Bottom Then
                    match = item
                    Exit For
                End If
            Next
            If match IsNot Nothing Then
                ' Only default heights are compared, not actual heights, and only a positive
                ' difference moves anything. For example, a text box (20) next to a label (16)
                ' moves up by 2, and the label case below moves down by 2.
                If IsSingleLineInput(control) OrElse IsButtonControl(control) Then
                    If IsLabelLike(match) Then
                        controlHeight = GetDefaultSize(control, AnchorAxis.Vertical, options, True)
                        matchHeight = GetDefaultSize(match, AnchorAxis.Vertical, options, True)
                        If controlHeight - matchHeight > 0 Then
                            top = top - (controlHeight - matchHeight) \ 2
                        End If
                    End If
                ElseIf IsLabelLike(control) Then
                    If IsSingleLineInput(match) OrElse IsButtonControl(match) Then
                        matchHeight = GetDefaultSize(match, AnchorAxis.Vertical, options, True)
                        controlHeight = GetDefaultSize(control, AnchorAxis.Vertical, options, True)
                        If matchHeight - controlHeight > 0 Then
                            top = top + (matchHeight - controlHeight) \ 2
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fits <paramref name="control"/> into the span covered by its neighbors.
    ''' </summary>
    Private Shared Sub PlaceBetweenNeighbors(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, _
        ByVal neighbors As NamedItemList, ByVal lineNeighbors As NamedItemList, ByVal crossNeighbors As NamedItemList, _
        ByVal position As Integer, ByVal size As Integer, ByVal nearBound As Integer, ByVal farBound As Integer, _
        ByVal nearMargin As Integer, ByVal farMargin As Integer, ByVal options As ComponentDefaultPropertiesOptions, _
        ByRef start As Integer, ByRef finish As Integer)
        ' start becomes the smallest near edge among neighbors starting at or before position, and
        ' finish the largest far edge among those ending at or after position + size. For example,
        ' neighbors 20..120 and 30..200 with position 25 and size 50 give start 20 and finish 200.
        Dim canShare As Boolean
        Dim farEdge, nearEdge, farLimit As Integer
        Dim nearLimit As Integer = nearBound
        farLimit = farBound
        ' -1 marks "not found yet" for both ends. Either end still -1 after the loop falls back to
        ' the bound plus or minus the margin.
        start = -1
        finish = -1
        canShare = CanShareLine(control, axis, lineNeighbors, size)
        If canShare Then
            For Each item As ControlWrapper In neighbors
                GetEdges(item, axis, nearEdge, farEdge)
                If position >= nearEdge Then
                    If start = -1 Then
                        start = nearEdge
                    ElseIf nearEdge < start Then
                        start = nearEdge
                    End If
                End If
                If position + size <= farEdge Then
                    If finish = -1 Then
                        finish = farEdge
                    ElseIf farEdge > finish Then
                        finish = farEdge
                    End If
                End If
            Next
            ' A span reaching the near bound or beyond the far bound is pulled inside by the
            ' margin, so the control does not overlap the sibling or border that set the bound.
            If start <> -1 AndAlso start <= nearLimit Then
                start = nearLimit + nearMargin
            End If
            If finish <> -1 AndAlso finish > farLimit Then
                finish = farLimit - farMargin
            End If
        End If
        If start = -1 Then
            start = nearLimit + nearMargin
        End If
        If finish = -1 Then
            finish = farLimit - farMargin
        End If
        ' The final adjustments only move start and never change finish. On the vertical axis
        ' start is centered against the line neighbor. On the horizontal axis, with no cross
        ' neighbors, start snaps to a grouped option's text.
        Select Case axis
            Case AnchorAxis.Vertical
                AlignVerticalCenter(control, lineNeighbors, options, start)
            Case AnchorAxis.Horizontal
                If crossNeighbors.Count = 0 Then
                    AlignToGroupedOption(control, lineNeighbors, position, start)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The default is the full remaining extent. Labels take a third, and check boxes and radio
    ''' buttons take a third, or the width of a same-type first neighbor capped at the remainder.
    ''' For example, extent 300, offset 8 and margin 8 give 284, a label gets 100, and a same-type
    ''' neighbor of width 120 gives 120.
    ''' </summary>
    Private Shared Function GetPreferredExtent(ByVal control As ControlWrapper, ByVal extent As Integer, ByVal offset As Integer, ByVal farMargin As Integer, ByVal neighbors As NamedItemList) As Integer
        Dim result As Integer
        Dim first As ControlWrapper = Nothing
        If control IsNot Nothing Then
            result = extent - offset - farMargin
            If neighbors IsNot Nothing AndAlso neighbors.Count > 0 Then
                first = neighbors.ItemAt(0)
            End If
            If control.IsLabel() Then
                result = extent \ 3
            ElseIf control.IsCheckBox() Or control.IsRadioButton() Then
                result = extent \ 3
                If first IsNot Nothing AndAlso control.IsSameType(first) Then
                    result = Math.Min(first.Width, extent - offset - farMargin)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Places <paramref name="control"/> in the near or far half of the available space.
    ''' </summary>
    Private Shared Sub SplitAvailableSpace(ByVal control As ControlWrapper, ByVal axis As AnchorAxis, _
        ByVal neighbors As NamedItemList, ByVal lineNeighbors As NamedItemList, ByVal crossNeighbors As NamedItemList, _
        ByVal position As Integer, ByVal size As Integer, ByVal nearBound As Integer, ByVal farBound As Integer, _
        ByVal nearMargin As Integer, ByVal farMargin As Integer, ByVal metrics As LayoutMetrics, _
        ByRef start As Integer, ByRef finish As Integer)
        Dim offset As Integer
        Dim length As Integer
        If control IsNot Nothing Then
            Dim extent As Integer = farBound - nearBound
            ' The offset is nearMargin, except at the top of a group box where the group-box top
            ' separation replaces it.
            offset = GetGroupBoxOffset(nearMargin, control.Parent, axis, nearBound, metrics)
            ' In the near half, a control whose span crosses the midpoint takes the full width.
            ' For example, bound 0..400, margins 8, position 100 and size 150 reach 250, past 200,
            ' so finish is 392. Size 50 stays in the half, so finish is 192.
            If position < nearBound + extent \ 2 Then
                start = nearBound + offset
                If size = 0 Then
                    Select Case axis
                        Case AnchorAxis.Vertical
                            length = extent - offset - farMargin
                        Case AnchorAxis.Horizontal
                            length = GetPreferredExtent(control, extent, offset, farMargin, crossNeighbors)
                    End Select
                    finish = start + length
                ElseIf position - nearBound + size > extent \ 2 Then
                    finish = start + extent - offset - farMargin
                Else
                    finish = start + extent - extent \ 2 - offset - farMargin
                End If
            ElseIf size = 0 Then
                start = nearBound + offset
                finish = start + extent - offset - farMargin
            ElseIf Not CanStretch(control, axis, neighbors) And nearMargin + (GetEdge(control, axis, AnchorEdge.Far) - GetEdge(control, axis, AnchorEdge.Near)) + farMargin > extent \ 2 Then
                start = nearBound + offset
                finish = start + extent - offset - farMargin
            Else
                ' Otherwise the control fills the far half. For example, 0..400 with margins 8
                ' gives start 208 and finish 392. Note that this branch uses nearMargin, not the
                ' group-box offset.
                start = nearBound + extent \ 2 + nearMargin
                finish = start + extent \ 2 - nearMargin - farMargin
            End If
        End If
    End Sub

    Private Shared Function GetButtonAreaHeight(ByVal host As AddInHost, ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions) As Integer
        Dim buttonHeight, result As Integer
        Dim formMargin As Integer = metrics.SeparationFromFormBorder()
        ' A temporary wrapper around a new Button lets the same option mapping give the default
        ' button height that real buttons would get.
        Dim buttonWrapper As New ControlWrapper(host, New Button(), Nothing)
        buttonHeight = GetDefaultSize(buttonWrapper, AnchorAxis.Vertical, options, True)
        result = formMargin + buttonHeight
        Return result
    End Function

    ''' <summary>
    ''' farBound becomes the parent's client extent. Vertically on a form, a control that is not a
    ''' button also loses a bottom strip reserved for buttons, and its far margin becomes the
    ''' sibling gap. For example, height 300, form margin 8 and button height 22 give 270.
    ''' </summary>
    Private Shared Sub GetParentExtent(ByVal host As AddInHost, ByVal control As ControlWrapper, ByVal axis As AnchorAxis, ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions, ByRef farBound As Integer, ByRef farMargin As Integer)
        If control IsNot Nothing Then
            Dim buttonArea As Integer
            Dim parent As ControlWrapper = control.Parent
            If parent IsNot Nothing Then
                farBound = GetClientExtent(parent, axis)
                If axis = AnchorAxis.Vertical AndAlso parent.IsForm() AndAlso Not control.IsButton() Then
                    buttonArea = GetButtonAreaHeight(host, metrics, options)
                    farBound = farBound - buttonArea
                    farMargin = metrics.SeparationFromSiblingControl()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the given size is under 32, finish is forced to start + 32 whatever was computed. For
    ''' example, size 0 and start 40 give 72. Otherwise finish is returned unchanged.
    ''' </summary>
    Private Shared Function EnsureMinimumExtent(ByVal size As Integer, ByVal start As Integer, ByVal finish As Integer) As Integer
        Dim result As Integer = finish
        If size < 32 Then
            result = start + 32
        End If
        Return result
    End Function

    ''' <summary>
    ''' Positions and sizes <paramref name="control"/> along <paramref name="axis"/>.
    ''' </summary>
    Private Shared Sub ArrangeAlongAxis(ByVal host As AddInHost, ByVal control As ControlWrapper, ByVal axis As AnchorAxis, _
        ByVal nearBound As Integer, ByVal nearMargin As Integer, ByVal farBound As Integer, ByVal farMargin As Integer, _
        ByVal lineNeighbors As NamedItemList, ByVal fallbackNeighbors As NamedItemList, ByVal crossNeighbors As NamedItemList, ByVal oppositeNeighbors As NamedItemList, _
        ByVal position As Integer, ByVal size As Integer, ByVal keepSize As Boolean, ByVal metrics As LayoutMetrics, ByVal options As ComponentDefaultPropertiesOptions)
        Dim finish, start As Integer
        Dim placed As Boolean
        Dim neighbors As NamedItemList
        ' Line neighbors are preferred. The fallback list is used only when there are none, while
        ' lineNeighbors is still passed on separately for centering and alignment.
        If lineNeighbors.Count > 0 Then
            neighbors = lineNeighbors
        Else
            neighbors = fallbackNeighbors
        End If
        ' A missing near bound means the parent's near edge at 0. A missing far bound is resolved
        ' from the parent's client size, which may also change farMargin.
        If nearBound = -1 Then
            nearBound = 0
        End If
        If farBound = -1 Then
            GetParentExtent(host, control, axis, metrics, options, farBound, farMargin)
        End If
        placed = False
        ' Only buttons try the special placements. Every other control, and any button that was
        ' not placed, goes through the neighbor-span or half-split path.
        If control.IsButton() Then
            placed = TryPlaceSpecialControl(host, control, axis, neighbors, lineNeighbors, oppositeNeighbors, position, nearBound, farBound, nearMargin, farMargin, metrics, options, start, finish)
        End If
        If Not placed Then
            If neighbors.Count > 0 Then
                PlaceBetweenNeighbors(control, axis, neighbors, lineNeighbors, crossNeighbors, position, size, nearBound, farBound, nearMargin, farMargin, options, start, finish)
            Else
                SplitAvailableSpace(control, axis, neighbors, lineNeighbors, crossNeighbors, position, size, nearBound, farBound, nearMargin, farMargin, metrics, start, finish)
            End If
        End If
        ' The position is written before the size, so SetExtent acts on a control that is already
        ' at its final position.
        SetPosition(control, axis, start)
        ' A stretchable control takes the whole computed span. Only picture boxes get the minimum
        ' extent applied first.
        If CanStretch(control, axis, neighbors) Then
            If control.IsPictureBox() Then
                finish = EnsureMinimumExtent(size, start, finish)
            End If
            SetExtent(control, axis, finish - start)
        ElseIf Not keepSize Then
            Dim available As Integer = finish - start
            Dim defaultSize As Integer = GetDefaultSize(control, axis, options, True)
            If defaultSize <> 0 Then
                Select Case axis
                    Case AnchorAxis.Horizontal
                        SetExtent(control, axis, Math.Min(defaultSize, available))
                    Case AnchorAxis.Vertical
                        SetExtent(control, axis, defaultSize)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The values start at 1, so a variable of this type left at 0 matches none of the Select Case
    ''' branches in this class.
    ''' </summary>
    Private Enum RelativePosition As Integer
        Overlap = 1
        Before = 2
        After = 3
    End Enum

    Private Enum AnchorAxis As Integer
        Horizontal = 1
        Vertical = 2
    End Enum

    Private Enum AnchorEdge As Integer
        Near = 1
        Far = 2
    End Enum

End Class
