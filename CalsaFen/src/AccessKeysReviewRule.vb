' Reports designer controls that lack an access key, or that share one with another control, as a
' review rule. ConfigureRule registers the rule's name, title and scope. BeginSession creates a
' list that the duplicate search reads and extends, and EndCheck clears and drops it. For each web
' or report control that is not the designer root and has no skip tag, CheckControl drops
' placeholder captions and asks ControlCanHaveAccessKey whether a key is expected. It then reports
' a missing key on a focusable control, or asks FindControlWithSameAccessKey for an earlier
' conflicting control. Each finding goes to the operation's results tree, and a refused result
' sets cancel.
Imports System.Windows.Forms

Friend Class AccessKeysReviewRule
    Inherits ReviewItem

    Private Const mAccessKeysReview As String = "AccessKeysReview"
    ''' <summary>
    ''' Controls whose tag contains this text pass the outer checks in CheckControl but are never
    ''' reported; it is Friend so other code can use the same marker.
    ''' </summary>
    Friend Const SkipTagName As String = "SkipCalsaFenAccessKeysReview"

    ''' <summary>
    ''' Holds the controls seen so far in the session that have a non-empty access key. Only the
    ''' duplicate branch of CheckControl adds to it, so a conflict is reported on the later control
    ''' and not on the first one.
    ''' </summary>
    Private mControlsWithAccessKeys As List(Of ControlWrapper)

    Public Sub New()
        ' Call the base class constructor
        MyBase.New()
    End Sub

    Protected Overrides Sub ConfigureRule(ByVal ruleInfo As RuleBuilder)
        ruleInfo.SetName(mAccessKeysReview)
        ruleInfo.SetTitleKey("TextAccessKeysReview")
        ruleInfo.SetScope(ScopeFlags.Scope2)
        ruleInfo.SetImageIndex(44)
    End Sub

    Protected Overrides Function CreateContext() As SymbolNodeBase
        Return New AccessKeysReviewContext(Me)
    End Function

    Protected Overrides Sub BeginSession(ByVal options As OptionsPageBase, ByRef cancel As Boolean)
        ' Initialize the list of controls with access keys, used when several controls have the same access key
        Me.mControlsWithAccessKeys = New List(Of ControlWrapper)
    End Sub

    Protected Overrides Sub EndCheck()
        ' Release memory
        If Me.mControlsWithAccessKeys IsNot Nothing Then
            Me.mControlsWithAccessKeys.Clear()
            Me.mControlsWithAccessKeys = Nothing
        End If
    End Sub

    Protected Overrides Sub CheckControl(ByVal options As OptionsPageBase, _
                                         ByVal item As ProjectItemWrapper, _
                                         ByVal designer As DesignerContext, _
                                         ByVal control As ControlWrapper, ByRef cancel As Boolean)
        If control IsNot Nothing AndAlso Not control.IsDesignerRoot AndAlso control.IsWebOrReportControl _
            AndAlso item IsNot Nothing AndAlso designer IsNot Nothing Then
            Dim checkIssue As Boolean
            Dim context As AccessKeysReviewContext
            Dim controlWithSameAccessKey As ControlWrapper
            Dim rootControl As ControlWrapper = designer.RootComponent
            If rootControl IsNot Nothing Then
                context = CType(options, AccessKeysReviewContext)
                checkIssue = True
                ' A tagged control leaves checkIssue False, so nothing below runs for it.
                If control.TagContains(SkipTagName) Then
                    checkIssue = False
                End If
                If checkIssue Then
                    Dim accessKey As String
                    Dim controlText As String = control.GetTextValue
                    Dim controlWithSameAccessKeyName As String
                    Dim description As String
                    Select Case controlText
                        ' Controls with these captions are ignored entirely; neither a missing nor
                        ' a duplicated key is reported for them.
                        Case "", "...", ">", ">>", "<", "<<", "#"
                            Exit Sub
                    End Select
                    accessKey = control.Mnemonic
                    If ControlCanHaveAccessKey(rootControl, control, accessKey) Then
                        ' An empty mnemonic means the control has no access key; any other value
                        ' is compared against the earlier controls.
                        If accessKey = "" Then
                            If context.ReviewMissingAccessKeys Then
                                ' Only controls that can take focus are reported as missing a key;
                                ' for a label that depends on the control that follows it.
                                If IsControlWhichCanReceiveFocus(rootControl, control) Then
                                    description = Me.Host.GetString("MsgControlWithoutAccessKey", New String() {controlText})
                                    ' When AddControlResult returns False, cancel becomes True and
                                    ' reaches the caller through ByRef.
                                    cancel = Not Me.Operation.ResultsTree.AddControlResult(Me.Name, item, control, description, Nothing)
                                End If
                            End If
                        ElseIf context.CheckDuplicatedAccessKeys Then
                            ' Check for duplicated mnemonic
                            controlWithSameAccessKey = FindControlWithSameAccessKey(control, accessKey, Me.mControlsWithAccessKeys)
                            ' A non-Nothing result is the first earlier control with a matching
                            ' key that is either on the same tab page or where one of the two
                            ' controls is outside any tab page.
                            If controlWithSameAccessKey IsNot Nothing Then
                                controlWithSameAccessKeyName = controlWithSameAccessKey.Name
                                description = Me.Host.GetString("MsgControlWithAccessKeyDuplicated", New String() {accessKey, controlWithSameAccessKeyName})
                                cancel = Not Me.Operation.ResultsTree.AddControlResult(Me.Name, item, control, description, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Labels, radio buttons, check boxes and buttons are expected to have a key, and any other
    ''' control returns False. A button that is the form's AcceptButton or CancelButton is exempt
    ''' only when it has no key; with a key it still returns True, so the duplicate check still
    ''' applies.
    ''' </summary>
    Private Function ControlCanHaveAccessKey(ByVal rootControl As ControlWrapper, ByVal control As ControlWrapper, ByVal accessKey As String) As Boolean
        Dim ret As Boolean = False

        ' If control has visible label, e.g. Label, CheckBox, access key is needed
        If control.IsLabel Then
            ret = True
        ElseIf control.IsRadioButton Then
            ret = True
        ElseIf control.IsCheckBox Then
            ret = True

            ' Special cases:
        ElseIf control.IsButton Then
            Dim btn As Object
            Dim root As Object = rootControl.Component
            ret = True
            ' The exemption applies only when the designer root is a Windows Forms Form; on any
            ' other root every button returns True.
            If root IsNot Nothing AndAlso TypeOf root Is Form Then
                Dim form As Form = CType(root, Form)
                btn = control.Component
                If form.AcceptButton Is btn Then
                    If accessKey = "" Then
                        ret = False
                    End If
                ElseIf form.CancelButton Is btn Then
                    If accessKey = "" Then
                        ret = False
                    End If
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Indicates whether the control can receive focus
    ''' </summary>
    Private Function IsControlWhichCanReceiveFocus(ByVal rootControl As ControlWrapper, ByVal control As ControlWrapper) As Boolean

        ' Every non-label control counts as focusable. A label counts only when a sibling follows
        ' it and that sibling is not a label, group box, panel, status bar, tool bar or picture
        ' box. A label that is last returns False, and one followed by a control of none of these
        ' kinds returns True.
        Dim ret As Boolean = True

        If control.IsLabel Then
            Dim ctrl As ControlWrapper = rootControl.GetNextSibling(control)
            If ctrl Is Nothing Then
                ret = False
            ElseIf ctrl.IsLabel Then
                ' Label
                ret = False
            ElseIf ctrl.IsGroupBox Then
                ' GroupBox
                ret = False
            ElseIf ctrl.IsPanel Then
                ret = False
            ElseIf ctrl.IsStatusBar Then
                ret = False
            ElseIf ctrl.IsToolBar Then
                ret = False
            ElseIf ctrl.IsPictureBox Then
                ' PictureBox
                ret = False
            End If
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Scans the collected controls in order and returns the first whose mnemonic matches and whose
    ''' tab page placement conflicts, or Nothing if none does. The current control is appended
    ''' afterwards in every case, so it becomes a candidate for later controls.
    ''' </summary>
    Private Function FindControlWithSameAccessKey( _
                    ByVal control As ControlWrapper, _
                    ByVal accessKey As String, _
                    ByVal controlsWithAccessKeys As List(Of ControlWrapper) _
                ) As ControlWrapper
        Dim controlWithSameAccessKey As ControlWrapper = Nothing
        Dim same As Boolean = False
        For Each ctrl As ControlWrapper In controlsWithAccessKeys
            Dim tabPage As TabPage
            Dim tabPageOfCtrl As TabPage
            Dim accessKeyOfCtrl As String = ctrl.Mnemonic
            ' ToUpper makes the mnemonics "s" and "S" match.
            If accessKey.ToUpper() = accessKeyOfCtrl.ToUpper() Then
                tabPage = FormLayout.GetParentTabPage(control.AsControl)
                tabPageOfCtrl = FormLayout.GetParentTabPage(ctrl.AsControl)
                ' Two controls on different tab pages may share a key, but if either one has no
                ' parent tab page the match counts as a duplicate.
                If tabPage Is Nothing Then
                    same = True
                ElseIf tabPageOfCtrl Is Nothing Then
                    same = True
                ElseIf tabPage.Equals(tabPageOfCtrl) Then
                    same = True
                Else
                    same = False
                End If
                If same Then
                    controlWithSameAccessKey = ctrl
                    Exit For
                End If
            End If
        Next

        controlsWithAccessKeys.Add(control)

        Return controlWithSameAccessKey
    End Function

End Class
