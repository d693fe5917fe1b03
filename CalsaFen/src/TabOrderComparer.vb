''' <summary>
''' Compares two controls by the position they should have in the tab order.
''' </summary>
Friend Class TabOrderComparer
    Implements IComparer(Of ControlWrapper)

    ''' <summary>
    ''' Only the value Yes reverses the horizontal comparisons below. No and Inherit both give
    ''' left-to-right order.
    ''' </summary>
    Private _rightToLeft As RightToLeft

    Friend Sub New(ByVal direction As RightToLeft)
        _rightToLeft = direction
    End Sub

    ''' <summary>
    ''' Returns 0 when either argument is Nothing or both are the same instance.
    ''' </summary>
    Friend Function CompareTabOrder(ByVal x As ControlWrapper, ByVal y As ControlWrapper) As Integer Implements IComparer(Of ControlWrapper).Compare
        Dim tabs As TabControl
        Dim stripContainer As ToolStripContainer
        Dim height1, height2, index1, index2, left1, left2 As Integer
        Dim result As Integer = 0

        If Not x Is Nothing And Not y Is Nothing Then
            If x Is y Then
                result = 0
            Else
                Dim top1, top2, width1, width2 As Integer
                Dim parent1, parent2 As ControlWrapper

                With x
                    top1 = .Top
                    height1 = .Height
                    left1 = .Left
                    width1 = .Width
                    parent1 = .Parent
                End With

                With y
                    top2 = .Top
                    height2 = .Height
                    left2 = .Left
                    width2 = .Width
                    parent2 = .Parent
                End With

                ' Children of the same TabControl are ordered by tab page index, regardless of
                ' their coordinates.
                If TypeOf parent1.AsComponent Is TabControl AndAlso parent2.AsComponent Is parent1.AsComponent Then
                    ' When both controls are on the same TabControl, both names are looked up in
                    ' it. Equal indexes give 0, and the geometry checks below are never reached
                    ' for these siblings.
                    tabs = CType(parent1.AsComponent, TabControl)
                    index1 = TabReorderer.GetTabPageIndex(tabs, x.Name)
                    index2 = TabReorderer.GetTabPageIndex(tabs, y.Name)
                    If index1 < index2 Then
                        result = -1
                    ElseIf index1 > index2 Then
                        result = 1
                    Else
                        result = 0
                    End If
                ElseIf TypeOf parent1.AsComponent Is ToolStripContainer AndAlso parent2.AsComponent Is parent1.AsComponent Then
                    stripContainer = CType(parent1.AsComponent, ToolStripContainer)
                    ' When both share a ToolStripContainer, the order comes from each control's
                    ' panel index. The components themselves are passed here rather than their
                    ' names.
                    index1 = TabReorderer.GetPanelIndex(stripContainer, x.AsComponent)
                    index2 = TabReorderer.GetPanelIndex(stripContainer, y.AsComponent)
                    If index1 < index2 Then
                        result = -1
                    ElseIf index1 > index2 Then
                        result = 1
                    Else
                        result = 0
                    End If
                ElseIf height2 > 0 AndAlso top2 + height2 <= top1 Then
                    ' y lies wholly above x, because its bottom is at or above x's top, so x sorts
                    ' after y. For example, y at top 10 with height 20 ends at 30, and x at top 30
                    ' gives 30 <= 30, so the result is 1. A zero-height control skips this test so
                    ' it doesn't count as lying above everything at its top.
                    result = 1
                ElseIf height1 > 0 AndAlso top1 + height1 <= top2 Then
                    result = -1
                ElseIf top2 < top1 And top2 + height2 < top1 + height1 Then
                    ' The rows overlap, but y both starts and ends higher, so y counts as the
                    ' upper row. For example, x at top 20 with height 30 ends at 50, and y at top
                    ' 10 with height 30 ends at 40. Then 10 < 20 and 40 < 50, so the result is 1.
                    result = 1
                ElseIf top1 < top2 And top1 + height1 < top2 + height2 Then
                    result = -1
                ElseIf width2 > 0 AndAlso left2 + width2 <= left1 Then
                    ' Left-to-right order applies unless RightToLeft is Yes, which reverses every
                    ' horizontal result.
                    If _rightToLeft <> RightToLeft.Yes Then
                        ' y lies wholly to the left of x, so in left-to-right order x sorts after
                        ' y.
                        result = 1
                    Else
                        result = -1
                    End If
                ElseIf width1 > 0 AndAlso left1 + width1 <= left2 Then
                    If _rightToLeft <> RightToLeft.Yes Then
                        result = -1
                    Else
                        result = 1
                    End If
                ElseIf top2 < top1 Then
                    ' Here one control's span contains the other's both vertically and
                    ' horizontally. The order falls back to the top edge alone, then to the left
                    ' edge.
                    result = 1
                ElseIf top2 > top1 Then
                    result = -1
                ElseIf left1 < left2 Then
                    If _rightToLeft <> RightToLeft.Yes Then
                        result = -1
                    Else
                        result = 1
                    End If
                ElseIf left1 > left2 Then
                    If _rightToLeft <> RightToLeft.Yes Then
                        result = 1
                    Else
                        result = -1
                    End If
                Else
                    ' Same top and same left: the order falls back to each control's child index,
                    ' so distinct controls at one spot still compare in a fixed order.
                    index1 = x.GetChildIndex
                    index2 = y.GetChildIndex
                    If index1 < index2 Then
                        result = -1
                    ElseIf index1 > index2 Then
                        result = 1
                    Else
                        result = 0
                    End If
                End If
            End If
        End If

        ' result is still 0 when either argument was Nothing.
        Return result
    End Function

End Class
